Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.PowerPacks
Imports ADODB

Public Class frmLearnerInfo10
    Dim rs As ADODB.Recordset
    ''' <summary>
    ''' Flags for levels 1 to 4: 1 when the institution has enrolment totals for that level, 0
    ''' otherwise. Only indexes 1 to 4 are read.
    ''' </summary>
    Dim vtotal(11) As Short

    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click

        'code checks that the save button is not enabled (implying that data has not been saved)
        closeApplicationFlag = False
        ' The flag is cleared first so the closing handler, if raised, does not end the
        ' application; the form is disposed only when CheckSaveButton returns True.
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click

        'code checks that the save button is not enabled (implying that data has not been saved)
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            'call next form
            frmLearnerInfo11_2.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click

        'code checks that the save button is not enabled (implying that data has not been saved)
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            'call previous form
            frmLearnerInfo9_1.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim Dialog As DialogResult
        Try
            Dim PrintDoc As New System.Drawing.Printing.PrintDocument
            Dim PrintDialog1 As New PrintDialog

            PrintDialog1.Document = PrintDoc
            If PrintDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                'show title rows for printing
                gridPlacement.Row = 1
                ' Rows 1 and 2 hold the EMIS number and page title; they stay hidden on screen and
                ' are shown only while the sheet prints.
                gridPlacement.RowHidden = False
                gridPlacement.Row = 2
                gridPlacement.RowHidden = False

                'print data on grids
                gridPlacement.PrintSheet()

                'hide title rows after printing
                gridPlacement.Row = 1
                gridPlacement.RowHidden = True
                gridPlacement.Row = 2
                gridPlacement.RowHidden = True

            ElseIf Dialog = DialogResult.Cancel Then
                Exit Sub
            End If
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo10", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        ' check is total has been entered
        Dim Total As Object = Nothing
        ' Column 7, row 3 totals the placement figures and stays blank until one is entered (0
        ' counts). Saving stops only when it returns nothing.
        gridPlacement.GetText(7, 3, Total)
        If Total Is Nothing Then
            If Val(Total) = 0 Then
                UserMessage("Please complete Question 3.14 to continue")
                Exit Sub
            End If
        End If

        ' save data on mainstream and placement tests grid. The page is marked saved here, and a
        ' part whose save fails marks it unsaved again.
        cmdSave.BackColor = SystemColors.Control
        SavePlacement()
        ' Each save routine catches its own errors, so the ordinary-schools part is saved even
        ' when the placement save fails.
        SaveMainstream()
    End Sub

    Private Sub frmLearnerInfo10_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' set flag indicating that user is currently in data capture form
        closeApplicationFlag = True

        ' position the window in screen center
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2

        ' display a heading
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        'fill static strings on the grid
        gridPlacement.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridPlacement.SetText(1, 2, "Student Information")

        ' The connection must be open before the three loaders run; CloseCon in FormClosed
        ' releases it.
        OpenCon()

        'Retrieve available totals
        GetColumns()
        ' GetColumns runs first so levels without totals are locked before saved values are filled
        ' in.
        GetPlacement()
        GetMainstream()

        'hide title rows
        gridPlacement.Row = 1
        gridPlacement.RowHidden = True
        gridPlacement.Row = 2
        gridPlacement.RowHidden = True
    End Sub

    Private Sub SavePlacement()
        Dim row As Object
        Dim Col As Short
        Dim levelCD As Short
        Dim learningAreaCD As Short
        Try
            'delete the current data in the database; a failed insert undoes the delete
            cn.BeginTrans()
            cn.Execute("Delete from tbl_Learner_Placement_Test Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear)

            ' All rows for this institution, capture and year were just deleted, so the grid
            ' replaces them; blank cells insert nothing and read back as blank. Row r is learning
            ' area r - 5 and column c is level c - 2, e.g. row 6, column 3 saves learning area 1,
            ' level 1.
            For row = 6 To 23
                learningAreaCD = row - 5
                For Col = 3 To 6
                    levelCD = Col - 2
                    Dim tmpData As Object = Nothing
                    gridPlacement.GetText(Col, row, tmpData)
                    If tmpData Is Nothing Then
                    Else
                        cn.Execute("INSERT INTO tbl_Learner_Placement_Test(NatEMIS,ProvinceCD,captureCD,LearningAreaCD,LevelCD,Quantity,DataYear)VALUES " & _
                        "(" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & "," & learningAreaCD & "," & levelCD & "," & Val(tmpData) & "," & gYear & ")")
                    End If
                Next Col
            Next row
            cn.CommitTrans()
            ' Logged only when every insert succeeded; an error jumps to the handler and the
            ' rows stored before are kept.
            SaveLogData(g_user, g_usercode, "tbl_Learner_Placement", gEmisnumber, Now)
        Catch ex As Exception
            cn.RollbackTrans()
            cmdSave.BackColor = Color.Yellow
            ErrorMessage("frmLearnerInfo10", Err.Description, "Save Placement Data Routine", Err.Number)
        End Try
    End Sub

    Private Sub GetPlacement()
        Try
            rs = New ADODB.Recordset
            rs.Open("SELECT * from tbl_Learner_Placement_Test Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn)
            ' No saved rows clears the marker cell checked by cmdSave_Click.
            If rs.EOF = True Then
                gridPlacement.SetText(7, 3, "")
            End If
            Do While Not rs.EOF
                Dim col As Short
                Dim row As Short
                ' Inverse of the SavePlacement mapping: learning area 1 goes to row 6, level 1 to
                ' column 3.
                row = Val(rs.Fields("learningAreaCD").Value) + 5
                col = rs.Fields("LevelCD").Value + 2     ' +2 for title at top
                gridPlacement.SetText(col, row, rs.Fields("Quantity").Value)
                If Len(rs.Fields("Quantity").Value) <> 0 Then
                    gridPlacement.SetText(7, 3, 1)
                End If
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo10", Err.Description, "GetPlacement Routine", Err.Number)
        End Try
    End Sub

    Private Sub SaveMainstream()
        Dim row As Object
        Dim col As Short
        Dim gradeCD As Short
        Try
            'delete the current data in the database
            cn.Execute("Delete from tbl_Learner_OrdinarySchools Where NatEMIS = " & gEmisnumber & " and CaptureCD =" & gcaptureCD & " and DataYear =" & gYear)

            ' Rows 28 to 32 hold grades 8 to 12; columns 4 and 5 hold gender 1 and gender 2, e.g.
            ' row 30, column 5 saves grade 10, gender 2.
            For row = 28 To 32
                Select Case row
                    Case 28 : gradeCD = 8
                    Case 29 : gradeCD = 9
                    Case 30 : gradeCD = 10
                    Case 31 : gradeCD = 11
                    Case 32 : gradeCD = 12
                End Select
                For col = 4 To 5
                    Dim tmpData As Object = Nothing
                    Dim genderCD As Short = col - 3  ' 1 - male; 2 - female
                    gridPlacement.GetText(col, row, tmpData)
                    If tmpData Is Nothing Then
                    Else
                        cn.Execute("INSERT INTO tbl_Learner_OrdinarySchools(NatEMIS,CaptureCD,ProvinceCD,GradeCD,GenderCD,Quantity,DataYear)VALUES " & _
                        "(" & gEmisnumber & ",'" & gcaptureCD & "'," & gProvCD & "," & gradeCD & "," & genderCD & "," & Val(tmpData) & "," & gYear & ")")
                    End If
                Next col
            Next row
            SaveLogData(g_user, g_usercode, "tbl_Learner_OrdinarySchools", gEmisnumber, Now)
        Catch ex As Exception
            cmdSave.BackColor = Color.Yellow
            ErrorMessage("frmLearnerInfo10", Err.Description, "Save Ordinary Schools Data Routine", Err.Number)
        End Try
    End Sub

    Private Sub GetMainstream()
        Dim yRow As Short
        Try
            Dim xCol As Short

            rs = New ADODB.Recordset
            rs.Open("SELECT * from  tbl_Learner_OrdinarySchools Where NatEMIS = " & gEmisnumber & " and CaptureCD =" & gcaptureCD & " and DataYear =" & gYear, cn)
            Do While Not rs.EOF
                Select Case rs.Fields("GradeCD").Value
                    Case 8 : yRow = 28
                    Case 9 : yRow = 29
                    Case 10 : yRow = 30
                    Case 11 : yRow = 31
                    Case 12 : yRow = 32
                End Select

                xCol = rs.Fields("Gendercd").Value + 3 ' Male ==> XCol = 4
                gridPlacement.SetText(xCol, yRow, rs.Fields("Quantity").Value)
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo10", Err.Description, "Get Data Routine", Err.Number)
        End Try
    End Sub

    Private Sub frmLearnerInfo10_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim xCol As Short

        For xCol = 1 To 4
            vtotal(xCol) = 0
        Next xCol

        CloseCon()
    End Sub

    Private Sub GetColumns()
        Dim xCol As Short
        Dim yRow As Short

        xCol = 0

        Dim rs As New ADODB.Recordset
        rs.Open("SELECT tbl_Learner_Enrolled.NatEmis,  Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD" & " " & _
         "FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear & " " & _
         "GROUP BY tbl_Learner_Enrolled.NatEmis,  tbl_Learner_Enrolled.LevelCD", cn)
        ' With no enrolment totals at all, saving is disabled, though the grid still loads.
        If rs.EOF Then
            UserMessage("You cannot continue as you have not entered your control totals in Question 2.3")
            cmdSave.Enabled = False
        End If
        Do While Not rs.EOF
            ' Only levels 1 to 4 have columns on this grid; higher levels are ignored.
            If rs.Fields("levelCD").Value < 5 Then
                vtotal(rs.Fields("levelCD").Value) = 1
            End If
            rs.MoveNext()
        Loop
        rs.Close()

        ' COLUMNS for LEVELS 1 to 4

        For xCol = 6 To 23
            ' Column yRow + 2 is level yRow; it is locked and greyed on rows 6 to 23 when that
            ' level has no totals.
            For yRow = 1 To 4
                If vtotal(yRow) = 0 Then
                    gridPlacement.Row = (xCol)
                    gridPlacement.Col = yRow + 2
                    gridPlacement.Lock = True
                    gridPlacement.BackColor = GetDefaultBackColor()
                End If
            Next yRow
        Next xCol
        ' Column 6, row 3 is always left editable, whatever the level flags.
        gridPlacement.Row = 3
        gridPlacement.Col = 6
        gridPlacement.Lock = False
        gridPlacement.BackColor = Color.White
    End Sub

    Private Sub gridPlacement_KeyPressEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridPlacement.KeyPressEvent
        ' Yellow marks unsaved edits; SaveMainstream restores the default colour.
        cmdSave.BackColor = Color.Yellow
    End Sub

    Private Sub frmLearnerInfo10_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Confirm user wants to close
        If closeApplicationFlag = True Then
            ' The flag is set on load and cleared by the navigation buttons; closing ends the
            ' application only while it is still set.
            closeApplicationFlag = False
            Application.Exit()
        End If
    End Sub
End Class

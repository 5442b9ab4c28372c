Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Public Class frmSNELearners2
    Private Sub frmSNELearners2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Stays True only when the window is closed directly; every navigation button below sets
        ' it False so leaving through them does not end the application.
        closeApplicationFlag = True
        Me.Text = gYear.ToString() & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & CStr(gcaptureCD) & ")"
        'open database connection
        OpenCon()
        GetSNE()
        GetColumns()

        ' Rows 1 and 2 hold a heading that is hidden on screen and shown only while printing.
        gridSNE.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridSNE.SetText(1, 2, "Student Information")
        gridSNE.Row = 1
        gridSNE.RowHidden = True
        gridSNE.Row = 2
        gridSNE.RowHidden = True

    End Sub
    Private Sub frmSNELearners2_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim i As Short
        ' GetColumns marks levels in the shared vtotal array, so it is cleared here to keep the
        ' next form from locking columns by this institution's levels.
        For i = 1 To 10
            vtotal(i) = 0
        Next i
        'close database connection
        CloseCon()
        If closeApplicationFlag = True Then Application.Exit()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        SaveSNE()

    End Sub
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False
        'The module level function CheckSaveButton checks whether the save button is enabled
        'before allowing the user to leave the form

        If CheckSaveButton(cmdSave, Me) = True Then
            ' Dispose raises no FormClosed, so the connection is closed here.
            CloseCon()
            frmLearnerInfo9.Show()

            ' The flag is already False, so disposing here does not end the application.
            Me.Dispose()
        End If

    End Sub
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        'The module level function CheckSaveButton checks whether the save button is enabled
        'before allowing the user to leave the form

        If CheckSaveButton(cmdSave, Me) = True Then
            CloseCon()
            frmSNELearners.Show()

            Me.Dispose()
        End If

    End Sub
    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False
        'The module level function CheckSaveButton checks whether the save button is enabled
        'before allowing the user to leave the form

        If CheckSaveButton(cmdSave, Me) = True Then
            CloseCon()
            frmSelectSchool.Show()

            Me.Dispose()
        End If

    End Sub
    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim result As DialogResult
        Try
            Dim docToPrint As New System.Drawing.Printing.PrintDocument()
            Dim printDialog As New System.Windows.Forms.PrintDialog()
            printDialog.Document = docToPrint
            If printDialog.ShowDialog() = DialogResult.OK Then
                ' The heading rows are shown only for PrintSheet and hidden again straight after.
                gridSNE.Row = 1
                gridSNE.RowHidden = False
                gridSNE.Row = 2
                gridSNE.RowHidden = False
                gridSNE.PrintSheet()
                gridSNE.Row = 1
                gridSNE.RowHidden = True
                gridSNE.Row = 2
                gridSNE.RowHidden = True
            ElseIf result = DialogResult.Cancel Then
                Exit Sub
            End If
        Catch ex As Exception
            ErrorMessage("frmSNELearners2", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub
    Private Sub cmdDefinitions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefinitions.Click
        frmLearnerInfo8.ShowDialog()
    End Sub
    Private Sub SaveSNE()
        Dim j, k As Short
        Dim LevelCD As Short
        Dim value As Object
        Dim GenderCD As Short
        Dim disabilityCD As Short
        Dim cmdInsert As ADODB.Command
        Try
            'Update Data
            'UPGRADE_WARNING: Couldn't resolve default property of object cn.Execute(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            cn.Execute("Delete from tbl_Learner_Disability where CaptureCD = " & CStr(gcaptureCD) & " and NatEMIS = " & gEmisnumber & " and GenderCD = 2 and DataYear =" & gYear)
            'Insert data
            For k = 5 To 21 'for disabilities
                ' Row k holds disability code k - 4.
                disabilityCD = k - 4
                For j = 2 To 11 ' for levels
                    ' Reset on each pass so an empty cell does not reuse the previous cell's
                    ' value.
                    value = Nothing

                    ' Column j holds level j - 1, matching the columns GetColumns locks.
                    LevelCD = j - 1
                    GenderCD = 2 '1 = male; 2 = female; 
                    gridSNE.GetText(j, k, value)
                    If Not value Is Nothing Then
                        cmdInsert = New ADODB.Command
                        cmdInsert.ActiveConnection = cn
                        cmdInsert.CommandText = "INSERT INTO tbl_Learner_Disability(NatEMIS,CaptureCD,ProvinceCD,DisabilityCD,LevelCD,GenderCD,Quantity,DataYear)" & "VALUES (" & CStr(gEmisnumber) & "," & CStr(gcaptureCD) & "," & CStr(gProvCD) & "," & CStr(disabilityCD) & "," & CStr(LevelCD) & "," & CStr(GenderCD) & ",?," & gYear & ")"
                        ' A non-numeric cell makes CDbl throw, which stops the loop; rows inserted
                        ' before it stay and the Save button keeps its yellow colour.
                        cmdInsert.Parameters.Append(cmdInsert.CreateParameter("Quantity", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, , CDbl(value)))
                        cmdInsert.Execute()
                    End If

                Next

            Next
            SaveLogData(g_user, g_usercode, "tbl_Learner_LearningArea", gEmisnumber, Now)

            ' Resetting the colour undoes the yellow set on key press.
            cmdSave.BackColor = System.Drawing.SystemColors.Control
        Catch ex As Exception
            ErrorMessage("frmSNELearners2", Err.Description, "Save Data Routine", Err.Number)
            Exit Sub
        End Try

    End Sub
    Private Sub GetSNE()
        Dim mrow, mcolumn, mlevelCD As Short

        Try
            Dim rs1 As Object = New ADODB.Recordset
            'Get Data
            rs1.Open("SELECT * from tbl_Learner_disability where  CaptureCD = " & CStr(gcaptureCD) & " and NatEMIS = " & CStr(gEmisnumber) & " and GenderCD = 2 and DataYear =" & gYear, cn)
            Do While Not rs1.EOF
                ' Example: a record with DisabilityCD 3 and LevelCD 5 goes to column 6, row 7, and
                ' SaveSNE reads it back from there as the same two codes.
                mcolumn = rs1.Fields("DisabilityCD").Value + 4
                mlevelCD = rs1.Fields("LevelCD").Value
                mrow = mlevelCD + 1
                gridSNE.SetText(mrow, mcolumn, rs1.fields("quantity").value)
                'CHECK THE NEXT ROW 
                rs1.MoveNext()

            Loop
            rs1.Close()
        Catch ex As Exception
            ErrorMessage("frmSNELearners2", Err.Description, "Get Data Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
    Private Sub GetColumns()
        Array.Clear(vtotal, 0, vtotal.Length)
        ''Gets and sets the columns on the grid

        Dim rs1 As New ADODB.Recordset
        Dim j As Short

        'Get LevelCD for the school
        rs1.Open("SELECT tbl_Learner_Enrolled.NatEmis, " & " Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD " & "FROM tbl_Learner_Enrolled " & "where natemis = " & CStr(gEmisnumber) & " and CaptureCD = " & CStr(gcaptureCD) & " and DataYear =" & gYear & " " & "GROUP BY tbl_Learner_Enrolled.NatEmis, " & " tbl_Learner_Enrolled.LevelCD", cn)
        'check if no values have been captured on grade totals for each province
        If rs1.EOF Then

            Dim message As String
            'all fields empty
            message = "You cannot continue as you have not entered your control totals in Question 2.3"
            ' Save is disabled, but the form still opens; with no levels marked, every level
            ' column is locked.
            UserMessage(message)
            'close the saved button to drive capturers to fill the control total data
            cmdSave.Enabled = False

        End If
        Do While Not rs1.EOF
            'capture grade totals for each province
            vtotal(rs1.Fields("levelCD").Value) = 1
            rs1.MoveNext()

        Loop
        rs1.Close()

        For j = 1 To 10

            If vtotal(j) = 0 Then
                ' lock cells for grade with no value
                gridSNE.BlockMode = True
                ' Level j sits in column j + 1, so columns 2 to 11 cover levels 1 to 10.
                gridSNE.Col = j + 1
                gridSNE.Col2 = j + 1

                gridSNE.BackColor = GetDefaultBackColor()
                gridSNE.Lock = True
                gridSNE.BlockMode = False

            End If
        Next

    End Sub
    Private Sub gridSNE_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridSNE.KeyPressEvent
        ' Any key press in the grid marks unsaved changes.
        cmdSave.BackColor = System.Drawing.Color.Yellow
    End Sub
End Class

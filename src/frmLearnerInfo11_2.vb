' Shows learner success counts with SuccessCD 2 for the current EMIS number, capture and year in a
' spreadsheet grid, lets the user edit and save them, and moves to neighbouring survey forms. The
' grid has one row per learning area and a pair of columns per level. On load the grid is filled
' from tbl_learner_Success, then the columns of levels with no enrolment totals in
' tbl_Learner_Enrolled are locked, so the global connection cn must be open before either query.
' Saving deletes the stored rows and reinserts every filled cell. The save button's colour carries
' the unsaved state: a key press in the grid turns it yellow, a successful save resets it, and
' each navigation handler passes the button to CheckSaveButton before leaving.
Option Strict Off
Option Explicit On
Friend Class frmLearnerInfo11_2
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Recordset used by GetRepeating; GetColumns declares its own local rs, which hides this
    ''' field.
    ''' </summary>
    Dim rs As ADODB.Recordset
    ''' <summary>
    ''' Flags indexed by level code: GetColumns sets entries 1 to 4 to 1 when that level has
    ''' enrolment totals, and a zero entry locks that level's column pair. Entries 0 and 5 to 9 are
    ''' not used.
    ''' </summary>
    Dim vtotal(9) As Short

    Private Sub frmLearnerInfo11_2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Stays True only while the form is closed from its own window; every navigation button
        ' clears it, so disposing this form to open another does not end the application.
        closeApplicationFlag = True
        'centre the form on screen
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2

        Me.Text = gYear.ToString() & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        'write column tiles
        gridRepeating.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridRepeating.SetText(1, 2, "Student Information")

        ' The connection must be open before GetRepeating and GetColumns query through cn.
        OpenCon()

        ' Data is loaded before GetColumns locks columns, so values stored for a level without
        ' totals still show, but in locked cells.
        GetRepeating()
        GetColumns()
        'hide rows 1 and 2 as they are just headers and should not be seen
        gridRepeating.Row = 1
        gridRepeating.RowHidden = True

        gridRepeating.Row = 2
        gridRepeating.RowHidden = True
    End Sub


    Private Sub frmLearnerInfo11_2_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim i As Short

        ' Clears the level flags set by GetColumns before CloseCon releases the connection.
        For i = 1 To 4
            vtotal(i) = 0
        Next

        CloseCon()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        SaveRepeating()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False

        ' The form is left only when CheckSaveButton returns True; otherwise it stays open with
        ' the flag already False.
        If CheckSaveButton(Me.cmdSave, Me) = True Then
            ' ShowDialog blocks until the educator form closes, so this form is disposed only
            ' afterwards, unlike Previous and Menu, which use Show.
            frmSelectEducator.ShowDialog()

            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False

        If CheckSaveButton(Me.cmdSave, Me) = True Then
            frmLearnerInfo10.Show()

            Me.Dispose()
        End If
    End Sub

    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False

        If CheckSaveButton(Me.cmdSave, Me) = True Then
            frmSelectSchool.Show()

            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim Result As System.Windows.Forms.DialogResult

        Try


            Dim myPrintDoc As New System.Drawing.Printing.PrintDocument 'Set up Print Document
            Dim myPrintDialog As New PrintDialog 'Create new PrintDialog

            myPrintDialog.Document = myPrintDoc ' attach the print dialog to the print doc.

            If myPrintDialog.ShowDialog = Windows.Forms.DialogResult.OK Then 'If the user clicked "OK" 
                'unhide rows 1 and 2
                gridRepeating.Row = 1
                gridRepeating.RowHidden = False

                gridRepeating.Row = 2
                gridRepeating.RowHidden = False

                gridRepeating.PrintSheet()

                'hide rows 1 and 2
                gridRepeating.Row = 1
                gridRepeating.RowHidden = True

                gridRepeating.Row = 2
                gridRepeating.RowHidden = True
            ElseIf Result = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception
            ErrorMessage("frmLearnerInfo11_2", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub


    Private Sub SaveRepeating()

        Dim LearningAreaCD, genCount, LevelCD, GenderCD As Short, x, rwCount
        Try

            'this will delete data from the database before resaving it
            cn.Execute("Delete from tbl_learner_Success Where SuccessCD=2 and NatEMIS = " & gEmisnumber & " and CaptureCD =" & gcaptureCD & " and DataYear =" & gYear)

            ' Rows 7 to 24 hold learning areas 1 to 18; for example, row 9 becomes LearningAreaCD
            ' 3.
            For rwCount = 7 To 24
                'this loop will generate the LearningAreaCD and LevelCD
                LearningAreaCD = rwCount - 6

                'this loop will generate the Gender
                For genCount = 2 To 9
                    ' Cleared before each read so that a value left from the previous cell cannot
                    ' be inserted for this one if the read leaves x unchanged.
                    x = Nothing

                    Select Case genCount
                        Case 2, 3
                            LevelCD = 1
                        Case 4, 5
                            LevelCD = 2
                        Case 6, 7
                            LevelCD = 3
                        Case 8, 9
                            LevelCD = 4
                    End Select


                    Select Case genCount
                        Case 2, 4, 6, 8
                            GenderCD = 1
                        Case Else
                            GenderCD = 2
                    End Select

                    gridRepeating.GetText(genCount, rwCount, x)

                    If Not x Is Nothing Then
                        ' CDbl fails on non-numeric text; the error goes to the Catch, so the save
                        ' colour is not reset and the rows already deleted or inserted stay as
                        ' they are.
                        cn.Execute("INSERT INTO tbl_learner_Success(NatEMIS,CaptureCD,ProvinceCD,LearningAreaCD,LevelCd,GenderCD,SuccessCD,Quantity,DataYear)VALUES (" & gEmisnumber & ",'" & gcaptureCD & "'," & gProvCD & "," & LearningAreaCD & "," & LevelCD & "," & GenderCD & ",2," & CDbl(x) & "," & gYear & ")")
                    End If

                Next genCount
            Next rwCount

            ' Removes the yellow set by the grid's key press handler; this is the state
            ' CheckSaveButton receives through the button.
            cmdSave.BackColor = System.Drawing.SystemColors.Control

            SaveLogData(g_user, g_usercode, "tbl_learner_Success", gEmisnumber, Now)

        Catch ex As Exception
            ErrorMessage("frmLearnerInfo11_2", Err.Description, "Save Data Routine", Err.Number)
        End Try
    End Sub


    Private Sub GetRepeating()
        Dim xPos As Short, yPos As Short

        Try
            ' **************************************      Populate Grid    ***********************************************
            rs = New ADODB.Recordset()

            'NOTE: this recordset will load only the year of data required
            rs.Open("SELECT * FROM tbl_learner_Success Where SuccessCD=2 and NatEMIS = " & gEmisnumber & " and CaptureCD =" & gcaptureCD & " and DataYear =" & gYear, cn)

            Do While rs.EOF = False

                'The LearningAreaCD is the YPOS on the grid
                yPos = rs.Fields("learningAreaCD").Value + 6
                'The LevelCd + GenderCD definetely gives an xPos
                'So a switch is necessary to ascertain and assign the above.

                Select Case rs.Fields("LevelCD").Value
                    Case 1
                        xPos = 2
                    Case 2
                        xPos = 4
                    Case 3
                        xPos = 6
                    Case 4
                        xPos = 8
                End Select

                If rs.Fields("genderCD").Value = 1 Then
                    gridRepeating.SetText(xPos, yPos, rs.Fields("Quantity").Value)
                Else
                    gridRepeating.SetText(xPos + 1, yPos, rs.Fields("Quantity").Value)
                End If

                rs.MoveNext()
            Loop

            rs.Close()

        Catch ex As Exception
            ErrorMessage("frmLearnerInfo11_2", Err.Description, "GetRepeating Routine", Err.Number)
        End Try

    End Sub


    Private Sub GetColumns()
        'This routine will enable only those columns selected for recording

        Dim rs As New ADODB.Recordset, message As String, x As Short

        Try
            ' Totals enrolled per level for this school, capture and year; only whether a level
            ' has a row matters here, not the sum.
            rs.Open("SELECT tbl_Learner_Enrolled.NatEmis, " & _
                    " Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD" & _
                    " FROM tbl_Learner_Enrolled" & _
                    " where natemis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear & _
                    " GROUP BY tbl_Learner_Enrolled.NatEmis, " & _
                    " tbl_Learner_Enrolled.LevelCD", cn)

            ' With no rows, saving is disabled, and because no flags get set, all four column
            ' pairs are locked below.
            If rs.EOF = True Then
                message = "You cannot continue as you have not entered your control totals in Question 2.3"
                UserMessage(message)
                cmdSave.Enabled = False
            End If

            Do While rs.EOF = False
                'populate vtotal
                If (rs.Fields("levelCD").Value < 5) Then
                    vtotal(rs.Fields("levelCD").Value) = 1
                End If

                rs.MoveNext()
            Loop

            rs.Close()

            'engage the blockmode and disable cells not required
            For x = 1 To 4
                If vtotal(x) = 0 Then
                    ' With BlockMode on, the colour and the lock apply to the column range set by
                    ' Col and Col2; it is switched off afterwards so that later calls address
                    ' single cells again.
                    gridRepeating.BlockMode = True

                    Select Case x
                        Case 1
                            gridRepeating.Col = 2
                            gridRepeating.Col2 = 3
                        Case 2
                            gridRepeating.Col = 4
                            gridRepeating.Col2 = 5
                        Case 3
                            gridRepeating.Col = 6
                            gridRepeating.Col2 = 7
                        Case 4
                            gridRepeating.Col = 8
                            gridRepeating.Col2 = 9
                    End Select

                    gridRepeating.BackColor = GetDefaultBackColor
                    gridRepeating.Lock = True

                    gridRepeating.BlockMode = False
                End If
            Next

        Catch ex As Exception
            message = "frmLearnerInfo11_2"
            ErrorMessage(message, Err.Description, "Get columns", Err.Number)
        End Try

    End Sub


    Private Sub gridRepeating_KeyPressEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridRepeating.KeyPressEvent
        ' Any key press marks the grid as changed by turning the save button yellow.
        cmdSave.BackColor = Color.Yellow
    End Sub

    Private Sub frmLearnerInfo11_2_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The flag is cleared before Exit so that a repeated closing event on this form does not
        ' call Exit again.
        If closeApplicationFlag = True Then
            closeApplicationFlag = False
            System.Windows.Forms.Application.Exit()
        End If
    End Sub
End Class

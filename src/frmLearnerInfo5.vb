''' <summary>
''' Captures, for one institution, capture and year, how many learners were promoted at each age and
''' level, using the gridpromoted spread grid. On load the page opens the connection and calls
''' GetColumns, which locks the level columns that have no enrolment totals. GetLearnersPromoted
''' then fills the grid from tbl_Learner_AgePromotion, and the two header rows are hidden. Typing
''' turns the save button yellow, and saving resets it. Saving deletes the stored gender-1 rows and
''' reinserts every filled cell. The vtotal flags are shared by GetColumns and the close handler.
''' </summary>
Public Class frmLearnerInfo5
    Dim rs As ADODB.Recordset
    ''' <summary>
    ''' Per-level flags set by GetColumns and indexed by LevelCD. A value of 1 means enrolment
    ''' exists for that level; only indices 1 to 4 are read back.
    ''' </summary>
    Dim vtotal(5) As Short

    Private Sub frmLearnerInfo5_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' While this stays True, closing the window ends the application. Every navigation button
        ' sets it False first, so disposing the form to move to another page does not exit.
        closeApplicationFlag = True
        EnumerateYearAge(gridpromoted, 7, 1, 7)

        Text = gYear & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        gridpromoted.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridpromoted.SetText(1, 2, "Student Information")

        ' ExecuteQuery runs on cn, so the connection must be open before GetColumns and
        ' GetLearnersPromoted run.
        Call OpenCon()
        GetColumns()
        GetLearnersPromoted()
        ' Rows 1 and 2 hold the EMIS number and title written above; they stay hidden on screen
        ' and are shown only while printing.
        gridpromoted.Row = 2
        gridpromoted.RowHidden = True

        gridpromoted.Row = 1
        gridpromoted.RowHidden = True
    End Sub

    Private Sub frmLearnerInfo5_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim column As Short
        ' Clears the level flags so a later load starts with no level marked as having enrolment.
        For column = 1 To 4
            vtotal(column) = 0
        Next
        Call CloseCon()
        ' Only a close that did not come from a navigation button ends the application.
        If closeApplicationFlag Then Application.Exit()
    End Sub

    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        SavelearnersPromoted()
    End Sub

    Private Sub cmdNext_Click(sender As System.Object, e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False
        ' The next page is shown and this form disposed only when CheckSaveButton returns True;
        ' otherwise the user stays here.
        If CheckSaveButton(cmdSave, Me) Then
            frmLearnerInfo5_2.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrevious_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) Then
            frmLearnerInfo4.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdMenu_Click(sender As System.Object, e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrintPage_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdPrintPage.Click
        Dim prt As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim dlgResult As DialogResult

        Try
            Dim doc As New System.Drawing.Printing.PrintDocument()
            Dim printDlg As New System.Windows.Forms.PrintDialog()
            printDlg.Document = doc

            Dim result As DialogResult = printDlg.ShowDialog()

            If result = DialogResult.OK Then
                ' Print Landscape

                gridpromoted.Row = 1

                ' Header rows are unhidden just for PrintSheet so the printed sheet carries the
                ' EMIS number and title, then hidden again.
                gridpromoted.RowHidden = False
                gridpromoted.Row = 2

                gridpromoted.RowHidden = False

                gridpromoted.PrintSheet()

                gridpromoted.Row = 1
                gridpromoted.RowHidden = True
                gridpromoted.Row = 2

                gridpromoted.RowHidden = True

            ElseIf dlgResult = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo5", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    Private Sub SavelearnersPromoted()
        Dim col As Short
        Dim row As Short
        Dim quantity As Object
        Dim levelCD As Object
        Dim age As Object
        Dim genderCD As Object

        Try

            ' Deleting first makes each save a full replacement rather than adding duplicate rows.
            ' If an insert fails, the catch skips the colour reset, so the button stays yellow.
            ExecuteQuery("Delete from tbl_Learner_AgePromotion" & _
            " Where NatEMIS = ? and CaptureCD = ? and gendercd = 1 and DataYear = ?", gEmisnumber, gcaptureCD, gYear)

            ' Rows 7 to 49 map to ages 15 to 57 and columns 2 to 5 to LevelCD 1 to 4. For example,
            ' row 10, column 3 is stored as age 18, level 2.
            For row = 7 To 49
                age = row + 8
                For col = 2 To 5
                    ' Reset on every cell so a value read from the previous cell cannot be
                    ' inserted again for this one.
                    quantity = Nothing
                    genderCD = 1
                    levelCD = col - 1
                    gridpromoted.GetText(col, row, quantity)
                    If quantity IsNot Nothing Then
                        ' GenderCD is always 1, matching the gendercd = 1 filter used by the delete
                        ' and the load.
                        ExecuteQuery("INSERT INTO tbl_Learner_AgePromotion(NatEMIS,CaptureCD,ProvinceCD,Age,levelCD,GenderCD,Quantity,DataYear)" & _
                       "VALUES (?,?,?,?,?,?,?,?)", CStr(gEmisnumber), CStr(gcaptureCD), CStr(gProvCD), CStr(age), CStr(levelCD), CStr(genderCD), _
                       CStr(quantity), CStr(gYear))
                    End If
                Next
            Next
            ' Back to the normal colour to show nothing is pending; the grid's key press handler
            ' sets it yellow.
            cmdSave.BackColor = System.Drawing.SystemColors.Control

            SaveLogData(g_user, g_usercode, "tbl_Learner_AgePromotion", gEmisnumber, Now)

        Catch ex As Exception
            Call ErrorMessage(Me.Name, Err.Description, "SaveAgeSNEFemale Routine", Err.Number)
        End Try

    End Sub
    Private Sub GetLearnersPromoted()
        Dim lqueryA As String
        Dim levelNo As Short
        Dim col As Short
        Dim ageRow As Short
        Dim genderCD As Short
        Try
            rs = New ADODB.Recordset

            lqueryA = "SELECT * from tbl_Learner_AgePromotion Where  NatEMIS = ? and gendercd = 1 and CaptureCD = ? and DataYear = ?"

            rs = ExecuteQuery(lqueryA, gEmisnumber, gcaptureCD, gYear)

            While Not rs.EOF
                genderCD = Trim(rs.Fields("Gendercd").Value)
                levelNo = Trim(rs.Fields("LevelCD").Value)
                ' Inverse of the save mapping: LevelCD 2 with Age 18 lands in column 3, row 10.
                col = rs("LevelCD").Value + 1
                ageRow = rs("Age").Value - 8
                ' Null and zero quantities leave the cell blank, so a stored zero is not re-saved
                ' on the next save.
                If Not IsDBNull(rs("Quantity").Value) Then
                    If Not Val(rs("Quantity").Value) = 0 Then
                        gridpromoted.SetText(col, ageRow, rs("Quantity").Value)
                    End If
                End If
                rs.MoveNext()
            End While
            rs.Close()

        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo5", Err.Description, "Get Data Routine", Err.Number)
        End Try
    End Sub
    Private Sub GetColumns()
        Dim countA As Short
        Dim rsA As ADODB.Recordset
        ' Totals enrolment per level for the same EMIS, capture and year; only which levels appear
        ' matters here.
        rsA = ExecuteQuery("SELECT tbl_Learner_Enrolled.NatEmis,  Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD " & _
       "FROM tbl_Learner_Enrolled " & _
       "where natemis = ? and CaptureCD = ? and DataYear = ? GROUP BY tbl_Learner_Enrolled.NatEmis,  tbl_Learner_Enrolled.LevelCD", gEmisnumber, gcaptureCD, gYear)
        ' With no enrolment rows, saving is disabled; the loop below then sets no flags, so all
        ' four level columns get locked.
        If rsA.EOF Then
            UserMessage("You cannot continue as you have not entered your control totals in Question 2.3")
            cmdSave.Enabled = False
        End If
        Do While rsA.EOF = False
            ' Levels of 5 or more are ignored, keeping the index inside vtotal.
            If rsA("levelCD").Value < 5 Then
                vtotal(rsA("levelCD").Value) = 1
            End If
            rsA.MoveNext()
        Loop
        rsA.Close()
        ' Levels 1 to 4 without enrolment have columns 2 to 5 locked and greyed. For example,
        ' enrolment only at levels 1 and 3 locks columns 3 and 5.
        For countA = 1 To 4
            If vtotal(countA) = 0 Then
                gridpromoted.Col = countA + 1
                gridpromoted.Lock = True
                gridpromoted.BackColor = GetDefaultBackColor()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Binds the values to the positional ? markers in order, through Execute's parameter argument,
    ''' and returns the recordset. Callers running deletes and inserts ignore the result.
    ''' </summary>
    Private Function ExecuteQuery(ByVal sql As String, ByVal ParamArray values() As Object) As ADODB.Recordset
        Dim cmd As New ADODB.Command
        Dim affected As Object = Nothing
        Dim args As Object = values
        cmd.ActiveConnection = cn
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        cmd.CommandText = sql
        Return cmd.Execute(affected, args)
    End Function
    Private Sub gridpromoted_KeyPressEvent(eventSender As System.Object, eventArgs As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridpromoted.KeyPressEvent
        ' Any key press in the grid marks the page as having unsaved changes.
        cmdSave.BackColor = Color.Yellow

    End Sub
End Class

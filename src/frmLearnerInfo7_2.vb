' Shows and saves the learning programmes of one institution, capture and year in a spreadsheet
' grid with 29 entry rows. Loading opens the shared connection, fetches the level totals, fills
' the grid from the stored records and numbers the rows. Any keypress turns the save button
' yellow. Saving first checks the grid's enrolment total against vtotal(10), then replaces all
' stored records inside one transaction and restores the button colour. The close handler always
' closes the connection, and it exits the application only while closeApplicationFlag is True,
' which Load sets and the navigation buttons clear.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Public Class frmLearnerInfo7_2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used only by GetProgrames to read the stored records.
    ''' </summary>
    Dim rs As ADODB.Recordset

    Private Sub frmLearnerInfo7_2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Until a navigation button clears this flag, closing this form ends the application.
        closeApplicationFlag = True
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        ' Header rows 1 and 2 carry the EMIS number and title; they stay hidden on screen and are
        ' shown only while printing.
        gridProgram.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridProgram.SetText(1, 2, "Student Information")
        'open a connection to the database
        OpenCon()

        'retrieve level totals
        GetLevelTotals(Me)

        ' Needs the connection from OpenCon, so it must run after it.
        GetProgrames()

        gridProgram.Row = 1
        gridProgram.RowHidden = True
        gridProgram.Row = 2
        gridProgram.RowHidden = True

        ' Runs after loading and fills only column 1, so the labels do not depend on how many
        ' records were loaded.
        NumberRows()

    End Sub
    Private Sub frmLearnerInfo7_2_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'close connection to the database
        CloseCon()
        If closeApplicationFlag Then
            Application.Exit()
        End If

    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim ltr_total As String

        ' Column 12, row 35 is the enrolment column's cell just below the last entry row (34).
        gridProgram.GetText(12, 35, ltr_total)

        ' An empty cell gives Nothing, which is treated as 0 so CDbl does not fail.
        If ltr_total Is Nothing Then
            ltr_total = 0
        End If

        ' For example, a grid total of 120 against vtotal(10) of 118 shows the message, and
        ' nothing is written.
        If CDbl(ltr_total) <> vtotal(10) Then
            UserMessage("Your total does not balance with the headcount total for these levels entered in Question 2.3" & vbNewLine & _
                        "You cannot save your data unless your totals balance.")
        Else
            SaveLearnerProgram()

        End If

    End Sub
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False

        ' The form is left only when CheckSaveButton returns True; otherwise it stays open.
        If CheckSaveButton(cmdSave, Me) Then
            frmLearnerInfo7_3.Show()
            Me.Dispose()
        End If
    End Sub
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False

        If CheckSaveButton(cmdSave, Me) Then
            frmLearnerInfo7.Show()
            Me.Dispose()

        End If

    End Sub
    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False

        If CheckSaveButton(cmdSave, Me) Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim Result As DialogResult
        Try

            Dim document As New System.Drawing.Printing.PrintDocument()
            Dim filePrint As New System.Windows.Forms.PrintDialog
            filePrint.Document = document
            If (filePrint.ShowDialog() = DialogResult.OK) Then

                'show the header rows on the printout
                gridProgram.Row = 1
                gridProgram.RowHidden = False
                gridProgram.Row = 2
                gridProgram.RowHidden = False

                gridProgram.PrintSheet()

                'hide the header rows again
                gridProgram.Row = 1
                gridProgram.RowHidden = True
                gridProgram.Row = 2
                gridProgram.RowHidden = True

            End If
            If Result = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        Catch ex As Exception

            ' Any failure while printing is reported with the form name and routine label, and the
            ' form stays open.
            ErrorMessage("frmLearnerInfo7_2", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub
    ''' <summary>
    ''' Marks the grid as edited; SaveLearnerProgram turns the button back to the normal colour.
    ''' </summary>
    Private Sub gridFirstTimeEnrolment_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridProgram.KeyPressEvent

        'highlight
        cmdSave.BackColor = System.Drawing.Color.Yellow

    End Sub
    Private Sub SaveLearnerProgram()
        Dim ProgrameName As Object
        Dim CourseName As Object
        Dim Credit As Object
        Dim Quantity As Object
        Dim Duration As Object
        Dim NQF_Level As Object
        Dim NQF_Field As Object

        ProgrameName = vbNullString
        CourseName = vbNullString
        Credit = vbNullString
        Quantity = vbNullString
        Duration = vbNullString
        Dim Row As Short
        Dim ErrMsg As String
        Try

            ' Save replaces every row for this institution, capture and year, rather than updating
            ' rows one by one. A row that fails its checks undoes the delete.
            cn.BeginTrans()
            ' Uses the same three keys as the select in GetProgrames, so a reload shows what was
            ' saved.
            cn.Execute("Delete from tbl_LearningProgramme Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear)
            ' Grid rows 6 to 34 are the 29 entry rows, labelled 3.7.1 to 3.7.29.
            For Row = 6 To 34
                ProgrameName = vbNullString
                gridProgram.GetText(2, Row, ProgrameName)
                ' Blank names become Nothing so the checks below count them as not entered.
                If CStr(ProgrameName) = "" Then
                    ProgrameName = Nothing
                End If

                CourseName = vbNullString
                gridProgram.GetText(5, Row, CourseName)
                If CStr(CourseName) = "" Then
                    CourseName = Nothing
                End If

                NQF_Level = vbNullString
                gridProgram.GetText(8, Row, NQF_Level)
                ' A zero is treated the same as an empty cell. Text that is not a number makes
                ' CInt throw, and the Catch block rolls the transaction back.
                If CInt(NQF_Level) = 0 Then
                    NQF_Level = Nothing
                End If

                NQF_Field = vbNullString
                gridProgram.GetText(9, Row, NQF_Field)
                If CInt(NQF_Field) = 0 Then
                    NQF_Field = Nothing
                End If

                Duration = vbNullString
                gridProgram.GetText(10, Row, Duration)
                If CInt(Duration) = 0 Then
                    Duration = Nothing
                End If

                Credit = vbNullString
                gridProgram.GetText(11, Row, Credit)
                If CInt(Credit) = 0 Then
                    Credit = Nothing
                End If

                Quantity = vbNullString
                gridProgram.GetText(12, Row, Quantity)
                If CInt(Quantity) = 0 Then
                    Quantity = Nothing
                End If


                ' A completely blank row is skipped without an insert, so gaps between entries are
                ' allowed.
                If (IsNothing(ProgrameName) And IsNothing(CourseName) And IsNothing(NQF_Level) And IsNothing(NQF_Field) And IsNothing(Credit) And IsNothing(Quantity) And IsNothing(Duration)) Then
                    Continue For
                End If

                ' Numbers without both names stop the whole save at the first such row, and the
                ' stored rows stay as they were.
                If (IsNothing(ProgrameName) Or IsNothing(CourseName)) And (Not IsNothing(NQF_Level) Or Not IsNothing(NQF_Field) Or Not IsNothing(Duration) Or Not IsNothing(Credit) Or Not IsNothing(Quantity)) Then
                    ErrMsg = "YOU ARE TRYING TO SAVE A RECORD WITH BLANKS IN THE NAME FIELD. PLEASE ENTER THE PROGRAMME NAME AND COURSE NAME BEFORE SAVING"
                    cn.RollbackTrans()
                    UserMessage(ErrMsg)
                    Exit Sub
                End If
                If IsNothing(ProgrameName) And IsNothing(CourseName) And (IsNothing(NQF_Level) Or CInt(NQF_Level) = 0) And (IsNothing(NQF_Field) Or CInt(NQF_Field) = 0) And (IsNothing(Duration) Or CInt(Duration) = 0) And (IsNothing(Credit) Or CInt(Credit) = 0) And (IsNothing(Quantity) Or CInt(Quantity) = 0) Then
                    'do nothing
                ElseIf IsNothing(Duration) Then
                    ' Row - 5 turns the grid row into the displayed number; for example, grid row
                    ' 8 is reported as ROW 3, matching label 3.7.3.
                    ErrMsg = "YOU NEED TO ENTER A VALUE FOR DURATION ON ROW " & Row - 5
                    cn.RollbackTrans()
                    UserMessage(ErrMsg)
                    Exit Sub
                ElseIf IsNothing(Quantity) Then
                    ErrMsg = "YOU NEED TO ENTER A VALUE FOR ENROLMENT TOTAL ON ROW " & Row - 5
                    cn.RollbackTrans()
                    UserMessage(ErrMsg)
                    Exit Sub
                Else

                    ' Single quotes in the names are doubled so they stay inside the SQL string
                    ' literals. The duration goes to Credit and the credit to Cedit_bearing, the
                    ' columns GetProgrames reads them from.
                    Dim cmdInsert As New ADODB.Command
                    cmdInsert.ActiveConnection = cn
                    ' Duration and Quantity are written directly into the SQL text, and both are
                    ' non-zero numbers at this point. The three question marks take NQF_Level,
                    ' NQF_Field and Cedit_bearing, in that order.
                    cmdInsert.CommandText = "INSERT INTO tbl_LearningProgramme(NatEMIS,ProvinceCD,CaptureCD,ProgramName,CourseName,DataYear,Credit,Quantity,NQF_Level,NQF_Field,Cedit_bearing)" & "VALUES " & "(" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & ",'" & CStr(ProgrameName).Replace("'", "''") & "'" & "," & "'" & CStr(CourseName).Replace("'", "''") & "'" & "," & gYear & "," & Duration & "," & Quantity & ",?,?,?)"
                    ' The array order must match the three placeholders.
                    cmdInsert.Execute(Nothing, New Object() {Val(NQF_Level), Val(NQF_Field), Val(Credit)})

                End If
            Next Row
            ' The commit is reached only after every row from 6 to 34 has passed its checks.
            cn.CommitTrans()

            ' The log entry is written only after a successful commit.
            SaveLogData(g_user, g_usercode, "tbl_Learner_FirstTime_Enrolment", gEmisnumber, Now)

            ' The normal colour marks the grid as having no unsaved edits.
            cmdSave.BackColor = SystemColors.Control
        Catch ex As Exception
            ' Undoes the delete along with any inserts already made, leaving the stored records as
            ' they were.
            cn.RollbackTrans()
            ErrorMessage("frmLearnerInfo7_2", Err.Description, "SaveFirstTimeEnrolment Routine", Err.Number)
        End Try
    End Sub
    Private Sub GetProgrames()
        Dim Row As Short
        Row = 6
        Try

            rs = New ADODB.Recordset
            ' Selects with the same keys that SaveLearnerProgram deletes by.
            rs.Open("SELECT * from tbl_LearningProgramme Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn, CursorTypeEnum.adOpenUnspecified, LockTypeEnum.adLockUnspecified)

            Do While Not rs.EOF

                ' Records with a Quantity of zero are skipped and take no grid row.
                If CInt(rs.Fields("Quantity").Value) = 0 Then

                Else
                    ' Records fill consecutive rows from row 6, whichever rows they were entered
                    ' on, so blank rows between entries disappear after a reload.
                    gridProgram.SetText(2, Row, CStr(rs.Fields("ProgramName").Value))
                    gridProgram.SetText(5, Row, CStr(rs.Fields("CourseName").Value))
                    gridProgram.SetText(8, Row, CInt(rs.Fields("NQF_Level").Value))
                    gridProgram.SetText(9, Row, CInt(rs.Fields("NQF_Field").Value))
                    ' The Credit column holds the duration shown in grid column 10, and
                    ' Cedit_bearing fills column 11, mirroring the insert.
                    gridProgram.SetText(10, Row, CInt(rs.Fields("Credit").Value))
                    gridProgram.SetText(11, Row, CInt(rs.Fields("Cedit_bearing").Value))
                    gridProgram.SetText(12, Row, CInt(rs.Fields("Quantity").Value))
                    Row = Row + 1
                End If
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo7_2", Err.Description, "GetFirstTimeEnrolment Routine", Err.Number)
        End Try
        Exit Sub

    End Sub
    Private Sub NumberRows()
        Dim RowNum As Integer

        For RowNum = 6 To 34
            ' For example, row 6 gets "3.7.1" and row 34 gets "3.7.29".
            gridProgram.SetText(1, RowNum, "3.7." & RowNum - 5)
        Next RowNum

    End Sub
End Class

' Loads, checks and saves a school's occupational qualification rows for one EMIS number, capture
' ID and year, using a spreadsheet grid whose entry rows are 6 to 34. Load opens the shared
' connection, fills the level totals and the saved rows, hides the two header rows and numbers the
' entry rows. Closing the form closes that connection. Typing in the grid turns Save yellow, and a
' successful save resets the colour. Saving is allowed only when the grid total in row 35 equals
' vtotal(9), and then the stored rows for this school and year are replaced inside one
' transaction.
Imports ADODB
Public Class frmLearnerInfo7
    ''' <summary>
    ''' Recordset used by GetQualifications; it is opened against the shared cn and closed after the
    ''' rows are read.
    ''' </summary>
    Dim rs As ADODB.Recordset

    Private Sub frmLearnerInfo7_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Closing the window with this still True ends the whole application. The navigation
        ' handlers clear it first, so disposing the form to change pages does not exit.
        closeApplicationFlag = True

        'Populate the topbar with the school information
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        ' Rows 1 and 2 carry the EMIS number and the title; they are hidden below and made visible
        ' only while printing.
        gridQualification.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridQualification.SetText(1, 2, "Student Information")

        ' The connection has to be open before the two loaders below query it.
        OpenCon()
        GetLevelTotals(Me)
        GetQualifications()

        gridQualification.Row = 1
        gridQualification.RowHidden = True

        gridQualification.Row = 2
        gridQualification.RowHidden = True

        NumberRows()
    End Sub

    Private Sub frmLearnerInfo7_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        CloseCon()

        If closeApplicationFlag = True Then
            Application.Exit()
        End If
    End Sub

    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click

        Dim strTotal As String = Nothing

        ' Column 6 of row 35 holds the grid's enrolment total; an empty cell comes back as Nothing
        ' and is counted as zero.
        gridQualification.GetText(6, 35, strTotal)

        If strTotal Is Nothing Then
            strTotal = 0
        End If

        ' Only an exact match reaches SaveQualifications; for example, a grid total of 120 against
        ' a vtotal(9) of 118 blocks the save and shows the message.
        If CDbl(strTotal) <> vtotal(9) Then
            Dim strMessage As String = "Your total does not balance with the headcount total for these levels entered in Question 2.3" & vbCrLf & "You cannot save your data unless your totals balance."

            UserMessage(strMessage)

            Exit Sub
        Else
            SaveQualifications()
        End If

    End Sub

    Private Sub cmdNext_Click(sender As System.Object, e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False

        ' The page changes only when CheckSaveButton returns True; otherwise this form stays open
        ' and the flag stays False.
        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo7_2.Show()
            Dispose()

        End If
    End Sub

    Private Sub cmdPrevious_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False

        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo6.Show()
            Dispose()

        End If
    End Sub

    Private Sub cmdMenu_Click(sender As System.Object, e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False

        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Dispose()

        End If
    End Sub

    Private Sub cmdPrintPage_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrintPage.Click

        Dim r As DialogResult

        Try

            Dim doc1Print As New Printing.PrintDocument
            Dim dlgPrint As New PrintDialog

            dlgPrint.Document = doc1Print

            If dlgPrint.ShowDialog() = DialogResult.OK Then

                ' The header rows are unhidden just for the printout and hidden again afterwards,
                ' so the on-screen layout stays the same.
                gridQualification.Row = 1
                gridQualification.RowHidden = False

                gridQualification.Row = 2
                gridQualification.RowHidden = False

                gridQualification.PrintSheet()

                gridQualification.Row = 1
                gridQualification.RowHidden = True

                gridQualification.Row = 2
                gridQualification.RowHidden = True

            ElseIf r = DialogResult.Cancel Then
                Return
            End If

        Catch ex As Exception

            ErrorMessage("frmLearnerInfo7", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    Private Sub gridQualification_KeyPressEvent(sender As System.Object, e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridQualification.KeyPressEvent

        ' Yellow marks unsaved edits; SaveQualifications restores the normal colour after it
        ' commits.
        cmdSave.BackColor = Color.Yellow
    End Sub


    Private Sub SaveQualifications()

        Dim QuaId As Object = Nothing
        Dim QuaName As Object = Nothing
        Dim NQF_Level As Object = Nothing
        Dim NQF_Field As Object = Nothing
        Dim Quantity As Object = Nothing
        Dim QuaId_Row As Short
        Dim RecordsAffected As Object
        Dim strMessage As String
        Try

            'Delete the data before it saves - when it saves duplicate records will not be stored. 
            ' A row that fails its checks undoes the delete.
            cn.BeginTrans()
            ' The delete uses the same school, capture ID and year filter as GetQualifications;
            ' the grid rows below are then re-inserted in their place.
            cn.Execute("Delete from tbl_OccupationalQualifications Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, RecordsAffected)
            'Save the data in the tbl_OccupationalQualifications table

            For QuaId_Row = 6 To (34)

                QuaId = Nothing
                gridQualification.GetText(2, QuaId_Row, QuaId)
                If CStr(QuaId) = "" Then
                    QuaId = Nothing
                End If

                QuaName = Nothing
                gridQualification.GetText(3, QuaId_Row, QuaName)
                If CStr(QuaName) = "" Then
                    QuaName = Nothing
                End If

                NQF_Field = Nothing
                gridQualification.GetText(4, QuaId_Row, NQF_Field)
                If NQF_Field = "" Then
                    NQF_Field = Nothing
                End If

                NQF_Level = Nothing
                gridQualification.GetText(5, QuaId_Row, NQF_Level)
                ' A level or quantity of zero is treated as blank, so a row with an ID and a name
                ' but a quantity of 0 is rejected below for missing its enrolment total.
                If CInt(NQF_Level) = 0 Then
                    NQF_Level = Nothing
                End If

                Quantity = Nothing
                gridQualification.GetText(6, QuaId_Row, Quantity)
                If CInt(Quantity) = 0 Then
                    Quantity = Nothing
                End If

                ' A fully blank row is skipped and nothing is written for it.
                If IsNothing(QuaId) And IsNothing(QuaName) And IsNothing(NQF_Level) And IsNothing(NQF_Field) And IsNothing(Quantity) Then

                ElseIf (IsNothing(QuaId) Or IsNothing(QuaName)) And (Not IsNothing(NQF_Level) Or Not IsNothing(NQF_Field) Or Not IsNothing(Quantity)) Then

                    strMessage = "YOU ARE TRYING TO SAVE A RECORD WITH BLANKS IN THE NAME FIELD. PLEASE ENTER THE QUALIFICATION ID AND QUALIFICATION NAME BEFORE SAVING"
                    cn.RollbackTrans()
                    UserMessage(strMessage)
                    Exit Sub

                ElseIf IsNothing(QuaId) And IsNothing(QuaName) And (IsNothing(NQF_Level) Or CInt(NQF_Level) = 0) And (IsNothing(NQF_Field) Or CInt(NQF_Field) = 0) And (IsNothing(Quantity) Or CInt(Quantity) = 0) Then

                ElseIf IsNothing(NQF_Level) Then

                    ' Messages give the row number the user sees: grid row 6 is row 1, so grid row
                    ' 12 is reported as row 7.
                    strMessage = "YOU NEED TO ENTER A VALUE FOR NQF LEVEL IN ROW " & QuaId_Row - 5
                    cn.RollbackTrans()
                    UserMessage(strMessage)
                    Exit Sub
                ElseIf IsNothing(NQF_Field) Then
                    strMessage = "YOU NEED TO ENTER A VALUE FOR NQF FIELD IN ROW " & QuaId_Row - 5
                    cn.RollbackTrans()
                    UserMessage(strMessage)
                    Exit Sub
                ElseIf IsNothing(Quantity) Then
                    strMessage = "YOU NEED TO ENTER A VALUE FOR ENROLMENT TOTAL IN ROW " & QuaId_Row - 5
                    cn.RollbackTrans()
                    UserMessage(strMessage)
                    Exit Sub
                Else

                    ' Single quotes in the name are doubled so the name stays inside the SQL
                    ' string literal; the numeric cells are converted with CLng.
                    cn.Execute("INSERT INTO tbl_OccupationalQualifications(NatEMIS,ProvinceCD,CaptureCD,QualificationId,QualificationName,NQF_Level,NQF_Field,DataYear,Quantity)VALUES (" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & "," & CLng(QuaId) & ",'" & CStr(QuaName).Replace("'", "''") & "'," & CLng(NQF_Level) & "," & CLng(NQF_Field) & "," & gYear & "," & CLng(Quantity) & ")", RecordsAffected)

                End If

            Next
            ' The commit is reached only after every row has passed its checks; an earlier exit
            ' rolls back and the deleted rows come back.
            cn.CommitTrans()

            'LOG ENTRY
            SaveLogData(g_user, g_usercode, "tbl_OccupationalQualifications", gEmisnumber, Now)

            cmdSave.BackColor = System.Drawing.SystemColors.Control

        Catch ex As Exception
            ' An error during the delete or an insert rolls back the transaction, so the rows
            ' stored earlier remain.
            cn.RollbackTrans()
            ErrorMessage("frmLearnerInfo7", Err.Description, "SaveQualifications Routine", Err.Number)

        End Try
    End Sub


    Private Sub GetQualifications()

        Dim QuaId_Row As Short = 6

        Try
            rs = New ADODB.Recordset

            rs.Open("SELECT * from tbl_OccupationalQualifications Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn)

            While rs.EOF <> True

                ' Records with a quantity of zero are not shown, and the next shown record takes
                ' their grid row, so the rows fill from row 6 with no gaps.
                If CInt(rs.Fields("Quantity").Value) = 0 Then
                Else

                    gridQualification.SetText(2, QuaId_Row, CStr(rs.Fields("QualificationId").Value))
                    gridQualification.SetText(3, QuaId_Row, CStr(rs.Fields("QualificationName").Value))
                    ' The grid shows the field as the stored value minus one; for example, a
                    ' stored 4 appears as 3.
                    gridQualification.SetText(4, QuaId_Row, CInt(rs.Fields("NQF_Field").Value) - 1)
                    gridQualification.SetText(5, QuaId_Row, CInt(rs.Fields("NQF_Level").Value))
                    gridQualification.SetText(6, QuaId_Row, CInt(rs.Fields("Quantity").Value))

                    QuaId_Row = QuaId_Row + 1

                End If

                rs.MoveNext()

            End While

            rs.Close()

        Catch ex As Exception

            ErrorMessage("frmLearnerInfo7", Err.Description, "GetQualifications Routine", Err.Number)

            Exit Sub

        End Try

    End Sub


    Private Sub NumberRows()

        Dim i As Integer

        For i = 6 To (34)
            ' Column 1 labels each entry row with its question number; for example, grid row 6
            ' gets 3.6.1 and row 34 gets 3.6.29.
            gridQualification.SetText(1, i, "3.6." & i - 5)
        Next
    End Sub

End Class

Imports VB = Microsoft.VisualBasic
Public Class frmLearnerInfo6
    Inherits System.Windows.Forms.Form
    Private rs As ADODB.Recordset

    Private Sub frmLearnerInfo6_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        closeApplicationFlag = True
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [" & "STUDENT INFORMATION" & "]" & " - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
        gridHomeLang.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridHomeLang.SetText(1, 2, "Student Information")

        ' The connection stays open for the life of the form and is closed in FormClosed.
        OpenCon()
        GetHomelanguage()
        GetLOLT()
        ' vtotal must be filled before the locking loop and before any save check reads it.
        GetLevelTotals(Me)
        Dim lvl_no As Short 'total levels
        ' Levels 1 to 10 with a zero headcount are locked and given the default colour. The ranges
        ' 6 to 19 and 24 to 37 cover the home-language and LOLT blocks.
        For lvl_no = 1 To 10
            If vtotal(lvl_no) = 0 Then
                gridHomeLang.Col = lvl_no + 1
                gridHomeLang.Lock = True
                gridHomeLang.BackColor = GetDefaultBackColor()
                ClearLockedColumns(gridHomeLang, 6, gridHomeLang.Col, 19, gridHomeLang.Col)
                ClearLockedColumns(gridHomeLang, 24, gridHomeLang.Col, 37, gridHomeLang.Col)


            End If
        Next lvl_no
        ' Rows 1 and 2 hold the EMIS number and title. They stay hidden on screen and are shown
        ' only while printing.
        gridHomeLang.Row = 1
        gridHomeLang.RowHidden = True 'hiding row 1
        gridHomeLang.Row = 2
        gridHomeLang.RowHidden = True 'hiding row 2
    End Sub
    Private Sub frmLearnerInfo6_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim levelno As Short

        For levelno = 1 To 10
            ' Clearing vtotal on close means the next form load starts from freshly read level
            ' totals.
            vtotal(levelno) = 0
        Next levelno
        CloseCon()
        ' Load sets the flag, and every navigation button clears it before closing. The whole
        ' application exits only when the window is closed some other way.
        If closeApplicationFlag = True Then Application.Exit()
    End Sub


    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Both language types are deleted before anything is inserted, so the inserts below
        ' rebuild the full set instead of updating rows in place. SaveHomelanguage ends the
        ' transaction, undoing the deletes when the totals do not balance.
        cn.BeginTrans()
        DeleteRec("tbl_Learner_Language", 10, "") 'delete all homelanguage records
        DeleteRec("tbl_Learner_Language", 11, "") 'delete all LOLT records
        ' LOLT rows are inserted before the home-language totals are checked.
        SaveLOLT()
        SaveHomelanguage()

    End Sub


    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo7.Show()
            Me.Close()
        End If
    End Sub


    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo5_2.Show()
            Me.Close()
        End If
    End Sub
    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If
    End Sub


    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim Result As System.Windows.Forms.DialogResult
        Try


            Dim pd As New System.Drawing.Printing.PrintDocument()
            Dim pdl As New System.Windows.Forms.PrintDialog()

            pdl.Document = pd
            If pdl.ShowDialog = DialogResult.OK Then
                'make hidden columns visible for printing
                gridHomeLang.Row = 1
                gridHomeLang.RowHidden = False
                gridHomeLang.Row = 2
                gridHomeLang.RowHidden = False
                ' Rows 1 and 2 are hidden again after printing so the screen layout is restored.
                gridHomeLang.PrintSheet()
                gridHomeLang.Row = 1
                gridHomeLang.RowHidden = True
                gridHomeLang.Row = 2
                gridHomeLang.RowHidden = True
            ElseIf Result = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

        Catch exc As Exception
            ErrorMessage("frmLearnerInfo6", Err.Description, "Print Routine", Err.Number)
        End Try

    End Sub
    Private Sub GetLOLT()
        Try
            rs = New ADODB.Recordset()
            ' Open recordset
            rs.Open("SELECT * from tbl_Learner_language Where languageTypecd = 2 and CaptureCD = " & gcaptureCD & " and LSEN_YN = 0 and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear, cn)

            Do While Not rs.EOF
                Dim row As Short = Val(rs.Fields("languageCd").Value) + 23
                Dim col As Short
                col = rs.Fields("LevelCD").Value + 1 'field column
                ' A null or zero quantity is skipped on load, so that cell stays blank.
                If Not IsDBNull(rs.Fields("Quantity").Value) AndAlso rs.Fields("Quantity").Value.ToString.Trim <> "0" Then
                    gridHomeLang.SetText(col, row, rs.Fields("Quantity").Value)
                End If
                rs.MoveNext()
            Loop
            rs.Close()

            Exit Sub
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo6", Err.Description, "GetNotSNELOLT Routine", Err.Number)
            Exit Sub
        End Try

    End Sub

    Private Sub SaveLOLT()
        Dim row As Short
        Dim col As Short
        Dim languageCD As Short
        Dim levelCD As Short
        Dim save_val
        Dim cmd As ADODB.Command
        Try
            'added loop for column write
            For row = 24 To 36
                ' LOLT rows 24 to 36 map to LanguageCD 1 to 13. For example, row 30 is language
                ' 7.
                languageCD = row - 23
                For col = 2 To 11
                    save_val = Nothing
                    levelCD = col - 1
                    gridHomeLang.GetText(col, row, save_val)
                    ' Only non-empty LOLT cells are inserted, so blank cells leave no row.
                    If Not save_val Is Nothing Then
                        cmd = New ADODB.Command()
                        cmd.ActiveConnection = cn
                        cmd.CommandText = "INSERT INTO tbl_Learner_language(NatEMIS,CaptureCD,ProvinceCD,LanguageCD,LanguageTypeCD,LevelCD,LSEN_YN,Quantity,DataYear)VALUES (?,?,?,?,2,?,0,?,?)"
                        cmd.Execute(Nothing, New Object() {gEmisnumber, gcaptureCD, gProvCD, languageCD, levelCD, save_val, gYear})
                    End If
                Next col
            Next row
            'TO CREATE THE LOG FILE--------------------------
            SaveLogData(g_user, g_usercode, "tbl_Learner_language", gEmisnumber, Now)
            Exit Sub
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo6", Err.Description, "SaveSNELOLT Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    Private Sub SaveHomelanguage()
        Dim save_level
        Dim row As Short
        Dim col As Short
        Dim languageCD As Short
        Dim save_val

        Dim strMessage As String
        Dim cmd As ADODB.Command
        Try
            'added loop for column write
            For row = 6 To 18 'loop the language rows
                ' Home-language rows 6 to 18 map to LanguageCD 1 to 13, and columns 2 to 11 map to
                ' LevelCD 1 to 10. For example, row 8, column 3 is language 3, level 2.
                languageCD = row - 5 'Start at first language and Increment
                col = 2 'reset Start at column for each row
                Do Until col > 11
                    save_val = Nothing
                    save_level = Nothing
                    Select Case col
                        Case 2 To 4
                            ' These labels exist only for the error message. Column 5 gives
                            ' "GETC-ABET-Level 4(NQF L1)", columns 6 to 8 give NSC Grade 10 to 12
                            ' at NQF L2 to L4, and column 9 gives NQF L4.
                            save_level = "LANMERO Sub-Level " & (col - 1)
                        Case 5
                            save_level = "GETC-ABET-Level " & (col - 1) & "(NQF L" & (col - 4) & ")"
                        Case 6 To 8
                            save_level = "NSC Grade " & (col + 4) & "(NQF L" & (col - 4) & ")"
                        Case 9
                            save_level = "Senior Certificate (NQF L" & (col - 5) & ")"
                        Case 10
                            save_level = "Occupational Qualifications"
                        Case 11
                            save_level = "Skills/Other Programmes"
                    End Select
                    ' Row 19 is the column total. Every level column must match vtotal for that
                    ' level before it is saved, and the first column that doesn't ends the save
                    ' with a message.
                    gridHomeLang.GetText(col, 19, save_val) 'get total row
                    If save_val Is Nothing Then save_val = 0 'turn null into zero
                    'moved total enforce from Studentinfo
                    If save_val <> vtotal(col - 1) Then
                        strMessage = "Your total in Column " & save_level & " does not balance with the headcount total for this level entered in Question 2.3" & vbCrLf & "You cannot save your data unless your totals balance."
                        cn.RollbackTrans()
                        UserMessage(strMessage)
                        Exit Sub
                    End If
                    If Not save_val Is Nothing Then
                        save_val = Nothing
                        gridHomeLang.GetText(col, row, save_val) 'Get quantity
                        ' Unlike LOLT, every home-language cell in a balanced column is inserted,
                        ' and blank cells are stored as 0.
                        If save_val Is Nothing Then save_val = 0 'zero
                        save_level = Nothing
                        save_level = col - 1
                        cmd = New ADODB.Command()
                        cmd.ActiveConnection = cn
                        cmd.CommandText = "INSERT INTO tbl_Learner_language(NatEMIS,CaptureCD,ProvinceCD,LanguageCD,LanguageTypeCD,LevelCD,LSEN_YN,Quantity,DataYear)VALUES (?,?,?,?,1,?,0,?,?)"
                        cmd.Execute(Nothing, New Object() {gEmisnumber, gcaptureCD, gProvCD, languageCD, save_level, save_val, gYear})
                    End If
                    col = col + 1
                Loop
            Next row
            cn.CommitTrans()
            ' This is reached only when every row balances, so the save button stays yellow after
            ' a rejected save.
            cmdSave.BackColor = System.Drawing.SystemColors.Control
            SaveLogData(g_user, g_usercode, "tbl_Learner_language", gEmisnumber, Now)
            Exit Sub
        Catch ex As Exception
            cn.RollbackTrans()
            ErrorMessage("frmLearnerInfo6", Err.Description, "SaveNotSNEHomelanguage Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    Private Sub GetHomelanguage()
        Try
            rs = New ADODB.Recordset()

            ' Open recordset
            rs.Open("SELECT * from tbl_Learner_language Where languagetypecd = 1  and CaptureCD = " & gcaptureCD & " and LSEN_YN = 0 and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear, cn)

            Do While Not rs.EOF
                Dim row As Short = Val(rs.Fields("languageCd").Value) + 5 'field row
                Dim col As Short
                col = rs.Fields("LevelCD").Value + 1 'field column
                Dim save_val = Nothing

                ' filter out null lines from previous versions of app
                If Not IsDBNull(rs.Fields("Quantity").Value) Then
                    ' Zero quantities are skipped along with nulls, so cells saved as 0 reload
                    ' blank.
                    If Val(rs.Fields("Quantity").Value) <> 0 Then
                        save_val = rs.Fields("Quantity").Value
                        gridHomeLang.SetText(col, row, save_val)
                    End If
                End If
                rs.MoveNext()
            Loop
            rs.Close()

            Exit Sub
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo6", Err.Description, "GetNotSNEHomelanguage Routine", Err.Number)
            Exit Sub
        End Try

    End Sub

    Private Sub gridHomeLang_KeyPressEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridHomeLang.KeyPressEvent
        ' Yellow marks unsaved edits, and the navigation buttons pass cmdSave to CheckSaveButton.
        cmdSave.BackColor = System.Drawing.Color.Yellow

    End Sub
End Class

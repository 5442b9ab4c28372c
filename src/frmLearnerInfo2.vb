' Captures per-level student headcounts by gender, the levels not offered, and a citizenship split
' of the same counts for one institution, capture and year, all in one spreadsheet grid. On load
' the grid is filled from three tables through the shared connection. Saving first checks that the
' citizenship figures agree with the enrolment figures and that every level is either counted or
' marked X. It then deletes and re-inserts that institution's rows for the capture and year. Row 9
' holds the X markers, rows 10 and 11 the male and female counts in level columns 2 to 11, and
' rows 18-19 and 25-26 the citizenship code 1 and code 2 counts in level columns 4 to 13.
' Navigation buttons open another form and dispose this one, and the shared closeApplicationFlag
' decides whether closing also ends the application.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports AxFPSpread
Public Class frmLearnerInfo2
    ''' <summary>
    ''' Shared recordset used by GetEnrolment and GetCitezenshipData; each creates a new instance,
    ''' reads through it and closes it, so nothing carries over between calls.
    ''' </summary>
    Dim rs As ADODB.Recordset

    Private Sub frmLearnerInfo2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Closing this window with its own close box ends the application. Every button that
        ' leaves the page clears this flag first, so moving to another page does not.
        closeApplicationFlag = True
        ' Centres the form in the primary screen's working area; e.g. a 1000-wide form on a
        ' 1920-wide area gets Left 460.
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2

        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION]" & " - " & "(Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
        ' The connection must be open before the two Get routines below, which read through cn.
        OpenCon()
        ' Grid SetText and GetText take the column first, then the row. Rows 1 and 2 carry a title
        ' and are hidden on screen; the print routine shows them only while printing.
        gridEnrolment.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridEnrolment.Row = 1
        gridEnrolment.RowHidden = True
        gridEnrolment.SetText(1, 2, "Student Information")
        gridEnrolment.Row = 2
        gridEnrolment.RowHidden = True
        ' GetEnrolment fills rows 9 to 11 and GetCitezenshipData fills rows 18-19 and 25-26, so
        ' neither overwrites the other's cells.
        GetEnrolment()
        GetCitezenshipData()
    End Sub

    Private Sub frmLearnerInfo2_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The connection is closed whatever the flag says; the application ends only when the flag
        ' is still True.
        CloseCon()
        If closeApplicationFlag = True Then
            Application.Exit()
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' The checks run in order and the first failure stops the save with a message: per-gender
        ' citizenship sums first, then per-level totals, then the per-level completeness loop.
        ' Nothing is written unless all of them pass.
        If Audit() = False Then
            UserMessage("THE SUM OF THE TOTALS OF 2.4.1 AND 2.4.2 MUST EQUAL THE TOTALS FROM 2.3")
            Exit Sub
        ElseIf AuditTotals() = False Then
            UserMessage("THE GRAND TOTALS OF 2.4 MUST EQUAL THE GRAND TOTALS FROM 2.3")
            Exit Sub

        Else

            Try
                Dim x As Short
                Dim t
                Dim cellValue
                Dim m_Level
                ' Here x is a grid column, 2 to 11, one per level; m_Level only names the level
                ' for the message. Example: x = 6 gives "NSC Grade 10(NQF L2)" and x = 9 gives
                ' "Senior Certificate (NQF L4)".
                For x = 2 To 11
                    t = Nothing
                    cellValue = Nothing
                    m_Level = Nothing
                    Select Case x
                        Case 2 To 4
                            m_Level = "LANMERO Sub-Level " & x - 1
                        Case 5
                            m_Level = "GETC-ABET-Level " & x - 1 & "(NQF L" & x - 4 & ")"
                        Case 6 To 8
                            m_Level = "NSC Grade " & x + 4 & "(NQF L" & x - 4 & ")"
                        Case 9
                            m_Level = "Senior Certificate " & "(NQF L" & x - 5 & ")"
                        Case 10
                            m_Level = "Occupational Qualifications"
                        Case 11
                            m_Level = "Skills/Other Programmes"
                    End Select

                    ' A level with no marker in row 9 needs a numeric male count in row 10 and a
                    ' female count in row 11 that is numeric or at least non-empty. A blank or
                    ' non-numeric row 10 fails at once.
                    gridEnrolment.GetText(x, 9, cellValue)
                    If cellValue = "" Then
                        cellValue = Nothing
                        gridEnrolment.GetText(x, 10, cellValue)
                        If TypeOf cellValue Is Double = True Then
                            cellValue = Nothing
                            gridEnrolment.GetText(x, 11, cellValue)
                            If TypeOf cellValue Is Double = False Then
                                If cellValue = "" Then
                                    UserMessage("You must enter headcount data or mark the grade/level as Not Applicable for " & m_Level & " before you can save.")
                                    Exit Sub
                                End If
                            End If
                        Else
                            UserMessage("You must enter headcount data or mark the grade/level as Not Applicable for " & m_Level & " before you can save.")
                            Exit Sub
                        End If
                    End If
                Next
                ' Enrolment and levels-offered rows are written before the citizenship rows. Each
                ' routine has its own Try block that reports errors through ErrorMessage.
                SaveEnrolment()

                SaveCitizenshipStudents()
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try
        End If

    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' The flag is cleared before the check so that disposing this form when moving on does not
        ' end the application through FormClosed.
        closeApplicationFlag = False
        ' The form moves on only when CheckSaveButton returns True; otherwise it stays open.
        If CheckSaveButton(cmdSave, Me) = True Then

            frmLearnerInfo2_1.Show()
            Dispose()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmStaff.Show()
            Dispose()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False

        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Dispose()
        Else
            Exit Sub
        End If

    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        ' UPGRADE_NOTE: Result was upgraded to Result_Renamed.
        Dim Result_Renamed As Windows.Forms.DialogResult
        Try
            '------ Create a new instance of the print document. This really
            '------ is the nicest way to handle printing, plus it handles
            '------ embedded fonts correctly.

            Dim document As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument

            '------ Create a new instance of the print dialog object.
            Dim d As PrintDialog = New PrintDialog

            '------ Assign the print document to the Document property,
            '------ which the PrintDialog will take care of setting up properly.
            d.Document = document

            ' On OK, title rows 1 and 2 are unhidden, the grid prints itself in landscape through
            ' PrintSheet, and the rows are hidden again, so the screen layout is the same
            ' afterwards.
            If d.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' Print the form here
                gridEnrolment.Row = 1
                gridEnrolment.RowHidden = False
                gridEnrolment.Row = 2
                gridEnrolment.RowHidden = False
                gridEnrolment.PrintOrientation = FPSpread.PrintOrientationConstants.PrintOrientationLandscape
                gridEnrolment.PrintSheet()
                gridEnrolment.Row = 1
                gridEnrolment.RowHidden = True
                gridEnrolment.Row = 2
                gridEnrolment.RowHidden = True


            ElseIf Result_Renamed = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            Exit Sub
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo2", Err.Description, "Print Routine", Err.Number)
        End Try

    End Sub

    ''' <summary>
    ''' Renders GroupBox2 to a bitmap the size of the box and draws it unscaled at the top-left
    ''' corner of the page margins, on a single page.
    ''' </summary>
    Private Sub Doc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim X As Single = e.MarginBounds.Left
        Dim Y As Single = e.MarginBounds.Top
        Dim Bmp As Bitmap = New Bitmap(GroupBox2.Width, GroupBox2.Height)
        GroupBox2.DrawToBitmap(Bmp, New Rectangle(0, 0, GroupBox2.Width, GroupBox2.Height))

        e.Graphics.DrawImage(Bmp, X, Y)

    End Sub

    ''' <summary>
    ''' Replaces this institution's enrolment and levels-offered rows for the capture and year. The
    ''' deletes run first, so saving again does not duplicate rows.
    ''' </summary>
    Private Sub SaveEnrolment()
        Dim x As Object
        Dim Answer As Short
        Dim y As Short
        Dim e
        Dim Y2 As Short
        Try
            'Write Number of learners enrolled for each level/age category by Programme to the database

            'Delete data to prevent duplicates
            cn.Execute("Delete from tbl_Learner_Enrolled Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear)
            cn.Execute("Delete from tbl_Levels_Offered Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear)

            ' Here x is a grid row: row 10 gives GenderCD 1 and row 11 GenderCD 2. y is the column
            ' and levelCD = y - 1, so column 2 is level 1 and column 11 is level 10, the inverse
            ' of the mapping in GetEnrolment.
            For x = 10 To 11
                Y2 = x - 9 'gender flag
                For y = 2 To 11
                    e = Nothing
                    Dim h As Object
                    h = y - 1

                    gridEnrolment.GetText(y, x, e)
                    'Enrolment data
                    If e Is Nothing Then

                    Else
                        cn.Execute("INSERT INTO tbl_Learner_Enrolled(NatEMIS,CaptureCD,ProvinceCD,levelCD,GenderCD,Quantity,DataYear)" & "VALUES (" & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & h & "," & Y2 & "," & CDbl(e) & "," & gYear & ")")
                    End If

                Next
            Next
            'Levels Offered
            For y = 2 To 11
                e = Nothing
                Dim h As Object
                h = y - 1

                gridEnrolment.GetText(y, 9, e)
                If e = "X" Then
                    Answer = 2

                End If
                If e <> "X" Then
                    Answer = 1
                End If
                cn.Execute("INSERT INTO tbl_Levels_offered(NatEMIS,CaptureCD,ProvinceCD,levelCD,Answer,DataYear)" & "VALUES (" & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & h & "," & Answer & "," & gYear & ")")
            Next
            ' Sets the Save button back from the yellow that keypresses give it.
            cmdSave.BackColor = System.Drawing.SystemColors.Control
            SaveLogData(g_user, g_usercode, "tbl_Learner_Enrolled", gEmisnumber, Now)
            SaveLogData(g_user, g_usercode, "tbl_Levels_Offered", gEmisnumber, Now)
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo2", Err.Description, "Save Enrolment Data Routine", Err.Number)
        End Try


    End Sub

    Private Sub GetEnrolment()

        Try

            rs = New ADODB.Recordset
            Dim col As Short
            ' Each row is placed at grid row GenderCD + 9 and column LevelCD + 1; e.g. GenderCD 2
            ' with LevelCD 4 lands in row 11, column 5.
            rs.Open("SELECT * from tbl_Learner_Enrolled Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
            While rs.EOF = False
                Dim row As Short
                row = Val(rs.Fields("Gendercd").Value) + 9
                col = rs.Fields("LevelCD").Value + 1
                gridEnrolment.SetText(col, row, rs.Fields("Quantity").Value)
                rs.MoveNext()
            End While

            rs.Close()

            rs.Open("SELECT * from tbl_Levels_Offered Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
            While rs.EOF = False
                col = rs.Fields("LevelCD").Value + 1
                ' Only Answer 2 rows change the grid. They restore the X and lock that column's
                ' count cells in rows 10 and 11, the same as EditChange does when X is typed.
                ' Answer 1 rows leave the grid as it is.
                If rs.Fields("answer").Value = 2 Then
                    gridEnrolment.SetText(col, 9, "X")
                    gridEnrolment.Col = col
                    gridEnrolment.Row = 10
                    gridEnrolment.Lock = True
                    gridEnrolment.Col = col
                    gridEnrolment.Row = 11
                    gridEnrolment.Lock = True
                End If

                rs.MoveNext()
            End While
            rs.Close()
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo2", Err.Description, "Get Enrolment Data Routine", Err.Number)
        End Try

    End Sub

    Private Sub gridEnrolment_KeyPressEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridEnrolment.KeyPressEvent

        ' Any keypress in the grid turns the Save button yellow as an unsaved-changes cue; both
        ' save routines set it back.
        cmdSave.BackColor = System.Drawing.Color.Yellow

    End Sub

    Private Sub gridEnrolment_EditChange(ByVal eventSender As System.Object, ByVal eventArgs As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles gridEnrolment.EditChange
        Dim UserResponses As Object = Nothing

        Dim Row As Short = gridEnrolment.ActiveRow
        Dim Col As Short = gridEnrolment.ActiveCol

        ' Only edits in row 9, the not-applicable row, are acted on.
        If Row = 9 Then
            gridEnrolment.GetText(Col, 9, UserResponses)
            ' An X in either case is stored as upper-case "X", and the column's counts are cleared
            ' and locked, so a level cannot carry both a marker and counts.
            If UserResponses = "X" Or UserResponses = "x" Then
                gridEnrolment.SetText(Col, 9, "X")
                gridEnrolment.SetText(Col, 10, "")
                gridEnrolment.SetText(Col, 11, "")
                gridEnrolment.Col = Col
                gridEnrolment.Row = 10
                gridEnrolment.Lock = True
                gridEnrolment.Col = Col
                gridEnrolment.Row = 11
                gridEnrolment.Lock = True
            ElseIf UserResponses <> "X" Or UserResponses <> "x" Then
                gridEnrolment.SetText(Col, 9, "")
                gridEnrolment.Col = Col
                gridEnrolment.Row = 10
                gridEnrolment.Lock = False
                gridEnrolment.Col = Col
                gridEnrolment.Row = 11
                gridEnrolment.Lock = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' Uses the same delete-then-insert pattern for the citizenship table. Rows 18 and 19 are
    ''' stored under CitezenshipCD 1 and rows 25 and 26 under CitezenshipCD 2; in each pair the
    ''' first row is GenderCD 1 and the second is GenderCD 2.
    ''' </summary>
    Private Sub SaveCitizenshipStudents()
        Dim x As Object
        Dim Y2 As Short
        Dim y As Short

        Try
            'Delete data to prevent duplicates
            cn.Execute("Delete from tbl_Learner_Enrolled_Citizenship Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear)
            For x = 18 To 19
                Y2 = x - 17 'gender flag
                ' Columns 4 to 13 map to levelCD y - 3, so column 4 is level 1, two columns to the
                ' right of the same level in rows 10 and 11.
                For y = 4 To 13
                    Dim z As Object
                    Dim e
                    e = Nothing
                    z = y - 3
                    gridEnrolment.GetText(y, x, e)
                    If e Is Nothing Then

                    Else
                        cn.Execute("INSERT INTO tbl_Learner_Enrolled_Citizenship(NatEMIS,ProvinceCD,CaptureCD,GenderCD,levelCD,Quantity,DataYear,CitezenshipCD)" & "VALUES (" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & "," & Y2 & "," & z & "," & CDbl(e) & "," & gYear & ",1)")
                    End If
                Next
            Next
            'Write Number of foreign learners enrolled for each level/age category by Programme to the database

            For x = 25 To 26
                Y2 = x - 24 'gender flag
                For y = 4 To 13
                    Dim z As Object
                    Dim e
                    e = Nothing
                    z = y - 3
                    gridEnrolment.GetText(y, x, e)
                    If e Is Nothing Then

                    Else
                        cn.Execute("INSERT INTO tbl_Learner_Enrolled_Citizenship(NatEMIS,ProvinceCD,CaptureCD,GenderCD,levelCD,Quantity,DataYear,CitezenshipCD)" & "VALUES (" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & "," & Y2 & "," & z & "," & CDbl(e) & "," & gYear & ",2)")

                    End If
                Next
            Next

            cmdSave.BackColor = System.Drawing.SystemColors.Control
            SaveLogData(g_user, g_usercode, "tbl_Learner_Enrolled", gEmisnumber, Now)
            SaveLogData(g_user, g_usercode, "tbl_Levels_Offered", gEmisnumber, Now)
        Catch ex As Exception
            ErrorMessage("frmLearnerInfo2", Err.Description, "Save Enrolment Data Routine", Err.Number)
        End Try
    End Sub

    Private Sub GetCitezenshipData()
        Try

            Dim col As Short
            rs = New ADODB.Recordset

            ' The inverse of SaveCitizenshipStudents: code 1 rows go to grid row GenderCD + 17 and
            ' code 2 rows to GenderCD + 24, at column LevelCD + 3. For example, code 2 with
            ' GenderCD 1 and LevelCD 10 lands in row 25, column 13.
            rs.Open("SELECT * from tbl_Learner_Enrolled_Citizenship Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and CitezenshipCD = 1 and DataYear =" & gYear, cn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)

            While rs.EOF = False
                Dim row As Short
                row = Val(rs.Fields("Gendercd").Value) + 17
                col = rs.Fields("LevelCD").Value + 3

                gridEnrolment.SetText(col, row, rs.Fields("Quantity").Value)
                rs.MoveNext()
            End While

            rs.Close()
            rs = New ADODB.Recordset

            rs.Open("SELECT * from tbl_Learner_Enrolled_Citizenship Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and CitezenshipCD = 2 and DataYear =" & gYear, cn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
            While rs.EOF = False
                Dim row As Short
                row = Val(rs.Fields("Gendercd").Value) + 24
                col = rs.Fields("LevelCD").Value + 3

                gridEnrolment.SetText(col, row, rs.Fields("Quantity").Value)
                rs.MoveNext()
            End While

            rs.Close()

        Catch ex As Exception
            ErrorMessage("frmLearnerInfo2", Err.Description, "Get Enrolment Data Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Compares each gender's total in column 12 with the citizenship totals in column 14. For
    ''' males, row 18 plus row 25 must equal row 10; for females, row 19 plus row 26 must equal row
    ''' 11. All values are compared after CInt. For example, a male total of 40 passes with 35 and 5
    ''' but fails with 35 and 4.
    ''' </summary>
    Private Function Audit() As Boolean
        Dim maleTotal As Object = Nothing
        Dim femaleTotal As Object = Nothing
        Dim localMales As Object = Nothing
        Dim localFemales As Object = Nothing
        Dim foreignMales As Object = Nothing
        Dim foreignFemales As Object = Nothing

        gridEnrolment.GetText(12, 10, maleTotal)
        gridEnrolment.GetText(12, 11, femaleTotal)
        gridEnrolment.GetText(14, 18, localMales)
        gridEnrolment.GetText(14, 19, localFemales)
        gridEnrolment.GetText(14, 25, foreignMales)
        gridEnrolment.GetText(14, 26, foreignFemales)


        If (CInt(localMales) + CInt(foreignMales) <> CInt(maleTotal)) Or (CInt(localFemales) + CInt(foreignFemales) <> CInt(femaleTotal)) Then
            Return False

        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Compares row 12 of the enrolment block with row 29 of the citizenship block column by
    ''' column, offset by two: column 2 against 4, 3 against 5, and so on through 11 against 13.
    ''' This matches the two-column shift between the two level mappings, and any one of the ten
    ''' pairs differing returns False.
    ''' </summary>
    Private Function AuditTotals() As Boolean


        Dim b2_t As Object = Nothing
        Dim b2_f As Object = Nothing

        Dim a10_1_t As Object = Nothing
        Dim a10_1_f As Object = Nothing

        Dim a29_1_t As Object = Nothing
        Dim a29_1_f As Object = Nothing

        Dim b30_1_t As Object = Nothing
        Dim b30_1_f As Object = Nothing

        Dim b30_2_t As Object = Nothing
        Dim b30_2_f As Object = Nothing

        Dim a35_t As Object = Nothing
        Dim a35_f As Object = Nothing

        Dim a30_1_t As Object = Nothing
        Dim a30_1_f As Object = Nothing

        Dim a31_1_t As Object = Nothing
        Dim a31_1_f As Object = Nothing

        Dim a32_1_t As Object = Nothing
        Dim a32_1_f As Object = Nothing

        Dim a33_1_t As Object = Nothing
        Dim a33_1_f As Object = Nothing

        gridEnrolment.GetText(2, 12, b2_t)
        gridEnrolment.GetText(4, 29, a35_t)
        gridEnrolment.GetText(3, 12, b2_f)
        gridEnrolment.GetText(5, 29, a35_f)
        gridEnrolment.GetText(4, 12, a10_1_t)
        gridEnrolment.GetText(6, 29, a30_1_t)
        gridEnrolment.GetText(5, 12, a10_1_f)
        gridEnrolment.GetText(7, 29, a30_1_f)
        gridEnrolment.GetText(6, 12, a29_1_t)
        gridEnrolment.GetText(8, 29, a31_1_t)
        gridEnrolment.GetText(7, 12, a29_1_f)
        gridEnrolment.GetText(9, 29, a31_1_f)
        gridEnrolment.GetText(8, 12, b30_1_t)
        gridEnrolment.GetText(10, 29, a32_1_t)
        gridEnrolment.GetText(9, 12, b30_1_f)
        gridEnrolment.GetText(11, 29, a32_1_f)
        gridEnrolment.GetText(10, 12, b30_2_t)
        gridEnrolment.GetText(12, 29, a33_1_t)
        gridEnrolment.GetText(11, 12, b30_2_f)
        gridEnrolment.GetText(13, 29, a33_1_f)

        If CInt(b2_t) <> CInt(a35_t) Or CInt(b2_f) <> CInt(a35_f) Or CInt(a10_1_t) <> CInt(a30_1_t) Or CInt(a10_1_f) <> CInt(a30_1_f) Or
            CInt(a29_1_t) <> CInt(a31_1_t) Or CInt(a29_1_f) <> CInt(a31_1_f) Or CInt(b30_1_t) <> CInt(a32_1_t) Or CInt(b30_1_f) <> CInt(a32_1_f) Or CInt(b30_2_t) <> CInt(a33_1_t) Or CInt(b30_2_f) <> CInt(a33_1_f) Then
            Return False
        Else
            Return True
        End If

    End Function
End Class

' Captures, for one school, capture and year, the first-time enrolment counts and the counts under
' five employment statuses, per level and gender, in one spreadsheet grid. On load it locks the
' cells of levels that have no enrolled totals and then fills the grid from the two tables. Saving
' first runs Audit, and only if Audit passes are the stored rows replaced. The load, save, lock
' and audit routines all use the same layout: first-time rows 6 to 7 starting at column 2, and
' employment rows 13 to 22 starting at column 3. A change to that layout must be made in all of
' them.
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports ADODB
Public Class frmLearnerInfo7_3
    ''' <summary>
    ''' Indexed by LevelCD from tbl_Learner_Enrolled. GetColumns sets an entry to 1 for each level
    ''' that has enrolled rows, and the lock loops read only entries 1 to 10.
    ''' </summary>
    Dim vtotal(11) As Short '1=Norms are balancing /0=Norms are not balancing
    ''' <summary>
    ''' Shared by GetFirstTimeEnrolment and GetEmploymentStatus. Each one assigns a new Recordset
    ''' here and closes it after reading.
    ''' </summary>
    Dim rs As Recordset
    Private Sub frmLearnerInfo7_3_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Stays True so that closing the window ends the application. The navigation buttons clear
        ' it before they dispose the form.
        closeApplicationFlag = True
        Me.Text = gYear.ToString + " " + gInstType + " Annual Survey [STUDENT INFORMATION] - (Emis Number = " + CStr(gEmisnumber) + ",  CaptureID = " + CStr(gcaptureCD) + ")"
        ' SetText takes the column first and then the row, so this text goes into column 1 of rows
        ' 1 and 2.
        gridFirstTimeEnrolment.SetText(1, 1, "EMIS NUMBER: " + CStr(gEmisnumber))
        gridFirstTimeEnrolment.SetText(1, 2, "Student Information")
        ' The connection must be open before GetColumns and the two load routines run, because
        ' they all query through cn. FormClosed closes it again.
        OpenCon()
        'FORMAT THE GRID
        Call GetColumns()
        'RETRIEVE YOUR DATA IF IT EXISTS
        Call GetFirstTimeEnrolment()
        ' Runs after GetColumns, so cells of locked levels still show any stored quantities.
        Call GetEmploymentStatus()
        'OPTIONAL -- HIDE THE CONTROL TOTALS SO THAT THEY CANNOT BE SEEN
        gridFirstTimeEnrolment.Row = 1 : gridFirstTimeEnrolment.RowHidden = True
        ' Hiding rows 1 and 2 also hides the EMIS number and heading set above, so they appear
        ' only on a printout.
        gridFirstTimeEnrolment.Row = 2 : gridFirstTimeEnrolment.RowHidden = True
    End Sub
    Private Sub frmLearnerInfo7_3_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        CloseCon()
        If closeApplicationFlag Then
            Application.Exit()
        End If
    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim Message As String
        ' If the employment counts do not balance, the method stops here and nothing is deleted or
        ' written.
        If Audit() = False Then
            Message = "Your total for table 3.9 does not balance with the headcount total for this level entered in Question 2.3" + Chr(13) + Chr(10) + _
                      "You cannot save your data unless your totals balance."
            Call UserMessage(Message)
            Exit Sub
        End If
        ' Both save routines also delete their own rows for this NatEMIS, CaptureCD and DataYear
        ' before inserting.
        Call DeleteRec("tbl_Learner_FirstTime_Enrolment", 2, "")
        Call DeleteRec("tbl_Learner_EmploymentStatus", 2, "")
        Call SaveFirstTimeEnrolment()
        Call SaveEmploymentStatus()
    End Sub
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False
        ' The next form opens only when CheckSaveButton returns True. The flag is cleared first so
        ' that FormClosed, if it runs, closes the connection without exiting the application.
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSNELearners.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo7_2.Show()
            Me.Dispose()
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
        'PRINT SCREEN
        Dim DialogResult As DialogResult
        Try
            Dim pd As New PrintDocument
            Dim dlgSetup As New PrintDialog
            'Setup Print Dialog box
            dlgSetup.Document = pd
            ' Only an OK from the dialog prints. Rows 1 and 2 are shown just for PrintSheet and
            ' hidden again afterwards.
            If dlgSetup.ShowDialog = Windows.Forms.DialogResult.OK Then
                'CODE FOR PRINTING GOES IN IF STATEMENT ACCORDING TO DIALOGRESULT

                'MAKE THE CONTROL TOTALS VISIBLE FOR NOW
                gridFirstTimeEnrolment.Row = 1 : gridFirstTimeEnrolment.RowHidden = False
                gridFirstTimeEnrolment.Row = 2 : gridFirstTimeEnrolment.RowHidden = False

                gridFirstTimeEnrolment.PrintSheet()

                'HIDE THE CONTROL TOTALS AGAIN
                gridFirstTimeEnrolment.Row = 1 : gridFirstTimeEnrolment.RowHidden = True
                gridFirstTimeEnrolment.Row = 2 : gridFirstTimeEnrolment.RowHidden = True

            ElseIf DialogResult = Windows.Forms.DialogResult.Cancel Then
                'DO NOT PRINT
                Exit Sub
            End If

        Catch ex As Exception
            ' Any printing failure is reported through ErrorMessage with the routine name, and the
            ' grid is left as it is.
            Call ErrorMessage("frmLearnerInfo7_3", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub
    Private Sub SaveFirstTimeEnrolment()
        Dim genderCD, levelCD As Short
        Dim gridcell As Object
        Dim col As Short
        Try
            cn.Execute("Delete from tbl_Learner_FirstTime_Enrolment Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & _
               " and DataYear =" & gYear)
            For row = 6 To 7
                ' Row 6 gives gender 1 and row 7 gives gender 2. For example, the cell at column
                ' 4, row 7 is stored as level 3, gender 2.
                genderCD = row - 5
                For col = 2 To 11
                    gridcell = vbNullString
                    levelCD = col - 1
                    ' Levels 1 to 10 sit in columns 2 to 11, and row 6 is male, row 7 female.
                    ' Cells that GetText leaves as Nothing are not inserted.
                    gridFirstTimeEnrolment.GetText(col, row, gridcell)
                    If gridcell IsNot Nothing Then
                        ' The quantity is converted with CInt, so a cell whose text does not
                        ' convert raises an error and ends the loop in the Catch block.
                        cn.Execute("INSERT INTO tbl_Learner_FirstTime_Enrolment(NatEMIS,CaptureCD,ProvinceCD,levelCD,GenderCD,Quantity,DataYear)" & _
                                    "VALUES (" & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & levelCD & "," & genderCD & "," & CInt(gridcell) & "," & gYear & ")")
                    End If
                Next
            Next
            ' The log entry is written only if every insert succeeded.
            SaveLogData(g_user, g_usercode, "tbl_Learner_FirstTime_Enrolment", gEmisnumber, Now())
        Catch ex As Exception
            ' Rows that were already deleted or inserted before the failure are not undone here.
            Call ErrorMessage("frmLearnerInfo7_3", Err.Description, "SaveFirstTimeEnrolment Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
    Private Sub GetFirstTimeEnrolment()
        Dim col, row As Short
        Try
            rs = New Recordset
            ' Rows are matched by school, capture and year only, so every stored level and gender
            ' is placed on the grid.
            rs.Open("SELECT * from tbl_Learner_FirstTime_Enrolment" & " Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & _
                    " and DataYear =" & gYear, cn)
            Do While rs.EOF = False
                row = Val(rs.Fields("Gendercd").Value) + 5 ' ADD FIVE BECAUSE GENDER 1 IS IN ROW SIX AS ACCORDING TO THE EXCEL SHEET
                col = rs.Fields("LevelCD").Value + 1  'ADD PLUS ONE BECAUSE STARTING IN SECOND COLUMN (VA IS BASE 0)
                ' Level 1 goes to column 2, and gender 1 or 2 goes to row 6 or 7.
                gridFirstTimeEnrolment.SetText(col, row, rs.Fields("Quantity").Value)
                rs.MoveNext()
            Loop

            rs.Close()
        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo7_3", Err.Description, "GetFirstTimeEnrolment Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
    Private Sub GetColumns()
        Dim I As Short = 0
        Dim L As Short
        Dim rsEnrolled As New Recordset
        ' Returns one summed row per LevelCD. Only whether a level is present is used here, not
        ' its total.
        rsEnrolled.Open("SELECT tbl_Learner_Enrolled.NatEmis,  Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear & _
                    " GROUP BY tbl_Learner_Enrolled.NatEmis,  tbl_Learner_Enrolled.LevelCD", cn)
        ' With no enrolled rows, the form still loads but saving is disabled.
        If rsEnrolled.EOF Then
            Call UserMessage("You cannot continue as you have not entered your control totals in Question 2.3")
            cmdSave.Enabled = False
        End If
        Do While rsEnrolled.EOF = False
            ' A LevelCD outside 0 to 11 would fall outside the array and raise an error.
            vtotal(rsEnrolled.Fields("levelCD").Value) = 1
            rsEnrolled.MoveNext()
        Loop
        rsEnrolled.Close()
        ' First-time rows use column L + 1, so level 1 is column 2.
        For I = 6 To 7
            For L = 1 To 10
                If vtotal(L) = 0 Then
                    gridFirstTimeEnrolment.Row = I
                    gridFirstTimeEnrolment.Col = L + 1
                    gridFirstTimeEnrolment.Lock = True
                    gridFirstTimeEnrolment.BackColor = GetDefaultBackColor()
                End If
            Next
        Next
        ' Employment rows use column L + 2, one column further right than the first-time section.
        For I = 13 To 22
            For L = 1 To 10
                If vtotal(L) = 0 Then
                    gridFirstTimeEnrolment.Row = I
                    gridFirstTimeEnrolment.Col = L + 2
                    gridFirstTimeEnrolment.Lock = True
                    gridFirstTimeEnrolment.BackColor = GetDefaultBackColor()
                End If
            Next
        Next
    End Sub
    Private Sub SaveEmploymentStatus()
        Dim genderCD, levelCD, col As Short
        Dim gridcell As Object
        Dim EmploymentStatusCD As Short
        Try
            cn.Execute("Delete from tbl_Learner_EmploymentStatus Where  NatEMIS =" & gEmisnumber & " and CaptureCD = " & gcaptureCD & _
                         " and DataYear =" & gYear)
            For row = 13 To 22
                ' Each pair of rows shares one status. For example, rows 15 and 16 are both status
                ' 2.
                Select Case row
                    Case 13, 14
                        EmploymentStatusCD = 1
                    Case 15, 16
                        EmploymentStatusCD = 2
                    Case 17, 18
                        EmploymentStatusCD = 3
                    Case 19, 20
                        EmploymentStatusCD = 4
                    Case 21, 22
                        EmploymentStatusCD = 5
                End Select

                Select Case row
                    ' Odd rows are male and even rows female. Row 16 with column 5 is therefore
                    ' status 2, gender 2, level 3.
                    Case 13, 15, 17, 19, 21
                        genderCD = 1  'MALE
                    Case Else
                        genderCD = 2  'FEMALE
                End Select

                For col = 3 To 12
                    levelCD = col - 2
                    gridcell = vbNullString
                    ' Columns 3 to 12 hold levels 1 to 10. Rows 13 to 22 hold five status pairs,
                    ' with the male row first in each pair.
                    gridFirstTimeEnrolment.GetText(col, row, gridcell)
                    If gridcell IsNot Nothing Then
                        cn.Execute("INSERT INTO tbl_Learner_EmploymentStatus(NatEMIS,CaptureCD,ProvinceCD,EmploymentStatusCD,GenderCD,LevelCD,Quantity,DataYear)" & _
                                     "VALUES (" & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & EmploymentStatusCD & "," & genderCD & "," & levelCD & " ," & CInt(gridcell) & "," & gYear & ")")
                    End If
                Next
            Next
            ' The yellow colour set by a key press is cleared only once both tables have been
            ' written.
            cmdSave.BackColor = SystemColors.Control 'ALL ARE FILLED IN HERE
            SaveLogData(g_user, g_usercode, "tbl_Learner_EmploymentStatus", gEmisnumber, Now())
        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo7_3", Err.Description, "SaveEmploymentStatus", Err.Number)
            Exit Sub
        End Try
    End Sub
    Private Sub GetEmploymentStatus()
        'RETURNS SO MANY (TOTAL) DIFFERENT VARIABLES PER LEVELCD, EMPLOYMENTSTATUSCD, GENDERCD 
        Dim col, row As Short
        Try
            rs = New Recordset
            rs.Open("SELECT * FROM tbl_Learner_EmploymentStatus" & " Where   NatEMIS =" & gEmisnumber & " and CaptureCD = " & gcaptureCD & _
                  " and DataYear =" & gYear, cn)

            Do While rs.EOF = False
                ' LevelCD 3 goes to column 5, matching the save routine's levelCD = col - 2.
                col = Val(rs.Fields("LevelCD").Value) + 2 ' ADD plus two TO START LEVEL 1 AT COLUMN THREE
                ' Example: status 3, gender 2 gives 2*3 + 2 + 10 = row 18, the female row of the
                ' third status pair, matching the save mapping.
                row = 2 * Val(rs.Fields("EmploymentstatusCD").Value) + Val(rs.Fields("Gendercd").Value) + 10
                gridFirstTimeEnrolment.SetText(col, row, rs.Fields("Quantity").Value)
                rs.MoveNext()
            Loop
            rs.Close()

        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo7_3", Err.Description, "GetEmploymentStatus Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
    Private Sub gridFirstTimeEnrolment_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridFirstTimeEnrolment.KeyPressEvent
        ' Any key press in the grid marks the save button yellow as a sign of unsaved changes.
        cmdSave.BackColor = Color.Yellow
    End Sub
    Private Function Audit() As Boolean
        ' Must run before the loop, because the comparisons below read L1M, L1F and the other
        ' totals.
        Call SetTotals_2p3()
        ' Level n (1 to 10) is read from grid column n + 2. Only the employment rows 13 to 22 are
        ' checked here, not the first-time enrolment rows.
        For level As Byte = 1 To 10
            ' Each level's male and female sums start again from zero.
            Dim ML = 0, FL = 0
            For row As Byte = 13 To 22    'Declare the loop counter
                ' Row Mod 2 is nonzero for odd rows, so rows 13, 15, 17, 19 and 21 add to the male
                ' sum and the even rows to the female sum.
                If row Mod 2 Then            ' If number is odd, return -1 (True).
                    Dim gridcell As Object = vbNullString
                    gridFirstTimeEnrolment.GetText(level + 2, row, gridcell)
                    ML = ML + CInt(gridcell)
                Else                        'if number is even return 0 (false)
                    Dim gridcell As Object = vbNullString
                    gridFirstTimeEnrolment.GetText(level + 2, row, gridcell)
                    FL = FL + CInt(gridcell)
                End If
            Next
            Select Case level
                Case 1
                    ' For level 1, the column 3 sums must match both L1M and L1F. A mismatch in
                    ' either gender fails the whole audit at once.
                    If Not L1M = ML Or Not L1F = FL Then Return False
                Case 2
                    If Not L2M = ML Or Not L2F = FL Then Return False
                Case 3
                    If Not L3M = ML Or Not L3F = FL Then Return False
                Case 4
                    If Not L4M = ML Or Not L4F = FL Then Return False
                Case 5
                    If Not G10M = ML Or Not G10F = FL Then Return False
                Case 6
                    If Not G11M = ML Or Not G11F = FL Then Return False
                Case 7
                    If Not G12M = ML Or Not G12F = FL Then Return False
                Case 8
                    If Not SSM = ML Or Not SSF = FL Then Return False
                Case 9
                    If Not OCM = ML Or Not OCF = FL Then Return False
                Case 10
                    If Not SDM = ML Or Not SDF = FL Then Return False
                ' Unreachable while level runs from 1 to 10.
                Case Else
                    Return False
            End Select
        Next
        ' Reached only when all ten levels matched for both genders.
        Return True
    End Function
End Class

' Loads, audits and saves male, non-LSEN learner counts by age and level in a spread grid backed
' by tbl_Learner_AgeEnrolment. On load the form centres itself, opens the shared connection, fills
' the grid and then locks every level column that has no enrolment totals in tbl_Learner_Enrolled.
' Saving runs Audit first, which compares the grid's totals row with figures prepared by
' SetTotals_2p3. The navigation buttons clear closeApplicationFlag, which the FormClosed handler
' reads to decide whether to exit the application.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Public Class frmLearnerInfo3
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Form-level recordset used only by GetAge; GetColumns declares its own local one.
    ''' </summary>
    Dim rs As Recordset

    ''' <summary>
    ''' Indexed by LevelCD 1 to 10, where 1 marks a level with enrolment totals; GetColumns reads it
    ''' to decide which columns to lock.
    ''' </summary>
    Dim vtotal(11) As Short

    Private Sub frmLearnerInfo3_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        modCentralRoutines.closeApplicationFlag = True

        modCentralRoutines.EnumerateYearAge(gridAge, 7, 1, 13)

        Me.Left = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2)
        Me.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2)

        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION]" & " - " & "(Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        ' Rows 1 and 2 hold a print header; they are hidden on screen and shown only while
        ' printing.
        gridAge.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridAge.SetText(1, 2, "Student Age Information")

        ' The connection must be open before GetAge and GetColumns, since both read through cn.
        OpenCon()
        GetAge()
        ' This runs after GetAge, so any values loaded into a level without totals are cleared
        ' when that column is locked.
        GetColumns()

        gridAge.Row = 1
        gridAge.RowHidden = True

        gridAge.Row = 2
        gridAge.RowHidden = True
    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Nothing is saved unless the grid matches the control totals.
        If Not Audit() Then
            UserMessage("THE TOTALS FOR TABLE 3.2.1 MUST EQUAL THE TOTAL OF MALES IN ROW 2.3.1 IN TABLE 2.3")
            Exit Sub
        End If
        SaveAge()
    End Sub
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        modCentralRoutines.closeApplicationFlag = False
        ' The form is disposed and the next form shown only when CheckSaveButton returns True.
        If modCentralRoutines.CheckSaveButton(cmdSave, Me) Then
            Dispose()
            My.Forms.frmLearnerInfo4.Show()
        End If
    End Sub
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        modCentralRoutines.closeApplicationFlag = False
        If modCentralRoutines.CheckSaveButton(cmdSave, Me) Then
            Dispose()
            My.Forms.frmLearnerInfo2_1.Show()
        End If
    End Sub
    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        modCentralRoutines.closeApplicationFlag = False
        If modCentralRoutines.CheckSaveButton(cmdSave, Me) Then
            My.Forms.frmSelectSchool.Show()
            Dispose()
            Exit Sub
        End If
    End Sub
    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click

        Dim prt As Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        prt = New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim PrintResult As System.Windows.Forms.DialogResult
        Dim cd1Print As System.Windows.Forms.PrintDialog
        Try
            Dim LPrintDoc As New System.Drawing.Printing.PrintDocument
            cd1Print = New PrintDialog
            cd1Print.Document = LPrintDoc

            If cd1Print.ShowDialog() = DialogResult.OK Then

                ' The header rows are unhidden so they print, then hidden again.
                gridAge.Row = 1
                gridAge.RowHidden = False

                gridAge.Row = 2
                gridAge.RowHidden = False

                gridAge.PrintSheet()

                gridAge.Row = 1
                gridAge.RowHidden = True

                gridAge.Row = 2
                gridAge.RowHidden = True


            ElseIf PrintResult = DialogResult.Cancel Then

                Exit Sub

            End If

        Catch ex As Exception
            ErrorMessage("frmLearnerInfo3", Err.Description, "Print Routine", Err.Number)
        End Try

    End Sub
    Private Sub SaveAge()
        Dim row As Short, quantity As Object
        Dim age, levelCD As Object
        Dim col As Short
        Try
            ' Saving replaces every male, non-LSEN row for this school, capture and year: the
            ' delete runs first, so a cell cleared in the grid leaves no row behind. A failed
            ' insert undoes the delete.
            cn.BeginTrans()
            ' The filter matches the constants the inserts below write (GenderCD 1, LSEN_YN 0), so
            ' only this form's rows are replaced.
            cn.Execute("Delete from tbl_Learner_AgeEnrolment Where LSEN_YN = 0 and GenderCD = 1 and NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear)
            ' Grid rows map to ages as row + 8: row 7 is age 15, row 49 is age 57. Row 50 is the
            ' totals row and is not stored.
            For row = 7 To 49
                age = row + 8

                For col = 2 To 11
                    quantity = Nothing
                    ' Columns 2 to 11 are level codes 1 to 10; column 12 holds row totals and is
                    ' not stored.
                    levelCD = col - 1

                    gridAge.GetText(col, row, quantity)

                    ' An empty cell leaves quantity as Nothing, so no row is inserted for it.
                    If quantity IsNot Nothing Then

                        cn.Execute("INSERT INTO tbl_Learner_AgeEnrolment(NatEMIS,CaptureCD,ProvinceCD,Age,levelCD,GenderCD,LSEN_YN,Quantity,DataYear)" & "VALUES (" & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & age & "," & levelCD & ",1,0," & CDbl(quantity) & "," & gYear & ")")

                    End If

                Next col

            Next row
            cn.CommitTrans()
            cmdSave.BackColor = SystemColors.Control

            SaveLogData(modCentralRoutines.g_user, modCentralRoutines.g_usercode, "tbl_Learner_AgeEnrolment", gEmisnumber, Now)

        Catch exc As Exception
            ' Undoes the delete as well as any inserts already made.
            cn.RollbackTrans()
            ErrorMessage("frmLearnerInfo3", Err.Description, "SaveAgeNotSNEMale Routine", Err.Number)
            Exit Sub
        End Try

    End Sub
    Private Sub GetAge()
        Dim levelCD As Object, col, Gender, row As Short

        Try
            rs = New Recordset
            rs.Open("SELECT * from tbl_Learner_AgeEnrolment Where LSEN_YN = 0 and GenderCD = 1 and NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn)

            Do While Not rs.EOF
                Gender = CShort(Trim(rs.Fields("Gendercd").Value))
                levelCD = Trim(rs.Fields("LevelCD").Value)
                ' This reverses the save mapping: LevelCD 3 and Age 17 give column 4 and row 9.
                col = rs.Fields("LevelCD").Value + 1
                row = rs.Fields("Age").Value - 8

                If Not IsDBNull(rs.Fields("Quantity").Value) Then
                    ' Stored zeros are left blank in the grid.
                    If (Val(rs.Fields("Quantity").Value)) <> 0 Then
                        gridAge.SetText(col, row, rs.Fields("Quantity").Value)

                    End If
                End If
                rs.MoveNext()

            Loop
            rs.Close()
        Catch exc As Exception
            ErrorMessage("frmLearnerInfo3", Err.Description, "Load Data Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
    Private Sub frmLearnerInfo3_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Dim lindex As Short

        ' Clears the level flags so a later load starts with every level unmarked.
        For lindex = 1 To 10 Step 1
            vtotal(lindex) = 0
        Next lindex

        'Close Connection
        CloseCon()

        If closeApplicationFlag Then
            Application.Exit()
        End If

    End Sub
    Private Sub GetColumns()
        Dim rs As Recordset
        rs = New Recordset
        rs.Open("SELECT tbl_Learner_Enrolled.NatEmis, " & " Sum(tbl_Learner_Enrolled.Quantity) AS Total, " & "tbl_Learner_Enrolled.LevelCD " & "FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear & " " & "GROUP BY tbl_Learner_Enrolled.NatEmis, " & " tbl_Learner_Enrolled.LevelCD", cn)
        ' With no control totals, saving is disabled. The loop below then marks nothing, so every
        ' level column is locked.
        If rs.EOF Then
            UserMessage("You cannot continue as you have not entered your control totals in Question 2.3")
            cmdSave.Enabled = False
        End If
        Do While Not rs.EOF
            vtotal(CInt(rs.Fields("levelCD").Value)) = 1
            rs.MoveNext()
        Loop
        rs.Close()

        Dim lindex As Short

        ' A level with no enrolment total has its column locked, given the default back colour,
        ' and cleared over rows 7 to 50.
        For lindex = 1 To 10 Step 1
            If vtotal(lindex) = 0 Then
                gridAge.Col = lindex + 1
                gridAge.Lock = True
                gridAge.BackColor = GetDefaultBackColor()
                ClearLockedColumns(gridAge, 7, gridAge.Col, 50, gridAge.Col)
            End If
        Next lindex
    End Sub
    Private Sub gridAge_KeyPressEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridAge.KeyPressEvent
        ' A yellow Save button marks unsaved edits; SaveAge sets it back to the control colour.
        cmdSave.BackColor = Color.Yellow
    End Sub
    Private Function Audit() As Boolean

        ' Audit the submitted data with data in table 2.3 (control Totals)
        Dim col As Integer
        Dim vGrandtotal As Object = Nothing

        ' Cell (12, 50) is the grand total. An empty cell stays Nothing, and CInt turns that into
        ' 0.
        gridAge.GetText(12, 50, vGrandtotal)
        ' This sets the AuditRoutines totals that the comparisons below read.
        SetTotals_2p3()
        If CInt(vGrandtotal) <> AuditRoutines.Grand_total_males Then Return False

        For col = 2 To 11
            vGrandtotal = Nothing
            gridAge.GetText(col, 50, vGrandtotal)
            ' MaleTotals is zero-based, so column 2 (level 1) is checked against index 0.
            If CInt(vGrandtotal) <> AuditRoutines.MaleTotals(col - 2) Then Return False
        Next col
        Return True

    End Function
End Class

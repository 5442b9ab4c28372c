' Captures female, non-LSEN learner counts in a grid for one school, capture and year, with ages
' down the rows and levels across the columns. On load, GetAge fills the grid from
' tbl_Learner_AgeEnrolment. GetColumns then uses tbl_Learner_Enrolled to lock every level column
' that has no totals. Save first runs Audit, which checks the grid's total row against female
' totals from SetTotals_2p3, and then SaveAge rewrites the stored rows in one transaction. The
' navigation buttons clear closeApplicationFlag before disposing, so that only a direct close ends
' the application.
Option Strict Off
Option Explicit On
Public Class frmLearnerInfo4
	Inherits System.Windows.Forms.Form
	Dim rs As ADODB.Recordset
	''' <summary>
	''' Indexed by LevelCD 1 to 10; GetColumns sets an entry to 1 when that level has enrolment
	''' totals, and FormClosed resets them to 0.
	''' </summary>
	Dim vtotal(11) As Short
	
	
	Private Sub frmLearnerInfo4_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Stays True unless a navigation button clears it, so closing the window itself makes
        ' FormClosed exit the application.
        closeApplicationFlag = True

		EnumerateYearAge(gridAge, 7, 1, 13)

        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2

        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
        gridAge.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridAge.SetText(1, 2, "Student Age Information")
		
		' The connection must be open before GetAge and GetColumns use cn; GetColumns runs after
		' GetAge, so its ClearLockedColumns call acts on already loaded values.
		OpenCon()
		GetAge()
		GetColumns()
		' Rows 1 and 2 hold the EMIS number and title; they stay hidden on screen and are shown
		' only while printing.
		gridAge.Row = 1
		gridAge.RowHidden = True
		gridAge.Row = 2
		gridAge.RowHidden = True
		gridAge.SetSelection(2, 7, 2, 7)
	End Sub
	
	Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        If Audit() = False Then
            Dim UserMsg As String = "THE TOTALS FOR TABLE 3.2.2 MUST EQUAL THE TOTAL OF FEMALES IN ROW 2.3.2 IN TABLE 2.3"
            UserMessage(UserMsg)
            Exit Sub
        End If
		SaveAge()
	End Sub
    Private Function Audit() As Boolean

        Dim Value1 As Object = Nothing
        ' Cell (12, 50) is compared with the grand total. Columns 2 to 11 map to FemaleTotals(0)
        ' to FemaleTotals(9), so column 2 checks FemaleTotals(0). An empty cell gives
        ' CInt(Nothing) = 0.
        gridAge.GetText(12, 50, Value1)
        ' Must run before Grand_total_females and FemaleTotals are read.
        SetTotals_2p3()
        If CInt(Value1) <> Grand_total_females Then Return False
        For col As Integer = 2 To 11
            Value1 = Nothing
            gridAge.GetText(col, 50, Value1)
            If CInt(Value1) <> FemaleTotals(col - 2) Then Return False
        Next
        Return True

    End Function
	
	Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click

        ' Cleared first so the close handler does not end the application when this form is
        ' disposed.
        closeApplicationFlag = False

		If CheckSaveButton(cmdSave, Me) = True Then
			frmLearnerInfo5.Show()
			Dispose()
		End If
	End Sub
	
	Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click

        closeApplicationFlag = False

		If CheckSaveButton(cmdSave, Me) = True Then
			frmLearnerInfo3.Show()
			Dispose()
		End If
	End Sub
	
	Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click

        closeApplicationFlag = False

		If CheckSaveButton(cmdSave, Me) = True Then
			frmSelectSchool.Show()
			Dispose()
		End If
	End Sub
	
	
	Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
		Dim printer As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
		
		Try
			Dim MyPrintDoc As New Printing.PrintDocument
			Dim printdlg As New PrintDialog
			Dim printResult As DialogResult
			printdlg.Document = MyPrintDoc
            If printdlg.ShowDialog = DialogResult.OK Then
                ' Unhides the heading rows so they appear on the printout, then hides them again.
                gridAge.Row = 1
                gridAge.RowHidden = False
                gridAge.Row = 2
                gridAge.RowHidden = False
                gridAge.PrintSheet()
                gridAge.Row = 1
                gridAge.RowHidden = True
                gridAge.Row = 2
                gridAge.RowHidden = True
			ElseIf printResult = DialogResult.Cancel Then
				Exit Sub
			End If
			
		Catch eventArgs As System.Exception
			ErrorMessage("frmLearnerInfo4", Err.Description, "Print Routine", Err.Number)
		End Try
	End Sub
    Private Sub SaveAge()
        Try
            ' Deletes every saved female (GenderCD 2), non-LSEN row for this school, capture and
            ' year, so the loop below rewrites the whole grid and a cleared cell leaves no row
            ' behind. A failed insert undoes the delete.
            cn.BeginTrans()
            cn.Execute("Delete from tbl_Learner_AgeEnrolment Where LSEN_YN = 0 and GenderCD = 2 and NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear)

            Dim row As Short
            Dim col As Short
            ' Row maps to age as Age = row + 8, so row 7 is age 15 and row 49 is age 57; GetAge
            ' reverses this with row = Age - 8. Row 50, the total row, is never saved.
            For row = 7 To 49
                Dim levelCD As Object
                Dim Age As Object
                Dim quantity As Object
                Age = row + 8
                For col = 2 To 11
                    quantity = Nothing
                    ' Column maps to level as col - 1, so column 2 is level 1 and column 11 is
                    ' level 10.
                    levelCD = col - 1
                    gridAge.GetText(col, row, quantity)
                    ' Only non-empty cells produce a row.
                    If Not quantity Is Nothing Then
                        Dim sql As String = "INSERT INTO tbl_Learner_AgeEnrolment(NatEMIS,CaptureCD,ProvinceCD,Age,levelCD,GenderCD,LSEN_YN,Quantity,DataYear)VALUES (" & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & Age & "," & levelCD & ",2,0,?," & gYear & ")"
                        Dim cmd As New ADODB.Command
                        cmd.ActiveConnection = cn
                        cmd.CommandText = sql
                        ' The quantity goes in as an adDouble parameter, while the key values are
                        ' concatenated into the SQL text.
                        cmd.Parameters.Append(cmd.CreateParameter("Quantity", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, quantity))
                        cmd.Execute()
                    End If
                Next

            Next
            cn.CommitTrans()

            ' Resetting the colour undoes the yellow set on key press and marks the grid as saved.
            cmdSave.BackColor = System.Drawing.SystemColors.Control

            SaveLogData(g_user, g_usercode, "tbl_Learner_AgeEnrolment", gEmisnumber, Now)
        Catch eventArgs As System.Exception
            cn.RollbackTrans()
            ErrorMessage("frmLearnerInfo4", Err.Description, "Save Data Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
	Private Sub GetAge()
        Try

			rs = New ADODB.Recordset
            rs.Open("SELECT * from tbl_Learner_AgeEnrolment Where LSEN_YN = 0 and GenderCD = 2 and NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
			
			Do While rs.EOF = False
                Dim GenderCD As Short = CShort(Trim(rs.Fields("Gendercd").Value))
                Dim LevelCD As Object = Trim(rs.Fields("LevelCD").Value)
                ' Inverse of SaveAge's mapping: LevelCD 3 at age 15 lands in column 4, row 7.
                Dim col As Short = rs.Fields("LevelCD").Value + 1
                Dim row As Short = rs.Fields("Age").Value - 8
                ' Null and zero quantities are left blank; comparing Val with Nothing compares it
                ' with 0.
                If Not IsDBNull(rs.Fields("Quantity").Value) Then
                    If Val(rs.Fields("Quantity").Value) <> Nothing Then
                        gridAge.SetText(col, row, rs.Fields("Quantity").Value)
                    End If
                End If

                rs.MoveNext()
			Loop 
			
			rs.Close()
		Catch eventArgs As System.Exception
            ErrorMessage("frmLearnerInfo4", Err.Description, "GetAgeFemale Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
	Private Sub frmLearnerInfo4_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		Dim i As Short
		' Clears the level flags, so a reopened form recomputes its locked columns.
		For i = 1 To 10
			vtotal(i) = 0
		Next 
		CloseCon()
        If closeApplicationFlag = True Then
            Application.[Exit]()
        End If
	End Sub
	Private Sub GetColumns()
        Dim rs As ADODB.Recordset = New ADODB.Recordset
        rs.Open("SELECT tbl_Learner_Enrolled.NatEmis,  Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear & " GROUP BY tbl_Learner_Enrolled.NatEmis,  tbl_Learner_Enrolled.LevelCD", cn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
        ' With no enrolment totals, saving is disabled, and because every vtotal entry stays 0,
        ' all ten level columns get locked below.
        If rs.EOF Then
            Dim UserMsg As String = "You cannot continue as you have not entered your control totals in Question 2.3"
            UserMessage(UserMsg)
            cmdSave.Enabled = False
        End If
        Do While Not rs.EOF
            ' Any returned level marks its column as usable, whatever its sum is.
            vtotal(rs.Fields("levelCD").Value) = 1
            rs.MoveNext()
        Loop
        rs.Close()
        For i As Short = 1 To 10
            ' A level without totals has column i + 1 locked, greyed and cleared over rows 7 to
            ' 50.
            If vtotal(i) = 0 Then
                gridAge.Col = i + 1
                gridAge.Lock = True
                gridAge.BackColor = GetDefaultBackColor()
                ClearLockedColumns(gridAge, 7, gridAge.Col, 50, gridAge.Col)
            End If
        Next i
	End Sub
	Private Sub gridAge_KeyPressEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridAge.KeyPressEvent
		' Any keystroke turns the save button yellow to flag unsaved edits.
		cmdSave.BackColor = System.Drawing.Color.Yellow
	End Sub
End Class

' Edits a grid of learner counts for one school and capture, with rows for disability codes 1 to
' 17 and columns for levels 1 to 10, stored in tbl_Learner_Disability under GenderCD 1. Loading
' opens the shared connection, fills the grid from saved rows and locks the level columns that
' have no enrolment in tbl_Learner_Enrolled. Typing marks the save button yellow; saving replaces
' every stored row for this school, capture and year and turns the button back to its normal
' colour. The navigation buttons clear closeApplicationFlag before disposing the form, so closing
' the form by navigating does not end the application.
Option Strict Off
Option Explicit On
Imports ADODB
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6

Public Class frmSNELearners

    'UPGRADE_WARNING: Event frmSNELearners.Load may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub frmSNELearners_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Stays True unless a navigation button clears it, so a plain close of the window exits
        ' the application in FormClosed.
        closeApplicationFlag = True
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ", " & " CaptureID = " & gCaptureCD & ")"
        Call OpenCon()
        Me.gridSNE.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        Me.gridSNE.SetText(1, 2, "Student Information")
        Call GetSNE()
        Call GetColumns()
        ' Rows 1 and 2 hold the EMIS number and title set above. They stay hidden on screen and
        ' are shown only while printing.
        gridSNE.Row = 1
        gridSNE.RowHidden = True

        gridSNE.Row = 2
        gridSNE.RowHidden = True
    End Sub

    Private Sub frmSNELearners_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim i As Short
        ' Clears the level flags in vtotal that GetColumns set, so the next form that uses them
        ' starts from zero.
        For i = 1 To 10
            vtotal(i) = 0
        Next i
        Call CloseCon()
        If closeApplicationFlag = True Then Windows.Forms.Application.Exit()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Call SaveSNE()

    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False
        ' The form navigates only when CheckSaveButton returns True. Otherwise it stays open with
        ' the flag already cleared.
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSNELearners2.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo7_3.Show()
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
        Dim Printer As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim RetVal As System.Windows.Forms.DialogResult

        Try
            Dim docToPrint As New Printing.PrintDocument()
            Dim pd As PrintDialog
            pd = New PrintDialog
            pd.Document = docToPrint
            If pd.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Unhides the two header rows so the printed sheet carries the EMIS number and
                ' title, then hides them again after PrintSheet.
                gridSNE.Row = 1
                gridSNE.RowHidden = False
                gridSNE.Row = 2
                gridSNE.RowHidden = False
                gridSNE.PrintSheet()
                gridSNE.Row = 1
                gridSNE.RowHidden = True
                gridSNE.Row = 2
                gridSNE.RowHidden = True
            ElseIf RetVal = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        Catch ex As Exception
            Call ErrorMessage("frmSNELearners", Err.Description, "Print Routine", Err.Number)
            Exit Sub
        End Try

    End Sub

    Private Sub cmdDefinitions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefinitions.Click
        frmLearnerInfo8.ShowDialog()
    End Sub

    Private Sub SaveSNE()
        Dim iCol, iRow, iLevel, iDisability As Short
        Dim vValue As Object
        Dim iGender As Short
        Dim cmdInsert As ADODB.Command

        Try
            ' Deletes all of this school's GenderCD 1 rows for the year before the loop inserts
            ' the current grid, so a cell that has been emptied no longer has a stored row.
            cn.Execute("Delete from tbl_Learner_Disability where CaptureCD = " & gCaptureCD & " and NatEMIS = " & gEmisnumber & " and GenderCD = 1 and DataYear =" & gYear)
            ' Grid row r maps to DisabilityCD r − 4 and column c to LevelCD c − 1. For example,
            ' the cell at column 4, row 7 is saved as disability 3, level 3.
            For iRow = 5 To 21
                iDisability = iRow - 4
                For iCol = 2 To 11
                    vValue = Nothing
                    iLevel = iCol - 1
                    iGender = 1
                    gridSNE.GetText(iCol, iRow, vValue)
                    ' Empty cells give no insert. The cell text goes through CDbl, so text that is
                    ' not a number raises an exception that the Catch passes to ErrorMessage. In
                    ' that case the save button keeps its yellow colour.
                    If vValue IsNot Nothing Then
                        cmdInsert = New ADODB.Command
                        cmdInsert.ActiveConnection = cn
                        cmdInsert.CommandText = "INSERT INTO tbl_Learner_Disability(NatEMIS,CaptureCD,ProvinceCD,DisabilityCD,LevelCD,GenderCD,Quantity,DataYear)VALUES (" & gEmisnumber & "," & gCaptureCD & "," & gProvCD & "," & iDisability & "," & iLevel & "," & iGender & ",?," & gYear & ")"
                        cmdInsert.Parameters.Append(cmdInsert.CreateParameter("Quantity", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, , CDbl(vValue)))
                        cmdInsert.Execute()
                    End If
                Next iCol
            Next iRow
            Call SaveLogData(g_user, g_usercode, "tbl_Learner_LearningArea", gEmisnumber, Now)
            ' Returns the button to the normal colour as the marker that the grid has been saved.
            ' The KeyPress handler sets it to yellow again.
            cmdSave.BackColor = System.Drawing.SystemColors.Control
        Catch ex As Exception
            Call ErrorMessage("frmSNeLearners", Err.Description, "Save Data Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    Private Sub GetSNE()
        Try
            Dim rs As Object = New ADODB.Recordset
            Dim iCol, iRow, iLevel As Short
            rs.Open("SELECT * from tbl_Learner_disability where  CaptureCD = " & gCaptureCD & " and NatEMIS = " & gEmisnumber & " and GenderCD = 1 and DataYear =" & gYear, cn)
            Do While Not rs.EOF
                ' Reverses the mapping in SaveSNE. DisabilityCD 3 with LevelCD 3 lands in row 7,
                ' column 4.
                iRow = rs.Fields("DisabilityCD").Value + 4
                iLevel = rs.Fields("LevelCD").Value
                iCol = iLevel + 1
                gridSNE.SetText(iCol, iRow, rs.Fields("quantity").Value)
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            Call ErrorMessage("frmSNeLearners", Err.Description, "Get Data Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    Private Sub GetColumns()
        ' vtotal(level) becomes 1 for each level that has enrolment rows. Any level left at 0 has
        ' its column locked below.
        Array.Clear(vtotal, 0, vtotal.Length)
        Dim rs As ADODB.Recordset = New ADODB.Recordset
        rs.Open("SELECT tbl_Learner_Enrolled.NatEmis, Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & gCaptureCD & " and DataYear =" & gYear & " GROUP BY tbl_Learner_Enrolled.NatEmis,  tbl_Learner_Enrolled.LevelCD", cn)
        Dim i As Short
        ' With no enrolment totals at all, saving is disabled and every one of the ten level
        ' columns is locked, because no flag is set.
        If rs.EOF Then
            Call UserMessage("You cannot continue as you have not entered your control totals in Question 2.3")
            cmdSave.Enabled = False
        End If
        Do While Not rs.EOF
            vtotal(CInt(rs.Fields("levelCD").Value)) = 1
            rs.MoveNext()
        Loop
        rs.Close()
        For i = 1 To 10
            If vtotal(i) = 0 Then
                ' Block mode with Col and Col2 both set to i + 1 selects the column for level i,
                ' so the default colour and the lock apply to that column.
                gridSNE.BlockMode = True
                gridSNE.Col = i + 1
                gridSNE.Col2 = i + 1
                gridSNE.BackColor = GetDefaultBackColor()
                gridSNE.Lock = True
                gridSNE.BlockMode = False
            End If
        Next i
    End Sub

    Private Sub gridSNE_KeyPressEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridSNE.KeyPressEvent
        ' Any keystroke in the grid marks the form as having unsaved changes.
        Me.cmdSave.BackColor = System.Drawing.Color.Yellow
    End Sub

End Class

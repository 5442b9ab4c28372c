' Captures, by education level and age, the number of learners with gender code 2 in a spreadsheet
' grid and stores them in tbl_Learner_AgePromotion. On load the connection is opened, GetColumns
' locks the level columns that have no enrolment totals, and GetLearnersPromoted then fills the
' grid from saved rows. Saving replaces every stored row for the current EMIS number, capture ID,
' gender and year with the grid's non-empty cells. Grid rows and columns map to ages and levels by
' fixed offsets, and loading and saving must keep those offsets in step.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Threading.Thread
Imports System
Imports System.Drawing
Imports Microsoft.Win32
Imports System.Threading
Public Class frmLearnerInfo5_2

    Dim rs As Recordset
    ''' <summary>
    ''' Indexed by level code, and only indexes 1 to 4 are set or read; a 1 means that level has
    ''' enrolment totals and its grid column stays editable.
    ''' </summary>
    Dim vtotal(5) As Short 'To check if ENROL columns are not blank as we do not want to make available nonexistent columns

    Private Sub frmLearnerInfo5_2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The navigation buttons clear this flag, so closing the window ends the application
        ' only if none of them was used.
        closeApplicationFlag = True

        Call EnumerateYearAge(gridpromoted, 7, 1, 7)

        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        ' Header rows 1 and 2 hold the EMIS number and title; they are hidden at the end of Load
        ' and shown only while printing.
        gridpromoted.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridpromoted.SetText(1, 2, "Student Information")

        ' Both queries below use this connection, so OpenCon must come first.
        OpenCon()
        GetColumns()
        GetLearnersPromoted()

        gridpromoted.Row = 1
        gridpromoted.RowHidden = True
        gridpromoted.Row = 2
        gridpromoted.RowHidden = True
    End Sub

    Private Sub frmLearnerInfo5_2_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim k As Short
        ' Clears the form-level level flags so that a later load of the same instance starts with
        ' no level marked.
        For k = 1 To 4
            vtotal(k) = 0
        Next

        CloseCon()

        If closeApplicationFlag Then Application.Exit()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        SavelearnersPromoted()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False
        ' The form navigates away only when CheckSaveButton, given the Save button whose yellow
        ' colour marks unsaved edits, returns True.
        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo6.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            Call frmLearnerInfo5.Show()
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

        'Check if there is a printer available for printing
        Dim Printer As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim response As DialogResult

        Try
            Dim pdoc As New System.Drawing.Printing.PrintDocument
            Dim dlgSettings As New System.Windows.Forms.PrintDialog
            dlgSettings.Document = pdoc

            ' Only an OK from the dialog prints; pdoc is not passed to PrintSheet, which prints
            ' the grid itself.
            If dlgSettings.ShowDialog = DialogResult.OK Then

                ' Shows the header rows so the printout carries the EMIS number and title, then
                ' hides them again after printing.
                gridpromoted.Row = 1
                gridpromoted.RowHidden = False
                gridpromoted.Row = 2
                gridpromoted.RowHidden = False

                gridpromoted.PrintSheet()

                gridpromoted.Row = 1
                gridpromoted.RowHidden = True
                gridpromoted.Row = 2
                gridpromoted.RowHidden = True

                Exit Sub
            End If
            If response = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo5_2", Err.Description, "Print Routine", Err.Number)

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

            ' Removing the stored set first makes the inserts below a full replacement rather than
            ' a source of duplicates, so cells cleared in the grid also vanish from the table.
            cn.Execute("Delete from tbl_Learner_AgePromotion Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and gendercd = 2 and DataYear =" & gYear)


            ' Grid rows 7 to 49 map to ages 15 to 57 through age = row + 8, the inverse of row =
            ' Age - 8 in GetLearnersPromoted.
            For row = 7 To 49
                age = row + 8

                ' Columns 2 to 5 hold levels 1 to 4, the same columns that GetColumns may lock.
                For col = 2 To 5
                    quantity = Nothing
                    genderCD = 2
                    levelCD = col - 1
                    ' A value in column 3, row 10 saves as level 2, age 18.
                    Call gridpromoted.GetText(col, row, quantity)

                    ' An empty cell leaves quantity as Nothing and produces no row.
                    If Not quantity Is Nothing Then

                        Dim insertCommand As New ADODB.Command
                        insertCommand.ActiveConnection = cn
                        insertCommand.CommandText = "INSERT INTO tbl_Learner_AgePromotion(NatEMIS,CaptureCD,ProvinceCD,Age,levelCD,GenderCD,Quantity,DataYear)" & "VALUES (?,?,?,?,?,?,?,?)"
                        Dim recordsAffected As Object = Nothing
                        ' Values bind by position: levelCD is the grid column minus 1 (levels 1
                        ' to 4), GenderCD is always 2, and Quantity is the cell value.
                        Dim insertValues As Object = New Object() {gEmisnumber, gcaptureCD, gProvCD, age, levelCD, genderCD, quantity, gYear}
                        insertCommand.Execute(recordsAffected, insertValues)

                    End If
                Next
            Next

            ' Reached only if every insert succeeds; an exception skips both the colour reset and
            ' the log entry, so the button stays yellow.
            cmdSave.BackColor = System.Drawing.SystemColors.Control
            SaveLogData(g_user, g_usercode, "tbl_Learner_AgePromotion", gEmisnumber, Now())

        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo5_2", Err.Description, "SaveAgeSNEFemale Routine", Err.Number)
        End Try
    End Sub

    Private Sub GetLearnersPromoted()

        Try
            rs = New ADODB.Recordset
            ' Reads the same key set that SavelearnersPromoted deletes and rewrites.
            rs.Open("SELECT * from tbl_Learner_AgePromotion Where  NatEMIS = " & gEmisnumber & " and gendercd = 2 and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn)
            Do While rs.EOF = False

                Dim Gender As Short
                Dim MyLevel As Short
                Dim col As Short
                Dim row As Short

                Gender = Trim(rs("Gendercd").Value)
                MyLevel = Trim(rs("LevelCD").Value)
                ' For example, a record with LevelCD 3 and Age 20 lands in column 4, grid row 12,
                ' which saving maps back to level 3, age 20.
                col = rs("LevelCD").Value + 1
                row = rs("Age").Value - 8  'We subtract 8 from full age as we are starting on 9 so we must have age 1 starting at 1 instead of 9

                ' Null or zero quantities leave the cell blank.
                If Not (IsDBNull(rs("Quantity").Value)) Then
                    If Val(rs("Quantity").Value) <> 0 Then
                        Call gridpromoted.SetText(col, row, rs("Quantity").Value)

                    End If
                End If

                rs.MoveNext()
            Loop

            rs.Close()

        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo5_2", Err.Description, "Get Data Routine", Err.Number)
        End Try
    End Sub

    Private Sub GetColumns()
        'This routine checks to see which columns were filled on the enrolment screen and unlocks only them
        'i.e if user make 4 columns only 4 must be available, so letting a user continue with blank columns will result in incomplete records
        'Reason being that each column represents an age which if it is not entered, it doe not mean 0

        Dim rs As Recordset

        rs = New ADODB.Recordset
        ' Sums enrolment per level for this school, capture and year; only which levels return a
        ' row is used, not the totals.
        rs.Open("SELECT tbl_Learner_Enrolled.NatEmis,  Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear & " GROUP BY tbl_Learner_Enrolled.NatEmis,  tbl_Learner_Enrolled.LevelCD", cn)

        ' When there is no enrolment at all, Save is disabled, and the loop below then locks all
        ' four level columns.
        If rs.EOF Then
            Dim myMessage As String
            myMessage = "You cannot continue as you have not entered your control totals in Question 2.3"
            Call UserMessage(myMessage)
            cmdSave.Enabled = False
        End If

        Do While rs.EOF = False
            ' Levels 5 and above have no grid column here and are ignored.
            If rs("levelCD").Value < 5 Then
                vtotal(rs("levelCD").Value) = 1
            End If
            rs.MoveNext()
        Loop
        rs.Close()

        'Check if there are no numbers
        Dim k As Short

        For k = 1 To 4
            If vtotal(k) = 0 Then
                ' Column k + 1 holds level k, so a level without enrolment totals has its column
                ' locked and drawn in the default back colour.
                gridpromoted.Col = k + 1
                gridpromoted.Lock = True
                gridpromoted.BackColor = GetDefaultBackColor
            End If
        Next


    End Sub

    Private Sub gridpromoted_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridpromoted.KeyPressEvent
        ' Marks unsaved edits; a successful save resets the button to the system Control colour.
        cmdSave.BackColor = System.Drawing.Color.Yellow
    End Sub

    Private Sub frmLearnerInfo5_2_MaximizedBoundsChanged(sender As Object, e As EventArgs) Handles Me.MaximizedBoundsChanged

    End Sub
End Class

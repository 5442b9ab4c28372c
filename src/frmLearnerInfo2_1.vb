' Captures learner headcounts by race, gender and level in a spreadsheet grid. It loads them from
' tbl_Learner_Race for the current school, capture and year, and saves them back after checking
' that each level's male and female totals match the headcounts entered earlier. On load the form
' opens the shared connection, fills the grid through GetRace and locks level columns whose vtotal
' entry is zero; Save runs Audit and then SaveRace. Grid rows 6 to 15 hold five races in
' male/female pairs, and columns 3 to 12 hold levels 1 to 10. SaveRace and GetRace both depend on
' this layout.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic
Public Class frmLearnerInfo2_1
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Recordset used by GetRace to read the stored counts; GetRace closes it after the read loop.
    ''' </summary>
    Private rs As Recordset
        Private Sub frmLearnerInfo2_1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

            ' Starts True so that closing the window directly ends the application in FormClosed.
            ' The navigation buttons set it to False before they dispose the form.
            closeApplicationFlag = True
            'Set up parent screen and user interaction screen size and location
            With Me
                .Left = CInt((Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2)
                .Top = CInt((Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2)
                .Text = gYear.ToString + " " + gInstType + " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
            End With


            gridRace.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
            gridRace.SetText(1, 2, "Student Information")


            'Open database connection
            OpenCon()

            ''get subtotals
            GetLevelTotals(Me)


            'Get the Race sunmary
            GetRace()

            'one Set up screen totals
            gridRace.SetActiveCell(3, 6) 'Set on the first input cell


            ' Level i sits in grid column i + 2. A level with a zero vtotal gets a locked, grey
            ' column, and that column is passed to ClearLockedColumns for rows 6 to 16.
            For i As Int16 = 1 To 10
                If vtotal(i) = 0 Then
                    gridRace.Col = i + 2
                    gridRace.Lock = True
                    gridRace.BackColor = Color.FromArgb(223, 223, 223)
                    ClearLockedColumns(gridRace, 6, gridRace.Col, 16, gridRace.Col)
                End If
            Next
            ' Rows 1 and 2 carry the EMIS number and the title. They stay hidden on screen and are
            ' shown only while printing.
            gridRace.Row = 1
            gridRace.RowHidden = True
            gridRace.Row = 2
            gridRace.RowHidden = True

    End Sub

	Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim Answer As String

        ' Audit has to pass before SaveRace runs, because SaveRace deletes the stored rows before
        ' inserting new ones.
        If Not Audit() Then
            Answer = "Your total does not balance with the headcount total for this level entered in Question 2.3" & vbCrLf & _
               "You cannot save your data unless your totals balance."
            UserMessage(Answer)
            Exit Sub
        End If


        'Save the data
        SaveRace()

	End Sub

    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        ' Cleared before Dispose so that FormClosed does not call Application.Exit while moving to
        ' another form.
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) Then
            frmLearnerInfo3.Show()
            Me.Dispose()
        End If

    End Sub

    Private Sub cmdPrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) Then
            frmLearnerInfo2.Show()
            Me.Dispose()
        End If

    End Sub

    Private Sub cmdMenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If

    End Sub

    Private Sub cmdPrintPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintPage.Click
        ' Create a PrintDocument object.
        Try

            Dim printDocument1 As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument()

            ' Create a PrintDialog object and set its associated document to the PrintDocument object.
            Dim PrintDialog1 As PrintDialog = New PrintDialog()

            PrintDialog1.Document = printDocument1

            Dim result As System.Windows.Forms.DialogResult

            If PrintDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' The header rows are unhidden only for the print job and hidden again straight
                ' afterwards.
                gridRace.Row = 1
                gridRace.RowHidden = False
                gridRace.Row = 2
                gridRace.RowHidden = False

                gridRace.PrintOrientation = FPSpread.PrintOrientationConstants.PrintOrientationLandscape
                gridRace.PrintSheet()

                gridRace.Row = 1
                gridRace.RowHidden = True
                gridRace.Row = 2
                gridRace.RowHidden = True
            ElseIf result = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If


        Catch ex As Exception

            ErrorMessage("frmLearnerInfo2_1", Err.Description, "Print Routine", Err.Number)


        End Try

    End Sub

    Private Sub SaveRace()

        Try

            Dim raceCD As Short
            Dim genderCD As Short
            Dim col As Short
            Dim levelCD As Object
            ' Removes every non-LSEN row for this school, capture and year first, so a save
            ' replaces the stored set rather than adding to it. Cells left blank end up with no
            ' row at all.
            cn.Execute("Delete from tbl_Learner_Race Where LSEN_YN = No and  NatEMIS =" & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear)


            Dim nHeadcount As Object
            Dim row As Short
            For row = 6 To 15
                ' Rows map in pairs to races 1 to 5, with the even row as male and the odd row as
                ' female. For example, row 9 gives race 2, gender 2, and column 5 gives level 3.
                Select Case row
                    Case 6, 7
                        raceCD = 1
                    Case 8, 9
                        raceCD = 2
                    Case 10, 11
                        raceCD = 3
                    Case 12, 13
                        raceCD = 4
                    Case 14, 15
                        raceCD = 5
                End Select
                Select Case row
                    Case 6, 8, 10, 12, 14 'Male
                        genderCD = 1
                    Case Else
                        genderCD = 2
                End Select
                For col = 3 To 12

                    ' Reset before each read so that a blank cell leaves Nothing and is skipped,
                    ' instead of repeating the previous cell's value.
                    nHeadcount = Nothing
                    levelCD = col - 2
                    gridRace.GetText(col, row, nHeadcount)
                    If Not IsNothing(nHeadcount) Then
                        ' LSEN_YN is written as 0, the non-LSEN flag that the delete above and
                        ' GetRace filter on as No.
                        cn.Execute("INSERT INTO tbl_Learner_Race(NatEMIS,CaptureCD,ProvinceCD,RaceCD,GenderCD,LevelCD,LSEN_YN,Quantity,DataYear)VALUES (" & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & raceCD & "," & genderCD & "," & levelCD & " ,0," & CInt(nHeadcount) & "," & gYear & ")")
                    End If
                Next
            Next


            ' Returning the button to the normal control colour shows that the grid no longer
            ' holds unsaved key presses.
            cmdSave.BackColor = System.Drawing.SystemColors.Control
            SaveLogData(g_user, g_usercode, "tbl_Learner_Race", gEmisnumber, Now)

        Catch ex As Exception

            ErrorMessage("frmLearnerInfo2_1", Err.Description, "SaveRaceNotSNE Routine", Err.Number)

        End Try

    End Sub

    Private Sub GetRace()

        'Poulate grid
        Dim col As Short

        Dim row As Short

        Try

            rs = New Recordset

            rs.Open("SELECT * FROM tbl_Learner_Race Where LSEN_YN = No and  NatEMIS =" & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear, cn)

            Do While Not rs.EOF

                ' This is the inverse of the mapping in SaveRace. For example, RaceCD 2, GenderCD
                ' 2 and LevelCD 3 give row 2*2 + 2 + 3 = 9 and column 5.
                col = Val(rs.Fields("LevelCD").Value) + 2

                row = (2 * Val(rs.Fields("RaceCD").Value)) + Val(rs.Fields("Gendercd").Value) + 3
                ' Null or zero quantities are left blank in the grid rather than shown as 0.
                If Not IsDBNull(rs.Fields("Quantity").Value) AndAlso (rs.Fields("Quantity").Value.ToString.Trim <> "0") Then
                    gridRace.SetText(col, row, rs.Fields("Quantity").Value)
                End If

                rs.MoveNext()

            Loop
            rs.Close()

        Catch ex As Exception

            ErrorMessage("frmLearnerInfo2_1", Err.Description, "GetRaceNotSNE Routine", Err.Number)

        End Try


    End Sub

    Private Sub frmLearnerInfo2_1_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim i As Int16

        ' Clears the shared vtotal level totals so the next form starts from zero.
        For i = 1 To 10
            vtotal(i) = 0
        Next i

        CloseCon()

        ' Ends the application only when closeApplicationFlag is still True from load, meaning no
        ' navigation button closed the form.
        If closeApplicationFlag = True Then Application.Exit()


    End Sub


    Private Sub gridRace_KeyPressEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridRace.KeyPressEvent
        ' Any key press in the grid turns Save yellow to flag unsaved edits; SaveRace restores the
        ' colour.
        cmdSave.BackColor = Color.Yellow
    End Sub

    Private Function Audit() As Boolean

        Dim nHeadcount_M As Integer
        Dim nHeadcount_F As Integer
        Dim vheadcountNSNE As Object
        'Populate arrays with totals
        SetTotals_2p3()

        ' Checks each level column in turn (i = 1 to 10, which is grid column i + 2) and stops at
        ' the first level whose sums differ from the totals set by SetTotals_2p3.
        For i As Byte = 1 To 10

            nHeadcount_M = 0
            nHeadcount_F = 0

            'get the totals first

            For j As Byte = 6 To 15  'columns in spreel
                If j Mod 2 = 0 Then 'even columns
                    vheadcountNSNE = Nothing
                    gridRace.GetText(i + 2, j, vheadcountNSNE)
                    ' CInt of an unset value gives 0, so blank cells add nothing to the sums.
                    nHeadcount_M = nHeadcount_M + CInt(vheadcountNSNE)
                Else
                    vheadcountNSNE = Nothing
                    gridRace.GetText(i + 2, j, vheadcountNSNE)
                    nHeadcount_F = nHeadcount_F + CInt(vheadcountNSNE)
                End If
            Next

            ' Levels 1 to 10 are compared with the L1 to L4, G10 to G12, SS, OC and SD totals in
            ' that order. A mismatch in either gender fails the whole audit.
            Select Case i
                Case 1
                    If nHeadcount_M <> L1M Or nHeadcount_F <> L1F Then Return False
                Case 2
                    If nHeadcount_M <> L2M Or nHeadcount_F <> L2F Then Return False
                Case 3
                    If nHeadcount_M <> L3M Or nHeadcount_F <> L3F Then Return False
                Case 4
                    If nHeadcount_M <> L4M Or nHeadcount_F <> L4F Then Return False
                Case 5
                    If nHeadcount_M <> G10M Or nHeadcount_F <> G10F Then Return False
                Case 6
                    If nHeadcount_M <> G11M Or nHeadcount_F <> G11F Then Return False
                Case 7
                    If nHeadcount_M <> G12M Or nHeadcount_F <> G12F Then Return False
                Case 8
                    If nHeadcount_M <> SSM Or nHeadcount_F <> SSF Then Return False
                Case 9
                    If nHeadcount_M <> OCM Or nHeadcount_F <> OCF Then Return False
                Case 10
                    If nHeadcount_M <> SDM Or nHeadcount_F <> SDF Then Return False
                Case Else
                    Return False

            End Select

        Next

        Return True

    End Function

End Class

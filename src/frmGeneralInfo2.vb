' Shows and saves the second general-information page of the annual survey for the school in
' gEmisnumber, using one spreadsheet grid, gridTimes, whose cell positions stand for questions. On
' load it opens the shared connection and fills the grid from tbl_Time_Operational,
' tbl_Duration_Operational, tbl_Annual_Fee and tbl_general_information; the close handler shuts
' that connection. Save checks the answers in question order, stops at the first gap and marks
' cmdSave yellow, then deletes the old rows, re-inserts the operational and fee rows and updates
' the general-information row. Edits to the yes/no cells in rows 4 and 15 unlock or clear their
' follow-up rows, and the navigation buttons clear closeApplicationFlag so only a plain window
' close exits the program.
Option Strict Off
Option Explicit On

Public Class frmGeneralInfo2
    Inherits System.Windows.Forms.Form
	''' <summary>
	''' Recordset shared by GetTimeOperational, GetDurationOperational and GetAnnualFee. Each of
	''' them assigns a new one, reads it and closes it on success, so nothing should rely on it
	''' between calls.
	''' </summary>
	Dim rs As ADODB.Recordset
	
	Private Sub frmGeneralInfo2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' While this flag stays True, closing the window ends the whole program. Every button
		' that leaves the page clears it first.
		closeApplicationFlag = True
		
		' Centres the form on the primary screen's working area. With a 1920-wide area and an
		' 800-wide form, Left = (1920 - 800) / 2 = 560.
		Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
		Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
		
		Me.Text = gYear.ToString() + " " + gInstType + " Annual Survey [GENERAL INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        ' Opens the connection cn that every query and save on this page uses; FormClosed calls
        ' CloseCon to release it.
        OpenCon()

        ' Rows 1 and 2 carry the EMIS number and page title for the printed sheet. They stay
        ' hidden on screen and are shown only around PrintSheet in cmdPrintPage_Click.
        gridTimes.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridTimes.Row = 1
        gridTimes.RowHidden = True
        gridTimes.SetText(1, 2, "General Information")
        gridTimes.Row = 2
        gridTimes.RowHidden = True

        Try
            Dim rsGeneralinfo As New ADODB.Recordset
            ' Each loader catches its own errors, so a failure in one still lets the rest of the
            ' page fill. Their queries filter by year and capture ID, while the
            ' general-information read below filters by EMIS number alone.
            GetTimeOperational()
            GetDurationOperational()
            GetAnnualFee()
            
            ' Puts the cursor on the first question cell, column 9 row 3.
            gridTimes.SetActiveCell(9, 3)

            rsGeneralinfo.Open("Select AdminComputer, PedagogicalComputer, InternetAccess, ComputerCount, Longitude, Latitude, Electricity, ImprovedToilets, ToiletsMale, ToiletsFemale, UsableMale, UsableFemale, DrinkingWater, Handwashing, AdaptedInfrastructure, LifeSkills from tbl_general_information where natemis = " & gEmisnumber, cn)

            ' Only the first matching row is read, and each field is copied only when it is not
            ' NULL, so a NULL keeps whatever the cell already shows.
            If Not rsGeneralinfo.EOF Then
                
                If Not IsDBNull(rsGeneralinfo.Fields("AdminComputer").Value) Then
                    gridTimes.SetText(9, 3, rsGeneralinfo.Fields("AdminComputer").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("PedagogicalComputer").Value) Then
                    gridTimes.SetText(9, 4, rsGeneralinfo.Fields("PedagogicalComputer").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("ComputerCount").Value) Then
                    gridTimes.SetText(9, 5, rsGeneralinfo.Fields("ComputerCount").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("InternetAccess").Value) Then
                    gridTimes.SetText(9, 6, rsGeneralinfo.Fields("InternetAccess").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("Electricity").Value) Then
                    gridTimes.SetText(9, 13, rsGeneralinfo.Fields("Electricity").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("ImprovedToilets").Value) Then
                    gridTimes.SetText(9, 15, rsGeneralinfo.Fields("ImprovedToilets").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("ToiletsMale").Value) Then
                    gridTimes.SetText(9, 16, rsGeneralinfo.Fields("ToiletsMale").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("ToiletsFemale").Value) Then
                    gridTimes.SetText(9, 17, rsGeneralinfo.Fields("ToiletsFemale").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("UsableMale").Value) Then
                    gridTimes.SetText(9, 18, rsGeneralinfo.Fields("UsableMale").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("UsableFemale").Value) Then
                    gridTimes.SetText(9, 19, rsGeneralinfo.Fields("UsableFemale").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("DrinkingWater").Value) Then
                    gridTimes.SetText(9, 21, rsGeneralinfo.Fields("DrinkingWater").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("Handwashing").Value) Then
                    gridTimes.SetText(9, 22, rsGeneralinfo.Fields("Handwashing").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("AdaptedInfrastructure").Value) Then
                    gridTimes.SetText(9, 23, rsGeneralinfo.Fields("AdaptedInfrastructure").Value)
                End If
                If Not IsDBNull(rsGeneralinfo.Fields("LifeSkills").Value) Then
                    gridTimes.SetText(9, 24, rsGeneralinfo.Fields("LifeSkills").Value)
                End If

                ' Coordinates live in column 6, rows 33 and 34, not in answer column 9 like the
                ' fields above. cmdSave_Click reads them back from the same cells.
                If Not IsDBNull(rsGeneralinfo.Fields("Longitude").Value) Then
                    gridTimes.SetText(6, 33, rsGeneralinfo.Fields("Longitude").Value)
                End If

                If Not IsDBNull(rsGeneralinfo.Fields("Latitude").Value) Then
                    gridTimes.SetText(6, 34, rsGeneralinfo.Fields("Latitude").Value)
                End If

            End If

            rsGeneralinfo.Close()

        Catch ex As Exception
            ' Any error in this block, including a failed Open, shows the full exception text. The
            ' three loaders above have already filled what they could.
            MessageBox.Show(ex.ToString)
        End Try

    End Sub

    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click

        closeApplicationFlag = False
        ' The page changes only when CheckSaveButton returns True. Otherwise the form stays open
        ' with the flag already cleared.
        If CheckSaveButton(cmdSave, Me) Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If
    End Sub

	Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
		
		closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) Then
            ' Close raises FormClosed, which closes the connection. The flag is already False
            ' there, so the program keeps running and frmStaff is shown next.
            Me.Close()
            frmStaff.Show()

        End If

    End Sub
	
	Private Sub cmdPrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrevious.Click
		
		closeApplicationFlag = False

        If CheckSaveButton(cmdSave, Me) Then
            Me.Dispose()
            frmGeneralInfo1.Show()

		End If
		
	End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Try

            Dim PrintDoc As New System.Drawing.Printing.PrintDocument
            Dim Response As DialogResult
            Dim PrintDialog1 As New PrintDialog
            PrintDialog1.Document = PrintDoc

            ' The dialog only gates printing; the grid's own PrintSheet call below produces the
            ' output.
            If PrintDialog1.ShowDialog = DialogResult.OK Then


                ' Header rows 1 and 2 are unhidden only for the printout and hidden again right
                ' after PrintSheet, so the screen view is unchanged.
                gridTimes.Row = 1
                gridTimes.RowHidden = False
                gridTimes.Row = 2
                gridTimes.RowHidden = False


                gridTimes.PrintOrientation = FPSpread.PrintOrientationConstants.PrintOrientationLandscape

                gridTimes.PrintSheet()
                gridTimes.Row = 1
                gridTimes.RowHidden = True
                gridTimes.Row = 2

                gridTimes.RowHidden = True

            ElseIf Response = DialogResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception

            ErrorMessage("frmGeneralInfo2", Err.Description, "Print Routine", Err.Number)

        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        Try
            Dim Answer1 As Object
            Dim Answer2 As Object
            Dim Answer3 As Object
            Dim Answer4 As Object
            Dim Answer5 As Object
            Dim Answer6 As Object
            Dim Answer7 As Object
            Dim Answer8 As Object
            Dim Answer9 As Object
            Dim Answer10 As Object
            Dim Answer11 As Object
            Dim Answer12 As Object
            Dim Answer13 As Object
            Dim Answer14 As Object
            Dim Answer15 As Object
            Dim Answer16 As Object
            Dim Answer17 As Object
            Dim Answer18 As Object
            Dim Answer19 As Object
            Dim Answer20 As Object
            Dim strsql As String
            Dim Answer_CM As Object
            Dim Answer_OD As Object

            ' Each answer holder starts as Nothing before its GetText. Holder numbers do not
            ' follow grid rows: Answer1 reads row 21, Answer2 row 19, Answer7 row 34 and Answer19
            ' row 33. Check the GetText call before changing one.
            Answer1 = Nothing
            Answer2 = Nothing
            Answer3 = Nothing
            Answer4 = Nothing
            Answer5 = Nothing
            Answer6 = Nothing
            Answer7 = Nothing
            Answer8 = Nothing
            Answer9 = Nothing
            Answer10 = Nothing
            Answer11 = Nothing
            Answer12 = Nothing
            Answer13 = Nothing
            Answer14 = Nothing
            Answer15 = Nothing
            Answer16 = Nothing
            Answer17 = Nothing
            Answer18 = Nothing
            Answer19 = Nothing
            Answer20 = Nothing

            ' The checks run in question order, and each one ends the save at the first gap and
            ' turns cmdSave yellow so the page still counts as unsaved. Val turns an empty or
            ' non-numeric answer into 0, so a 0 is treated like a blank.
            gridTimes.GetText(9, 3, Answer3)

            If Answer3 = Nothing Or Val(Answer3) = 0 Then
                UserMessage("You must complete Question 1.23.1 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 4, Answer4)

            If Answer4 = Nothing Or Val(Answer4) = 0 Then
                UserMessage("You must complete Question 1.23.2 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 5, Answer5)

            ' The computer count in row 5 is required only when row 4 is 1. This matches
            ' gridTimes_EditChange, which unlocks row 5 for answer 1 and clears and locks it for
            ' answer 2.
            If Answer4 = 1 And (Answer5 = Nothing Or Answer5 = 0) Then
                UserMessage("You must complete Question 1.23.3 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 6, Answer6)

            If Answer6 = Nothing Or Val(Answer6) = 0 Then
                UserMessage("You must complete Question 1.24 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If


            gridTimes.GetText(3, 8, Answer8)
            gridTimes.GetText(6, 8, Answer18)
            gridTimes.GetText(9, 8, Answer9)


            ' Only Is Nothing is tested here. Unlike the other checks, a zero in rows 3, 6 or 9 of
            ' column 8 passes.
            If Answer8 Is Nothing Or Answer18 Is Nothing Or Answer9 Is Nothing Then
                UserMessage("You must complete all questions in Question 1.25 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If


            gridTimes.GetText(9, 10, Answer_OD)
            gridTimes.GetText(9, 11, Answer_CM)

            ' Days in row 10 and hours in row 11 must both be non-zero; either one being 0 or
            ' blank stops the save.
            If Val(Answer_OD) = 0 Or Val(Answer_CM) = 0 Then
                UserMessage("You must complete all questions in Question 1.26 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 13, Answer13)

            If Answer13 = Nothing Or Val(Answer13) = 0 Then
                UserMessage("You must complete Question 1.27 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 15, Answer14)

            If Answer14 = Nothing Or Val(Answer14) = 0 Then
                UserMessage("You must complete Question 1.28 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 16, Answer15)
            gridTimes.GetText(9, 17, Answer16)

            ' When toilets are answered 1, the counts in rows 16 and 17 must not add up to zero.
            ' Values 3 and blank give 3 + 0 = 3 and pass, while blank and blank give 0 and stop.
            ' Rows 18 and 19 are read below but not checked.
            If Answer14 = 1 And (IIf(Answer15 Is Nothing, 0, Answer15) + IIf(Answer16 Is Nothing, 0, Answer16)) = 0 Then
                UserMessage("You must complete all questions in Question 1.29 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 18, Answer17)
            gridTimes.GetText(9, 19, Answer2)

            gridTimes.GetText(9, 21, Answer1)

            If Answer1 = Nothing Or Val(Answer1) = 0 Then
                UserMessage("You must complete Question 1.31 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 22, Answer10)

            If Answer10 = Nothing Or Val(Answer10) = 0 Then
                UserMessage("You must complete Question 1.32 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 23, Answer11)

            If Answer11 = Nothing Or Val(Answer11) = 0 Then
                UserMessage("You must complete Question 1.33 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            gridTimes.GetText(9, 24, Answer12)

            If Answer12 = Nothing Or Val(Answer12) = 0 Then
                UserMessage("You must complete Question 1.34 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If


            gridTimes.GetText(6, 33, Answer19)
            gridTimes.GetText(6, 34, Answer7)


            ' Longitude must be above 15.999999 and at most 33, and latitude must lie strictly
            ' between -35.000001 and -21.999999. For example, 28.2 and -25.7 pass, 34 fails the
            ' longitude test and -21.5 fails the latitude test.
            If Val(Answer19) = 0 Or Val(Answer7) = 0 Then
                UserMessage("You must complete all questions in Question 1.36 to continue")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            ElseIf (Answer19 <= 15.999999 Or Answer19 > 33) Then
                UserMessage("Longitude value must be between 16 and 33")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            ElseIf (Answer7 <= (-35.000001) Or Answer7 >= (-21.999999)) Then
                UserMessage("Latitude value must be between -35 and -22")
                cmdSave.BackColor = Color.Yellow
                Exit Sub
            End If

            ' SAVE CENTRE MANAGEMENT INFO

            DeleteRec("tbl_CentreManagement", 2, "")

            ' delete any existing rows or values from the tbl_duration_operational table

            DeleteRec("tbl_Duration_operational", 2, "")

            ' delete any existing rows or values from the tbl_Time_operational table

            DeleteRec("tbl_Time_Operational", 2, "")

            ' delete any existing rows or values from the tbl_Annual_Fee table

            DeleteRec("tbl_Annual_Fee", 2, "")

            ' These inserts rely on the DeleteRec calls above having run first, since each Save
            ' routine only adds rows. None of the three catches and swallows errors, so a failure
            ' lands in the Catch below and the Update is skipped. SaveTimeOperational shows its
            ' own message before rethrowing.
            SaveTimeOperational()
            SaveDurationOperational()
            SaveAnnualFees()

            'SAVE General Info to tbl_General_Information
            strsql = "Update tbl_general_Information set AdminComputer = " & Val(Answer3) & ", PedagogicalComputer = " & Val(Answer4) _
            & ", ComputerCount = " & Val(IIf(Answer5 Is Nothing, 0, Answer5)) & ", InternetAccess = " & Val(Answer6) & ", Electricity = " & Val(Answer13) _
            & ", ImprovedToilets = " & Val(Answer14) & ", ToiletsMale = " & Val(IIf(Answer15 Is Nothing, 0, Answer15)) & ", ToiletsFemale = " _
            & Val(IIf(Answer16 Is Nothing, 0, Answer16)) & ", UsableMale = " & Val(IIf(Answer17 Is Nothing, 0, Answer17)) & ", UsableFemale = " & Val(IIf(Answer2 Is Nothing, 0, Answer2)) _
            & ", DrinkingWater = " & Val(Answer1) & ", Handwashing = " & Val(Answer10) _
            & ", AdaptedInfrastructure = " & Val(Answer11) & ", LifeSkills = " & Val(Answer12) _
            & ", Longitude = " & Val(CStr(Answer19).Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture) _
            & ", Latitude = " & Val(CStr(Answer7).Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture) & " where natemis = " & gEmisnumber

            ' A comma in a coordinate is turned into a dot before Val, since Val reads only a dot
            ' as the decimal point. The result is written with the invariant culture so the SQL
            ' always has a dot: "28,5" becomes 28.5. Optional counts that are Nothing are written
            ' as 0.
            cn.Execute(strsql)

        Catch ex As Exception
            ' Any failure in the save, including one in the insert routines, turns cmdSave yellow
            ' again, even if SaveAnnualFees has already reset it.
            cmdSave.BackColor = Color.Yellow
            ErrorMessage("frmGeneralInfo2", Err.Description, "Save Data Routine", Err.Number)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Fills column 29 with one fee per row, putting LevelCD n in grid row n + 1. LevelCD 1 goes to
    ''' row 2, matching SaveAnnualFees, which saves row r as level r - 1.
    ''' </summary>
    Private Sub GetAnnualFee()
        Try
            rs = New ADODB.Recordset
            rs.Open("SELECT * FROM tbl_Annual_Fee where NatEMIS =" & gEmisnumber & " and DataYear =" & gYear & " and captureCD = " & gcaptureCD, cn)
            Do While Not rs.EOF
                Dim row As Int16 = rs.Fields("LevelCD").Value + 1
                gridTimes.SetText(row, 29, rs.Fields("Fee").Value.ToString())
                rs.MoveNext()
            Loop
            rs.Close()

        Catch ex As Exception
            ErrorMessage("frmGeneralInfo2", Err.Description, "Get Annual Fee Routine", Err.Number)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Reads only the first matching row and puts days in row 10 and hours in row 11 of column 9,
    ''' the cells the save checks for question 1.26.
    ''' </summary>
    Private Sub GetDurationOperational()

        Try
            rs = New ADODB.Recordset
            rs.Open("SELECT * FROM tbl_Duration_Operational where NatEMIS =" & gEmisnumber & " and DataYear =" & gYear & " and captureCD = " & gcaptureCD, cn)
            If Not rs.EOF Then
                gridTimes.SetText(9, 10, rs.Fields("DaysOperational").Value)
                gridTimes.SetText(9, 11, rs.Fields("HoursOperational").Value)
            End If
            rs.Close()

        Catch ex As Exception
            ErrorMessage("frmGeneralInfo2", Err.Description, "GetTimeOperational Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    Private Sub frmGeneralInfo2_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Runs on every close, including cmdNext's Me.Close, so the connection opened in Load is
        ' released whether or not the program then exits.
        CloseCon()
        ' Cleared by every button that leaves the page, so after a page move the program keeps
        ' running.
        If closeApplicationFlag Then
            Application.Exit()
        End If

    End Sub

	''' <summary>
	''' Puts the active cell on column 9 row 3, the same start cell that Load sets.
	''' </summary>
	Private Sub gridTimes_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		
		gridTimes.SetActiveCell(9, 3)
		
	End Sub

    ''' <summary>
    ''' Writes one row with days from row 10 and hours from row 11 of column 9. Days go through Val
    ''' as a number, while hours are stored as quoted text after safesql. There is no Try, so errors
    ''' go to cmdSave_Click's handler.
    ''' </summary>
    Private Sub SaveDurationOperational()

        Dim hoursOperational As Object
        Dim daysOperational As Object


        daysOperational = Nothing
        hoursOperational = Nothing


        gridTimes.GetText(9, 10, daysOperational)
        gridTimes.GetText(9, 11, hoursOperational)

        cn.Execute("INSERT INTO tbl_Duration_Operational(NatEMIS,CaptureCD,ProvinceCD,DaysOperational,HoursOperational,DataYear)VALUES (" _
                  & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & Val(daysOperational) & ",'" & safesql(CStr(hoursOperational)) _
                   & "'," & gYear & ")")
        ' Logs the table write with the current user and time, and only after the insert has
        ' succeeded.
        SaveLogData(g_user, g_usercode, "tbl_Duration_Operational", gEmisnumber, Now())

    End Sub

    ''' <summary>
    ''' Walks grid rows 2 to 11 of column 29 and inserts a fee only for non-blank cells, saving row
    ''' r as level r - 1; row 5 holding "1200" becomes LevelCD 4. Fees are stored as quoted text
    ''' with single quotes doubled.
    ''' </summary>
    Private Sub SaveAnnualFees()

        Dim amount As Object
        Dim flag As Boolean
        dim sum as integer

        flag = False
        sum = 0
        For row As Int16 = 2 To 11
            amount = Nothing


            gridTimes.GetText(row, 29, amount)
            sum += Val(amount)
            Dim level As Int16 = row - 1

            If Trim(amount) <> "" Then
                flag = True
                cn.Execute("INSERT INTO tbl_Annual_Fee(NatEMIS,CaptureCD,ProvinceCD,LevelCD,Fee,DataYear)VALUES (" _
                & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & level & ",'" & Replace(CStr(amount), "'", "''") & "'," & gYear & ")")
            End If

        Next row


        ' Restores the normal button colour, which marks the page as saved. cmdSave_Click turns it
        ' yellow again if the later Update fails.
        cmdSave.BackColor = System.Drawing.SystemColors.Control
        SaveLogData(g_user, g_usercode, "tbl_Annual_Fee", gEmisnumber, Now())

    End Sub

    ''' <summary>
    ''' Maps TimeOperationalCD 1, 2 and 3 to grid rows 3, 6 and 9 of column 8, the same cells
    ''' SaveTimeOperational writes back under those codes.
    ''' </summary>
    Private Sub GetTimeOperational()

        Try
            rs = New ADODB.Recordset
            rs.Open("SELECT * FROM tbl_Time_Operational where NatEMIS =" & gEmisnumber & "  and DataYear =" & gYear & " and captureCD = " & gcaptureCD, cn)
            Do While Not rs.EOF

                Dim row As Int16
                Dim timeOperational As Object

                timeOperational = rs.Fields("TimeOperationalCD").Value

                Select Case timeOperational

                    Case 1
                        row = 3
                    Case 2
                        row = 6
                    Case 3
                        row = 9
                End Select

                gridTimes.SetText(row, 8, rs.Fields("answer").Value)
                rs.MoveNext()
            Loop
            rs.Close()


        Catch ex As Exception
            ErrorMessage("frmGeneralInfo1", Err.Description, "GetTimeOperational Routine", Err.Number)
            Exit Sub
        End Try

    End Sub


	''' <summary>
	''' Always inserts all three codes, with Val giving 0 for a blank cell, so a successful save
	''' stores three rows. cmdNext is enabled only after all three inserts succeed.
	''' </summary>
	Private Sub SaveTimeOperational()
		
		Dim timeOperational1 As Object
		Dim timeOperational2 As Object
		Dim timeOperational3 As Object
		
		
		Try
			
			timeOperational1 = Nothing
			timeOperational2 = Nothing
			timeOperational3 = Nothing
			
			gridTimes.GetText(3, 8, timeOperational1)
			gridTimes.GetText(6, 8, timeOperational2)
			gridTimes.GetText(9, 8, timeOperational3)

            cn.Execute("INSERT INTO tbl_Time_operational(NatEMIS,CaptureCD,ProvinceCD,TimeOperationalCD,Answer,DataYear)VALUES (" _
                             & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & 1 & "," & Val(timeOperational1) & "," & gYear & ")")

            cn.Execute("INSERT INTO tbl_Time_operational(NatEMIS,CaptureCD,ProvinceCD,TimeOperationalCD,Answer,DataYear)VALUES (" _
                             & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & 2 & "," & Val(timeOperational2) & "," & gYear & ")")

            cn.Execute("INSERT INTO tbl_Time_operational(NatEMIS,CaptureCD,ProvinceCD,TimeOperationalCD,Answer,DataYear)VALUES (" _
                             & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & 3 & "," & Val(timeOperational3) & "," & gYear & ")")

            cmdNext.Enabled = True


			
			SaveLogData(g_user, g_usercode, "tbl_Time_operational", gEmisnumber, Now())
			
		Catch ex As Exception

            ErrorMessage("frmGeneralInfo1", Err.Description, "SaveGeneralInfo Routine", Err.Number)
            ' Rethrowing lets cmdSave_Click stop before the general-information Update and mark
            ' the page unsaved.
            Throw
            
        End Try
        
    End Sub

    Private Sub gridTimes_KeyPressEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridTimes.KeyPressEvent

        ' Any keystroke in the grid marks the page unsaved by turning cmdSave yellow. Only
        ' SaveAnnualFees restores the normal colour.
        cmdSave.BackColor = Color.Yellow

    End Sub

    ''' <summary>
    ''' Keeps the follow-up rows in step with the yes/no answers in rows 4 and 15 of the edited
    ''' column. Answer 1 unlocks the follow-ups on a white background; answer 2 clears them, locks
    ''' them and restores the default background. Any other value, or an edit in another row,
    ''' changes nothing.
    ''' </summary>
    Private Sub gridTimes_EditChange(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles gridTimes.EditChange
        Dim Answer As Object = Nothing
        Dim ActiveRow As Int16 = gridTimes.ActiveRow
        Dim ActiveCol As Int16 = gridTimes.ActiveCol

        If ActiveRow = 4 Then

            gridTimes.GetText(ActiveCol, 4, Answer)
            If Answer = 1 Then
                ' Row and Col pick the cell that the following BackColor and Lock apply to, so
                ' both must be set before each pair.
                gridTimes.Row = 5
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
                gridTimes.Lock = False
            ElseIf Answer = 2 Then
                gridTimes.SetText(ActiveCol, 5, "")
                gridTimes.Row = 5
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = GetDefaultBackColor()
                gridTimes.Lock = True

            End If

        ElseIf ActiveRow = 15 Then

            gridTimes.GetText(ActiveCol, 15, Answer)
            If Answer = 1 Then
                gridTimes.Row = 16
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
                gridTimes.Lock = False
                gridTimes.Row = 17
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
                gridTimes.Lock = False
                gridTimes.Row = 18
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
                gridTimes.Lock = False
                gridTimes.Row = 19
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
                gridTimes.Lock = False
            ElseIf Answer = 2 Then
                ' With the counts cleared, cmdSave_Click gets 0 from Val for ToiletsMale,
                ' ToiletsFemale, UsableMale and UsableFemale after a No answer.
                gridTimes.SetText(ActiveCol, 16, "")
                gridTimes.Row = 16
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = GetDefaultBackColor()
                gridTimes.Lock = True
                gridTimes.SetText(ActiveCol, 17, "")
                gridTimes.Row = 17
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = GetDefaultBackColor()
                gridTimes.Lock = True
                gridTimes.SetText(ActiveCol, 18, "")
                gridTimes.Row = 18
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = GetDefaultBackColor()
                gridTimes.Lock = True
                gridTimes.SetText(ActiveCol, 19, "")
                gridTimes.Row = 19
                gridTimes.Col = ActiveCol
                gridTimes.BackColor = GetDefaultBackColor()
                gridTimes.Lock = True

            End If
        End If
    End Sub

End Class

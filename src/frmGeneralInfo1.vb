' Drives the first general-information page of the annual survey for the centre identified by
' gEmisnumber, keeping its answers in the gridCentre spreadsheet and in one
' tbl_General_Information row. On load the form centres itself, sets its title, hides two header
' rows and fills the grid from any existing row. Key events turn the Save button yellow to mark
' unsaved edits, and a successful save resets that colour. Save reads every answer cell, validates
' the answers, then either updates the row or inserts a new one, logs the save and enables Next.
' The six accommodation cells are kept to a single X by EditChange and are translated to and from
' codes 1 to 6 by GetAccommodation and SetaccommodationType.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic

Public Class frmGeneralInfo1
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Recordset shared by SaveGeneralInfo and GetGeneralInfo. Each of them creates a new one,
	''' opens it on cn and closes it before returning.
	''' </summary>
	Dim rs As ADODB.Recordset
		
	''' <summary>
	''' Runs once when the page opens. It must run before any save, because it opens the connection
	''' and loads the existing answers into the grid.
	''' </summary>
	Private Sub frmGeneralInfo1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' While this flag is True, FormClosed ends the application. Next and Menu set it False
        ' before they leave the page.
        closeApplicationFlag = True

        ' Centres the form in the primary screen's working area. For example, a 1280-wide working
        ' area and an 800-wide form give Left = (1280 - 800) / 2 = 240. Top is worked out the same
        ' way from the heights.
        Left = (((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width) - Width) / 2)
        Top = (((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height) - Height) / 2)
		
        ' The title combines the survey year, the institution type, the EMIS number and the
        ' capture ID, so the user can see which centre is being captured.
        Text = gYear.ToString & " " & gInstType & " Annual Survey [GENERAL INFORMATION] " & "- (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        OpenCon()

        'SET THE EMISNUMBER VALUE
        gridCentre.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        ' Rows 1 and 2 hold the EMIS number and the page heading. They stay hidden on screen and
        ' are only shown while the sheet prints, so the printout carries them.
        gridCentre.Row = 1
        gridCentre.RowHidden = True

        gridCentre.SetText(1, 2, "General Information")
        gridCentre.Row = 2
        gridCentre.RowHidden = True

        
        ' Fills the grid from the database. When no row exists yet, the grid keeps only the
        ' defaults that GetGeneralInfo sets.
        GetGeneralInfo()

    End Sub

    ''' <summary>
    ''' Clears the close flag first, so closing this page does not end the application. The user
    ''' only moves to the next page when CheckSaveButton passes and TestForRecord confirms that a
    ''' saved record exists.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = False Then Exit Sub
        If TestForRecord() = False Then Exit Sub

        ' Shows the next page before this one is disposed.
        frmGeneralInfo2.Show()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Returns to the school-selection menu. CheckSaveButton is given the Save button, whose yellow
    ''' colour marks unsaved edits, and a False result keeps the user on this page.
    ''' </summary>
    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = False Then Exit Sub
        frmSelectSchool.Show()
        Me.Dispose()

    End Sub
	
	''' <summary>
	''' Prints the grid in landscape. The hidden EMIS and heading rows are shown only for the
	''' duration of the print, then hidden again so the screen layout is unchanged.
	''' </summary>
	Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
		'set printdialog box properties
        Try

			Dim pd As New Printing.PrintDocument
			Dim prtDialog As New PrintDialog()

			prtDialog.Document = pd
			Dim dlgResult As DialogResult
			' The sheet is printed only when the user confirms the print dialog.
			If prtDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                gridCentre.Row = 1
                gridCentre.RowHidden = False
                gridCentre.Row = 2
                gridCentre.RowHidden = False

                gridCentre.PrintOrientation = FPSpread.PrintOrientationConstants.PrintOrientationLandscape
                ' PrintSheet is called between the unhide and re-hide steps. Any exception it
                ' raises skips the re-hide and is reported through ErrorMessage.
                gridCentre.PrintSheet()
                gridCentre.Row = 1
                gridCentre.RowHidden = True
                gridCentre.Row = 2
                gridCentre.RowHidden = True

            ElseIf dlgResult = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
		Catch excep As Exception
			' Reports the failure through ErrorMessage, using the form name and the routine label,
			' instead of letting the exception escape the click handler.
			ErrorMessage(Me.Name, Err.Description, "Print Routine", Err.Number)
		End Try
	End Sub


    ''' <summary>
    ''' The centre name in cell (3,4) is the only answer required before any save is attempted. A
    ''' blank or whitespace-only name stops the save with a message.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim getval As Object
        'check to make sure the centre name is input
        getval = Nothing
        ' GetText fills getval by reference. That is why getval is reset to Nothing before each
        ' read, so a value left over from an earlier cell is never carried into this one.
        gridCentre.GetText(3, 4, getval)
        If Trim(CStr(getval)) = "" Then
            MsgBox("Please Insert CENTRE name to continue")
            Exit Sub
        End If


        SaveGeneralInfo()

    End Sub

    ''' <summary>
    ''' Collects every answer from fixed grid cells, given as (column, row), into typed locals. It
    ''' validates them in this order: ownership, physical town and code, accommodation, then email.
    ''' The first failure stops the save. It then updates the row for gEmisnumber when one exists
    ''' and inserts a new row otherwise.
    ''' </summary>
    Private Sub SaveGeneralInfo()
        'Used to save data in the grid to the database
        Dim getval As Object
        Dim cName As String
        Dim hostEmisNo As Double
        Dim AccType As Short
        Dim [CType] As Short
        Dim bOwnership As Short
        Dim regName As String
        Dim distName As String
        Dim circName As String
        Dim ctown As String
        Dim dist As Single
        Dim PostOffice As String
        Dim postTown As String
        Dim postBag As String
        Dim postBox As String
        Dim postCode As String
        Dim pStreet As String
        Dim pBuilding As String
        Dim pStreetnumber As String
        Dim pTown As String
        Dim pCode As String
        Dim phoneNum As String
        Dim faxNum As String
        Dim homePhone As String
        Dim mobilephone As String
        Dim municipality As String
        Dim Email As String
        Dim strSQL As String
        Dim MGR As String
        Dim sql As String
        Dim mSql As String
        Dim cmd As ADODB.Command


        Try

            'get centre name data
            getval = Nothing
            gridCentre.GetText(3, 4, getval)
            ' An empty cell yields Nothing. Replacing it with "" lets CStr and Val work without a
            ' null value; for example, Val("") gives 0.
            If getval Is Nothing Then
                getval = ""
            End If
            '-------------------------------------------------
            cName = CStr(getval)
            '-------------------------------------------------
            'get host centre emis if available
            getval = Nothing
            gridCentre.GetText(5, 5, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            ' Val reads leading digits and ignores the rest. A blank host EMIS is stored as 0, and
            ' "12345x" becomes 12345.
            hostEmisNo = Val(getval)

            '-------------------------------------------------
            'get accommodation type data
            getval = Nothing
            ' GetAccommodation shows its own message when no box is ticked and returns 0. The
            ' AccType = 0 check further down then stops the save without a second message.
            AccType = GetAccommodation()
            ' The centre type written to the database is always 1 on this page. The grid's
            ' centre-type cells are not read here.
            [CType] = 1

            '------------------------------------------------
            'get building ownership
            getval = Nothing
            gridCentre.GetText(3, 14, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            ' Ownership is read as a number. A blank or non-numeric cell becomes 0, which the
            ' validation below rejects.
            bOwnership = Val(getval)

            '----------------------------------------------
            'get region name
            getval = Nothing
            gridCentre.GetText(3, 15, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            regName = CStr(getval)
            '----------------------------------------------
            'get District name
            getval = Nothing
            gridCentre.GetText(3, 16, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            distName = CStr(getval)
            '----------------------------------------------
            'get circuit name
            getval = Nothing
            gridCentre.GetText(3, 17, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            circName = CStr(getval)
            '----------------------------------------------
            'get closest town
            getval = Nothing
            gridCentre.GetText(3, 18, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            ctown = CStr(getval)
            '---------------------------------------------
            'GET DISTANCE
            getval = Nothing
            gridCentre.GetText(3, 19, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            ' Val keeps the leading number of the distance text. For example, "12.5 km" gives
            ' 12.5, and a blank cell gives 0.
            dist = Val(getval)

            '-------------------------------------------------------
            'Get postal address data

            'get postal box
            getval = Nothing
            gridCentre.GetText(3, 22, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            postBox = CStr(getval)
            '------------------------------------------------------
            'get postal bag
            getval = Nothing
            gridCentre.GetText(3, 23, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            postBag = CStr(getval)
            '-------------------------------------------------------
            'get post office
            getval = Nothing
            gridCentre.GetText(3, 24, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            PostOffice = CStr(getval)
            '---------------------------------------------------------
            'get postal town 
            getval = Nothing
            gridCentre.GetText(3, 25, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            postTown = CStr(getval)

            '---------------------------------------------------------
            'get postal code
            getval = Nothing
            ' The postal code sits in column 8 of the same row as the postal town. The physical
            ' code at (8,30) follows the same layout.
            gridCentre.GetText(8, 25, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            postCode = CStr(getval)
            '-------------------------------------------------------

            'get pBuilding 
            getval = Nothing
            gridCentre.GetText(3, 27, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            pBuilding = CStr(getval)

            '------------------------------------------------------

            'get pStreetnumber 
            getval = Nothing
            gridCentre.GetText(3, 28, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            pStreetnumber = CStr(getval)

            '----------------------------------------------------------
            'get pStreet 
            getval = Nothing
            gridCentre.GetText(3, 29, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            pStreet = CStr(getval)
            '---------------------------------------------------------
            'get pTown 
            getval = Nothing
            gridCentre.GetText(3, 30, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            pTown = CStr(getval)
            '---------------------------------------------------------
            'get pCode 
            getval = Nothing
            gridCentre.GetText(8, 30, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            pCode = CStr(getval)

            '-------------------------------------------------------
            'get Municipality 
            getval = Nothing
            gridCentre.GetText(3, 31, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            municipality = CStr(getval)
            '-------------------------------------------------------
            'get CentreManager 
            getval = Nothing
            gridCentre.GetText(3, 32, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            MGR = CStr(getval)

            '--------------------------------------------------------
            'get telephone number 
            getval = Nothing
            gridCentre.GetText(5, 33, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            phoneNum = CStr(getval)

            '-------------------------------------------------------
            'get tele fax number 
            getval = Nothing
            gridCentre.GetText(5, 34, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            faxNum = CStr(getval)

            '--------------------------------------------------------
            'get home phone number 
            getval = Nothing
            gridCentre.GetText(5, 36, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            homePhone = CStr(getval)

            '-------------------------------------------------------
            'get cell number 
            getval = Nothing
            gridCentre.GetText(5, 37, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            mobilephone = CStr(getval)

            '------------------------------------------------------
            'get email number 
            getval = Nothing
            gridCentre.GetText(3, 39, getval)
            If getval Is Nothing Then
                getval = ""
            End If
            Email = CStr(getval)

            '-----------------------------------------------------
            'RAISE EXCEPTION MESSAGES
            If bOwnership = 0 Or bOwnership = "0" Then
                UserMessage("You must select a valid option for the Ownership of the building in question 1.6.")
                Exit Sub
            ElseIf (pTown = "" Or pCode = "") Then
                UserMessage("You must complete the physical address of the centre before you can save your data.")
                Exit Sub
            ElseIf AccType = 0 Then
                Exit Sub
            ElseIf Email <> "" And Not Email.Contains("@") Then
                UserMessage("Please enter a valid email address in question 1.22.")
                Exit Sub
            Else

                'check if record exists already in table
                rs = New ADODB.Recordset


                ' Looks up any existing row for this EMIS number. Whether one is found decides
                ' between the UPDATE and the INSERT below.
                sql = "Select * from tbl_General_Information  where natemis = " & gEmisnumber.ToString

                OpenCon()

                rs.Open(sql, cn)
                If rs.EOF = False Then  'record exists thus update
                    'update table
                    strSQL = "UPDATE tbl_General_Information SET " & "NatEmis = " & Val(gEmisnumber) & ", " & "ProvinceCD = " & Val(gProvCD) & ", " & "Centres_Name = ?, " & "HostCentre_EmisNo = ?, " & "Accommodationtype = ?, " & "Centretype = ?, " & "BuildingOwnership = ?, " & "Region = ?, " & "District = ?, " & "Circuit = ?, " & "ClosestTown = ?, " & "Distance = ?, " & "Physical_Street = ?, " & "Physical_Building = ?, " & "Physical_Streetnumber = ?, " & "Physical_Town = ?, " & "Physical_Code = ?, " & "Postal_Office = ?, " & "Postal_Bag = ?, " & "Postal_Box = ?, " & "Postal_Town = ?, " & "Postal_Code = ?, " & "Telephone_Number = ?, " & "TeleFax_Number = ?, " & "Telephone_HomeNumber = ?, " & "CellPhone = ?, " & "Municipality = ?, " & "Email = ?, " & "yearupdated = ?, " & "CentreManager = ? " & "Where NateMIS = " & gEmisnumber & ""
                    ' A new Command is built for each save, so no parameters from an earlier save
                    ' are carried over.
                    cmd = New ADODB.Command
                    cmd.ActiveConnection = cn
                    cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
                    cmd.CommandText = strSQL
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, cName)
                    AddParameter(cmd, ADODB.DataTypeEnum.adDouble, hostEmisNo)
                    AddParameter(cmd, ADODB.DataTypeEnum.adSmallInt, AccType)
                    AddParameter(cmd, ADODB.DataTypeEnum.adSmallInt, [CType])
                    AddParameter(cmd, ADODB.DataTypeEnum.adSmallInt, bOwnership)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, regName)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, distName)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, circName)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, ctown)
                    AddParameter(cmd, ADODB.DataTypeEnum.adSingle, dist)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pStreet)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pBuilding)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pStreetnumber)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pTown)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pCode)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, PostOffice)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, postBag)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, postBox)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, postTown)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, postCode)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, phoneNum)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, faxNum)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, homePhone)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, mobilephone)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, municipality)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, Email)
                    ' The year is bound as text, taken from gYear.ToString.
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, gYear.ToString)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, MGR)
                    cmd.Execute()
                Else  'insert data table
                    ' The INSERT lists its columns in a different order from the UPDATE, with
                    ' ClosestTown and Distance before Region. That is why its AddParameter calls
                    ' are ordered differently; they must keep matching this column list one for
                    ' one.
                    mSql = "Insert INTO tbl_General_Information" & "(NatEmis, ProvinceCD, Centres_Name, HostCentre_EmisNo,AccommodationType,CentreType,BuildingOwnership,ClosestTown,Distance, Region, District, Circuit, Physical_building, Physical_streetnumber, Physical_Street,Physical_Town, Physical_Code,Postal_Box, Postal_Bag,Postal_office,Postal_town, Postal_Code, Telephone_Number,TeleFax_Number,  Telephone_HomeNumber, CellPhone, Email, Municipality,YearUpdated, CentreManager) " & "Values ( " & gEmisnumber & "," & gProvCD & ",?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    cmd = New ADODB.Command
                    cmd.ActiveConnection = cn
                    cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
                    cmd.CommandText = mSql
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, cName)
                    AddParameter(cmd, ADODB.DataTypeEnum.adDouble, hostEmisNo)
                    AddParameter(cmd, ADODB.DataTypeEnum.adSmallInt, AccType)
                    AddParameter(cmd, ADODB.DataTypeEnum.adSmallInt, [CType])
                    AddParameter(cmd, ADODB.DataTypeEnum.adSmallInt, bOwnership)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, ctown)
                    AddParameter(cmd, ADODB.DataTypeEnum.adSingle, dist)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, regName)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, distName)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, circName)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pBuilding)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pStreetnumber)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pStreet)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pTown)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, pCode)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, postBox)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, postBag)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, PostOffice)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, postTown)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, postCode)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, phoneNum)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, faxNum)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, homePhone)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, mobilephone)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, Email)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, municipality)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, gYear.ToString)
                    AddParameter(cmd, ADODB.DataTypeEnum.adVarWChar, MGR)
                    cmd.Execute()
                End If
                ' After a save that succeeds, this sequence runs: close the lookup recordset,
                ' record the centre name globally, log the save, enable Next, return the Save
                ' button to its normal colour to show nothing is unsaved, and close the
                ' connection.
                rs.Close()
                'log data save
                g_CentreName = cName
                SaveLogData(g_user, g_usercode, "tbl_General_Information", gEmisnumber, Now)
                cmdNext.Enabled = True
                cmdSave.BackColor = System.Drawing.SystemColors.Control
                CloseCon()
            End If

        Catch ex As Exception
            ' The connection is closed on failure as well. The grid keeps its values, so the user
            ' can correct them and save again.
            CloseCon()
            ErrorMessage(Me.Name, Err.Description, "SaveGeneralInfo Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one positional input parameter to cmd. Text values get a declared size equal to their
    ''' length, but never below 1, so an empty string still gets a valid size: "Bay" gives 3 and ""
    ''' gives 1. Other types are passed with size 0 and rely on their fixed width.
    ''' </summary>
    Private Sub AddParameter(ByVal cmd As ADODB.Command, ByVal type As ADODB.DataTypeEnum, ByVal value As Object)
        Dim size As Integer = 0
        If type = ADODB.DataTypeEnum.adVarWChar Then
            size = Math.Max(1, Len(CStr(value)))
        End If
        cmd.Parameters.Append(cmd.CreateParameter("", type, ADODB.ParameterDirectionEnum.adParamInput, size, value))
    End Sub

    ''' <summary>
    ''' Loads the saved row for gEmisnumber into the same cells that SaveGeneralInfo reads, so a
    ''' load followed by a save round-trips the answers. When no row exists, only the defaults are
    ''' set and Next stays as it was.
    ''' </summary>
    Private Sub GetGeneralInfo()
        'Used to retrieve data and populate the grid if data exists

        Dim sql As String
        Dim tmpString As Object
        Dim dtaccommodation As Short

        Try

            'set default centre type
            gridCentre.SetText(5, 6, "2")
            gridCentre.SetText(7, 10, gprovince)

            OpenCon()
            rs = New ADODB.Recordset
            sql = "SELECT * FROM tbl_General_Information Where NatEMIS =" & gEmisnumber
            rs.Open(sql, cn)
            'check if school exists if not finish
            If rs.EOF = False Then
                gridCentre.SetText(3, 4, rs.Fields("Centres_Name").Value)
                ' Stores the loaded centre name in the global, the same way a successful save
                ' does.
                g_CentreName = rs.Fields("Centres_Name").Value
                gridCentre.SetText(5, 5, rs.Fields("HostCentre_EmisNo").Value)


                tmpString = rs.Fields("AccommodationType").Value
                ' A null accommodation code leaves all six boxes empty. A stored code ticks the
                ' matching box through SetaccommodationType.
                If IsDBNull(tmpString) = False Then
                    dtaccommodation = CShort(tmpString)
                    SetaccommodationType(dtaccommodation)
                    tmpString = dtaccommodation
                End If


                gridCentre.SetText(3, 13, rs.Fields("CentreType").Value)
                gridCentre.SetText(3, 14, rs.Fields("buildingownership").Value)
                gridCentre.SetText(3, 15, rs.Fields("Region").Value)
                gridCentre.SetText(3, 16, rs.Fields("District").Value)
                gridCentre.SetText(3, 17, rs.Fields("Circuit").Value)
                gridCentre.SetText(3, 18, rs.Fields("ClosestTown").Value)
                gridCentre.SetText(3, 19, rs.Fields("Distance").Value)
                gridCentre.SetText(3, 22, rs.Fields("Postal_Box").Value)
                gridCentre.SetText(3, 23, rs.Fields("postal_bag").Value)
                gridCentre.SetText(3, 24, rs.Fields("Postal_Office").Value)
                gridCentre.SetText(3, 25, rs.Fields("Postal_Town").Value)
                gridCentre.SetText(8, 25, rs.Fields("Postal_Code").Value)
                gridCentre.SetText(3, 27, rs.Fields("Physical_Building").Value)
                gridCentre.SetText(3, 28, rs.Fields("Physical_Streetnumber").Value)
                gridCentre.SetText(3, 29, rs.Fields("Physical_Street").Value)
                gridCentre.SetText(3, 30, rs.Fields("Physical_Town").Value)
                gridCentre.SetText(8, 30, rs.Fields("Physical_Code").Value)
                gridCentre.SetText(3, 31, rs.Fields("Municipality").Value)
                gridCentre.SetText(3, 32, rs.Fields("CentreManager").Value)
                gridCentre.SetText(5, 33, rs.Fields("Telephone_Number").Value)
                gridCentre.SetText(5, 34, rs.Fields("TeleFax_Number").Value)
                gridCentre.SetText(5, 36, rs.Fields("Telephone_HomeNumber").Value)
                gridCentre.SetText(5, 37, rs.Fields("CellPhone").Value)
                gridCentre.SetText(3, 39, rs.Fields("email").Value)

                ' Next is enabled only when a saved row exists, whether it was found here or just
                ' written by SaveGeneralInfo.
                cmdNext.Enabled = True

            End If
            rs.Close()
        Catch ex As Exception
            ErrorMessage(Me.Name, Err.Description, "GetGeneralInfo Routine", Err.Number)
        End Try

    End Sub
	
	''' <summary>
	''' Runs whenever the form closes. It always closes the connection, and it exits the whole
	''' application only when the close flag is still True, meaning the user did not leave through
	''' Next or Menu.
	''' </summary>
	Private Sub frmGeneralInfo1_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		
        CloseCon()

        If closeApplicationFlag = True Then
            Application.Exit()
        End If

    End Sub

    ''' <summary>
    ''' Puts the cursor in the centre-name cell (3,4), the first answer on the page.
    ''' </summary>
    Private Sub gridGeneralInfo_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        gridCentre.SetActiveCell(3, 4)
    End Sub

    ''' <summary>
    ''' Turns the six accommodation cells into a code. The cells are checked in the order (3,8)=1,
    ''' (6,8)=2, (10,8)=5, (3,9)=3, (6,9)=4, (10,9)=6, and each X found overwrites the result, so
    ''' the last ticked cell in that order wins. With no X the function keeps its default of 0.
    ''' </summary>
    Private Function GetAccommodation() As Short
        'uses logical to check if fields are filled
        'if empty a message is returned,
        'else the accommodation type is returned
        Dim isAccommodationSet As Boolean
        Dim cellValue As Object = Nothing

        isAccommodationSet = False
        gridCentre.GetText(3, 8, cellValue)
        'board
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 1
            isAccommodationSet = True
        End If

        cellValue = Nothing
        gridCentre.GetText(6, 8, cellValue)
        'v-h-s
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 2
            isAccommodationSet = True
        End If

        cellValue = Nothing
        gridCentre.GetText(10, 8, cellValue)
        'h-b-s
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 5
            isAccommodationSet = True
        End If

        cellValue = Nothing
        gridCentre.GetText(3, 9, cellValue)
        'v-s
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 3
            isAccommodationSet = True
        End If

        cellValue = Nothing
        gridCentre.GetText(6, 9, cellValue)
        'v-h-s-b
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 4
            isAccommodationSet = True
        End If

        cellValue = Nothing
        gridCentre.GetText(10, 9, cellValue)
        'no accom 
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 6
            isAccommodationSet = True
        End If

        ' The message is shown here, but the 0 result is left for the caller to act on.
        If isAccommodationSet = False Then
            'display error message, return option not set
            UserMessage("You have not answered Question 1.4 and this will be logged as an error unless completed.")

        End If

        Return GetAccommodation

    End Function

    ''' <summary>
    ''' The inverse of GetAccommodation: it places an X in the cell for codes 1 to 6. Any other
    ''' value leaves all six cells untouched. vtype is only read, never changed.
    ''' </summary>
    Private Sub SetaccommodationType(ByRef vtype As Short)

        Select Case vtype

            Case 1
                gridCentre.SetText(3, 8, "X")
            Case 2
                gridCentre.SetText(6, 8, "X")
            Case 3
                gridCentre.SetText(3, 9, "X")
            Case 4
                gridCentre.SetText(6, 9, "X")
            Case 5
                gridCentre.SetText(10, 8, "X")
            Case 6
                gridCentre.SetText(10, 9, "X")


        End Select

    End Sub

    ''' <summary>
    ''' Any key pressed in the grid marks the page as having unsaved edits by colouring Save yellow.
    ''' Only a successful save resets it.
    ''' </summary>
    Private Sub gridCentre_KeyDownEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyDownEvent) Handles gridCentre.KeyDownEvent
        cmdSave.BackColor = Color.Yellow
    End Sub

    Private Sub gridCentre_KeyPressEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridCentre.KeyPressEvent
        cmdSave.BackColor = Color.Yellow
    End Sub

    ''' <summary>
    ''' Makes the six accommodation cells in rows 8 and 9, columns 3, 6 and 10, behave like option
    ''' buttons. Typing x or X stores an upper-case X and clears the other five cells, and any other
    ''' text clears the cell being edited. For example, typing "x" at (6,9) leaves "X" there and
    ''' empties (3,8), (6,8), (10,8), (3,9) and (10,9).
    ''' </summary>
    Private Sub gridCentre_EditChange(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles gridCentre.EditChange


        Dim cellText As Object = Nothing
        Dim activeCol As Short
        Dim activeRow As Short

        ' The active cell is the one being edited, so only edits in rows 8 and 9 are handled.
        ' Edits anywhere else in the grid fall through untouched.
        activeRow = gridCentre.ActiveRow
        activeCol = gridCentre.ActiveCol

        If activeRow = 8 Then
            If activeCol = 3 Then
                gridCentre.GetText(activeCol, activeRow, cellText)
                If cellText = "X" Or cellText = "x" Then
                    ' The X is rewritten in upper case so the stored text is consistent.
                    ' GetAccommodation accepts either case.
                    gridCentre.SetText(activeCol, activeRow, "X")
                    gridCentre.SetText(6, 8, "")
                    gridCentre.SetText(10, 8, "")

                    gridCentre.SetText(3, 9, "")
                    gridCentre.SetText(6, 9, "")
                    gridCentre.SetText(10, 9, "")
                Else
                    gridCentre.SetText(activeCol, activeRow, "")
                End If
            ElseIf activeCol = 6 Then
                gridCentre.GetText(activeCol, activeRow, cellText)
                If cellText = "X" Or cellText = "x" Then
                    gridCentre.SetText(activeCol, activeRow, "X")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(10, 8, "")

                    gridCentre.SetText(3, 9, "")
                    gridCentre.SetText(6, 9, "")
                    gridCentre.SetText(10, 9, "")
                Else
                    gridCentre.SetText(activeCol, activeRow, "")
                End If
            ElseIf activeCol = 10 Then
                gridCentre.GetText(activeCol, activeRow, cellText)
                If cellText = "X" Or cellText = "x" Then
                    gridCentre.SetText(activeCol, activeRow, "X")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(6, 8, "")

                    gridCentre.SetText(3, 9, "")
                    gridCentre.SetText(6, 9, "")
                    gridCentre.SetText(10, 9, "")
                Else
                    gridCentre.SetText(activeCol, activeRow, "")
                End If

            End If
        End If

        ' Row 9 mirrors row 8: each branch keeps its own cell and clears the other five.
        If activeRow = 9 Then
            If activeCol = 3 Then
                gridCentre.GetText(activeCol, activeRow, cellText)
                If cellText = "X" Or cellText = "x" Then
                    gridCentre.SetText(activeCol, activeRow, "X")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(6, 8, "")
                    gridCentre.SetText(10, 8, "")

                    gridCentre.SetText(6, 9, "")
                    gridCentre.SetText(10, 9, "")
                Else
                    gridCentre.SetText(activeCol, activeRow, "")
                End If
            ElseIf activeCol = 6 Then
                gridCentre.GetText(activeCol, activeRow, cellText)
                If cellText = "X" Or cellText = "x" Then
                    gridCentre.SetText(activeCol, activeRow, "X")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(6, 8, "")
                    gridCentre.SetText(10, 8, "")

                    gridCentre.SetText(3, 9, "")
                    gridCentre.SetText(10, 9, "")
                Else
                    gridCentre.SetText(activeCol, activeRow, "")
                End If
            ElseIf activeCol = 10 Then
                gridCentre.GetText(activeCol, activeRow, cellText)
                If cellText = "X" Or cellText = "x" Then
                    gridCentre.SetText(activeCol, activeRow, "X")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(6, 8, "")
                    gridCentre.SetText(10, 8, "")

                    gridCentre.SetText(3, 9, "")
                    gridCentre.SetText(6, 9, "")
                Else
                    gridCentre.SetText(activeCol, activeRow, "")
                End If

            End If
        End If

    End Sub

End Class

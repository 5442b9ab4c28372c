' Drives the general-information page of an annual survey for one centre, which is identified by
' the global gEmisnumber. On load, GetGeneralInfo copies the centre's tbl_General_Information row
' into fixed (column, row) cells of gridCentre. On save, SaveGeneralInfo reads the same cells
' back, validates them, and either UPDATEs that row or INSERTs a new one. Any keystroke in the
' grid turns cmdSave yellow, and a successful save turns it back to the normal colour. Next and
' Menu clear closeApplicationFlag before leaving, so that closing this form does not end the
' application. Option Strict Off lets grid values held as Object be compared with strings and
' numbers at run time.
Option Strict Off
Option Explicit On

Imports ADODB.DataTypeEnum
Imports ADODB.CursorOptionEnum
Imports Microsoft.VisualBasic

Public Class frmGeneralInfo_CET
    ''' <summary>
    ''' Shared by GetGeneralInfo and SaveGeneralInfo, and each of them assigns a new Recordset
    ''' before querying.
    ''' </summary>
    Dim rs As ADODB.Recordset
    ''' <summary>
    ''' Sets the title from the globals gYear, gInstType, gEmisnumber and gcaptureCD, opens the
    ''' connection, writes the hidden header rows and then fills the grid. GetGeneralInfo needs the
    ''' connection that OpenCon opens here.
    ''' </summary>
    Private Sub frmGeneralInfo1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        closeApplicationFlag = True ' user will be prompted before application closes
        ' Centre form onto screen
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey" & " [GENERAL INFORMATION]" & " - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
        OpenCon()
        ' Add Header and Page Title to Grid
        gridCentre.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridCentre.Row = 1 : gridCentre.RowHidden = True
        gridCentre.SetText(1, 2, "General Information")
        gridCentre.Row = 2 : gridCentre.RowHidden = True
        GetGeneralInfo()

    End Sub
    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        ' Clearing the flag before Dispose keeps frmGeneralInfo1_FormClosed from calling
        ' Application.Exit while moving on to frmStaff.
        closeApplicationFlag = False ' user will not be prompted before application closes
        ' Check if data has been saved:
        If CheckSaveButton(cmdSave, Me) = True Then
            ' The page advances only when CheckSaveButton returns True and TestForRecord does not
            ' return False.
            If TestForRecord() = False Then Exit Sub
            frmStaff.Show()
            Dispose()
        End If
    End Sub
    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        ' As with Next, the flag is cleared so that going back to frmSelectSchool leaves the
        ' application running.
        closeApplicationFlag = False ' user will not be prompted before application closes
        ' Check if saved:
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' The dialog's OK result only decides whether to print; the grid then prints itself through
    ''' PrintSheet in landscape.
    ''' </summary>
    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click

        Dim PrintDialog1 As System.Windows.Forms.DialogResult
        Try

            Dim prndoc As New System.Drawing.Printing.PrintDocument()

            Dim dialog As PrintDialog = New PrintDialog()

            dialog.Document = prndoc

            If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then


                ' Code here to print the page

                gridCentre.Row = 1 : gridCentre.RowHidden = False
                gridCentre.Row = 2 : gridCentre.RowHidden = False
                gridCentre.PrintOrientation = FPSpread.PrintOrientationConstants.PrintOrientationLandscape
                gridCentre.PrintSheet()
                gridCentre.Row = 1 : gridCentre.RowHidden = True
                gridCentre.Row = 2 : gridCentre.RowHidden = True
            ElseIf PrintDialog1 = DialogResult.Cancel Then
                Exit Sub
            End If


        Catch ex As Exception
            ' Any exception from the dialog or the print is reported through ErrorMessage instead
            ' of being raised.
            ErrorMessage("frmGeneralInfo1", Err.Description, "Print Routine", Err.Number)
        End Try


    End Sub

    ''' <summary>
    ''' Cell (3,4) holds the centre name; a blank or all-space name stops the save before any other
    ''' check runs.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim SchoolName As Object ' Defined as object so that it is evaluated at 
        ' runtime and not compiletime - Text is for display only.

        ' Check for missing data
        gridCentre.GetText(3, 4, SchoolName)
        If Trim(SchoolName) = "" Then
            MsgBox("Please Insert CENTRE name to continue")
            Exit Sub
        End If
        SaveGeneralInfo()
    End Sub
    ''' <summary>
    ''' Reads every answer cell into a local, runs the validations in order (ownership, physical
    ''' address, accommodation, e-mail, coordinates), then writes one row keyed on gEmisnumber. Any
    ''' failed check returns before the database is touched.
    ''' </summary>
    Private Sub SaveGeneralInfo()
        Try
            Dim vdata As Object ' Defined as object so that it is evaluated at runtime
            Dim CentreName As String
            Dim HostSchool_EmisNumber As Double
            Dim AccomTypeCode As Short
            Dim CentreType As Short
            Dim Building_Own As Short
            ' Region and Circuit are written back as GetGeneralInfo shows them.
            Dim Region As String = ""
            Dim District As String = ""
            Dim Circuit As String = ""
            Dim ClosestTown As String
            Dim Distance As Single
            Dim Box As String
            Dim physicalBuilding As String
            Dim physicalStreetNumber As String
            Dim physicalStreet As String
            Dim physicalTown As String
            Dim physicalAreaCode As String
            Dim postal_bag As String
            Dim postal_office As String
            Dim postalTown As String
            Dim postalAreaCode As String
            Dim TeleNumber As String
            Dim TeleFaxNumber As String
            Dim TeleHomeNumber As String
            Dim CellNumber As String
            Dim centreManager As String
            Dim Municipality As String
            Dim Email As String
            ' Both UPDATE and INSERT write InternetAccess from (5,38), where GetGeneralInfo shows it.
            Dim InternetConnectCode As Integer
            Dim SiteLongitude As Object
            Dim SiteLatitude As Object
            Dim sql As String
            Dim sqlstring_log As String
            'Get General data
            vdata = Nothing
            ' Each read resets vdata and maps Nothing to "", so an empty cell becomes "" for text
            ' fields or 0 through Val for numeric ones.
            gridCentre.GetText(3, 4, vdata)
            If vdata Is Nothing Then vdata = ""
            ' Text fields go through safesql before they are placed between single quotes in the
            ' SQL strings built below.
            CentreName = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(5, 5, vdata)
            If vdata Is Nothing Then vdata = ""
            ' Val reads leading digits only, so "12345abc" gives 12345 and a blank cell gives 0.
            HostSchool_EmisNumber = Val(vdata)
            vdata = Nothing
            ' Returns 0 and shows a message when no box in Question 1.4 is ticked; the message
            ' appears even when a later check stops the save.
            AccomTypeCode = GetAccommodation()
            ' Added back in Jan 2011 but fixed to defatult of 3   
            CentreType = "3"
            vdata = Nothing
            gridCentre.GetText(3, 14, vdata)
            If vdata Is Nothing Then vdata = ""
            ' Ownership is a code held in a Short; blank or non-numeric text becomes 0, which the
            ' check below rejects.
            Building_Own = Val(vdata)
            vdata = Nothing
            gridCentre.GetText(3, 15, vdata)
            If vdata Is Nothing Then vdata = ""
            District = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 12, vdata)
            If vdata Is Nothing Then vdata = ""
            Region = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 16, vdata)
            If vdata Is Nothing Then vdata = ""
            Circuit = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(5, 38, vdata)
            ' A non-numeric internet-access entry becomes 0 through Val.
            InternetConnectCode = Val(vdata)
            vdata = Nothing
            gridCentre.GetText(3, 18, vdata)
            If vdata Is Nothing Then vdata = ""
            ClosestTown = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 19, vdata)
            If vdata Is Nothing Then vdata = ""
            ' Distance is a Single and is later written with InvariantCulture, so the SQL always
            ' uses a dot as the decimal separator.
            Distance = Val(vdata)
            vdata = Nothing
            gridCentre.GetText(3, 22, vdata)
            If vdata Is Nothing Then vdata = ""
            Box = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 23, vdata)
            If vdata Is Nothing Then vdata = ""
            postal_bag = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 24, vdata)
            If vdata Is Nothing Then vdata = ""
            postal_office = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 25, vdata)
            If vdata Is Nothing Then vdata = ""
            postalTown = safesql(CStr(vdata))
            vdata = Nothing
            ' Postal code is column 8 on the same row 25 as the postal town in column 3; the
            ' physical code at (8,30) pairs with (3,30) in the same way.
            gridCentre.GetText(8, 25, vdata)
            If vdata Is Nothing Then vdata = ""
            postalAreaCode = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 27, vdata)
            If vdata Is Nothing Then vdata = ""
            physicalBuilding = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 28, vdata)
            If vdata Is Nothing Then vdata = ""
            physicalStreetNumber = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 29, vdata)
            If vdata Is Nothing Then vdata = ""
            physicalStreet = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 30, vdata)
            If vdata Is Nothing Then vdata = ""
            physicalTown = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(8, 30, vdata)
            If vdata Is Nothing Then vdata = ""
            physicalAreaCode = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 31, vdata)
            If vdata Is Nothing Then vdata = ""
            Municipality = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 32, vdata)
            If vdata Is Nothing Then vdata = ""
            centreManager = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(5, 33, vdata)
            If vdata Is Nothing Then vdata = ""
            TeleNumber = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(5, 34, vdata)
            If vdata Is Nothing Then vdata = ""
            TeleFaxNumber = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(5, 36, vdata)
            If vdata Is Nothing Then vdata = ""
            TeleHomeNumber = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(5, 37, vdata)
            If vdata Is Nothing Then vdata = ""
            CellNumber = safesql(CStr(vdata))
            vdata = Nothing
            gridCentre.GetText(3, 39, vdata)
            If vdata Is Nothing Then vdata = ""
            Email = safesql(CStr(vdata))
            ' A 0 ownership code means blank, non-numeric or zero, and no row is written.
            If Building_Own = 0 Or Building_Own = "0" Then
                UserMessage("You must select a valid option for the Ownership of the building in question 1.6.")
                Exit Sub
            End If
            ' Both physical town and area code must be non-blank; the other address parts may stay
            ' empty.
            If physicalTown = "" Or physicalAreaCode = "" Then
                UserMessage("You must complete the physical address of the centre before you can save your data.")
                Exit Sub
            End If
            ' Test that fields have been completed
            If AccomTypeCode = 0 Then
                ' dont save
            Else
                ' save data
                ' Validate Email address entered into field 39 on grid 1
                If Email <> "" And Not Email.Contains("@") Then
                    ' The only e-mail rule is that a non-empty value contains "@"; e.g. "abc" is
                    ' rejected and a blank value is accepted.
                    UserMessage("Please enter a valid email address in question 1.17.")
                    Exit Sub
                End If
                ' The coordinates stay as Object, so the range checks below compare the cell text
                ' numerically through late binding.
                gridCentre.GetText(3, 42, SiteLongitude)
                gridCentre.GetText(3, 43, SiteLatitude)
                ' Val returning 0 catches blank cells and a literal 0 before the range checks run.
                If Val(SiteLongitude) = 0 Or Val(SiteLatitude) = 0 Then
                    UserMessage("You must complete all questions in Question 1.28 to continue")
                    cmdSave.BackColor = Color.Yellow
                    Exit Sub
                End If
                ' Rejects values up to 15.999999 and above 33, so 16.0 and 33.0 pass while 15.5 and
                ' 33.5 fail.
                If SiteLongitude <= 15.999999 Or SiteLongitude > 33 Then
                    ' Each coordinate failure also turns cmdSave yellow, which marks the page as
                    ' still unsaved.
                    UserMessage("Longitude value must be between 16 and 33")
                    cmdSave.BackColor = Color.Yellow
                    Exit Sub
                End If
                ' -35.0 and -22.0 pass, while -35.5 and -21.5 fail.
                If SiteLatitude <= -35.000001 Or SiteLatitude >= -21.999999 Then
                    UserMessage("Latitude value must be between -35 and -22")
                    cmdSave.BackColor = Color.Yellow
                    Exit Sub
                End If
                ' Invariant formatting writes e.g. 18.5 as "18.5" and never "18,5"; a comma would
                ' split the value into two items in the INSERT's value list.
                Dim LongitudeText As String = CDbl(SiteLongitude).ToString(System.Globalization.CultureInfo.InvariantCulture)
                Dim LatitudeText As String = CDbl(SiteLatitude).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' check whether this school has been saved before
                rs = New ADODB.Recordset
                ' Whether a row already exists for this EMIS number decides between UPDATE and
                ' INSERT.
                sql = "Select * from tbl_General_Information  where natemis = " & gEmisnumber.ToString
                OpenCon()
                rs.Open(sql, cn)
                If rs.EOF = False Then
                    ' Record found so update it
                    sqlstring_log = "UPDATE tbl_General_Information" & _
                     " SET NatEmis = " & Val(CStr(gEmisnumber)) & ", ProvinceCD = " & Val(CStr(gProvCD)) & _
                    ", Centres_Name = '" & CentreName & "', HostCentre_EmisNo = " & HostSchool_EmisNumber & ", Accommodationtype = " & AccomTypeCode & _
                    ", Centretype =" & CentreType & ", BuildingOwnership = " & Building_Own & ", Region = '" & Region & "', District = '" & District & "', Circuit = '" & Circuit & "', ClosestTown = '" & ClosestTown & "', Distance = " & Distance.ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                    ", Physical_Street = '" & physicalStreet & "', Physical_Building = '" & physicalBuilding & "', Physical_Streetnumber = '" & physicalStreetNumber & "', Physical_Town = '" & physicalTown & "', Physical_Code = '" & physicalAreaCode & "', Postal_Office = '" & postal_office & "', Postal_Bag = '" & postal_bag & "', Postal_Box = '" & Box & _
                    "', Postal_Town = '" & postalTown & "', Postal_Code = '" & postalAreaCode & "', Telephone_Number = '" & TeleNumber & "', TeleFax_Number = '" & TeleFaxNumber & "', Telephone_HomeNumber = '" & TeleHomeNumber & "', CellPhone = '" & CellNumber & _
                     "', Municipality = '" & Municipality & "', Email = '" & Email & "', yearupdated = '" & gYear.ToString & "', CentreManager = '" & centreManager & "', InternetAccess = " & InternetConnectCode & ", Longitude = " & LongitudeText & ", Latitude = " & LatitudeText & " Where NateMIS = " & gEmisnumber
                    ' The UPDATE rewrites every column, including NatEmis itself, and stores gYear
                    ' as quoted text in yearupdated; text values are quoted and numeric ones are
                    ' not.
                    cn.Execute(sqlstring_log)
                Else ' New record
                    ' The 33 column names here and the 33 values below line up by position, e.g.
                    ' ClosestTown and Distance come before Region, so a column added to one list
                    ' must be added at the same place in the other.
                    sqlstring_log = "Insert INTO tbl_General_Information(NatEmis, ProvinceCD, Centres_Name, HostCentre_EmisNo,AccommodationType,CentreType,BuildingOwnership"
                    sqlstring_log = sqlstring_log & ",ClosestTown,Distance, Region, District, Circuit, Physical_building, Physical_streetnumber, Physical_Street,Physical_Town, Physical_Code,Postal_Box, Postal_Bag,Postal_office,Postal_town, Postal_Code, Telephone_Number,TeleFax_Number,  Telephone_HomeNumber, CellPhone, Email, Municipality,YearUpdated, CentreManager, InternetAccess, Longitude, Latitude)"
                    sqlstring_log = sqlstring_log & " Values ( " & gEmisnumber & "," & gProvCD & ",'" & CentreName & "'," & HostSchool_EmisNumber & "," & AccomTypeCode & "," & CentreType & "," & Building_Own & ",'" & ClosestTown & "'," & Distance.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & Region & "','" & District & "','"
                    sqlstring_log = sqlstring_log & Circuit & "','" & physicalBuilding & "','" & physicalStreetNumber & "','" & physicalStreet & "','" & physicalTown & "','" & physicalAreaCode & "','" & Box & "','" & postal_bag & "','" & postal_office & "','" & postalTown & "','" & postalAreaCode & "','" & TeleNumber & "','"
                    sqlstring_log = sqlstring_log & TeleFaxNumber & "','" & TeleHomeNumber & "','" & CellNumber & "','" & Email & "','" & Municipality & "','" & gYear.ToString & "','" & centreManager & "', " & InternetConnectCode & ", " & LongitudeText & ", " & LatitudeText & ")"
                    cn.Execute(sqlstring_log)
                End If
                ' Keeps the global centre name in step with what was just saved, as GetGeneralInfo
                ' does on load.
                g_CentreName = CentreName
                ' Records the user, the table, the EMIS number and the current time for this save.
                SaveLogData(g_user, g_usercode, "tbl_General_Information", gEmisnumber, Now)
                ' save data
                cmdNext.Enabled = True
                ' Restoring the normal button colour shows that the grid matches the database.
                cmdSave.BackColor = SystemColors.Control
                ' Closes the connection opened before the existence query.
                CloseCon()
            End If
        Catch ex As Exception
            ' Database or conversion errors are reported and the save is abandoned, leaving
            ' cmdSave's colour unchanged.
            ErrorMessage("frmGeneralInfo1", Err.Description, "SaveGeneralInfo Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Fills the grid from the centre's stored row, using the same cell coordinates that
    ''' SaveGeneralInfo reads, so the two methods must change together.
    ''' </summary>
    Private Sub GetGeneralInfo()
        Try

            Dim strsql As String
            Dim accomtype As Object
            ' These two defaults are written before the query, so they show even for a centre with
            ' no saved row.
            gridCentre.SetText(5, 6, "1")
            gridCentre.SetText(7, 10, gprovince)
            OpenCon()
            rs = New ADODB.Recordset


            strsql = "SELECT * FROM tbl_General_Information Where NatEMIS =" & gEmisnumber
            rs.Open(strsql, cn)
            ' With no row, the answer cells stay empty and Next is not enabled here.
            If rs.EOF = False Then
                gridCentre.SetText(3, 4, rs.Fields("Centres_Name").Value)
                g_CentreName = rs.Fields("Centres_Name").Value
                gridCentre.SetText(5, 5, rs.Fields("HostCentre_EmisNo").Value)
                accomtype = rs.Fields("AccommodationType").Value
                ' A null accommodation code leaves all six Question 1.4 boxes empty; codes 1 to 6
                ' tick one box through SetaccommodationType.
                If Not IsDBNull(accomtype) Then
                    Dim ctypecount As Short
                    ctypecount = accomtype
                    SetaccommodationType(ctypecount)
                    accomtype = ctypecount
                End If
                ' CentreType is shown at (3,13), but SaveGeneralInfo always writes 3 regardless of
                ' this cell.
                gridCentre.SetText(3, 13, rs.Fields("CentreType").Value)
                gridCentre.SetText(3, 14, rs.Fields("buildingownership").Value)
                gridCentre.SetText(3, 12, rs.Fields("Region").Value)
                gridCentre.SetText(3, 15, rs.Fields("District").Value)
                gridCentre.SetText(3, 16, rs.Fields("Circuit").Value)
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
                gridCentre.SetText(5, 38, rs.Fields("InternetAccess").Value)
                gridCentre.SetText(3, 42, rs.Fields("Longitude").Value)
                gridCentre.SetText(3, 43, rs.Fields("Latitude").Value)
                ' An existing row means this page has been saved before, so Next is allowed
                ' straight away.
                cmdNext.Enabled = True
            End If
            ' The connection opened by OpenCon stays open; CloseCon runs on save or when the form
            ' closes.
            rs.Close()
        Catch ex As Exception
            ErrorMessage("frmGeneralInfo1", Err.Description, "GetGeneralInfo Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Closing the form by any route other than Next or Menu leaves the flag True, which ends the
    ''' whole application.
    ''' </summary>
    Private Sub frmGeneralInfo1_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        CloseCon()
        If closeApplicationFlag = True Then
            Application.Exit()
        End If
    End Sub
    Private Sub gridGeneralInfo_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' (3,4) is the centre-name cell, the first answer that cmdSave_Click requires.
        gridCentre.SetActiveCell(3, 4)
    End Sub
    ''' <summary>
    ''' Maps the ticked box of Question 1.4 to a code: (3,8)=1, (6,8)=2, (10,8)=5, (3,9)=3, (6,9)=4
    ''' and (10,9)=6. Checks run in that order and a later match overwrites an earlier one, so with
    ''' both (3,8) and (10,9) ticked the result is 6. With nothing ticked the function keeps its
    ''' default of 0.
    ''' </summary>
    Private Function GetAccommodation() As Short
        Dim vcode As Object
        Dim checkflag As Boolean = False
        vcode = Nothing
        gridCentre.GetText(3, 8, vcode)
        ' Both cases of X count as ticked, and an empty cell compares as not equal.
        If vcode = "X" Or vcode = "x" Then
            GetAccommodation = 1
            checkflag = True
        End If
        vcode = Nothing
        gridCentre.GetText(6, 8, vcode)
        If vcode = "X" Or vcode = "x" Then
            GetAccommodation = 2
            checkflag = True
        End If
        vcode = Nothing
        gridCentre.GetText(10, 8, vcode)
        If vcode = "X" Or vcode = "x" Then
            GetAccommodation = 5
            checkflag = True
        End If
        vcode = Nothing
        gridCentre.GetText(3, 9, vcode)
        If vcode = "X" Or vcode = "x" Then
            GetAccommodation = 3
            checkflag = True
        End If
        vcode = Nothing
        gridCentre.GetText(6, 9, vcode)
        If vcode = "X" Or vcode = "x" Then
            GetAccommodation = 4
            checkflag = True
        End If
        vcode = Nothing
        gridCentre.GetText(10, 9, vcode)
        If vcode = "X" Or vcode = "x" Then
            GetAccommodation = 6
            checkflag = True
        End If
        ' SaveGeneralInfo treats the resulting 0 as "do not save" without a second message.
        If checkflag = False Then
            UserMessage("You have not answered Question 1.4 and this will be logged as an error unless completed.")
        Else
            ' dont display a message box
        End If
    End Function

    ''' <summary>
    ''' The inverse of GetAccommodation, ticking the cell for a stored code; any code outside 1 to 6
    ''' ticks nothing.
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
    ''' Any key in the grid marks the page as having unsaved changes by turning the Save button
    ''' yellow.
    ''' </summary>
    Private Sub gridCentre_KeyDownEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyDownEvent) Handles gridCentre.KeyDownEvent
        cmdSave.BackColor = Color.Yellow
    End Sub

    ''' <summary>
    ''' Key presses mark unsaved changes in the same way as key-down events.
    ''' </summary>
    Private Sub gridCentre_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridCentre.KeyPressEvent
        cmdSave.BackColor = Color.Yellow
    End Sub


    ''' <summary>
    ''' Makes the six boxes of Question 1.4, at columns 3, 6 and 10 of rows 8 and 9, behave like
    ''' radio buttons. Edits in any other cell pass through untouched.
    ''' </summary>
    Private Sub gridCentre_EditChange(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles gridCentre.EditChange
        '//////////////////////////////////////////////////////////////////////
        '//  Purpose / Input        EditChange event of the grid control
        '//  Output                 Make sure only one is tickedin question 1.4
        '//  Date Created           29 November 2007
        '//////////////////////////////////////////////////////////////////////

        Dim vactiverow As Short
        Dim vactivecell As Short
        Dim vcurrentMark As Object

        vcurrentMark = Nothing
        vactiverow = gridCentre.ActiveRow
        vactivecell = gridCentre.ActiveCol


        '//////////////////////////////////////////////////////
        '//  Tick Status
        '//////////////////////////////////////////////////////
        If vactiverow = 8 Then
            If vactivecell = 3 Then
                gridCentre.GetText(vactivecell, vactiverow, vcurrentMark)
                ' A typed x is stored as an uppercase X, so GetAccommodation and
                ' SetaccommodationType always see one form.
                If vcurrentMark = "X" Or vcurrentMark = "x" Then
                    gridCentre.SetText(vactivecell, vactiverow, "X")
                    ' Clearing the other five boxes leaves at most one tick, so GetAccommodation's
                    ' last-match order never has to pick between two.
                    gridCentre.SetText(6, 8, "") : gridCentre.Col = 6 : gridCentre.Row = 8
                    gridCentre.SetText(10, 8, "") : gridCentre.Col = 10 : gridCentre.Row = 8
                    gridCentre.SetText(3, 9, "") : gridCentre.Col = 3 : gridCentre.Row = 9
                    gridCentre.SetText(6, 9, "") : gridCentre.Col = 6 : gridCentre.Row = 9
                    gridCentre.SetText(10, 9, "") : gridCentre.Col = 10 : gridCentre.Row = 9
                Else
                    ' Any entry other than a single X or x, such as "a" or "xx", is wiped, so a
                    ' box holds only X or nothing.
                    gridCentre.SetText(vactivecell, vactiverow, "")
                End If
            ElseIf vactivecell = 6 Then
                gridCentre.GetText(vactivecell, vactiverow, vcurrentMark)
                If vcurrentMark = "X" Or vcurrentMark = "x" Then
                    gridCentre.SetText(vactivecell, vactiverow, "X")
                    gridCentre.SetText(3, 8, "") : gridCentre.Col = 3 : gridCentre.Row = 8
                    gridCentre.SetText(10, 8, "") : gridCentre.Col = 10 : gridCentre.Row = 8
                    gridCentre.SetText(3, 9, "") : gridCentre.Col = 3 : gridCentre.Row = 9
                    gridCentre.SetText(6, 9, "") : gridCentre.Col = 6 : gridCentre.Row = 9
                    gridCentre.SetText(10, 9, "") : gridCentre.Col = 10 : gridCentre.Row = 9
                Else
                    gridCentre.SetText(vactivecell, vactiverow, "")
                End If
            ElseIf vactivecell = 10 Then
                gridCentre.GetText(vactivecell, vactiverow, vcurrentMark)
                If vcurrentMark = "X" Or vcurrentMark = "x" Then
                    gridCentre.SetText(vactivecell, vactiverow, "X")
                    gridCentre.SetText(3, 8, "") : gridCentre.Col = 3 : gridCentre.Row = 8
                    gridCentre.SetText(6, 8, "") : gridCentre.Col = 6 : gridCentre.Row = 8
                    gridCentre.SetText(3, 9, "") : gridCentre.Col = 3 : gridCentre.Row = 9
                    gridCentre.SetText(6, 9, "") : gridCentre.Col = 6 : gridCentre.Row = 9
                    gridCentre.SetText(10, 9, "") : gridCentre.Col = 10 : gridCentre.Row = 9
                Else
                    gridCentre.SetText(vactivecell, vactiverow, "")
                End If

            End If
        End If

        ' Row 9 follows the same rule: a tick in one of its boxes clears the other two boxes in
        ' row 9 and all three boxes in row 8.
        If vactiverow = 9 Then
            If vactivecell = 3 Then
                gridCentre.GetText(vactivecell, vactiverow, vcurrentMark)
                If vcurrentMark = "X" Or vcurrentMark = "x" Then
                    gridCentre.SetText(vactivecell, vactiverow, "X")
                    gridCentre.SetText(3, 8, "") : gridCentre.Col = 3 : gridCentre.Row = 8
                    gridCentre.SetText(6, 8, "") : gridCentre.Col = 6 : gridCentre.Row = 8
                    gridCentre.SetText(10, 8, "") : gridCentre.Col = 10 : gridCentre.Row = 8
                    gridCentre.SetText(6, 9, "") : gridCentre.Col = 6 : gridCentre.Row = 9
                    gridCentre.SetText(10, 9, "") : gridCentre.Col = 10 : gridCentre.Row = 9

                Else
                    gridCentre.SetText(vactivecell, vactiverow, "")
                End If
            ElseIf vactivecell = 6 Then
                gridCentre.GetText(vactivecell, vactiverow, vcurrentMark)
                If vcurrentMark = "X" Or vcurrentMark = "x" Then
                    gridCentre.SetText(vactivecell, vactiverow, "X")
                    gridCentre.SetText(3, 8, "") : gridCentre.Col = 3 : gridCentre.Row = 8
                    gridCentre.SetText(6, 8, "") : gridCentre.Col = 6 : gridCentre.Row = 8
                    gridCentre.SetText(10, 8, "") : gridCentre.Col = 10 : gridCentre.Row = 8
                    gridCentre.SetText(3, 9, "") : gridCentre.Col = 3 : gridCentre.Row = 9
                    gridCentre.SetText(10, 9, "") : gridCentre.Col = 10 : gridCentre.Row = 9
                Else
                    gridCentre.SetText(vactivecell, vactiverow, "")
                End If
            ElseIf vactivecell = 10 Then
                gridCentre.GetText(vactivecell, vactiverow, vcurrentMark)
                If vcurrentMark = "X" Or vcurrentMark = "x" Then
                    gridCentre.SetText(vactivecell, vactiverow, "X")
                    gridCentre.SetText(3, 8, "") : gridCentre.Col = 3 : gridCentre.Row = 8
                    gridCentre.SetText(6, 8, "") : gridCentre.Col = 6 : gridCentre.Row = 8
                    gridCentre.SetText(10, 8, "") : gridCentre.Col = 10 : gridCentre.Row = 8
                    gridCentre.SetText(3, 9, "") : gridCentre.Col = 3 : gridCentre.Row = 9
                    gridCentre.SetText(6, 9, "") : gridCentre.Col = 6 : gridCentre.Row = 9

                Else
                    gridCentre.SetText(vactivecell, vactiverow, "")
                End If
            End If
        End If

    End Sub
End Class

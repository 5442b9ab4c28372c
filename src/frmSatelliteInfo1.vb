' Shows and saves one satellite centre's record from tbl_Satellite_Information in one spreadsheet
' control, gridCentre, where each answer sits in a fixed cell. The caller sets SatelliteNumber and
' SatelliteName before the form loads. Load then writes the hidden header rows, and
' GetSatelliteInfo fills the cells from the row with that number, if one exists. Typing in the
' grid turns the Save button yellow; cmdSave_Click checks the name, then SaveSatelliteInfo
' validates the other cells and either updates the existing row or inserts a new one and reads
' back its generated number. Next and Menu leave only after CheckSaveButton agrees, and Next
' passes the number and name on to frmSatelliteInfo2.
Imports ADODB

Public Class frmSatelliteInfo1
    ''' <summary>
    ''' Shared recordset used by both GetSatelliteInfo and SaveSatelliteInfo; each replaces it with
    ''' a new Recordset before opening it.
    ''' </summary>
    Dim rs As Recordset
    ''' <summary>
    ''' Set through EmisNumber and written as MainCentreNumber only by the UPDATE path; the INSERT
    ''' and the read-back query use gEmisnumber instead.
    ''' </summary>
    Dim m_EMISNumber As Double 'EMIS = Main Centre Emis Number
    ''' <summary>
    ''' Key of the row shown and saved. After an INSERT it is overwritten with the number read back,
    ''' so later saves on the same form take the UPDATE path.
    ''' </summary>
    Dim vSatelliteNumber As Short
    ''' <summary>
    ''' Replaced by the stored name whenever a row is loaded, and handed on to frmSatelliteInfo2 by
    ''' cmdNext_Click.
    ''' </summary>
    Dim vSatelliteName As String
    Dim m_mode As String

    Private Sub frmSatelliteInfo1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The caption is built from the global year, institution type, EMIS number and capture id,
        ' so it reflects those globals as they stand when the form loads.
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [SATELLITE INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
        OpenCon()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Sets the spreadsheet on Centre Info tab
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        gridCentre.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        ' Rows 1 and 2 hold the EMIS number and title; they stay hidden on screen and are shown
        ' only while cmdPrintPage_Click prints the sheet.
        gridCentre.Row = 1
        gridCentre.RowHidden = True
        gridCentre.SetText(1, 2, "Satellite Information")
        gridCentre.Row = 2
        gridCentre.RowHidden = True

        gridCentre.SetActiveCell(11, 10) 'Ensures header information is locked
        ' Runs last so it can overwrite the default cell texts, and it needs vSatelliteNumber set
        ' beforehand because it queries by that number.
        GetSatelliteInfo()
    End Sub

    Private Sub frmSatelliteInfo1_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        CloseCon()
        ' When the global closeApplicationFlag is set, closing this form also ends the whole
        ' application.
        If closeApplicationFlag Then Application.Exit()
    End Sub

    Public Property SatelliteName() As String
        Get
            SatelliteName = vSatelliteName
        End Get
        Set(ByVal Value As String)
            vSatelliteName = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form is shown, because Load reads it through GetSatelliteInfo to find
    ''' the row.
    ''' </summary>
    Public Property SatelliteNumber() As Short
        Get
            SatelliteNumber = vSatelliteNumber
        End Get
        Set(ByVal Value As Short)
            vSatelliteNumber = Value
        End Set
    End Property
    Public Property EmisNumber() As Double

        '''''''''''''''''''''''''''
        'Gets the emis number from the form for the satellite form
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Get
            EmisNumber = m_EMISNumber
        End Get
        Set(ByVal Value As Double)
            m_EMISNumber = Value
        End Set
    End Property

    Public Property FormMode() As String
        Get
            FormMode = m_mode
        End Get
        Set(ByVal Value As String)
            m_mode = Value
        End Set
    End Property
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim txt As Object
        'purpose is to check if save button has been clicked 
        'This procedure will only be executed if a change has been made
        Dim centrenum As Double
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Code to check if the Centre name has been entered
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        txt = Nothing
        ' Cell (5,5) is the satellite name, the same cell SaveSatelliteInfo reads and
        ' GetSatelliteInfo fills.
        gridCentre.GetText(5, 5, txt)
        ' Both an empty cell (Nothing) and whitespace-only text stop here, before any other check
        ' or database work.
        If IsNothing(txt) = True Then
            MsgBox("Please insert the Name of the Satellite Centre to continue.")
            Exit Sub
        ElseIf Trim(txt) = "" Then
            MsgBox("Please insert the Name of the Satellite Centre to continue.")
            Exit Sub
        End If
        ' Every further check and the database write happen inside SaveSatelliteInfo, which can
        ' still stop without saving.
        Call SaveSatelliteInfo()
    End Sub


    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' The form is left only when CheckSaveButton, given the Save button and this form, returns
        ' True; otherwise the user stays here.
        If CheckSaveButton(cmdSave, Me) Then
            With frmSatelliteInfo2
                ' Passes the current number and name, which may have been replaced by an insert or
                ' by the stored row.
                .SatelliteNumber = vSatelliteNumber
                .SatelliteName = vSatelliteName
                .Show()
                Me.Dispose()
            End With
        End If

    End Sub
    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        If CheckSaveButton(cmdSave, Me) Then
            With frmSelectSatellite
                ' OpenCon runs before GetSatellites; the Me.Close that follows raises FormClosed,
                ' which calls CloseCon.
                OpenCon()
                .GetSatellites()
                .Show()
                Me.Close()
            End With
        End If

    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim dresult As DialogResult
        Try
            Dim printdoc As New Drawing.Printing.PrintDocument()
            Dim printdialog As New System.Windows.Forms.PrintDialog()
            printdialog.Document = printdoc
            If printdialog.ShowDialog() = DialogResult.OK Then
                ' The header rows are unhidden so the printout carries the EMIS number and title,
                ' then hidden again after PrintSheet so the screen layout is unchanged.
                gridCentre.Row = 1
                gridCentre.RowHidden = False

                gridCentre.Row = 2
                gridCentre.RowHidden = False

                gridCentre.PrintSheet()


                gridCentre.Row = 1
                gridCentre.RowHidden = True

                gridCentre.Row = 2
                gridCentre.RowHidden = True

            ElseIf dresult = DialogResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception
            Call ErrorMessage("frmSatelliteInfo", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Reads every answer cell, stops on the first failed check (ownership status, physical town
    ''' and code, then the two email cells), and only then writes. A missing accommodation answer
    ''' only warns. After a successful write it logs the change, enables Next and clears the yellow
    ''' Save marker.
    ''' </summary>
    Private Sub SaveSatelliteInfo()
        Try
            Dim txt As Object
            'purpose is to save the changes made into the database
            Dim satellitename, satelGPSnumber As String
            Dim emisnumber, satelliteaccnum As Double
            Dim accommodationcd, ownershipstatus As Double
            Dim Satelliteownershipstatus As Double 'BuildingOwnershipcd

            Dim district, NearestlocalTown As String
            Dim NoOfAccomodation As Double
            Dim Telephone_extension, Physical_building, Physical_streetnumber, physicalStreetName, Physical_Town, Physical_postalcode As String
            Dim Postal_office, postal_box, postal_bag, postal_town, postal_code As String
            Dim txttelephoneNum, txtManagerTelephone, txtManagerCellphone, texttelephoneManager As String
            Dim municipality As String
            Dim txtMainManager, txtMainTelephone, txtMainMngrTelephone, txtMainMngrCellphone, txtMainemail As String

            'Code to check if data already exists
            '******************************************************************************************************
            'This code will be used to find the accommodation cd compare to saved value and change accordingly
            'By getting the variables from the table and comparing to the saved data
            '******************************************************************************************************
            txt = Nothing
            gridCentre.GetText(5, 5, txt)
            ' Every text value passes through safesql before it is placed between quotes in the
            ' SQL built below.
            satellitename = safesql(CStr(txt)) 'Name of satellite

            emisnumber = gEmisnumber
            ' When no accommodation box is ticked this returns 0 after a warning, and the save
            ' still goes on with 0.
            accommodationcd = GetAccommodation()

            txt = Nothing
            gridCentre.GetText(11, 10, txt)
            If txt Is Nothing Then txt = ""
            ' Val turns empty or non-numeric text into 0, so a blank cell (11,10) stops the save;
            ' for example "2" gives 2 and passes, while "" gives 0 and exits.
            Satelliteownershipstatus = Val(txt)
            If Satelliteownershipstatus = "0" Then
                Dim msg As String = "You must complete question 1.5 before you can save your data."
                UserMessage(msg)
                Exit Sub
            End If

            txt = Nothing
            gridCentre.GetText(5, 11, txt)
            If txt Is Nothing Then txt = ""
            district = safesql(CStr(txt))

            txt = Nothing
            gridCentre.GetText(5, 12, txt)
            If txt Is Nothing Then txt = ""
            NearestlocalTown = safesql(CStr(txt))

            txt = Nothing
            gridCentre.GetText(5, 13, txt)
            If txt Is Nothing Then txt = ""
            ' Cell (5,13) is stored as NearestTownDist. Val reads a period as the decimal point,
            ' so "12.5" becomes 12.5.
            NoOfAccomodation = Val(txt)


            ' Postal address rows 16 to 19 in column 5, with the postal code beside the town at
            ' (8,19).
            txt = Nothing
            gridCentre.GetText(5, 16, txt)
            If txt Is Nothing Then txt = ""
            postal_box = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(5, 17, txt)
            If txt Is Nothing Then txt = ""
            postal_bag = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(5, 18, txt)
            If txt Is Nothing Then txt = ""
            Postal_office = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(5, 19, txt)
            If txt Is Nothing Then txt = ""
            postal_town = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(8, 19, txt)
            If txt Is Nothing Then txt = ""
            postal_code = safesql(CStr(txt))


            ' Physical address rows 21 to 24 in column 5, with the code at (8,24); the
            ' municipality follows in row 25.
            txt = Nothing
            gridCentre.GetText(5, 21, txt)
            If txt Is Nothing Then txt = ""
            Physical_building = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(5, 22, txt)
            If txt Is Nothing Then txt = ""
            Physical_streetnumber = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(5, 23, txt)
            If txt Is Nothing Then txt = ""
            physicalStreetName = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(5, 24, txt)
            If txt Is Nothing Then txt = ""
            Physical_Town = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(8, 24, txt)
            If txt Is Nothing Then txt = ""
            Physical_postalcode = safesql(CStr(txt))

            txt = Nothing
            gridCentre.GetText(5, 25, txt)
            If txt Is Nothing Then txt = ""
            municipality = safesql(CStr(txt))

            ' Rows 26 to 30 hold the main centre manager's details; the telephone numbers sit in
            ' column 6, not 5.
            txt = Nothing
            gridCentre.GetText(5, 26, txt)
            If txt Is Nothing Then txt = ""
            txtMainManager = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(6, 27, txt)
            If txt Is Nothing Then txt = ""
            txtMainTelephone = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(6, 28, txt)
            If txt Is Nothing Then txt = ""
            txtMainMngrTelephone = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(6, 29, txt)
            If txt Is Nothing Then txt = ""
            txtMainMngrCellphone = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(5, 30, txt)
            If txt Is Nothing Then txt = ""
            txtMainemail = safesql(CStr(txt))

            ' Rows 31 to 35 hold the satellite's own contacts; the value from (5,35) is written to
            ' the Email column.
            txt = Nothing
            gridCentre.GetText(5, 31, txt)
            If txt Is Nothing Then txt = ""
            texttelephoneManager = safesql(CStr(txt))

            txt = Nothing
            gridCentre.GetText(6, 32, txt)
            If txt Is Nothing Then txt = ""
            txttelephoneNum = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(6, 33, txt)
            If txt Is Nothing Then txt = ""
            txtManagerTelephone = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(6, 34, txt)
            If txt Is Nothing Then txt = ""
            txtManagerCellphone = safesql(CStr(txt))
            txt = Nothing
            gridCentre.GetText(5, 35, txt)
            If txt Is Nothing Then txt = ""
            Telephone_extension = safesql(CStr(txt))

            ''''''''''''''''''''''''''''''''''
            If Physical_Town = "" Or Physical_postalcode = "" Then
                ' Only town and code are required for the physical address; building, street
                ' number and street may stay blank.
                Dim msg As String = "You must complete the physical address of the satellite before you can save your data."
                UserMessage(msg)
                Exit Sub
            End If
            '
            If txtMainemail <> "" And Not txtMainemail.Contains("@") Then
                ' An empty value passes, and any non-empty value passes if it contains "@". For
                ' example "a.b" is rejected and "a@b" accepted.
                Dim msg As String = "Please enter a valid email address in question 1.16."
                UserMessage(msg)
                Exit Sub
            End If

            ' The same "@" rule is applied to cell (5,35), the value saved as Email.
            If Telephone_extension <> "" And Not Telephone_extension.Contains("@") Then
                Dim msg As String = "Please enter a valid email address in question 1.21."
                UserMessage(msg)
                Exit Sub
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''
            'Update or insert the data and tie into the 
            ' latest centre number
            '''''''''''''''''''''''''''''''''''''''''''''
            rs = New Recordset
            ' Whether a row with this number exists decides between UPDATE and INSERT; when none
            ' is found, a new row is inserted.
            rs.Open("Select * from tbl_Satellite_Information  where satellitenumber = " & vSatelliteNumber, cn)

            If Not rs.EOF Then
                ' Numbers are written unquoted. NearestTownDist uses InvariantCulture so 12.5 is
                ' sent as "12.5" and not "12,5" under a comma-decimal culture, and yearupdated is
                ' refreshed to gYear on each save.
                cn.Execute("UPDATE tbl_Satellite_Information SET MainCentreNumber = " & Val(CStr(m_EMISNumber)) & _
                   ", ProvinceCD = " & Val(CStr(gProvCD)) & _
                  ",  Satellite_Name = '" & satellitename & "'," & _
                   " AccommodationCD = '" & accommodationcd & "'," & _
                   " BuildingOwnershipCD = " & Satelliteownershipstatus & "," & _
                   " District = '" & district & "'," & _
                   " NearestTown = '" & NearestlocalTown & "'," & _
                   " NearestTownDist = " & NoOfAccomodation.ToString(Globalization.CultureInfo.InvariantCulture) & "," & _
                   " Physical_Street = '" & physicalStreetName & "'," & _
                   " Physical_Building = '" & Physical_building & "'," & _
                   "Physical_Streetnumber = '" & Physical_streetnumber & "'," & _
                  " Physical_Town = '" & Physical_Town & "'," & _
                   " Physical_Code = '" & Physical_postalcode & "', " & _
                    " Postal_Office = '" & Postal_office & "'," & _
                    "Postal_Bag = '" & postal_bag & "'," & _
                    " Postal_Box = '" & postal_box & "'," & _
                    " Postal_Town = '" & postal_town & "'," & _
                    " Postal_Code = '" & postal_code & "', " & _
                    " Telephone_Number = '" & txttelephoneNum & "', " & _
                     " ManagerTelephone_Number = '" & txtManagerTelephone & "'," & _
                     "ManagerCellphone_Number = '" & txtManagerCellphone & "'," & _
                    " Municipality = '" & municipality & "'," & _
                      " Email = '" & Telephone_extension & "'," & _
                      " yearupdated = '" & gYear.ToString & "'," & _
                       " SatelliteManager = '" & texttelephoneManager & "'," & _
                        " MainCentreManager = '" & txtMainManager & "'," & _
                         " MainCentreTelephone = '" & txtMainTelephone & "'," & _
                          " MainCentreMngrTelephone = '" & txtMainMngrTelephone & "'," & _
                           " MainCentreMngrCellphone = '" & txtMainMngrCellphone & "'," & _
                            " MainCentreEmail = '" & txtMainemail & "'" & _
                            " WHERE SatelliteNumber = " & vSatelliteNumber)
            Else
                ' SatelliteNumber is not in the column list, so its value comes from the database;
                ' MainCentreNumber comes from gEmisnumber here.
                cn.Execute("Insert INTO tbl_Satellite_Information(MainCentreNumber, ProvinceCD, Satellite_Name, " & _
                    "AccommodationCD, BuildingOwnershipCD, District, " & _
                     "NearestTown, NearestTownDist," & _
                    " Physical_building, Physical_streetnumber, Physical_Street," & _
                    "Physical_Town, Physical_Code," & _
                     "Postal_Box, Postal_Bag,Postal_office,Postal_town, Postal_Code, " & _
                    "Telephone_Number,ManagerTelephone_Number,  ManagerCellphone_Number, " & _
                    "Email, Municipality,YearUpdated, SatelliteManager, MainCentreManager, MainCentreTelephone, MainCentreMngrTelephone, MainCentreMngrCellphone," & _
                    " MainCentreEmail)" & _
                 "Values (" & gEmisnumber & "," & gProvCD & ",'" & satellitename & "', " & accommodationcd & ", " & Satelliteownershipstatus & ",'" & _
                 district & "','" & NearestlocalTown & "', " & NoOfAccomodation.ToString(Globalization.CultureInfo.InvariantCulture) & ", '" & Physical_building & "','" & Physical_streetnumber & "','" & _
                 physicalStreetName & "','" & Physical_Town & "','" & Physical_postalcode & "','" & postal_box & "','" & postal_bag & "','" & _
                 Postal_office & "','" & postal_town & "','" & postal_code & "','" & txttelephoneNum & "','" & _
                 txtManagerTelephone & "','" & txtManagerCellphone & "','" & Telephone_extension & "','" & municipality & "','" & gYear.ToString & "','" & texttelephoneManager & "', '" & txtMainManager & "', '" & txtMainTelephone & "', '" & txtMainMngrTelephone & "', '" & txtMainMngrCellphone & "', '" & txtMainemail & "')")
                'NOW GET THE AUTO GENERATED CENTREID
                Dim rsCentre As New Recordset
                ' The INSERT leaves the satellite number to the database, so the number is read
                ' back by the name just saved and main centre number. When several rows match, the
                ' first row returned is used.
                rsCentre.Open("SELECT SatelliteNumber FROM tbl_Satellite_Information Where Satellite_Name = '" & satellitename & "' AND MainCentreNumber = " & gEmisnumber, cn)
                ' Storing the generated number makes the next save on this form update that row,
                ' and lets Next and the log entry use it.
                vSatelliteNumber = rsCentre!SatelliteNumber
                rsCentre.Close()
            End If

            ' Logged after either path, with the satellite number, which after an insert is the
            ' newly read one.
            SaveLogData(g_user, g_usercode, "tbl_Satellite_Information", Val(CStr(vSatelliteNumber)), Now)
            ' Reaching here means the write went through, so Next is unlocked and the Save button
            ' loses its yellow unsaved marker.
            cmdNext.Enabled = True
            cmdSave.BackColor = System.Drawing.SystemColors.Control
        Catch ex As Exception
            Call ErrorMessage("frmSatelliteInfo1", Err.Description, "SaveSatelliteInfo Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the centre name, the passed satellite name and the province first, so a new satellite
    ''' still shows them. If a row with vSatelliteNumber exists, it then copies each column into the
    ''' same cells SaveSatelliteInfo reads, so moving a cell means changing both methods.
    ''' </summary>
    Private Sub GetSatelliteInfo()
        Try
            gridCentre.SetText(5, 4, g_CentreName)
            gridCentre.SetText(5, 5, vSatelliteName)
            gridCentre.SetText(6, 9, gprovince)


            rs = New Recordset
            rs.Open("SELECT * FROM tbl_Satellite_Information Where SatelliteNumber =" & vSatelliteNumber, cn)

            If Not rs.EOF Then
                ' The stored name replaces the one passed in, both in the grid and in
                ' vSatelliteName.
                gridCentre.SetText(5, 5, rs!Satellite_Name)
                vSatelliteName = rs!Satellite_Name
                Dim vtype As Object = rs!AccommodationCD.Value
                ' A null AccommodationCD leaves all six accommodation boxes empty.
                If Not IsDBNull(vtype) Then
                    Dim vt As Short = vtype
                    Call SetaccommodationType(vt)
                    vtype = vt
                End If

                ' Ownership status goes to (11,10), the cell the save checks for a non-zero value.
                gridCentre.SetText(11, 10, rs!BuildingOwnershipCD)
                gridCentre.SetText(5, 11, rs!District)
                gridCentre.SetText(5, 12, rs!NearestTown)
                gridCentre.SetText(5, 13, rs!NearestTownDist)

                gridCentre.SetText(5, 16, rs!Postal_Box)
                gridCentre.SetText(5, 17, rs!postal_bag)
                gridCentre.SetText(5, 18, rs!Postal_Office)
                gridCentre.SetText(5, 19, rs!Postal_Town)
                gridCentre.SetText(8, 19, rs!Postal_Code)

                gridCentre.SetText(5, 21, rs!Physical_Building)
                gridCentre.SetText(5, 22, rs!Physical_Streetnumber)
                gridCentre.SetText(5, 23, rs!Physical_Street)
                gridCentre.SetText(5, 24, rs!Physical_Town)
                gridCentre.SetText(8, 24, rs!Physical_Code)

                gridCentre.SetText(5, 25, rs!Municipality)
                gridCentre.SetText(5, 26, rs!MainCentreManager)
                gridCentre.SetText(6, 27, rs!MainCentreTelephone)
                gridCentre.SetText(6, 28, rs!MainCentreMngrTelephone)
                gridCentre.SetText(6, 29, rs!MainCentreMngrCellphone)
                gridCentre.SetText(5, 30, rs!MainCentreEmail)

                gridCentre.SetText(5, 31, rs!SatelliteManager)
                gridCentre.SetText(6, 32, rs!Telephone_Number)
                gridCentre.SetText(6, 33, rs!ManagerTelephone_Number)
                gridCentre.SetText(6, 34, rs!ManagerCellphone_Number)
                ' The Email column goes back to (5,35), the cell the save validates for "@".
                gridCentre.SetText(5, 35, rs!email)

                ' Next is enabled only when a stored row exists, so a new satellite must be saved
                ' once before the user can move on.
                cmdNext.Enabled = True
            End If
            rs.Close()
        Catch ex As Exception
            Call ErrorMessage("frmSatelliteInfo1", Err.Description, "GetSatelliteInfo Routine", Err.Number)
        End Try
    End Sub

    Private Sub gridCentre_KeyDownEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyDownEvent) Handles gridCentre.KeyDownEvent
        ' Any key in the grid marks the form as changed by turning Save yellow; only a successful
        ' save resets the colour.
        cmdSave.BackColor = Color.Yellow
    End Sub

    Private Sub gridCentre_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridCentre.KeyPressEvent
        cmdSave.BackColor = Color.Yellow
    End Sub

    ''' <summary>
    ''' Cells (3,7), (6,7), (9,7), (3,8), (6,8) and (9,8) act as six mutually exclusive tick boxes.
    ''' Typing x or X into one normalises it to "X" and clears the other five; any other text clears
    ''' the edited cell. For example, typing "x" at (6,8) leaves "X" there and empties (3,7), (6,7),
    ''' (9,7), (3,8) and (9,8).
    ''' </summary>
    Private Sub gridCentre_EditChange(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles gridCentre.EditChange
        ' purpose is to un tick the other checkboxes
        'in a row when you tick one checkbox
        Dim varCurrentValue As Object
        Dim intCol As Short
        Dim intRow As Short
        varCurrentValue = Nothing
        intRow = gridCentre.ActiveRow
        intCol = gridCentre.ActiveCol
        'Section to un-tick checkboxes if a checkbox in a row has been selected
        If intRow = 7 Then
            If intCol = 3 Then
                gridCentre.GetText(intCol, intRow, varCurrentValue)
                ' Accepts either case, so a lower-case x is rewritten to upper-case "X", the form
                ' that SetaccommodationType writes.
                If varCurrentValue = "X" Or varCurrentValue = "x" Then
                    gridCentre.SetText(intCol, intRow, "X")
                    gridCentre.SetText(6, 7, "")
                    gridCentre.SetText(9, 7, "")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(6, 8, "")
                    gridCentre.SetText(9, 8, "")
                Else
                    gridCentre.SetText(intCol, intRow, "")
                End If

            ElseIf intCol = 6 Then
                gridCentre.GetText(intCol, intRow, varCurrentValue)
                If varCurrentValue = "X" Or varCurrentValue = "x" Then
                    gridCentre.SetText(intCol, intRow, "X")
                    gridCentre.SetText(3, 7, "")
                    gridCentre.SetText(9, 7, "")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(6, 8, "")
                    gridCentre.SetText(9, 8, "")
                Else
                    gridCentre.SetText(intCol, intRow, "")
                End If
            ElseIf intCol = 9 Then
                gridCentre.GetText(intCol, intRow, varCurrentValue)
                If varCurrentValue = "X" Or varCurrentValue = "x" Then
                    gridCentre.SetText(intCol, intRow, "X")
                    gridCentre.SetText(3, 7, "")
                    gridCentre.SetText(6, 7, "")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(6, 8, "")
                    gridCentre.SetText(9, 8, "")
                Else
                    gridCentre.SetText(intCol, intRow, "")
                End If
            End If
        End If
        'This is for the 2nd row
        If intRow = 8 Then
            ' Same handling as row 7, for the second row of boxes.
            If intCol = 3 Then
                gridCentre.GetText(intCol, intRow, varCurrentValue)
                If varCurrentValue = "X" Or varCurrentValue = "x" Then
                    gridCentre.SetText(intCol, intRow, "X")
                    gridCentre.SetText(3, 7, "")
                    gridCentre.SetText(6, 7, "")
                    gridCentre.SetText(9, 7, "")
                    gridCentre.SetText(6, 8, "")
                    gridCentre.SetText(9, 8, "")
                Else
                    gridCentre.SetText(intCol, intRow, "")
                End If
            ElseIf intCol = 6 Then
                gridCentre.GetText(intCol, intRow, varCurrentValue)
                If varCurrentValue = "X" Or varCurrentValue = "x" Then
                    gridCentre.SetText(intCol, intRow, "X")
                    gridCentre.SetText(3, 7, "")
                    gridCentre.SetText(6, 7, "")
                    gridCentre.SetText(9, 7, "")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(9, 8, "")
                Else
                    gridCentre.SetText(intCol, intRow, "")
                End If
            ElseIf intCol = 9 Then
                gridCentre.GetText(intCol, intRow, varCurrentValue)
                If varCurrentValue = "X" Or varCurrentValue = "x" Then
                    gridCentre.SetText(intCol, intRow, "X")
                    gridCentre.SetText(3, 7, "")
                    gridCentre.SetText(6, 7, "")
                    gridCentre.SetText(9, 7, "")
                    gridCentre.SetText(3, 8, "")
                    gridCentre.SetText(6, 8, "")
                Else
                    gridCentre.SetText(intCol, intRow, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the ticked box to a code: (3,7)=1, (6,7)=2, (9,7)=5, (3,8)=3, (6,8)=4, (9,8)=6. The
    ''' checks run in that order and each match overwrites the result, so if several boxes were
    ''' ticked the last match wins; with none ticked the result stays 0.
    ''' </summary>
    Private Function GetAccommodation() As Short
        'purpose is to get the accommodation type


        Dim isAccommodationSet As Boolean = False
        Dim cellValue As Object
        cellValue = Nothing
        gridCentre.GetText(3, 7, cellValue)
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 1
            isAccommodationSet = True
        End If
        cellValue = Nothing
        gridCentre.GetText(6, 7, cellValue)
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 2
            isAccommodationSet = True
        End If
        cellValue = Nothing
        gridCentre.GetText(9, 7, cellValue)
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 5
            isAccommodationSet = True
        End If
        cellValue = Nothing
        gridCentre.GetText(3, 8, cellValue)
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 3
            isAccommodationSet = True
        End If
        cellValue = Nothing
        gridCentre.GetText(6, 8, cellValue)
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 4
            isAccommodationSet = True
        End If
        cellValue = Nothing
        gridCentre.GetText(9, 8, cellValue)
        If cellValue = "X" Or cellValue = "x" Then
            GetAccommodation = 6
            isAccommodationSet = True
        End If
        ' This is only a warning; the function still returns and the save does not stop.
        If isAccommodationSet = False Then
            Dim msg As String = "You have not answered Question 1.3 and this will be logged as an error unless completed."
            UserMessage(msg)
        End If

    End Function
    ''' <summary>
    ''' Reverse of GetAccommodation's mapping: it ticks one box for codes 1 to 6 and clears none, so
    ''' any other code leaves the boxes as they were.
    ''' </summary>
    Private Sub SetaccommodationType(ByRef vtype As Short)

        Select Case vtype
            Case 1
                gridCentre.SetText(3, 7, "X")
            Case 2
                gridCentre.SetText(6, 7, "X")

            Case 3
                gridCentre.SetText(3, 8, "X")
            Case 4
                gridCentre.SetText(6, 8, "X")
            Case 5
                gridCentre.SetText(9, 7, "X")
            Case 6
                gridCentre.SetText(9, 8, "X")

        End Select

    End Sub

    ''' <summary>
    ''' The loop visits columns 3 and 6 (3, then 6, then 9 exceeds 7) and rows 7 to 9, and locks
    ''' each of these six cells whatever text it holds.
    ''' </summary>
    Private Sub lockCheckBoxes()

        For icol As Short = 3 To 7 Step 3
            For irow As Short = 7 To 9 Step 1
                Dim vStatus As Object

                vStatus = Nothing
                gridCentre.GetText(icol, irow, vStatus)

                gridCentre.Col = icol
                gridCentre.Row = irow
                gridCentre.Lock = True
            Next irow
        Next icol

    End Sub


End Class

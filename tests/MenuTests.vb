' The main menu and the administration screen.
Imports ObviRel.My.MyProject

''' <summary>
''' Each test starts the program as administrator, works the menu or the administration form through
''' its controls, and checks the forms, message texts and rows that result. The Centres rows put two
''' centres in province 7 and one in province 3; the last row is one learner enrolment for
''' 700000001, and its 12 is the value the learner view shows.
''' </summary>
Public Class MenuTests
    Implements IDisposable

    ' Two Gauteng centres (a CLC and a CET college) and one in the Northern Cape.
    Private Shared ReadOnly Centres As String() = {
        "insert into tbl_General_Information (NatEMIS, ProvinceCD, Centres_Name, CentreType) values (700000001, 7, 'Alpha CLC', 1)",
        "insert into tbl_General_Information (NatEMIS, ProvinceCD, Centres_Name, CentreType) values (700000002, 7, 'Beta College', 3)",
        "insert into tbl_General_Information (NatEMIS, ProvinceCD, Centres_Name, CentreType) values (300000003, 3, 'Cape CLC', 1)",
        "insert into tbl_Learner_Enrolled values (700000001, 1, 7, 1, 1, 12, 2021)"}

    ''' <summary>
    ''' xUnit creates and disposes a fresh instance for each test, so CloseAll runs after every test
    ''' and forms opened by one test are not found by the next.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>StartAsAdministrator with the centres, then a click on the name of the centre in this row of the main
    ''' menu's list; gives the main menu.</summary>
    Private Shared Function StartOnCentre(centreRow As Integer) As Global.ObviRel.frmSelectSchool
        ' Rows follow the order checked in the first test: row 1 is Beta College (type 3) and row
        ' 2 is Alpha CLC (type 1); column 3 holds the name.
        Dim menu = StartAsAdministrator(Centres)
        ClickCell(menu.gridSchools, 3, centreRow)
        Return menu
    End Function

    <Fact>
    Public Sub MenuListsTheProvincesCentresCetFirstAndSelectsTheFirst()
        Dim menu = StartAsAdministrator(Centres)
        Assert.True(menu.Visible)
        ' Only the two province-7 centres are listed, so Cape CLC in province 3 is left out. The
        ' CET college (type 3) comes first and is selected, which sets gEmisnumber to 700000002.
        Assert.Equal(2, menu.gridSchools.MaxRows)
        Assert.Equal("Beta College", Cell(menu.gridSchools, 3, 1))
        Assert.Equal("Alpha CLC", Cell(menu.gridSchools, 3, 2))
        Assert.Equal(700000002.0, Global.ObviRel.modCentralRoutines.gEmisnumber)
        ' The title is compared after double spaces are collapsed, so a change in its spacing does
        ' not fail this check.
        Assert.Equal("2021 CETs Annual Survey [MAIN MENU] - (CaptureID = 1)", menu.Text.Replace("  ", " "))
    End Sub

    <Fact>
    Public Sub SearchChecksItsTextAndFindsCentresOfEveryProvince()
        Dim menu = StartAsAdministrator(Centres)
        ' Each click shows one message: the first has no text at all, the second has 'abc' while
        ' the EMIS option is on, and the third has '123' once the name option is on.
        Using boxes As New Dialogs
            menu.cmdSearch.PerformClick()
            menu.txtSearch.Text = "abc"
            menu.cmdSearch.PerformClick()
            menu.optName.Checked = True
            menu.txtSearch.Text = "123"
            menu.cmdSearch.PerformClick()
            Assert.Equal({"Please enter the search text.", "Please enter a valid EMIS number.", "Please enter a centre name."}, boxes.Messages)
        End Using
        ' Search ignores the province filter: the name search 'cape' lists only the Northern Cape
        ' centre, and row 2 is then empty.
        menu.txtSearch.Text = "cape"
        menu.cmdSearch.PerformClick()
        Assert.Equal("Cape CLC", Cell(menu.gridSchools, 3, 1))
        Assert.Null(Cell(menu.gridSchools, 3, 2))
        ' An EMIS search on '7000' matches both province-7 numbers, and Alpha's 700000001 is in
        ' row 2, after the CET college, as in the unfiltered list.
        menu.optEMIS.Checked = True
        menu.txtSearch.Text = "7000"
        menu.cmdSearch.PerformClick()
        Assert.Equal(700000001.0, Cell(menu.gridSchools, 2, 2))
    End Sub

    <Fact>
    Public Sub ClickingACentreSelectsItAndSetsTheButtonsForItsType()
        ' Row 2 is Alpha CLC, and cmdMenu5 is enabled for it. Clicking the CET college in row 1
        ' turns that button off and sets gInstType to CETs.
        Dim menu = StartOnCentre(2)
        Assert.Equal("Alpha CLC", menu.txtSchoolName.Text)
        Assert.Equal("Selected Centre", menu.GroupBox1.Text)
        Assert.Equal(700000001.0, Global.ObviRel.modCentralRoutines.gEmisnumber)
        Assert.True(menu.cmdMenu5.Enabled)
        ClickCell(menu.gridSchools, 3, 1)
        Assert.False(menu.cmdMenu5.Enabled)
        Assert.Equal("CETs", Global.ObviRel.modCentralRoutines.gInstType)
    End Sub

    <Fact>
    Public Sub ClickingACentreWithoutANameSelectsItsNumber()
        ' The added centre is a CLC with no name. It is listed in row 2, ahead of Alpha CLC, and
        ' selecting it leaves the name box empty but still sets its number.
        Dim menu = StartAsAdministrator(Centres.Concat({"insert into tbl_General_Information (NatEMIS, ProvinceCD, CentreType) values (700000003, 7, 1)"}).ToArray())
        ClickCell(menu.gridSchools, 3, 2)
        Assert.Equal("", menu.txtSchoolName.Text)
        Assert.Equal(700000003.0, Global.ObviRel.modCentralRoutines.gEmisnumber)
    End Sub

    <Fact>
    Public Sub AddNewCentreWantsANineDigitEmisNumber()
        Dim menu = StartAsAdministrator()
        ' The queued answers serve the two clicks in turn: '12345' answers the first input box, OK
        ' answers the message that refuses it, and '700000009' answers the second click.
        Using boxes As New Dialogs("12345", DialogResult.OK, "700000009")
            menu.cmdNew.PerformClick()
            Assert.StartsWith("The EMIS number you entered is incorrect.", boxes.Last)
            Assert.False(Forms.frmGeneralInfo1.Visible)
            menu.cmdNew.PerformClick()
        End Using
        ' An accepted number opens the first general-information page, and the menu stays open.
        Assert.True(Forms.frmGeneralInfo1.Visible)
        Assert.True(menu.Visible)
        Assert.Equal(700000009.0, Global.ObviRel.modCentralRoutines.gEmisnumber)
    End Sub

    <Fact>
    Public Sub MenuButtonsOpenTheSelectedCentresScreens()
        ' The bare centre rows make the screens report their empty fields; only where each button goes counts here.
        Using New Dialogs
            ' cmdMenu1 on a CLC opens frmGeneralInfo1 and disposes the menu. Each remaining button
            ' is therefore tried on a fresh start, because the menu it would be clicked on is
            ' gone.
            Dim menu = StartOnCentre(2)
            menu.cmdMenu1.PerformClick()
            Assert.True(Forms.frmGeneralInfo1.Visible)
            Assert.True(menu.IsDisposed)
            For Each button In {"cmdMenu2", "cmdMenu4", "cmdMenu5"}
                ' CloseAll before each start closes the screen the previous button opened.
                CloseAll()
                menu = StartOnCentre(2)
                CType(menu.Controls.Find(button, True)(0), Button).PerformClick()
                Assert.True(menu.IsDisposed, button)
            Next
            ' The loop ends with cmdMenu5, so the satellite list is the screen left open, and it
            ' holds the selected centre's name.
            Assert.True(Forms.frmSelectSatellite.Visible)
            Assert.Equal("Alpha CLC", Global.ObviRel.modCentralRoutines.g_CentreName)
            CloseAll()
            ' With no click, the selected centre is the CET college in row 1, so the same button
            ' opens the CET general-information page instead.
            StartAsAdministrator(Centres).cmdMenu1.PerformClick()
            Assert.True(Forms.frmGeneralInfo_CET.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub WithNoCentreTheScreensAskForOne()
        ' With no centre rows nothing is selected, so the staff button only shows a message and
        ' frmStaff stays hidden.
        Dim menu = StartAsAdministrator()
        Using boxes As New Dialogs
            menu.cmdMenu2.PerformClick()
            Assert.Equal("Please select or add a new centre to continue.", boxes.Last)
        End Using
        Assert.False(Forms.frmStaff.Visible)
    End Sub

    <Fact>
    Public Sub PrintAndReturnToLogin()
        Dim menu = StartAsAdministrator(Centres)
        ' The OK answers whatever the print button shows; the only message it produces has the
        ' text Print.
        Using boxes As New Dialogs(DialogResult.OK)
            menu.cmdPrint.PerformClick()
            Assert.Equal({"Print"}, boxes.Messages)
        End Using
        ' cmdprevious closes the menu and brings back the password screen.
        menu.cmdprevious.PerformClick()
        Assert.True(menu.IsDisposed)
        Assert.True(Forms.frmPasswordExisting.Visible)
    End Sub

    <Fact>
    Public Sub AdministrationShowsCountsAndTheGeneralStaffAndStudentViews()
        ' The form is fetched before the click and checked afterwards, so the click must show this
        ' same default instance.
        Dim admin = Forms.frmDataCaptured
        StartAsAdministrator(Centres).cmdAdministration.PerformClick()
        Assert.True(admin.Visible)
        ' The counts cover province 7 only: two general-information rows and the one enrolment
        ' row. Column 3 of row 1 in the learner view holds that row's 12.
        Assert.Equal("2", admin.txtGeneral.Text)
        Assert.Equal("1", admin.txtLearnerEnrol.Text)
        Assert.Equal(2, admin.gridschools.MaxRows)
        admin.optLearnerEnrollment.Checked = True
        Assert.Equal(12.0, Cell(admin.gridschools, 3, 1))
        ' Staff of Alpha in both captures and of the Northern Cape centre: the province's one centre, once.
        Query("insert into tbl_Educator_Information (NatEmis, DataYear, IDNumber, CaptureCD) values (700000001, 2021, 'A1', 1), (700000001, 2021, 'A2', 2), (300000003, 2021, 'C1', 1)")
        admin.optEducator.Checked = True
        Assert.Equal(1, admin.gridschools.MaxRows)
        ' Column 2 of the staff view holds the centre name and column 3 holds its staff count,
        ' which is 2 here.
        Assert.Equal({"Alpha CLC", 2.0}, {Cell(admin.gridschools, 2, 1), Cell(admin.gridschools, 3, 1)})
        ' cmdMenu closes the administration form.
        admin.cmdMenu.PerformClick()
        Assert.True(admin.IsDisposed)
    End Sub

    <Fact>
    Public Sub DeleteCentreAsksTwiceThenDeletesItsData()
        StartAsAdministrator(Centres).cmdAdministration.PerformClick()
        Dim admin = Forms.frmDataCaptured
        ' The row is selected by a click in column 2. Column 1 of that row is kept so the test can
        ' show later that a different centre has moved up.
        ClickCell(admin.gridschools, 2, 1)
        Dim chosen = Cell(admin.gridschools, 1, 1)
        ' Yes and then No: both questions are asked, the second is refused, and both rows remain.
        Using boxes As New Dialogs(DialogResult.Yes, DialogResult.No)
            admin.cmdDelete.PerformClick()
            Assert.Equal(2, boxes.Messages.Count)
        End Using
        Assert.Equal(2, admin.gridschools.MaxRows)
        ' Yes to both questions deletes the selected centre, leaving one row whose column 1
        ' differs from the value kept.
        Using boxes As New Dialogs(DialogResult.Yes, DialogResult.Yes)
            admin.cmdDelete.PerformClick()
        End Using
        Assert.Equal(1, admin.gridschools.MaxRows)
        Assert.NotEqual(chosen, Cell(admin.gridschools, 1, 1))
    End Sub

    <Fact>
    Public Sub ExportWritesAnXlsWithTheListedCentres()
        StartAsAdministrator(Centres).cmdAdministration.PerformClick()
        ' The save dialog is given a unique name in the temp folder, so each run writes its own
        ' file.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Using boxes As New Dialogs(file)
            Forms.frmDataCaptured.cmdExport.PerformClick()
            Assert.Equal("Export complete.", boxes.Last)
        End Using
        Using stream = IO.File.OpenRead(file)
            ' The workbook is read back with NPOI's HSSF reader for the .xls format. Names are
            ' looked for in the second column (index 1) of the first four rows, which leaves room
            ' for header rows.
            Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(stream).GetSheetAt(0)
            Assert.Contains({"Alpha CLC", "Beta College"}, Function(name) Enumerable.Range(0, 4).Any(
                Function(r) sheet.GetRow(r)?.GetCell(1)?.ToString() = name))
        End Using
    End Sub
End Class

' The satellites of a CLC, their two pages, and the checks the saves rest on.
Imports ObviRel.My.MyProject

''' <summary>
''' Each test opens the main menu through MainMenu on a centre of the given type (1 is a CLC here),
''' opens screens by clicking their buttons, and checks both the grids and the rows in
''' tbl_Satellite_Information. Shown runs a click and returns the texts of the messages it raised;
''' its extra arguments answer the input boxes or questions the click opens.
''' </summary>
Public Class SatelliteTests
    Inherits Journey

    ''' <summary>Page 1 of a new satellite named Hill Site, added from the satellite list of the CLC.</summary>
    Private Function NewSatellite() As Global.ObviRel.frmSatelliteInfo1
        ' cmdMenu5 opens the satellite list, and the name given to Shown answers the name box that
        ' cmdAddNew asks for.
        MainMenu(1).cmdMenu5.PerformClick()
        Shown(Sub() Forms.frmSelectSatellite.cmdAddNew.PerformClick(), "Hill Site")
        Return Forms.frmSatelliteInfo1
    End Function

    <Fact>
    Public Sub SatelliteIsAddedSavedOnBothPagesListedOpenedAndRemoved()
        MainMenu(1).cmdMenu5.PerformClick()
        Dim list = Forms.frmSelectSatellite
        ' A CLC with no satellites shows a count of 0, and Edit is turned off.
        Assert.Equal({"0", False}, {list.txtNumber.Text, list.cmdEdit.Enabled})
        ' A name made of one space counts as no name.
        Assert.Equal("You must enter a satellite name to continue.", Shown(Sub() list.cmdAddNew.PerformClick(), " ").Last())
        Shown(Sub() list.cmdAddNew.PerformClick(), "Hill Site")
        Dim page = Forms.frmSatelliteInfo1
        ' The new page is prefilled with the main centre's name, the new satellite's name and the
        ' province.
        Assert.Equal({"Hill Centre", "Hill Site", "Gauteng"}, {Cell(page.gridCentre, 5, 4), Cell(page.gridCentre, 5, 5), Cell(page.gridCentre, 6, 9)})
        ' Next stays off until the page has been saved once.
        Assert.False(page.cmdNext.Enabled)
        ' Key types into the cell as a keystroke. The lowercase x is kept and later reads as X,
        ' and a mark in (6,7) is stored as AccommodationCD 2.
        Key(page.gridCentre, 6, 7, "x"c)
        ' Fill takes column, row and value triples: ownership 1 goes in (11,10), the town and code
        ' in row 24, and the two emails in rows 30 and 35. The query below shows that only the
        ' row-35 email lands in the Email column.
        Fill(page.gridCentre, 11, 10, 1, 5, 24, "Mamelodi", 8, 24, "0122", 5, 30, "main@example.org", 5, 35, "hill@example.org")
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        Assert.True(page.cmdNext.Enabled)
        Assert.Equal("Hill Site|2|1|Mamelodi|hill@example.org", Query("select Satellite_Name || '|' || AccommodationCD || '|' || BuildingOwnershipCD || '|' || Physical_Town || '|' || Email from tbl_Satellite_Information where MainCentreNumber = ?", Emis))
        page.cmdNext.PerformClick()
        Dim two = Forms.frmSatelliteInfo2
        ' Question 1.25.3 at (8,13) is left empty. With 2 in (8,12) the save passes without it and
        ' ComputerCount is stored as 0, whereas the page-two test below has 1 there and is asked
        ' for it.
        Fill(two.gridTimes, 7, 3, 1, 7, 4, 2, 4, 6, 1, 7, 6, 2, 10, 6, 1, 8, 8, 5, 8, 9, 6.5, 8, 11, 1, 8, 12, 2, 2, 17, 120, 6, 21, 28.1, 6, 22, -25.9)
        Assert.Empty(Shown(Sub() two.cmdSave.PerformClick()))
        Assert.Equal("1|1|2|2|0|28.1|-25.9", Query("select AdminComputer || '|' || InternetAccess || '|' || PedagogicalInternet || '|' || PedagogicalComputer || '|' || ComputerCount || '|' || Longitude || '|' || Latitude from tbl_Satellite_Information"))
        ' Going back reloads page 1 from the stored row, so the mark in (6,7) reads X.
        two.cmdPrevious.PerformClick()
        Assert.Equal("X", Cell(Forms.frmSatelliteInfo1.gridCentre, 6, 7))
        Forms.frmSatelliteInfo1.cmdNext.PerformClick()
        two = Forms.frmSatelliteInfo2
        ' Page 2 reopens with its stored answers, including the fractional 6.5 and the 120 in
        ' (2,17).
        Assert.Equal({5.0, 6.5, 120.0, 2.0}, {Cell(two.gridTimes, 8, 8), Cell(two.gridTimes, 8, 9), Cell(two.gridTimes, 2, 17), Cell(two.gridTimes, 7, 6)})
        two.cmdMenu.PerformClick()
        list = Forms.frmSelectSatellite
        ' The list now shows one satellite, with its name in column 2.
        Assert.Equal({"1", "Hill Site"}, {list.txtNumber.Text, Cell(list.gridSatellite, 2, 1)})
        list.cmdEdit.PerformClick()
        Assert.Equal("Mamelodi", Cell(Forms.frmSatelliteInfo1.gridCentre, 5, 24))
        ' The page opened by Edit is disposed, so the list is the form used for the removal.
        Forms.frmSatelliteInfo1.Dispose()
        ' Answering No keeps the satellite. The Yes run gives only the question, which names the
        ' satellite, and removes its row, so the count returns to 0 and the query finds nothing.
        Shown(Sub() list.cmdDelete.PerformClick(), DialogResult.No)
        Assert.Equal({"This action will remove Hill Site from this centre. Are you sure you want to continue?"}, Shown(Sub() list.cmdDelete.PerformClick(), DialogResult.Yes))
        Assert.Equal({"0", Nothing}, {list.txtNumber.Text, Query("select SatelliteNumber from tbl_Satellite_Information")})
        ' Previous on the satellite list leads to the staff list.
        list.cmdPrevious.PerformClick()
        Assert.True(Forms.frmSelectEducator.Visible)
    End Sub

    <Fact>
    Public Sub PageOneChecksNameOwnershipAddressAndEmailsAndKeepsOneMark()
        Dim page = NewSatellite()
        Dim grid = page.gridCentre
        ' The Question 1.3 warning comes with every save below but does not stop one on its own:
        ' the save that shows only this warning succeeds and stores AccommodationCD 0.
        Dim accommodation = "You have not answered Question 1.3 and this will be logged as an error unless completed."
        Fill(grid, 5, 5, " ")
        ' Each save shows one blocking message, checked in this order: the name, ownership (1.5),
        ' the physical address, the row-30 email (1.16), then the row-35 email (1.21).
        Assert.Equal({"Please insert the Name of the Satellite Centre to continue."}, Shown(Sub() page.cmdSave.PerformClick()))
        Fill(grid, 5, 5, "Hill Site")
        Assert.Equal({accommodation, "You must complete question 1.5 before you can save your data."}, Shown(Sub() page.cmdSave.PerformClick()))
        Fill(grid, 11, 10, 3)
        Assert.Equal({accommodation, "You must complete the physical address of the satellite before you can save your data."}, Shown(Sub() page.cmdSave.PerformClick()))
        Fill(grid, 5, 24, "Mamelodi", 8, 24, "0122", 5, 30, "main.example.org")
        Assert.Equal({accommodation, "Please enter a valid email address in question 1.16."}, Shown(Sub() page.cmdSave.PerformClick()))
        ' Clearing an email passes its check, so only a badly formed address is refused.
        Fill(grid, 5, 30, "", 5, 35, "hill.example.org")
        Assert.Equal({accommodation, "Please enter a valid email address in question 1.21."}, Shown(Sub() page.cmdSave.PerformClick()))
        Fill(grid, 5, 35, "")
        Assert.Equal({accommodation}, Shown(Sub() page.cmdSave.PerformClick()))
        Assert.Equal(0.0, Query("select AccommodationCD from tbl_Satellite_Information"))
        ' Of the three keystrokes, only the X in (9,8) stays. The x in (3,7) and the a in (6,8)
        ' leave their cells empty, and the mark in (9,8) is saved as AccommodationCD 6.
        Key(grid, 3, 7, "x"c)
        Key(grid, 9, 8, "X"c)
        Key(grid, 6, 8, "a"c)
        Assert.Equal({Nothing, "X", Nothing}, {Cell(grid, 3, 7), Cell(grid, 9, 8), Cell(grid, 6, 8)})
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        Assert.Equal(6.0, Query("select AccommodationCD from tbl_Satellite_Information"))
    End Sub

    <Fact>
    Public Sub SatelliteRenamedBeforeItsFirstSaveIsStoredOnceUnderTheNewNameWithAFractionalDistanceInAnyCulture()
        Dim page = NewSatellite()
        ' The name is changed to Hill Annex, and the distance 2.5 is filled in before the first
        ' save.
        Fill(page.gridCentre, 5, 5, "Hill Annex", 11, 10, 1, 5, 13, 2.5, 5, 24, "Mamelodi", 8, 24, "0122")
        Key(page.gridCentre, 6, 7, "x"c)
        ' Two saves run under de-DE, where the decimal separator is a comma. Finding one row whose
        ' distance is written as 2.5 shows that the second save updated the first save's row and
        ' that the point was kept.
        InCulture("de-DE", Sub()
                               Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
                               Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
                           End Sub)
        Assert.Equal("Hill Annex|2.5", Query("select group_concat(Satellite_Name || '|' || NearestTownDist) from tbl_Satellite_Information"))
    End Sub

    <Fact>
    Public Sub SatelliteStoredWithoutAnAccommodationCodeOpensWithItsAnswers()
        Dim menu = MainMenu(1)
        ' The row is written straight into the table with no AccommodationCD. Edit on it shows no
        ' message and fills in ownership 2 and the town.
        Query("insert into tbl_Satellite_Information (MainCentreNumber, ProvinceCD, Satellite_Name, BuildingOwnershipCD, Physical_Town) values (?, 7, 'Old Site', 2, 'Mamelodi')", Emis)
        menu.cmdMenu5.PerformClick()
        Assert.Empty(Shown(Sub() Forms.frmSelectSatellite.cmdEdit.PerformClick()))
        Dim grid = Forms.frmSatelliteInfo1.gridCentre
        Assert.Equal({2.0, "Mamelodi"}, {Cell(grid, 11, 10), Cell(grid, 5, 24)})
    End Sub

    <Fact>
    Public Sub SatelliteRemovedFromAListOpenedFromTheMainMenuLeavesTheOthers()
        Dim menu = MainMenu(1)
        Query("insert into tbl_Satellite_Information (MainCentreNumber, ProvinceCD, Satellite_Name) values (?, 7, 'East Site'), (?, 7, 'North Site'), (?, 7, 'West Site')", Emis, Emis, Emis)
        menu.cmdMenu5.PerformClick()
        Dim list = Forms.frmSelectSatellite
        ' Row 2 of the list is North Site, the satellite the question names.
        ClickCell(list.gridSatellite, 2, 2)
        Assert.Equal({"This action will remove North Site from this centre. Are you sure you want to continue?"}, Shown(Sub() list.cmdDelete.PerformClick(), DialogResult.Yes))
        ' Only that row goes, and the count drops from 3 to 2.
        Assert.Equal({"2", "East Site,West Site"}, {list.txtNumber.Text, Query("select group_concat(Satellite_Name) from tbl_Satellite_Information")})
    End Sub

    <Fact>
    Public Sub PageTwoAsksForEachAnswerInTurnAndChecksTheCoordinates()
        Dim page = NewSatellite()
        Fill(page.gridCentre, 11, 10, 1, 5, 24, "Mamelodi", 8, 24, "0122")
        ' Page 1 is saved first because Next stays off until then; its messages are not checked
        ' here.
        Shown(Sub() page.cmdSave.PerformClick())
        page.cmdNext.PerformClick()
        Dim two = Forms.frmSatelliteInfo2
        ' Each array gives the message the next save should show, then the cells to fill before
        ' the save after it. Zeros pass for the three 1.23 answers but not for (8,9) in 1.24. The
        ' 12 in (8,13) answers 1.25.3, which is asked because (8,12) holds 1. The values 34 and
        ' -20 are out of range, while 16 and -35 show that both bounds are accepted.
        Steps(two.cmdSave, two.gridTimes, {"You must complete Question 1.22.1 to continue.", 7, 3, 1}, {"You must complete Question 1.22.2 to continue.", 7, 4, 1},
              {"You must complete all questions in Question 1.23 to continue.", 4, 6, 0, 7, 6, 0, 10, 6, 0},
              {"You must complete all questions in Question 1.24 to continue.", 8, 8, 5, 8, 9, 0}, {"You must complete all questions in Question 1.24 to continue.", 8, 9, 7},
              {"You must complete Question 1.25.1 to continue.", 8, 11, 1}, {"You must complete Question 1.25.2 to continue.", 8, 12, 1},
              {"You must complete Question 1.25.3 to continue.", 8, 13, 12},
              {"You must complete all questions in Question 1.27 to continue.", 6, 21, 34, 6, 22, -20},
              {"Longitude value must be between 16 and 33.", 6, 21, 16}, {"Latitude value must be between -35 and -22.", 6, 22, -35})
        Assert.Empty(Shown(Sub() two.cmdSave.PerformClick()))
        ' The three 1.23 answers are stored as 0 under time codes 1 to 3, for capture 1 and year
        ' 2021.
        Assert.Equal("12|16.0|-35.0", Query("select ComputerCount || '|' || Longitude || '|' || Latitude from tbl_Satellite_Information"))
        Assert.Equal("1:0 2:0 3:0", Query("select group_concat(TimeOperationalCD || ':' || Answer, ' ') from tbl_Satellite_Time where CaptureCD = 1 and DataYear = 2021"))
    End Sub
End Class

' Staff counts, the staff list, a staff member's details and qualifications, removed staff; and the
' checks a staff member's save rests on.
Imports AxFPSpread
Imports ObviRel.My.MyProject

''' <summary>
''' Tests open the staff screens from MainMenu, work the grids through Fill, Key and Steps, and
''' check both the messages Shown returns and the rows in tbl_Educator_Information and the training
''' and qualification tables.
''' </summary>
Public Class StaffTests
    Inherits Journey

    ''' <summary>
    ''' A 13-digit numeric ID whose first six digits, 800101, appear as the date of birth 1980/01/01
    ''' on a new member's page.
    ''' </summary>
    Private Const Id = "8001015009087"

    <Fact>
    Public Sub ClcStaffCountsAreSavedAndLoadedWithManagementClosed()
        ' cmdMenu2 on a CLC opens the staff-count page.
        MainMenu(1).cmdMenu2.PerformClick()
        Dim page = Forms.frmStaff
        Dim grid = page.gridStaff
        Assert.Equal("Table 2.1 Number of staff at the Main Centre AND all the Satellites where applicable", Cell(grid, 2, 3))
        ' On a CLC, row 9 of column 4 is locked, which keeps the management line closed.
        grid.Col = 4 : grid.Row = 9
        Assert.True(grid.Lock)
        ' The 3 is keyed into (4,7) and the other two counts are filled in. After the save, three
        ' rows have a quantity above zero (3, 2 and 5), each with its own five codes.
        Key(grid, 4, 7, "3"c)
        Fill(grid, 11, 12, 2, 4, 20, 5)
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        Assert.Equal("1 1 1 1 1 3|3 2 2 2 2 2|3 1 3 0 0 5", Query("select group_concat(StaffcategoryCD || ' ' || GenderCD || ' ' || RemunerationCD || ' ' || DurationCD || ' ' || AppointmentnatureCD || ' ' || Quantity, '|') from tbl_StaffCount where Quantity > 0 and NatEMIS = ? and CaptureCD = 1 and DataYear = 2021", Emis))
        ' Leaving through the menu and opening the page again reloads the counts from the table.
        page.cmdMenu.PerformClick()
        Forms.frmSelectSchool.cmdMenu2.PerformClick()
        grid = Forms.frmStaff.gridStaff
        Assert.Equal({3.0, 2.0, 5.0}, {Cell(grid, 4, 7), Cell(grid, 11, 12), Cell(grid, 4, 20)})
        ' Next goes on to the staff list.
        Forms.frmStaff.cmdNext.PerformClick()
        Assert.True(Forms.frmSelectEducator.Visible)
    End Sub

    <Fact>
    Public Sub CetStaffCountsCloseLecturersAndPreviousGoesToTheCetPage()
        ' On a CET college the header names the college, and the lock moves: (4,16) is closed and
        ' (4,18) is open.
        MainMenu(3).cmdMenu2.PerformClick()
        Dim grid = Forms.frmStaff.gridStaff
        Assert.Equal("Table 2.1 Number of staff at the College", Cell(grid, 2, 3))
        grid.Col = 4 : grid.Row = 16
        Assert.True(grid.Lock)
        grid.Row = 18
        Assert.False(grid.Lock)
        ' Previous returns to the CET general-information page rather than the CLC one.
        Forms.frmStaff.cmdPrevious.PerformClick()
        Assert.True(Forms.frmGeneralInfo_CET.Visible)
    End Sub

    ''' <summary>Every answer of a South African lecturer at a CLC.</summary>
    Private Shared Sub FillMember(grid As AxvaSpread)
        ' Citizenship is 1 in (9,9), category 1 is in (9,4), and 3 in (9,19) is saved as
        ' ActualCategoryCD 3. Row 29 holds one course of 16 hours.
        Fill(grid, 9, 3, 2, 9, 4, 1, 2, 5, "Mr", 4, 5, "TM", 8, 5, "Dube", 2, 6, "12345678", 2, 9, 1, 9, 9, 1, 9, 13, 1,
             9, 15, 5, 9, 16, 1, 9, 19, 3, 9, 20, 1, 9, 21, 1, 9, 22, 1, 9, 23, 2, 2, 29, "First aid", 5, 29, 1, 7, 29, 16, 8, 29, "Red Cross")
    End Sub

    <Fact>
    Public Sub StaffMemberAddedByIdIsSavedAndListed()
        ' The empty ID answer is refused before any page opens.
        MainMenu(1).cmdMenu4.PerformClick()
        Dim list = Forms.frmSelectEducator
        Assert.Equal("0", list.txtNumber.Text)
        Assert.Equal("You must enter an ID number to continue.", Shown(Sub() list.cmdAddNew.PerformClick(), "").Last())
        Shown(Sub() list.cmdAddNew.PerformClick(), Id)
        Dim page = Forms.frmEducatorData
        ' The category label lists the CLC choices, and the date of birth is filled in from the
        ' ID.
        Assert.Equal({"3.2 Staff member category [1=Lecturer staff; 3=Support staff]", "1980/01/01"}, {Cell(page.gridgeneral, 1, 4), Cell(page.gridgeneral, 2, 13)})
        FillMember(page.gridgeneral)
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        ' Citizenship 1 leaves the country empty, and the Persal number comes back as the real
        ' 12345678.0.
        Assert.Equal("Dube|TM|1||1980/01/01|12345678.0|3|1", Query("select Surname || '|' || Initials || '|' || Citizenship || '|' || CitizenshipCountry || '|' || DateOfBirth || '|' || PersalNo || '|' || ActualCategoryCD || '|' || ActiveStatus from tbl_Educator_Information where IDNumber = ? and NatEmis = ?", Id, Emis))
        Assert.Equal("First aid|16.0|Red Cross|1", Query("select CourseName || '|' || CourseHours || '|' || CourseProvider || '|' || Own from tbl_Educator_Training where IDNumber = ?", Id))
        page.cmdPrevious.PerformClick()
        Assert.True(list.Visible)
        ' The list shows the initials and surname joined by two spaces, then the ID, with a count
        ' of 1.
        Assert.Equal({"TM  Dube", Id, "1"}, {Cell(list.gridEducator, 1, 1), Cell(list.gridEducator, 2, 1), list.txtNumber.Text})
        ' Help keeps the list open, and Next goes on to the satellites.
        list.cmdHelp.PerformClick()
        Assert.True(list.Visible)
        list.cmdNext.PerformClick()
        Assert.True(Forms.frmSelectSatellite.Visible)
    End Sub
    ''' <summary>The staff member page of a new member, added by ID from the staff list of the centre.</summary>
    Private Function NewMember(centreType As Integer) As Global.ObviRel.frmEducatorData
        MainMenu(centreType).cmdMenu4.PerformClick()
        ' Shown gives Id as the answer to the ID box that cmdAddNew opens.
        Shown(Sub() Forms.frmSelectEducator.cmdAddNew.PerformClick(), Id)
        Return Forms.frmEducatorData
    End Function

    ''' <summary>The staff list of the CLC after a member was added and saved.</summary>
    Private Function ListWithMember() As Global.ObviRel.frmSelectEducator
        FillMember(NewMember(1).gridgeneral)
        ' The save's messages are not checked; Previous then returns to the list, which holds the
        ' member.
        Shown(Sub() Forms.frmEducatorData.cmdSave.PerformClick())
        Forms.frmEducatorData.cmdPrevious.PerformClick()
        Return Forms.frmSelectEducator
    End Function

    <Fact>
    Public Sub MemberSaveChecksTheSouthAfricanIdNamesCodesAndClcCategories()
        Dim page = NewMember(1)
        Dim grid = page.gridgeneral
        ' With citizenship 1 set, the ID must be 13 digits: an ID with letters and an ID of 12
        ' digits are each refused with a single message.
        Fill(grid, 9, 9, 1)
        page.EducatorId = "80010150090AB"
        Assert.EndsWith("NOTE! A valid South African ID is comprised of NUMERIC characters ONLY", Shown(Sub() page.cmdSave.PerformClick()).Single())
        page.EducatorId = "800101500908"
        Assert.EndsWith("NOTE! A valid South African ID is comprised of 13 NUMERIC characters", Shown(Sub() page.cmdSave.PerformClick()).Single())
        page.EducatorId = Id
        ' Each step clears what the next check needs. Citizenship is emptied along with the names,
        ' then set to 2 so the country is asked for, and the date of birth is emptied along with
        ' the country. Gender 3 and population group 7 answer their questions but are then refused
        ' as symbols, while 2 and 1 pass.
        Steps(page.cmdSave, grid, {"You must enter the surname and the initials of the staff member before you can save.", 4, 5, "TM", 8, 5, "Dube", 9, 9, ""},
              {"You must answer the question on citizenship.", 9, 9, 2}, {"You must answer the question on country of citizenship.", 5, 10, "Lesotho", 2, 13, ""},
              {"You must answer the question on date of birth.", 2, 13, "1980/01/01"}, {"You must answer the question on gender.", 2, 9, 3},
              {"You must answer the question on population group.", 9, 13, 7}, {"You have not entered the correct gender symbol.", 2, 9, 2},
              {"You have not entered the correct race symbol.", 9, 13, 1})
        ' After every message in Steps has been cleared, a save still refuses while other fields
        ' are empty, and those fields turn yellow, as (9,19) shows.
        Assert.Equal({"Please complete the highlighted fields to continue. "}, Shown(Sub() page.cmdSave.PerformClick()))
        grid.Col = 9 : grid.Row = 19
        Assert.Equal(Drawing.Color.Yellow, grid.BackColor)
        FillMember(grid)
        ' FillMember sets citizenship 1, so 2 is written over it, together with category 2.
        Fill(grid, 9, 9, 2, 9, 4, 2)
        ' Each fix brings up the next rule. Category 2 is refused on a CLC, 1 in (9,3) with a
        ' lecturer is refused, 2 in (9,19) is refused, and 3 passes.
        Steps(page.cmdSave, grid, {"CLC staff can not be Management staff, please correct the category in 3.2. ", 9, 4, 1, 9, 3, 1},
              {"Lecture staff cannot be members of staff at Head Office, please correct 3.1. ", 9, 3, 2, 9, 19, 2},
              {"CLC staff can not be Principal or Deputy Principal, please correct the category in 3.20. ", 9, 19, 3})
        ' With citizenship 2, an ID of letters and digits is saved as it is, and the yellow is
        ' cleared.
        page.EducatorId = "LS123456"
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        Assert.Equal("LS123456|2|Lesotho", Query("select IDNumber || '|' || Citizenship || '|' || CitizenshipCountry from tbl_Educator_Information"))
        Assert.Equal(Drawing.Color.White, grid.BackColor)
        page.cmdPrevious.PerformClick()
        ' cmdQualifications on the list opens the member's qualification page.
        Forms.frmSelectEducator.cmdQualifications.PerformClick()
        Assert.True(Forms.frmEducatorQualification.Visible)
    End Sub

    <Fact>
    Public Sub CetMemberIsManagementOrSupportAndHeadOfficeCategoriesAreChecked()
        Dim page = NewMember(3)
        Dim grid = page.gridgeneral
        ' On a CET college the list's Next is off, and the category label offers management or
        ' support.
        Assert.False(Forms.frmSelectEducator.cmdNext.Enabled)
        Assert.Equal("3.2 Staff member category [2=Management staff; 3=Support staff]", Cell(grid, 1, 4))
        FillMember(grid)
        ' FillMember's category 1 is refused. With category 2, the 3 in (9,19) is refused and 8 is
        ' accepted, which is stored as Category 2 and ActualCategoryCD 8.
        Steps(page.cmdSave, grid, {"CET staff can only be Management or Support staff, please correct the category in 3.2. ", 9, 4, 2},
              {"Head Office staff can only be Principal, Deputy Principal or support staff please correct the category in 3.20. ", 9, 19, 8})
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        Assert.Equal("2|8", Query("select Category || '|' || ActualCategoryCD from tbl_Educator_Information"))
    End Sub

    <Fact>
    Public Sub ListedMemberOpensForEditAndBothQualificationPagesSaveTheirTicks()
        Dim list = ListWithMember()
        list.cmdEdit.PerformClick()
        Dim grid = Forms.frmEducatorData.gridgeneral
        ' Edit reloads the saved answers, and the answer in (9,3) is locked once the member
        ' exists.
        Assert.Equal({"Dube", 2.0, "First aid"}, {Cell(grid, 8, 5), Cell(grid, 9, 3), Cell(grid, 2, 29)})
        grid.Col = 9 : grid.Row = 3
        Assert.True(grid.Lock)
        Forms.frmEducatorData.cmdNext.PerformClick()
        Dim page = Forms.frmEducatorSubjectMajor
        ' A category of 9 is outside 10 to 14 and is refused, while 12 passes. The (3,6) and (3,7)
        ' answers are saved as the mathematics and natural-science values 1 and 2.
        Steps(page.cmdSave, page.gridQual, {"You must complete question 3.27 before you can save.", 3, 6, 1, 3, 7, 2, 3, 3, 9},
              {"Please Insert a value for qualification category from a range of 10 to 14 or 0 to continue", 3, 3, 12, 3, 10, "1", 3, 44, "1"})
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        page.cmdNext.PerformClick()
        ' The ticks on the second page are added to those of the first, giving four codes in all
        ' after both saves.
        Fill(Forms.frmEducatorQualification.gridQual, 3, 5, "1", 3, 13, "1")
        Assert.Empty(Shown(Sub() Forms.frmEducatorQualification.cmdSave.PerformClick()))
        Forms.frmEducatorQualification.cmdEducatorList.PerformClick()
        Assert.Equal("1 32 33 40", Query("select group_concat(QualificationCD, ' ') from (select QualificationCD from tbl_Educator_QualificationTypes where IDNumber = ? and DataYear = 2021 order by 1)", Id))
        Assert.Equal("12|1|2", Query("select QualificationCategory || '|' || MathematicsQualified || '|' || NaturalScienceQualified from tbl_Educator_Information"))
        list.cmdQualifications.PerformClick()
        Dim ticks = Forms.frmEducatorQualification.gridQual
        ' The ticks come back as text, with an unticked box read as 0.
        Assert.Equal({"1", "0", "1"}, {Cell(ticks, 3, 5), Cell(ticks, 3, 6), Cell(ticks, 3, 13)})
        Forms.frmEducatorQualification.cmdPrevious.PerformClick()
        Assert.Equal({12.0, "1", "1"}, {Cell(Forms.frmEducatorSubjectMajor.gridQual, 3, 3), Cell(Forms.frmEducatorSubjectMajor.gridQual, 3, 10), Cell(Forms.frmEducatorSubjectMajor.gridQual, 3, 44)})
        Forms.frmEducatorSubjectMajor.cmdEducatorList.PerformClick()
        list.cmdSpecialisation.PerformClick()
        Dim major = Forms.frmEducatorSubjectMajor
        Assert.Equal(2.0, Cell(major.gridQual, 3, 7))
        ' A save refused for its category keeps the ticks saved before; a good category is saved whatever the last
        ' row holds.
        Dim codes = "select group_concat(QualificationCD, ' ') from (select QualificationCD from tbl_Educator_QualificationTypes where IDNumber = ? and DataYear = 2021 order by 1)"
        Fill(major.gridQual, 3, 3, 9)
        Assert.Equal({"Please Insert a value for qualification category from a range of 10 to 14 or 0 to continue"}, Shown(Sub() major.cmdSave.PerformClick()))
        Assert.Equal("1 32 33 40", Query(codes, Id))
        ' With category 13, removing the tick in (3,44) drops code 32 and keeps 1, 33 and 40.
        Fill(major.gridQual, 3, 3, 13, 3, 44, Nothing)
        Assert.Empty(Shown(Sub() major.cmdSave.PerformClick()))
        Assert.Equal("1 33 40", Query(codes, Id))
        Assert.Equal(13L, Query("select QualificationCategory from tbl_Educator_Information"))
    End Sub

    <Fact>
    Public Sub DeleteAsksOnceAndDeletesOnlyTheTickedOfTheRemovedMembers()
        MainMenu(1).cmdMenu4.PerformClick()
        ' Both members are inserted already removed, with ActiveStatus 0, so they appear on the
        ' removed list, where row 2 is B2.
        Query("insert into tbl_Educator_Information (NatEmis, DataYear, IDNumber, CaptureCD, Initials, Surname, ActiveStatus) values (?, 2021, 'A1', 1, 'A', 'One', 0), (?, 2021, 'B2', 1, 'B', 'Two', 0)", Emis, Emis)
        Forms.frmSelectEducator.cmdRestore.PerformClick()
        Dim removed = Forms.frmInactiveEducators
        ' Column 5 is the delete tick. Two Yes answers go to the two questions, and only the
        ' ticked member, Two, is deleted.
        Fill(removed.gridEducator, 5, 2, "1")
        Assert.Equal(2, Shown(Sub() removed.cmdDelete.PerformClick(), DialogResult.Yes, DialogResult.Yes).Count)
        Assert.Equal("One", Query("select group_concat(Surname) from tbl_Educator_Information"))
    End Sub

    <Fact>
    Public Sub MemberIdIsChangedThenTheMemberIsRemovedRestoredAndDeleted()
        Dim list = ListWithMember()
        Const NewId = "7502025009088"
        ' The current ID is refused as already in use, and an empty answer is refused as no ID.
        Assert.Equal("This ID number already exists, please enter a different ID number to continue.", Shown(Sub() list.cmdUpdateID.PerformClick(), Id).Last())
        Assert.Equal("You have not entered a new ID number for the Staff member", Shown(Sub() list.cmdUpdateID.PerformClick(), "").Last())
        Shown(Sub() list.cmdUpdateID.PerformClick(), NewId)
        Assert.Equal(NewId, Cell(list.gridEducator, 2, 1))
        ' The new ID is also written to the training row.
        Assert.Equal(NewId, Query("select IDNumber from tbl_Educator_Training"))
        Shown(Sub() list.cmdDelete.PerformClick(), DialogResult.No)
        ' Removal keeps the row but sets ActiveStatus to false and drops the count to 0.
        Assert.Equal({"This action will remove TM  Dube from this centre. Are you sure you want to continue?"}, Shown(Sub() list.cmdDelete.PerformClick(), DialogResult.Yes))
        Assert.Equal({"0", False}, {list.txtNumber.Text, Query("select ActiveStatus from tbl_Educator_Information")})
        list.cmdRestore.PerformClick()
        Dim removed = Forms.frmInactiveEducators
        Dim restore = "This action will restore the selected Staff member. Are you sure you want to continue?"
        ' With nothing ticked, Restore asks its question first and then reports nothing to
        ' restore.
        Assert.Equal({restore, "There are no records to restore or there are empty records selected for restore."}, Shown(Sub() removed.cmdRestore.PerformClick(), DialogResult.Yes))
        ' Column 4 is the restore tick: the member returns to the list and leaves the removed
        ' grid.
        Fill(removed.gridEducator, 4, 1, "1")
        Assert.Equal({restore}, Shown(Sub() removed.cmdRestore.PerformClick(), DialogResult.Yes))
        Assert.Equal({"1", NewId, Nothing}, {list.txtNumber.Text, Cell(list.gridEducator, 2, 1), Cell(removed.gridEducator, 2, 1)})
        removed.cmdClose.PerformClick()
        Shown(Sub() list.cmdDelete.PerformClick(), DialogResult.Yes)
        list.cmdRestore.PerformClick()
        removed = Forms.frmInactiveEducators
        Fill(removed.gridEducator, 5, 1, "1")
        ' Deleting asks two questions and clears the member from all three tables.
        Assert.Equal({"This action will delete all selected Staff members. Are you sure you want to continue?", "Are you sure you want to delete?"}, Shown(Sub() removed.cmdDelete.PerformClick(), DialogResult.Yes, DialogResult.Yes))
        Assert.Equal(0, Query("select (select count(*) from tbl_Educator_Information) + (select count(*) from tbl_Educator_Training) + (select count(*) from tbl_Educator_QualificationTypes)"))
        ' With the list empty, Delete and Print each show one message.
        Assert.Equal({"Sorry! There are no records to delete or there are empty records selected for deleting."}, Shown(Sub() removed.cmdDelete.PerformClick()))
        Assert.Equal({"There are no records to print."}, Shown(Sub() removed.cmdPrint.PerformClick()))
    End Sub
End Class

' The student section reached from the main menu, the learner menu, the learner pages
' through the forms, and the audits their saves rest on.
Imports AxFPSpread
Imports ObviRel.My.MyProject

''' <summary>
''' Under xUnit each test gets a new instance that is disposed afterwards, so CloseAll runs after
''' every test and no form carries over into the next.
''' </summary>
Public Class LearnerTests
    Implements IDisposable

    ''' <summary>
    ''' Inserted as the centre's NatEMIS and used to filter the sums, so only this centre's saved
    ''' rows are counted.
    ''' </summary>
    Private Const Emis = 101000001.0

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>From the start to the learner menu: a fresh database holding one CLC centre, Select Database, the
    ''' login as Administrator, and Student Information on the main menu.</summary>
    Private Shared Function LearnerMenu() As Global.ObviRel.frmLearnerMenu
        Dim path = FreshDatabase()
        Query("insert into tbl_General_Information(NatEMIS, ProvinceCD, Centres_Name, CentreType) values (?, 1, 'Test centre', 1)", Emis)
        Start(path, 0, "Administrator", "admin")
        Forms.frmSelectSchool.cmdMenu3.PerformClick()
        Return Forms.frmLearnerMenu
    End Function

    ''' <summary>The 2.3 control totals and 2.4 citizenship entered on the first learner page and saved: level 1 has 3
    ''' male and 2 female students, level 9 has 1 and 1, level 10 has 1 and 0, levels 2 to 8 are not applicable; all
    ''' are South African.</summary>
    Private Shared Function ControlTotals() As Global.ObviRel.frmLearnerInfo2
        LearnerMenu().cmdEnrolment.PerformClick()
        Dim page = Forms.frmLearnerInfo2
        ' Columns 3 to 9 of row 9 are levels 2 to 8; an x there marks the level Not Applicable.
        For c = 3 To 9
            Key(page.gridEnrolment, c, 9, "x"c)
        Next
        ' Rows 10 and 11 are male and female in 2.3, and columns 2, 10 and 11 are levels 1, 9 and
        ' 10: 3 + 2 + 1 + 1 + 1 + 0 gives 8 students in all, the total the later pages balance
        ' against.
        Fill(page.gridEnrolment, 2, 10, 3, 2, 11, 2, 10, 10, 1, 10, 11, 1, 11, 10, 1, 11, 11, 0)
        ' In 2.4, rows 18 and 19 are male and female, and columns 4, 12 and 13 take the same three
        ' levels with the same figures.
        Fill(page.gridEnrolment, 4, 18, 3, 4, 19, 2, 12, 18, 1, 12, 19, 1, 13, 18, 1, 13, 19, 0)
        page.cmdSave.PerformClick()
        Return page
    End Function

    ''' <summary>Back to the main menu from a page with its Menu button, and Student Information again.</summary>
    Private Shared Function BackToLearnerMenu(menu As Button) As Global.ObviRel.frmLearnerMenu
        ' The page's Menu leads back to the main menu, and cmdMenu3 there opens Student
        ' Information.
        menu.PerformClick()
        Forms.frmSelectSchool.cmdMenu3.PerformClick()
        Return Forms.frmLearnerMenu
    End Function

    <Fact>
    Public Sub ControlTotalsAndCitizenshipSaveOnlyWhenEveryLevelIsAnsweredAndTheyAgree()
        Using d As New Dialogs
            LearnerMenu().cmdEnrolment.PerformClick()
            Dim page = Forms.frmLearnerInfo2
            ' Only level 1 is filled, so the save is refused with a message naming Sub-Level 2,
            ' the first level left unanswered.
            Fill(page.gridEnrolment, 2, 10, 3, 2, 11, 2, 4, 18, 3, 4, 19, 2)
            page.cmdSave.PerformClick()
            Assert.Equal("You must enter headcount data or mark the grade/level as Not Applicable for LANMERO Sub-Level 2 before you can save.", d.Last)
            ' This time levels 9 and 10 are marked too, leaving level 1 as the only level with
            ' figures.
            For c = 3 To 11
                Key(page.gridEnrolment, c, 9, "x"c)
            Next
            ' 2.4 now holds 2 + 2 = 4 against 2.3's 3 + 2 = 5, so the save is refused and nothing
            ' is written.
            Fill(page.gridEnrolment, 4, 18, 2)
            page.cmdSave.PerformClick()
            Assert.Equal("THE SUM OF THE TOTALS OF 2.4.1 AND 2.4.2 MUST EQUAL THE TOTALS FROM 2.3", d.Last)
            Assert.Equal(0L, Query("select count(*) from tbl_Learner_Enrolled"))
            ' A 1 in row 25 of column 4 brings 2.4 to 5, and the save goes through with no third
            ' message.
            Fill(page.gridEnrolment, 4, 25, 1)
            page.cmdSave.PerformClick()
            Assert.Equal(2, d.Messages.Count)
            ' A successful save returns the save button to the Control colour; unsaved edits turn
            ' it yellow.
            Assert.Equal(System.Drawing.SystemColors.Control, page.cmdSave.BackColor)
        End Using
        Assert.Equal(5L, Query("select sum(Quantity) from tbl_Learner_Enrolled where NatEMIS = ?", Emis))
        ' Answer = 2 is counted on the nine levels 2 to 10 marked Not Applicable.
        Assert.Equal(9L, Query("select count(*) from tbl_Levels_Offered where Answer = 2"))
        ' The figure entered in row 25 is stored under CitezenshipCD 2.
        Assert.Equal(1L, Query("select sum(Quantity) from tbl_Learner_Enrolled_Citizenship where CitezenshipCD = 2"))
    End Sub

    <Fact>
    Public Sub EnrolmentViewCountsTheCentresWithControlTotals()
        ' Returns to the main menu, then opens the data-captured view through Administration.
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdMenu.PerformClick()
        Forms.frmSelectSchool.cmdAdministration.PerformClick()
        Dim view = Forms.frmDataCaptured
        Assert.True(view.optLearnerEnrollment.Visible)
        Assert.Equal("1", view.txtLearnerEnrol.Text)
        view.optLearnerEnrollment.Checked = True
        ' 8.0 is the total of the saved control totals, 3 + 2 + 1 + 1 + 1 + 0.
        Assert.Equal(8.0, Cell(view.gridschools, 3, 1))
    End Sub

    ''' <summary>Saves a page with figures that do not balance with 2.3 (its message, nothing written), then with the
    ''' rest entered too (no message; the table holds the figures' total).</summary>
    Private Shared Sub SavesOnlyWhenBalanced(save As Button, grid As AxvaSpread, table As String, total As Double, message As String, bad As Object(), rest As Object())
        ' d.Last is the latest message text, and Messages counts every box raised inside the Using
        ' block.
        Using d As New Dialogs
            Fill(grid, bad)
            save.PerformClick()
            Assert.Equal(message, d.Last)
            Assert.Equal(0L, Query("select count(*) from " & table))
            Fill(grid, rest)
            save.PerformClick()
            ' A count of 1 means the balanced save raised no box of its own.
            Assert.Equal(1, d.Messages.Count)
        End Using
        Assert.Equal(total, CDbl(Query("select sum(Quantity) from " & table & " where NatEMIS = ?", Emis)))
    End Sub

    ''' <summary>
    ''' The shared tail of the balance messages; each page puts its own wording in front.
    ''' </summary>
    Private Const NotBalanced = "does not balance with the headcount total for this level entered in Question 2.3" & vbCrLf & "You cannot save your data unless your totals balance."
    Private Const LevelsNotBalanced = "Your total does not balance with the headcount total for these levels entered in Question 2.3" & vbCrLf & "You cannot save your data unless your totals balance."

    <Fact>
    Public Sub RaceBalancesWithEachLevel()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdRace.PerformClick()
        Dim page = Forms.frmLearnerInfo2_1
        ' The bad figures 3 + 2 + 1 + 1 = 7 leave out level 10's single student; the 1 added in
        ' column 12 makes 8.
        SavesOnlyWhenBalanced(page.cmdSave, page.gridRace, "tbl_Learner_Race", 8, "Your total " & NotBalanced,
                              {3, 6, 3, 3, 7, 2, 11, 6, 1, 11, 7, 1}, {12, 6, 1})
    End Sub

    <Fact>
    Public Sub AgesBalanceWithTheMaleAndFemaleTotals()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdAgeMale.PerformClick()
        Dim males = Forms.frmLearnerInfo3
        ' Males in 2.3 total 3 + 1 + 1 = 5: the bad figures give 3 + 1 = 4, and the 1 in (11,20)
        ' makes 5.
        SavesOnlyWhenBalanced(males.cmdSave, males.gridAge, "tbl_Learner_AgeEnrolment", 5, "THE TOTALS FOR TABLE 3.2.1 MUST EQUAL THE TOTAL OF MALES IN ROW 2.3.1 IN TABLE 2.3",
                              {2, 7, 3, 10, 10, 1}, {11, 20, 1})
        ' Next leads from the male ages page to the female one.
        males.cmdNext.PerformClick()
        Dim females = Forms.frmLearnerInfo4
        Using d As New Dialogs
            ' Females in 2.3 total 2 + 1 + 0 = 3: a 2 alone is refused, and the 1 in (10,9)
            ' balances it; both pages together store 5 + 3 = 8.
            Fill(females.gridAge, 2, 8, 2)
            females.cmdSave.PerformClick()
            Assert.Equal("THE TOTALS FOR TABLE 3.2.2 MUST EQUAL THE TOTAL OF FEMALES IN ROW 2.3.2 IN TABLE 2.3", d.Last)
            Fill(females.gridAge, 10, 9, 1)
            females.cmdSave.PerformClick()
            Assert.Equal(1, d.Messages.Count)
        End Using
        Assert.Equal(8.0, CDbl(Query("select sum(Quantity) from tbl_Learner_AgeEnrolment")))
    End Sub

    <Fact>
    Public Sub HomeLanguageBalancesWithEachLevel()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdLanguage.PerformClick()
        Dim page = Forms.frmLearnerInfo6
        ' A 4 for level 1 against its 5 is refused with the column named; the rest overwrites it
        ' with 5 and adds 2 and 1, totalling 8.
        SavesOnlyWhenBalanced(page.cmdSave, page.gridHomeLang, "tbl_Learner_Language", 8, "Your total in Column LANMERO Sub-Level 1 " & NotBalanced,
                              {2, 6, 4}, {2, 6, 5, 10, 7, 2, 11, 18, 1})
        ' A save refused for its totals keeps the figures saved before.
        Using d As New Dialogs
            Fill(page.gridHomeLang, 2, 6, 4)
            page.cmdSave.PerformClick()
            Assert.Equal("Your total in Column LANMERO Sub-Level 1 " & NotBalanced, d.Last)
        End Using
        Assert.Equal(8.0, CDbl(Query("select sum(Quantity) from tbl_Learner_Language")))
    End Sub

    <Fact>
    Public Sub OccupationalQualificationsBalanceWithLevel9AndKeepTheirNqfField()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdQualification.PerformClick()
        Dim page = Forms.frmLearnerInfo7
        ' Level 9 holds 1 male and 1 female; the rest sets column 6 to 2, after which the stored
        ' quantities total 2.
        SavesOnlyWhenBalanced(page.cmdSave, page.gridQualification, "tbl_OccupationalQualifications", 2, LevelsNotBalanced,
                              {2, 6, 123, 3, 6, "Welding", 4, 6, 4, 5, 6, 2, 6, 6, 1}, {6, 6, 2})
        ' A save refused for a row without its ID keeps the rows saved before.
        Using d As New Dialogs
            Fill(page.gridQualification, 2, 6, Nothing)
            page.cmdSave.PerformClick()
            Assert.StartsWith("YOU ARE TRYING TO SAVE A RECORD WITH BLANKS IN THE NAME FIELD.", d.Last)
        End Using
        ' The reloaded page's column 4 shows the stored NQF_Field as "5".
        Assert.Equal(5L, Query("select NQF_Field from tbl_OccupationalQualifications"))
        BackToLearnerMenu(page.cmdMenu).cmdQualification.PerformClick()
        Assert.Equal("5", Cell(Forms.frmLearnerInfo7.gridQualification, 4, 6))
    End Sub

    <Fact>
    Public Sub SkillsProgrammesBalanceWithLevel10()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdProgram.PerformClick()
        Dim page = Forms.frmLearnerInfo7_2
        ' Level 10 holds a single student: the 2 in column 12 is refused, and the rest sets it to
        ' 1 and fills columns 8, 9 and 11.
        SavesOnlyWhenBalanced(page.cmdSave, page.gridProgram, "tbl_LearningProgramme", 1, LevelsNotBalanced,
                              {2, 6, "Sewing", 5, 6, "Basic", 10, 6, 6, 12, 6, 2}, {12, 6, 1, 8, 6, 4, 9, 6, 7, 11, 6, 3})
        Using d As New Dialogs
            ' A save refused for a row without its duration keeps the rows saved before.
            Fill(page.gridProgram, 10, 6, Nothing)
            page.cmdSave.PerformClick()
            Assert.Equal("YOU NEED TO ENTER A VALUE FOR DURATION ON ROW 1", d.Last)
            ' Leaving through Menu after the refused save raises no further box, so the duration
            ' message is the only one.
            BackToLearnerMenu(page.cmdMenu).cmdProgram.PerformClick()
            Assert.Single(d.Messages)
        End Using
        Dim grid = Forms.frmLearnerInfo7_2.gridProgram
        ' The reload shows the duration 6 saved earlier, not the cleared cell.
        Assert.Equal({"Sewing", 4.0, 7.0, 6.0, 3.0}, {Cell(grid, 2, 6), Cell(grid, 8, 6), Cell(grid, 9, 6), Cell(grid, 10, 6), Cell(grid, 11, 6)})
    End Sub

    <Fact>
    Public Sub PromotedPageShowsTheSavedFiguresPastARowWithNoQuantity()
        Dim menu = BackToLearnerMenu(ControlTotals().cmdMenu)
        ' The first inserted row has a null Quantity, so the page must skip it without a box and
        ' still show the second row's 3.
        Query("insert into tbl_Learner_AgePromotion (NatEMIS, CaptureCD, ProvinceCD, Age, LevelCD, GenderCD, Quantity, DataYear) values (?, 1, 1, 15, 1, 1, null, 2021), (?, 1, 1, 16, 1, 1, 3, 2021)", Emis, Emis)
        Using d As New Dialogs
            menu.cmdPromotedMale.PerformClick()
            Assert.Empty(d.Messages)
        End Using
        ' (2,7) stays empty for the null quantity, and (2,8) shows the 3 of the following row.
        Assert.Equal({Nothing, 3.0}, {Cell(Forms.frmLearnerInfo5.gridpromoted, 2, 7), Cell(Forms.frmLearnerInfo5.gridpromoted, 2, 8)})
    End Sub

    <Fact>
    Public Sub EmploymentStatusBalancesWithEachLevel()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdFirstTime.PerformClick()
        Dim page = Forms.frmLearnerInfo7_3
        ' The bad figures 3 + 2 + 1 + 1 in the status columns leave out level 10; adding (12,21) =
        ' 1 makes 8, while the 1 in (2,6) goes to the first-time table instead.
        SavesOnlyWhenBalanced(page.cmdSave, page.gridFirstTimeEnrolment, "tbl_Learner_EmploymentStatus", 8, "Your total for table 3.9 " & NotBalanced,
                              {2, 6, 1, 3, 13, 3, 3, 14, 2, 11, 15, 1, 11, 16, 1}, {12, 21, 1})
        Assert.Equal(1L, Query("select sum(Quantity) from tbl_Learner_FirstTime_Enrolment"))
    End Sub

    <Fact>
    Public Sub PlacementSavesOnceItsFiguresAreEnteredZerosToo()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdPlacement.PerformClick()
        Dim page = Forms.frmLearnerInfo10
        ' The 1 in (4,28) alone is refused until 3.14 is answered; a 0 in (3,6) answers it, so the
        ' placement total is 0, and the 1 is stored as ordinary-schools data.
        SavesOnlyWhenBalanced(page.cmdSave, page.gridPlacement, "tbl_Learner_Placement_Test", 0, "Please complete Question 3.14 to continue",
                              {4, 28, 1}, {3, 6, 0})
        Assert.Equal(1L, Query("select sum(Quantity) from tbl_Learner_OrdinarySchools"))
    End Sub

    <Theory>
    <InlineData("cmdPromotedMale", "gridpromoted", 2, 7, "tbl_Learner_AgePromotion")>
    <InlineData("cmdPromotedFemale", "gridpromoted", 2, 49, "tbl_Learner_AgePromotion")>
    <InlineData("cmdSNEMale", "gridSNE", 10, 5, "tbl_Learner_Disability")>
    <InlineData("cmdSNEFemale", "gridSNE", 11, 21, "tbl_Learner_Disability")>
    <InlineData("cmdLearningLanguage", "gridLearningProgramme", 3, 27, "tbl_Learner_LearningLanguage")>
    <InlineData("cmdLearningProgramme", "gridLearningProgramme", 2, 21, "tbl_Learner_LearningProgramme")>
    <InlineData("cmdRepeating", "gridRepeating", 3, 24, "tbl_Learner_Success")>
    Public Sub PagesWithoutAnAuditSaveTheirFigures(button As String, grid As String, col As Integer, row As Integer, table As String)
        ' Controls.Find searches nested containers, so the named button is found inside its group
        ' box.
        CType(BackToLearnerMenu(ControlTotals().cmdMenu).Controls.Find(button, True)(0), Button).PerformClick()
        ' The page just opened is the newest entry in OpenForms.
        Dim page = Application.OpenForms.Cast(Of Form).Last()
        ' Writes 4 by code into a single cell, then checks that the page's table holds exactly
        ' that 4 for the centre.
        CType(page.Controls.Find(grid, True)(0), AxvaSpread).SetText(col, row, 4)
        CType(page.Controls.Find("cmdSave", True)(0), Button).PerformClick()
        Assert.Equal(4.0, CDbl(Query("select sum(Quantity) from " & table & " where NatEMIS = ?", Emis)))
    End Sub

    ''' <summary>
    ''' The page order both of the learner menu's buttons sorted top to bottom and of the Next and
    ''' Previous walk.
    ''' </summary>
    Private Shared ReadOnly Chain As String() = {"frmLearnerInfo2", "frmLearnerInfo2_1", "frmLearnerInfo3", "frmLearnerInfo4", "frmLearnerInfo5", "frmLearnerInfo5_2",
        "frmLearnerInfo6", "frmLearnerInfo7", "frmLearnerInfo7_2", "frmLearnerInfo7_3", "frmSNELearners", "frmSNELearners2", "frmLearnerInfo9",
        "frmLearnerInfo9_1", "frmLearnerInfo10", "frmLearnerInfo11_2"}

    Private Shared Function Shown() As Form
        ' The newest visible form, so forms that are open but hidden are passed over.
        Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.Visible)
    End Function

    Private Shared Function Press(form As Form, button As String) As Form
        CType(form.Controls.Find(button, True)(0), Button).PerformClick()
        Return Shown()
    End Function

    <Fact>
    Public Sub LearnerMenuOpensEachPageInChainOrderAndEachPagesMenuLeadsBack()
        ' The title shows the Emis number without a decimal part and capture ID 1.
        Assert.Equal("2021 CLCs Annual Survey [STUDENT INFORMATION] - (Emis Number = 101000001,  CaptureID = 1)", LearnerMenu().Text)
        Assert.False(Forms.frmSelectSchool.Visible)
        Using d As New Dialogs
            For i = 0 To Chain.Length - 1
                ' Buttons are ordered by Top, so the test does not rely on the order of the
                ' Controls collection.
                Forms.frmLearnerMenu.GroupBox2.Controls.Cast(Of Button).OrderBy(Function(b) b.Top)(i).PerformClick()
                Assert.Equal(Chain(i), Shown().Name)
                Assert.Same(Forms.frmSelectSchool, Press(Shown(), "cmdMenu"))
                Forms.frmSelectSchool.cmdMenu3.PerformClick()
            Next
            ' Without control totals, the walk through all pages raises one box fewer than there
            ' are pages.
            Assert.Equal(Chain.Length - 1, d.Messages.Count)
        End Using
        Assert.Same(Forms.frmSelectSchool, Press(Forms.frmLearnerMenu, "cmdMenu"))
    End Sub

    <Fact>
    Public Sub NextPrintPageAndPreviousOnEveryPage()
        Dim page As Form = ControlTotals()
        Using d As New Dialogs
            For Each name In Chain
                Assert.Equal(name, page.Name)
                ' Each page's print button raises a box reading "Print", one per page as the final
                ' assertion expects.
                Press(page, "cmdPrintPage")
                ' Steps forward by Next until the last page, then back by Previous to the first,
                ' checking each name on the way.
                If name <> Chain.Last() Then page = Press(page, "cmdNext")
            Next
            For Each name In Chain.Reverse()
                Assert.Equal(name, page.Name)
                If name <> Chain.First() Then page = Press(page, "cmdPrevious")
            Next
            Assert.Equal(Enumerable.Repeat("Print", Chain.Length), d.Messages)
        End Using
        Dim staffList As String = Nothing
        ' A WinForms Timer ticks on the UI thread even inside the click below, so every 20 ms it
        ' checks for the staff list form, records its title and closes it with its Menu.
        Using closer As New Timer With {.Interval = 20}
            AddHandler closer.Tick, Sub()
                                        If Forms.frmSelectEducator.Visible Then
                                            staffList = Forms.frmSelectEducator.Text
                                            Forms.frmSelectEducator.cmdMenu.PerformClick()
                                        End If
                                    End Sub
            closer.Start()
            ' After the Previous walk, page is the first page again, whose Menu leads back.
            BackToLearnerMenu(CType(page, Global.ObviRel.frmLearnerInfo2).cmdMenu).cmdRepeating.PerformClick()
            ' Next on the last page of the chain opens the staff list.
            Forms.frmLearnerInfo11_2.cmdNext.PerformClick()
        End Using
        Assert.Contains("[STAFF LIST]", staffList)
    End Sub

    <Fact>
    Public Sub EveryPagesCloseBoxEndsTheProgramAfterASave()
        Dim menu = BackToLearnerMenu(ControlTotals().cmdMenu)
        Dim stayed As New List(Of String)
        Using New Dialogs
            For i = 0 To Chain.Length - 1
                Dim page = Press(menu, menu.GroupBox2.Controls.Cast(Of Button).OrderBy(Function(b) b.Top)(i).Name)
                ' The two pages whose checks come first get figures that balance with 2.3.
                If TypeOf page Is Global.ObviRel.frmLearnerInfo3 Then Fill(Forms.frmLearnerInfo3.gridAge, 2, 7, 3, 10, 10, 1, 11, 20, 1)
                If TypeOf page Is Global.ObviRel.frmLearnerInfo7_3 Then Fill(Forms.frmLearnerInfo7_3.gridFirstTimeEnrolment, 2, 6, 1, 3, 13, 3, 3, 14, 2, 11, 15, 1, 11, 16, 1, 12, 21, 1)
                Press(page, "cmdSave")
                ' Pages whose close box does not end the program are collected so a single failure
                ' names every such page.
                If Not ClosingEndsTheProgram(page) Then stayed.Add(page.Name)
                ' The main menu is shown again before the next page is reached from it.
                Forms.frmSelectSchool.Show()
                Forms.frmSelectSchool.cmdMenu3.PerformClick()
                menu = Forms.frmLearnerMenu
            Next
        End Using
        Assert.Empty(stayed)
    End Sub

    <Fact>
    Public Sub CitizenshipMustMatchTheControlTotalsLevelByLevel()
        LearnerMenu().cmdEnrolment.PerformClick()
        Dim page = Forms.frmLearnerInfo2
        For c = 3 To 11
            Key(page.gridEnrolment, c, 9, "x"c)
        Next
        ' 2.4 totals 2 + 1 + 2 = 5, as does 2.3 with 3 + 2, but 1 of those sits in column 5 rather
        ' than level 1's column 4, and the save is still refused.
        Fill(page.gridEnrolment, 2, 10, 3, 2, 11, 2, 4, 18, 2, 5, 18, 1, 4, 19, 2)
        Using d As New Dialogs
            page.cmdSave.PerformClick()
            Assert.Equal("THE GRAND TOTALS OF 2.4 MUST EQUAL THE GRAND TOTALS FROM 2.3", d.Last)
        End Using
        Assert.Equal(0L, Query("select count(*) from tbl_Learner_Enrolled_Citizenship"))
    End Sub

    <Fact>
    Public Sub NotApplicableMarkClearsAndLocksTheLevelAndComesBackOnReload()
        Dim grid = ControlTotals().gridEnrolment
        Dim read = Function(col As Integer, row As Integer) Cell(Forms.frmLearnerInfo2.gridEnrolment, col, row)
        ' Level 2 was marked Not Applicable, so a 7 typed into its figure cell is not stored.
        Key(grid, 3, 10, "7"c)
        Assert.Null(read(3, 10))
        ' Any key other than x, here a, clears the mark and lets the 7 be stored.
        Key(grid, 3, 9, "a"c)
        Assert.Null(read(3, 9))
        Key(grid, 3, 10, "7"c)
        Assert.Equal(7.0, read(3, 10))
        ' The mark is stored as an upper-case "X" and wipes the level's figure.
        Key(grid, 3, 9, "x"c)
        Assert.Equal("X", read(3, 9))
        Assert.Null(read(3, 10))
        Assert.Equal(System.Drawing.Color.Yellow, Forms.frmLearnerInfo2.cmdSave.BackColor)
        ' The exit prompt is answered Yes, so the page reloads from the database, where level 3's
        ' mark and level 1's 3 remain from the save.
        Using d As New Dialogs(DialogResult.Yes)
            BackToLearnerMenu(Forms.frmLearnerInfo2.cmdMenu).cmdEnrolment.PerformClick()
            Assert.Equal("You have NOT saved your data. Are you sure you want to exit without saving?", d.Last)
        End Using
        Key(Forms.frmLearnerInfo2.gridEnrolment, 4, 11, "7"c)
        Assert.Equal("X", read(4, 9))
        Assert.Null(read(4, 11))
        Assert.Equal(3.0, read(2, 10))
    End Sub

    <Fact>
    Public Sub PagesRefuseToSaveWithoutControlTotals()
        Using d As New Dialogs
            LearnerMenu().cmdRace.PerformClick()
            ' Without 2.3 totals the page shows this message on opening and keeps its save button
            ' disabled.
            Assert.Equal("You cannot continue as you have not entered your control totals in Question 2.3", d.Last)
            Assert.False(Forms.frmLearnerInfo2_1.cmdSave.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub LevelsWithoutControlTotalsAreLocked()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdAgeMale.PerformClick()
        Dim grid = Forms.frmLearnerInfo3.gridAge
        ' Level 2 (column 3) has no control total, so the 4 is refused and the cell keeps the back
        ' colour checked below; level 1 (column 2) takes its 4.
        Key(grid, 3, 7, "4"c)
        Key(grid, 2, 7, "4"c)
        Assert.Equal(4.0, Cell(grid, 2, 7))
        Assert.Null(Cell(grid, 3, 7))
        grid.Col = 3
        grid.Row = 7
        Assert.Equal(System.Drawing.Color.FromArgb(223, 223, 223), grid.BackColor)
    End Sub

    ''' <summary>The centre in this row of the main menu, Student Information, the page of this button, and a 4 typed
    ''' into its grid's cell; gives what the cell holds then, and goes back with the page's Menu.</summary>
    Private Shared Function Typed(centreRow As Integer, button As String, grid As String, col As Integer, row As Integer) As Object
        ' Selects the centre by clicking its row in column 3 of the main menu grid.
        ClickCell(Forms.frmSelectSchool.gridSchools, 3, centreRow)
        Forms.frmSelectSchool.cmdMenu3.PerformClick()
        Dim page = Press(Forms.frmLearnerMenu, button)
        Dim sheet = CType(page.Controls.Find(grid, True)(0), AxvaSpread)
        Key(sheet, col, row, "4"c)
        ' Assigning to the function name sets the result without returning, so the page's Menu is
        ' still pressed afterwards.
        Typed = Cell(sheet, col, row)
        Press(page, "cmdMenu")
    End Function

    <Fact>
    Public Sub LevelsOpenOnlyForTheCentresOwnControlTotalsWhenCentresFollowEachOther()
        ' Centre A has 2.3 totals for all ten levels, centre B for level 1 only: level 2 takes figures for A alone.
        Dim path = FreshDatabase()
        Query("insert into tbl_General_Information(NatEMIS, ProvinceCD, Centres_Name, CentreType) values (1, 1, 'A', 1), (2, 1, 'B', 1)")
        For level = 1 To 10
            ' Centre 1 gets an enrolment row for every level from 1 to 10, and centre 2 only for
            ' level 1.
            Query("insert into tbl_Learner_Enrolled values (1, 1, 1, ?, 1, 4, 2021)", level)
        Next
        Query("insert into tbl_Learner_Enrolled values (2, 1, 1, 1, 1, 4, 2021)")
        Start(path, 0, "Administrator", "admin")
        Using New Dialogs
            ' Centre 1 is visited before centre 2, so a page that kept centre 1's open levels
            ' would wrongly accept the 4 for centre 2.
            For Each centre In {1, 2}
                Dim expected = If(centre = 1, CObj(4.0), Nothing)
                Assert.Equal(expected, Typed(centre, "cmdSNEMale", "gridSNE", 3, 5))
                Assert.Equal(expected, Typed(centre, "cmdRace", "gridRace", 4, 6))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DisabilityDefinitionsListTheNumberedDisabilities()
        BackToLearnerMenu(ControlTotals().cmdMenu).cmdSNEMale.PerformClick()
        Dim last As Object = Nothing
        Using closer As New Timer With {.Interval = 20}
            ' The definitions page is checked on the timer's UI-thread tick while the click below
            ' is still running; the timer reads row 17 and goes back with Previous.
            AddHandler closer.Tick, Sub()
                                        If Forms.frmLearnerInfo8.Visible Then
                                            Forms.frmLearnerInfo8.gridmajors.GetText(2, 17, last)
                                            Forms.frmLearnerInfo8.cmdPrevious.PerformClick()
                                        End If
                                    End Sub
            closer.Start()
            Forms.frmSNELearners.cmdDefinitions.PerformClick()
        End Using
        Assert.Equal("Disability 17", last)
        ' Previous on the definitions page returns to the disabilities page.
        Assert.Same(Forms.frmSNELearners, Shown())
    End Sub
End Class

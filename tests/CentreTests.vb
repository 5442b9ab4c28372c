' General information of a centre (CLC pages 1 and 2, the CET page), and the checks their saves rest on.
Imports System.Drawing
Imports AxFPSpread
Imports ObviRel.My.MyProject

''' <summary>The way to the centre screens as a user goes: a fresh survey database, Select Database, the login as
''' Administrator, the main menu; with helpers for the messages a save shows.</summary>
Public MustInherit Class Journey
    Implements IDisposable

    ''' <summary>
    ''' NatEMIS of the centre MainMenu inserts; new-centre tests use 700000002 instead.
    ''' </summary>
    Protected Const Emis = 700000001

    ''' <summary>The main menu, logged in on a fresh Gauteng database that holds the general information of centre
    ''' Emis (CentreType 1 = CLC, 3 = CET) unless centreType is 0.</summary>
    Protected Function MainMenu(Optional centreType As Integer = 0) As Global.ObviRel.frmSelectSchool
        ' Start-up runs in its own Dialogs scope, so a later Shown call sees only the messages of
        ' its own action.
        Using New Dialogs
            If centreType = 0 Then Return StartAsAdministrator()
            Return StartAsAdministrator($"insert into tbl_General_Information(NatEMIS, ProvinceCD, Centres_Name, CentreType, AccommodationType) values ({Emis}, 7, 'Hill Centre', {centreType}, 1)")
        End Using
    End Function

    ''' <summary>The messages shown while the action runs, answered with the replies in turn.</summary>
    Protected Shared Function Shown(action As Action, ParamArray replies() As Object) As List(Of String)
        ' Each message box is answered with the next reply given; the list holds every message
        ' text in the order shown.
        Using boxes As New Dialogs(replies)
            action()
            Return boxes.Messages
        End Using
    End Function

    ''' <summary>Presses save once per step and expects the step's message alone, then writes the step's (col, row,
    ''' value) triples.</summary>
    Protected Shared Sub Steps(save As Button, grid As AxvaSpread, ParamArray all As Object()())
        For Each [step] In all
            ' No replies are given, and the press must raise exactly this one message; the triples
            ' then fill the answer so the next press gets past this check. Example: {"You must
            ' complete Question 1.23.1 to continue", 9, 3, 1} expects that message, then sets
            ' column 9 row 3 to 1.
            Assert.Equal({[step](0)}, Shown(Sub() save.PerformClick()))
            Fill(grid, [step].Skip(1).ToArray())
        Next
    End Sub

    ''' <summary>Runs the action with this culture as the program's, as on a machine set to it.</summary>
    Protected Shared Sub InCulture(name As String, action As Action)
        ' The old culture is kept and restored in Finally, so a failing assert does not leave the
        ' thread in another culture for later tests.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
        Try
            action()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing every form after each test lets the next test start from the program's start
        ' again.
        CloseAll()
    End Sub
End Class

Public Class CentreTests
    Inherits Journey

    ''' <summary>Page 1 answers that pass every check (Q1.4 is typed separately).</summary>
    Private Shared Sub FillPageOne(grid As AxvaSpread)
        ' Triples are (column, row, value): name, building ownership 2 at column 3 row 14, the
        ' physical address and the email; Q1.4 is left to the caller.
        Fill(grid, 3, 4, "Hill CLC", 3, 14, 2, 3, 16, "Tshwane", 3, 30, "Pretoria", 8, 30, "0002", 3, 39, "hill@example.org")
    End Sub

    <Fact>
    Public Sub NewCentreNeedsSavedGeneralInformationBeforePageTwo()
        Dim menu = MainMenu()
        ' The reply answers the prompt New raises with the new centre's number.
        Shown(Sub() menu.cmdNew.PerformClick(), "700000002")
        ' Next on page 1 is refused while no general information is saved.
        Assert.Equal({"You must first complete the general information for this centre."}, Shown(Sub() Forms.frmGeneralInfo1.cmdNext.PerformClick()))
        Assert.False(Forms.frmGeneralInfo2.Visible)
    End Sub

    <Fact>
    Public Sub ClcPageOneIsSavedAfterItsChecksThenNextOpensPageTwo()
        Shown(Sub() MainMenu().cmdNew.PerformClick(), "700000002")
        Dim page = Forms.frmGeneralInfo1
        ' ProvinceCD 7 of the fresh database shows as Gauteng.
        Assert.Equal("Gauteng", Cell(page.gridCentre, 7, 10))
        ' Each press stops at the first failing check, so the answers are filled one at a time and
        ' the messages follow in that order.
        Assert.Equal({"Please Insert CENTRE name to continue"}, Shown(Sub() page.cmdSave.PerformClick()))
        Dim accommodation = "You have not answered Question 1.4 and this will be logged as an error unless completed."
        Fill(page.gridCentre, 3, 4, "Hill CLC")
        Assert.Equal({accommodation, "You must select a valid option for the Ownership of the building in question 1.6."}, Shown(Sub() page.cmdSave.PerformClick()))
        Fill(page.gridCentre, 3, 14, 2)
        Assert.Equal({accommodation, "You must complete the physical address of the centre before you can save your data."}, Shown(Sub() page.cmdSave.PerformClick()))
        FillPageOne(page.gridCentre)
        Fill(page.gridCentre, 3, 39, "hill.example.org")
        ' With Q1.4 unanswered, the bad email is not reported yet, and the row count check below
        ' shows these saves wrote nothing.
        Assert.Equal({accommodation}, Shown(Sub() page.cmdSave.PerformClick()))
        ' Marking column 10 row 8 answers Q1.4; it is saved as AccommodationType 5.
        Key(page.gridCentre, 10, 8, "x"c)
        Assert.Equal({"Please enter a valid email address in question 1.22."}, Shown(Sub() page.cmdSave.PerformClick()))
        Assert.Null(Query("select NatEMIS from tbl_General_Information"))
        Fill(page.gridCentre, 3, 39, "hill@example.org")
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        ' A passed save turns Save back to the control colour.
        Assert.Equal(SystemColors.Control, page.cmdSave.BackColor)
        Assert.Equal("Hill CLC|1|5|2|Pretoria|0002|7", Query("select Centres_Name || '|' || CentreType || '|' || AccommodationType || '|' || BuildingOwnership || '|' || Physical_Town || '|' || Physical_Code || '|' || ProvinceCD from tbl_General_Information where NatEMIS = 700000002"))
        page.cmdNext.PerformClick()
        Assert.True(Forms.frmGeneralInfo2.Visible)
    End Sub

    <Fact>
    Public Sub PageOneShowsACentreStoredWithoutAnAccommodationType()
        Dim menu As Global.ObviRel.frmSelectSchool
        Using New Dialogs
            menu = StartAsAdministrator($"insert into tbl_General_Information(NatEMIS, ProvinceCD, Centres_Name, CentreType, BuildingOwnership, Physical_Town) values ({Emis}, 7, 'Hill Centre', 1, 2, 'Pretoria')")
        End Using
        ' A centre stored without an accommodation type opens with no message, shows its stored
        ' answers, and Next is enabled.
        Assert.Empty(Shown(Sub() menu.cmdMenu1.PerformClick()))
        Dim page = Forms.frmGeneralInfo1
        Assert.Equal({2.0, "Pretoria"}, {Cell(page.gridCentre, 3, 14), Cell(page.gridCentre, 3, 30)})
        Assert.True(page.cmdNext.Enabled)
    End Sub

    ''' <summary>The page's Save pressed, its messages answered, then its close box; tells whether the program then
    ''' asked to end.</summary>
    Private Shared Function SavedThenClosedEndsTheProgram(page As Form) As Boolean
        ' Save is found by name, so one helper serves every page type; the result comes from
        ' ClosingEndsTheProgram.
        Shown(Sub() CType(page.Controls.Find("cmdSave", True)(0), Button).PerformClick())
        Return ClosingEndsTheProgram(page)
    End Function

    <Fact>
    Public Sub CloseBoxAfterASaveEndsTheProgramOnTheCentreAndStaffPages()
        ' Each page is reached from a fresh MainMenu after CloseAll; centre type 3 opens the CET
        ' page and cmdMenu2 the staff counts.
        MainMenu(1).cmdMenu1.PerformClick()
        Assert.True(SavedThenClosedEndsTheProgram(Forms.frmGeneralInfo1), "page 1")
        CloseAll()
        Assert.True(SavedThenClosedEndsTheProgram(PageTwo()), "page 2")
        CloseAll()
        MainMenu(3).cmdMenu1.PerformClick()
        Assert.True(SavedThenClosedEndsTheProgram(Forms.frmGeneralInfo_CET), "CET page")
        CloseAll()
        MainMenu(1).cmdMenu2.PerformClick()
        Assert.True(SavedThenClosedEndsTheProgram(Forms.frmStaff), "staff counts")
    End Sub

    <Fact>
    Public Sub AccommodationTakesOneMarkAndTypingMarksThePageUnsaved()
        MainMenu(1).cmdMenu1.PerformClick()
        Dim page = Forms.frmGeneralInfo1
        Dim grid = page.gridCentre
        ' The stored AccommodationType 1 shows as an X at column 3 row 8.
        Assert.Equal("X", Cell(grid, 3, 8))
        ' Marking another box moves the single mark: row 8's X goes, and column 10 row 9 saves as
        ' AccommodationType 6.
        Key(grid, 10, 9, "x"c)
        Assert.Equal(Color.Yellow, page.cmdSave.BackColor)
        Assert.Equal({Nothing, "X"}, {Cell(grid, 3, 8), Cell(grid, 10, 9)})
        ' A key other than x leaves the box empty.
        Key(grid, 6, 9, "y"c)
        Assert.Null(Cell(grid, 6, 9))
        FillPageOne(grid)
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        Assert.Equal(6.0, Query("select AccommodationType from tbl_General_Information"))
        Key(grid, 3, 9, "x"c)
        ' A keystroke after the save marks the page unsaved again; answering No to the exit
        ' question keeps the page open.
        Assert.Equal({"You have NOT saved your data. Are you sure you want to exit without saving?"}, Shown(Sub() page.cmdMenu.PerformClick(), DialogResult.No))
        Assert.True(page.Visible)
    End Sub

    ''' <summary>Page 2 of a centre whose page 1 is saved, reached with Next.</summary>
    Private Function PageTwo() As Global.ObviRel.frmGeneralInfo2
        ' MainMenu(1) has already stored the general information, so Next is allowed without
        ' saving page 1.
        MainMenu(1).cmdMenu1.PerformClick()
        Forms.frmGeneralInfo1.cmdNext.PerformClick()
        Return Forms.frmGeneralInfo2
    End Function

    <Fact>
    Public Sub PageTwoAsksForEachAnswerInTurnThenSavesAndNextOpensStaff()
        Dim page = PageTwo()
        Dim grid = page.gridTimes
        ' Every question is checked in turn. The Q1.25 triples give tbl_Time_Operational answers
        ' 1:1 2:0 3:2. The Q1.36 coordinates 34 and -21.5 fail the ranges 16 to 33 and -35 to -22,
        ' raising the next two steps, which then fill 28.19 and -25.75.
        Steps(page.cmdSave, grid, {"You must complete Question 1.23.1 to continue", 9, 3, 1}, {"You must complete Question 1.23.2 to continue", 9, 4, 1},
              {"You must complete Question 1.23.3 to continue", 9, 5, 4}, {"You must complete Question 1.24 to continue", 9, 6, 1},
              {"You must complete all questions in Question 1.25 to continue", 3, 8, 1, 6, 8, 0, 9, 8, 2},
              {"You must complete all questions in Question 1.26 to continue", 9, 10, 5, 9, 11, 7.5},
              {"You must complete Question 1.27 to continue", 9, 13, 1}, {"You must complete Question 1.28 to continue", 9, 15, 1},
              {"You must complete all questions in Question 1.29 to continue", 9, 16, 3, 9, 18, 2},
              {"You must complete Question 1.31 to continue", 9, 21, 1}, {"You must complete Question 1.32 to continue", 9, 22, 2},
              {"You must complete Question 1.33 to continue", 9, 23, 1}, {"You must complete Question 1.34 to continue", 9, 24, 1},
              {"You must complete all questions in Question 1.36 to continue", 6, 33, 34, 6, 34, -21.5},
              {"Longitude value must be between 16 and 33", 6, 33, 28.19}, {"Latitude value must be between -35 and -22", 6, 34, -25.75})
        ' These two cells raise no message of their own; they are filled before the final save and
        ' read back below.
        Fill(grid, 2, 29, 150.5, 11, 29, 0)
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        Assert.Equal("1|1|4|1|3|2|28.19|-25.75", Query("select AdminComputer || '|' || PedagogicalComputer || '|' || ComputerCount || '|' || InternetAccess || '|' || ToiletsMale || '|' || UsableMale || '|' || Longitude || '|' || Latitude from tbl_General_Information"))
        Assert.Equal("1:1 2:0 3:2", Query("select group_concat(TimeOperationalCD || ':' || Answer, ' ') from tbl_Time_Operational where NatEMIS = ? and CaptureCD = 1 and DataYear = 2021", Emis))
        page.cmdNext.PerformClick()
        Assert.True(Forms.frmStaff.Visible)
        ' Going back from staff, then back again, reloads both pages from the database, so page 1
        ' shows the stored name, not FillPageOne's.
        Forms.frmStaff.cmdPrevious.PerformClick()
        grid = Forms.frmGeneralInfo2.gridTimes
        Assert.Equal({5.0, 7.5, 150.5, 0.0, 28.19}, {Cell(grid, 9, 10), Cell(grid, 9, 11), Cell(grid, 2, 29), Cell(grid, 11, 29), Cell(grid, 6, 33)})
        Forms.frmGeneralInfo2.cmdPrevious.PerformClick()
        Assert.Equal("Hill Centre", Cell(Forms.frmGeneralInfo1.gridCentre, 3, 4))
    End Sub

    <Fact>
    Public Sub ComputersAndToiletsOpenTheirCountsOnlyForAnswerOne()
        Dim grid = PageTwo().gridTimes
        Fill(grid, 9, 5, 4)
        ' An answer of 2 at column 9 row 4 locks the count cell below and clears its 4; an answer
        ' of 1 unlocks it.
        Key(grid, 9, 4, "2"c)
        ' Lock reports the cell chosen by Col and Row, so both are set first; at 401 only Row
        ' changes and column 9 stays.
        grid.Col = 9 : grid.Row = 5
        Assert.True(grid.Lock)
        Assert.Null(Cell(grid, 9, 5))
        Key(grid, 9, 4, "1"c)
        Assert.False(grid.Lock)
        ' A 2 at column 9 row 15 locks row 19 in the same way.
        Key(grid, 9, 15, "2"c)
        grid.Row = 19
        Assert.True(grid.Lock)
    End Sub

    <Fact>
    Public Sub CetPageChecksEmailAndCoordinatesThenSavesAsCetAndNextOpensStaff()
        Dim menu = MainMenu(3)
        ' Centre type 3 sets the program's institution type to CETs.
        Assert.Equal("CETs", Global.ObviRel.modCentralRoutines.gInstType)
        menu.cmdMenu1.PerformClick()
        Dim page = Forms.frmGeneralInfo_CET
        Fill(page.gridCentre, 3, 14, 1, 3, 15, "Ekurhuleni", 3, 30, "Benoni", 8, 30, "1501", 3, 39, "cet.example.org")
        Steps(page.cmdSave, page.gridCentre, {"Please enter a valid email address in question 1.17.", 3, 39, "cet@example.org"},
              {"You must complete all questions in Question 1.28 to continue", 3, 42, 15.5, 3, 43, -21.5},
              {"Longitude value must be between 16 and 33", 3, 42, 28.3}, {"Latitude value must be between -35 and -22", 3, 43, -26.2})
        Assert.Empty(Shown(Sub() page.cmdSave.PerformClick()))
        ' The row holds centre type 3, District from column 3 row 15, an empty Circuit, and the
        ' coordinates from the last steps.
        Assert.Equal("3|1|Ekurhuleni||28.3|-26.2", Query("select CentreType || '|' || AccommodationType || '|' || District || '|' || Circuit || '|' || Longitude || '|' || Latitude from tbl_General_Information"))
        page.cmdNext.PerformClick()
        Assert.True(Forms.frmStaff.Visible)
    End Sub

    <Fact>
    Public Sub CetSaveKeepsRegionCircuitAndInternetAndWritesAFractionalDistanceWhateverTheCulture()
        Dim menu = MainMenu(3)
        ' These values are set in the database, not on the page, so the save must leave them as
        ' they were.
        Query("update tbl_General_Information set Region = 'East', Circuit = 'C7', InternetAccess = 1")
        menu.cmdMenu1.PerformClick()
        Dim page = Forms.frmGeneralInfo_CET
        Fill(page.gridCentre, 3, 14, 1, 3, 19, 2.5, 3, 30, "Benoni", 8, 30, "1501", 3, 42, 28.3, 3, 43, -26.2)
        ' Under de-DE, where the decimal separator is a comma, the distance 2.5 must still be
        ' written as 2.5.
        InCulture("de-DE", Sub() Assert.Empty(Shown(Sub() page.cmdSave.PerformClick())))
        Assert.Equal("East|C7|1|2.5", Query("select Region || '|' || Circuit || '|' || InternetAccess || '|' || Distance from tbl_General_Information"))
    End Sub
End Class

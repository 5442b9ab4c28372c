' Annexure B, students by country of origin, reached from the main menu; and page 3's audit against
' the 2.3 and 2.4.1 figures, which the tests put straight into the database.
Imports AxFPSpread
Imports ObviRel.My.MyProject

Public Class AnnexureTests
    Implements IDisposable

    ''' <summary>
    ''' NatEMIS of every row these tests insert; it also appears in each page's title and print
    ''' header, as the asserts below expect.
    ''' </summary>
    Private Const Centre = 700100001
    ''' <summary>
    ''' Exact message text the page 3 save raises, compared with what the Dialogs scope records.
    ''' </summary>
    Private Const SouthAfricans = "THE NUMBER OF SOUTH AFRICANS MUST MATCH THE NUMBER ENTERED IN TABLE 2.4.1"
    Private Const Totals = "The TOTALS in Annexure A MUST EQUAL the total number of students reported on in Table 2.4"

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>
    ''' Adds one 2.3 enrolment row for this centre; the year parameter lets a test add a figure
    ''' outside 2021, which the totals check still counts.
    ''' </summary>
    Private Shared Function Enrolled(year As Integer, gender As Integer, quantity As Integer) As String
        Return $"INSERT INTO tbl_Learner_Enrolled(NatEMIS, CaptureCD, ProvinceCD, LevelCD, GenderCD, Quantity, DataYear) VALUES ({Centre}, 1, 7, 1, {gender}, {quantity}, {year})"
    End Function

    ''' <summary>
    ''' Adds one Annexure B figure for country code and quantity, always for 2021, province 7 and
    ''' capture 1.
    ''' </summary>
    Private Shared Function Country(code As Integer, quantity As Integer) As String
        Return $"INSERT INTO tbl_AnnexureA(NatEmis, ProvinceCD, CaptureCD, CountryCD, DataYear, Quantity) VALUES ({Centre}, 7, 1, {code}, 2021, {quantity})"
    End Function

    ''' <summary>The stored Annexure B figures as "code=quantity", in code order.</summary>
    Private Shared Function Stored() As String
        ' Uses the program's own shared connection, so what is read is what the forms saved; it
        ' reads every row of the table, not only this centre's.
        OpenCon()
        Dim rs As New ADODB.Recordset
        rs.Open("SELECT CountryCD, Quantity FROM tbl_AnnexureA ORDER BY CountryCD", cn)
        Dim found As New List(Of String)
        Do Until rs.EOF
            found.Add(rs.Fields("CountryCD").Value & "=" & rs.Fields("Quantity").Value)
            rs.MoveNext()
        Loop
        CloseCon()
        Return String.Join(" ", found)
    End Function

    ''' <summary>On the main menu, a click on the first centre, then Annexure B.</summary>
    Private Shared Function ChooseAnnexureB() As Global.ObviRel.frmAnnexure
        ClickCell(Forms.frmSelectSchool.gridSchools, 3, 1)
        Forms.frmSelectSchool.cmdAnnexureB.PerformClick()
        Return Forms.frmAnnexure
    End Function

    ''' <summary>
    ''' The two calls in OpenAnnexureB, genders 1 and 2 at 20 each, give the 40 South Africans that
    ''' page 3 is checked against.
    ''' </summary>
    Private Shared Function SouthAfricanCitizens(gender As Integer) As String
        Return $"INSERT INTO tbl_Learner_Enrolled_Citizenship(NatEMIS, ProvinceCD, CaptureCD, GenderCD, LevelCD, Quantity, DataYear, CitezenshipCD) VALUES ({Centre}, 7, 1, {gender}, 1, 20, 2021, 1)"
    End Function

    ''' <summary>From the start to Annexure B's first page, on a new survey database with these rows and a CLC centre
    ''' whose 2.3 holds 30 men and 20 women and whose 2.4.1 holds 40 South Africans.</summary>
    Private Shared Function OpenAnnexureB(ParamArray more() As String) As Global.ObviRel.frmAnnexure
        Dim rows = {$"INSERT INTO tbl_General_Information(NatEMIS, ProvinceCD, Centres_Name, CentreType) VALUES ({Centre}, 7, 'Thuto CLC', 1)",
                    Enrolled(2021, 1, 30), Enrolled(2021, 2, 20), SouthAfricanCitizens(1), SouthAfricanCitizens(2)}
        ' Extra rows from callers go after the centre and enrolment rows, so a test can start with
        ' Annexure figures already stored.
        StartAsAdministrator(rows.Concat(more).ToArray())
        Return ChooseAnnexureB()
    End Function

    ''' <summary>Page 3, with 4 students of AFG and 6 of GNQ saved on pages 1 and 2.</summary>
    Private Shared Function OpenPage3() As Global.ObviRel.frmAnnexure3
        ' Pages 1 and 2 are only passed through with Next, so the 4 and 6 come from the database,
        ' not from typing.
        OpenAnnexureB(Country(1, 4), Country(61, 6)).cmdNext.PerformClick()
        Forms.frmAnnexure2.cmdNext.PerformClick()
        Return Forms.frmAnnexure3
    End Function

    <Fact>
    Public Sub Page1SavesPrintsAndShowsItsFiguresAgainAfterNextAndPrevious()
        Using d As New Dialogs
            Dim page1 = OpenAnnexureB()
            Assert.EndsWith("(Emis Number = 700100001,  CaptureID = 1) - Annexure B (AFG - GNB)", page1.Text)
            ' The country label sits in column 1 and its figure in column 2 of the same row.
            Assert.Equal("AFG", Cell(page1.grid, 1, 4))
            TypeInto(page1.grid, 2, 4, "12")
            TypeInto(page1.grid, 5, 33, "7")
            ' Typing turns Save yellow, marking the page unsaved.
            Assert.Equal(Drawing.Color.Yellow, page1.cmdSave.BackColor)
            page1.cmdSave.PerformClick()
            ' Stored codes show where cells map: column 2 row 4 is code 1, column 5 row 33 is code
            ' 60.
            Assert.Equal("1=12 60=7", Stored())
            page1.cmdPrintPage.PerformClick()
            Assert.Equal("CLC Thuto CLC: 700100001", page1.grid.PrintHeader)
            page1.cmdNext.PerformClick()
            ' Next closes page 1, so the figures checked after Previous come from a fresh form
            ' that reloads them from the database, as numbers rather than typed text.
            Assert.True(page1.IsDisposed)
            Forms.frmAnnexure2.cmdPrevious.PerformClick()
            Assert.Equal(12.0, Cell(Forms.frmAnnexure.grid, 2, 4))
            Assert.Equal(7.0, Cell(Forms.frmAnnexure.grid, 5, 33))
            Assert.Empty(d.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Page2SavesPrintsAndShowsItsFiguresAgainAfterNextAndPrevious()
        Using d As New Dialogs
            OpenAnnexureB().cmdNext.PerformClick()
            Dim page2 = Forms.frmAnnexure2
            Assert.EndsWith(" - Annexure B (GNQ - PER)", page2.Text)
            TypeInto(page2.grid, 2, 4, "3")
            TypeInto(page2.grid, 5, 33, "2")
            page2.cmdSave.PerformClick()
            ' Page 2's first cell holds code 61, right after page 1's last, 60.
            Assert.Equal("61=3 120=2", Stored())
            page2.cmdPrintPage.PerformClick()
            Assert.Equal("CLC Thuto CLC: 700100001", page2.grid.PrintHeader)
            page2.cmdNext.PerformClick()
            Forms.frmAnnexure3.cmdPrevious.PerformClick()
            Assert.Equal(3.0, Cell(Forms.frmAnnexure2.grid, 2, 4))
            Assert.Equal(2.0, Cell(Forms.frmAnnexure2.grid, 5, 33))
            Assert.Empty(d.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Page3TotalsAllPagesSavesWhenTheFiguresMatchAndShowsThemAgainFromTheMainMenu()
        Using d As New Dialogs
            Dim page3 = OpenPage3()
            Assert.EndsWith(" - Annexure B (PHL - ZWE)", page3.Text)
            ' Column 5 row 28 is the grand total over all three pages: 4 + 6 = 10 before anything
            ' is typed here.
            Assert.Equal(10.0, Cell(page3.grid, 5, 28))
            TypeInto(page3.grid, 5, 25, "40")
            Assert.Equal(50.0, Cell(page3.grid, 5, 28))
            page3.cmdSave.PerformClick()
            ' Save writes the figures of pages 1 and 2 again with the new one.
            Assert.Equal("1=4 61=6 167=40", Stored())
            page3.cmdPrintPage.PerformClick()
            Assert.Equal("CLC Thuto CLC: 700100001", page3.grid.PrintHeader)
            page3.cmdMainMenu.PerformClick()
            Assert.True(Forms.frmSelectSchool.Visible)
            ' Reopening from the menu reloads page 3 from the database, total included.
            ChooseAnnexureB().cmdNext.PerformClick()
            Forms.frmAnnexure2.cmdNext.PerformClick()
            Assert.Equal(40.0, Cell(Forms.frmAnnexure3.grid, 5, 25))
            Assert.Equal(50.0, Cell(Forms.frmAnnexure3.grid, 5, 28))
            Assert.Empty(d.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub SouthAfricansOtherThanIn241AreRefusedEvenWithNothingChanged()
        Using d As New Dialogs
            OpenPage3().cmdSave.PerformClick()
            ' Nothing typed leaves the South African cell empty against 40 in 2.4.1 and a total of
            ' 10 against 50 enrolled, so both messages come, in this order.
            Assert.Equal({SouthAfricans, Totals}, d.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub GrandTotalMustEqualEvery23FigureOfTheCentreWhateverItsYear()
        Using d As New Dialogs
            Dim page3 = OpenPage3()
            ' A 2020 row raises enrolment to 30 + 20 + 5 = 55, while 4 + 6 + 40 = 50; the refused
            ' save stores nothing new. Typing 5 more brings 55 = 55, so the next save passes
            ' without a second message.
            Query(Enrolled(2020, 1, 5))
            TypeInto(page3.grid, 5, 25, "40")
            page3.cmdSave.PerformClick()
            Assert.Equal({Totals}, d.Messages)
            Assert.Equal("1=4 61=6", Stored())
            TypeInto(page3.grid, 2, 4, "5")
            page3.cmdSave.PerformClick()
            Assert.Equal("1=4 61=6 121=5 167=40", Stored())
            Assert.Equal(1, d.Messages.Count)
        End Using
    End Sub
End Class

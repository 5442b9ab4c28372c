' The grid control's rules that the program's jobs rest on.
Imports System.Drawing
Imports AxFPSpread

Public Class GridTests
    ''' <summary>
    ''' Builds a fresh grid from layout text whose lines are joined with vbLf; each test states its
    ''' own sheet size, cell kinds and options this way, so no test depends on another's grid.
    ''' </summary>
    Private Shared Function Grid(layout As String) As AxvaSpread
        Dim g As New AxvaSpread()
        g.LoadLayout(layout)
        Return g
    End Function

    ''' <summary>
    ''' Seeds the variable with "stale" before GetText, so an assertion that the result is Nothing
    ''' proves GetText really wrote Nothing rather than leaving the variable untouched.
    ''' </summary>
    Private Shared Function Read(g As AxvaSpread, col As Integer, row As Integer) As Object
        Dim v As Object = "stale"
        g.GetText(col, row, v)
        Return v
    End Function

    <Fact>
    Public Sub GetTextGivesNothingDoubleStringOrCheckText()
        ' Four columns by three rows, but only columns 1 to 3 get a kind, so column 4 shows how a
        ' cell with no kind stores a value.
        Dim g = Grid("size 4 3" & vbLf & "cells c1 r* int" & vbLf & "cells c2 r* text" & vbLf & "cells c3 r* check")
        g.SetText(1, 1, "12")
        g.SetText(1, 2, DBNull.Value)
        FreshDatabase()
        OpenCon()
        ' The Field object itself, not its Value, is handed to SetText, and the connection closes
        ' before the cell is read back, so the grid must take the field's text at the moment of
        ' writing.
        Dim rs As New ADODB.Recordset
        rs.Open("select 'Ann' as n", cn)
        g.SetText(2, 1, rs("n"))
        CloseCon()
        g.SetText(2, 2, "")
        ' Check cells store the booleans as the texts "1" and "0", as the assertions below expect.
        g.SetText(3, 1, True)
        g.SetText(3, 2, False)
        g.SetText(4, 1, 5)
        ' Row 0 is the header row and takes text like any other row.
        g.SetText(1, 0, "Head")
        ' An int cell gives a Double even when it was written as the string "12"; empty int and
        ' text cells, and DBNull, give Nothing.
        Assert.Equal(12.0, Read(g, 1, 1))
        Assert.Null(Read(g, 1, 2))
        Assert.Equal("Ann", Read(g, 2, 1))
        Assert.Null(Read(g, 2, 2))
        Assert.Equal("1", Read(g, 3, 1))
        Assert.Equal("0", Read(g, 3, 2))
        Assert.Equal("5", Read(g, 4, 1))
        Assert.Equal("Head", Read(g, 1, 0))
        ' Reading far outside the 4 by 3 sheet gives Nothing instead of raising.
        Assert.Null(Read(g, 9, 99))
        ' Unlike GetText, the Value property gives the cell as text: "12" for the int cell and ""
        ' for the empty one.
        g.Col = 1 : g.Row = 1
        Assert.Equal("12", g.Value)
        g.Row = 2
        Assert.Equal("", g.Value)
    End Sub

    <Fact>
    Public Sub UnsetRowMeansEveryRowAndBlockModeABlock()
        Dim g = Grid("size 4 3" & vbLf & "cells c2-4 r2-3 int")
        ' Row has not been set yet when BackColor and Lock are set for column 2; afterwards row 3
        ' of that column shows both, while row 1 does not take the yellow.
        g.Col = 2
        g.BackColor = Color.Yellow
        g.Lock = True
        g.BlockMode = True
        ' With BlockMode on, the block covers columns 3 to 4 of row 2 only, so (4,2) ends up
        ' locked and (4,3) stays unlocked and white.
        g.Col = 3 : g.Col2 = 4 : g.Row = 2 : g.Row2 = 2
        g.Lock = True
        ' Neither moving the active cell nor writing a cell changes the Row property, which stays
        ' at 2.
        g.SetActiveCell(1, 1)
        g.SetText(1, 1, "x")
        Assert.Equal(2, g.Row)
        g.BlockMode = False
        g.Col = 2 : g.Row = 3
        Assert.True(g.Lock)
        Assert.Equal(Color.Yellow, g.BackColor)
        g.Row = 1
        Assert.NotEqual(Color.Yellow, g.BackColor)
        g.Col = 4 : g.Row = 2
        Assert.True(g.Lock)
        g.Row = 3
        Assert.False(g.Lock)
        Assert.Equal(Color.White, g.BackColor)
    End Sub

    <Fact>
    Public Sub UserEditRaisesEditChangeWithTheValueStoredAndCodeWritesRaiseNone()
        ' Cell (3,1) is locked, so the key typed into it later must neither store nor raise.
        Dim g = Grid("size 3 3" & vbLf & "cells c1-3 r* int" & vbLf & "cells c3 r1 int lock")
        Dim seen As New List(Of Object)
        ' The handler records the active cell and the value stored at event time, then writes a
        ' cell itself; that code write must not raise a second EditChange, so seen keeps one
        ' entry.
        AddHandler g.EditChange, Sub(s, e)
                                     seen.Add({g.ActiveCol, g.ActiveRow, Read(g, g.ActiveCol, g.ActiveRow)})
                                     g.SetText(2, 2, "7")
                                 End Sub
        Assert.Equal(1, g.ActiveRow)
        ' The single user edit: seen(0) = {1, 2, 4.0} shows the active cell has moved to (1,2) and
        ' the 4 is already stored as a Double when the event fires.
        Key(g, 1, 2, "4"c)
        ' Code writes and ClearRange raise no EditChange.
        g.SetText(1, 1, 5)
        g.ClearRange(1, 1, 1, 1, True)
        Key(g, 3, 1, "9"c)
        Assert.Equal(1, seen.Count)
        Assert.Equal(New Object() {1, 2, 4.0}, seen(0))
        Assert.Equal(7.0, Read(g, 2, 2))
        Assert.Null(Read(g, 3, 1))
    End Sub

    <Fact>
    Public Sub SumCellsKeepTheirTotalsAndSurviveWritesAndClearing()
        ' Column 3 in rows 1 to 2 sums columns 1 to 2 of its row, and row 3 sums rows 1 to 2 of
        ' its column, so (3,3) is the total of both sums.
        Dim g = Grid("size 3 3" & vbLf & "cells c1-2 r1-2 int" & vbLf & "cells c3 r1-2 sum c1-2" & vbLf & "cells c1-3 r3 sum r1-2")
        ' An empty sum reads 0.0, not Nothing.
        Assert.Equal(0.0, Read(g, 3, 3))
        g.SetText(1, 1, 2)
        g.SetText(2, 1, "3")
        g.SetText(1, 2, 4)
        ' The 100 written straight into a sum cell does not stick: (3,1) stays 2 + 3 = 5, (1,3) =
        ' 2 + 4 = 6, and (3,3) = 5 + 4 = 9.
        g.SetText(3, 1, 100)
        Assert.Equal(5.0, Read(g, 3, 1))
        Assert.Equal(6.0, Read(g, 1, 3))
        Assert.Equal(9.0, Read(g, 3, 3))
        ' After the whole sheet is cleared the sums still follow new input: a 1 in (2,2) makes
        ' (3,3) read 1.
        g.ClearRange(1, 1, 3, 3, True)
        g.SetText(2, 2, 1)
        Assert.Equal(1.0, Read(g, 3, 3))
    End Sub

    <Fact>
    Public Sub ClearRangeClearsValuesOnlyAndStopsAtTheSheetEdge()
        ' The second cells line overrides cell (1,1) to a locked, yellow int cell.
        Dim g = Grid("size 2 2" & vbLf & "cells c1-2 r* text" & vbLf & "cells c1 r1 int lock bg=yellow")
        g.SetText(1, 1, 3)
        g.SetText(2, 2, "b")
        ' The range runs far past the 2 by 2 sheet; it is cut at the edge without error, and the
        ' values go while the lock and colour remain.
        g.ClearRange(1, 1, 5, 33, True)
        Assert.Null(Read(g, 1, 1))
        Assert.Null(Read(g, 2, 2))
        g.Col = 1 : g.Row = 1
        Assert.True(g.Lock)
        Assert.Equal(Color.Yellow, g.BackColor)
    End Sub

    <Fact>
    Public Sub MaxRowsDropsRowsAndAddsBlankOnesInTheColumnFormat()
        Dim g = Grid("size 2 2" & vbLf & "cells c1 r* int" & vbLf & "cells c2 r* text lock bg=white")
        g.SetText(1, 2, 5)
        ' Shrinking to one row drops row 2's value, and growing back to three rows yields blank
        ' rows.
        g.MaxRows = 1
        g.MaxRows = 3
        Assert.Null(Read(g, 1, 2))
        ' New row 3 takes its column's format: the string "8" reads 8.0 in the int column, and
        ' column 2 is locked and white.
        g.SetText(1, 3, "8")
        Assert.Equal(8.0, Read(g, 1, 3))
        g.Col = 2 : g.Row = 3
        Assert.True(g.Lock)
        Assert.Equal(Color.White, g.BackColor)
        g.SetActiveCell(1, 3)
        ' With the active cell on row 3, setting MaxRows to 0 leaves the active row at 1.
        g.MaxRows = 0
        Assert.Equal(1, g.ActiveRow)
    End Sub

    <Fact>
    Public Sub LayoutTextSetsSizeHiddenRowsHeadersKindsAndOptions()
        ' The layout shows whole-line and trailing # comments, hidden row ranges, a column header
        ' taken from the rest of its line including spaces, fixed text, text:5, dec:2, align=c,
        ' and combo items separated by |.
        Dim g = Grid(String.Join(vbLf,
            "# a comment line",
            "grid frmX.grid1",
            "size 4 6",
            "hide r1-2",
            "colhead 2 Name of centre",
            "cells c2 r3-6 text:5 align=c   # a comment after the line",
            "cells c3 r3-6 dec:2",
            "cells c4 r3-6 combo One item|Two|Three lock",
            "text 1 3  Total (2.4.1 + 2.4.2)"))
        g.Row = 1
        Assert.True(g.RowHidden)
        g.Row = 3
        Assert.False(g.RowHidden)
        Assert.Equal("Name of centre", Read(g, 2, 0))
        Assert.Equal("Total (2.4.1 + 2.4.2)", Read(g, 1, 3))
        ' Row is still 3 from the hidden-row check, so this reads cell (2,3).
        g.Col = 2
        Assert.False(g.Lock)
        Assert.Equal(Color.White, g.BackColor)
        Assert.Equal(FPSpread.TypeHAlignConstants.TypeHAlignCenter, g.TypeHAlign)
        ' Cell (1,3), which only received fixed text, reads locked.
        g.Col = 1
        Assert.True(g.Lock)
        g.SetText(3, 3, "1.5")
        Assert.Equal(1.5, Read(g, 3, 3))
        ' Writing index 0 into a combo cell stores the first item's text, and writing an item's
        ' text stores that text.
        g.SetText(4, 3, 0)
        Assert.Equal("One item", Read(g, 4, 3))
        g.SetText(4, 4, "Three")
        Assert.Equal("Three", Read(g, 4, 4))
        g.Col = 4
        Assert.True(g.Lock)
        ' Column 5 lies beyond the four columns of "size 4 6", so it reads Nothing.
        Assert.Null(Read(g, 5, 3))
    End Sub

    <Fact>
    Public Sub AFormsGridReadsItsLayoutFromTheFormsResources()
        ' The select-school form's grid starts with no data rows and already has its column 3
        ' header.
        Using form As New Global.ObviRel.frmSelectSchool
            Assert.Equal(0, form.gridSchools.MaxRows)
            Assert.Equal("Centre Name", Read(form.gridSchools, 3, 0))
        End Using
    End Sub

    <Fact>
    Public Sub ExportToExcelWritesAReadableXls()
        ' "headers cols" makes the header row the sheet's first row, so the data starts in the
        ' second row and the int column stays numeric.
        Dim g = Grid("size 2 1" & vbLf & "headers cols" & vbLf & "colhead 1 Name" & vbLf & "cells c1 r* text" & vbLf & "cells c2 r* int")
        g.SetText(1, 1, "Ann")
        g.SetText(2, 1, 3)
        ' A Guid name in the temp folder keeps runs from sharing a file, and the file is deleted
        ' after the check.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Assert.True(g.ExportToExcel(file, "Centres", ""))
        Using stream = IO.File.OpenRead(file)
            ' NPOI's HSSF reader opens the .xls file, and the sheet is looked up by the name
            ' passed to ExportToExcel.
            Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(stream).GetSheet("Centres")
            Assert.Equal("Name", sheet.GetRow(0).GetCell(0).StringCellValue)
            Assert.Equal("Ann", sheet.GetRow(1).GetCell(0).StringCellValue)
            Assert.Equal(3.0, sheet.GetRow(1).GetCell(1).NumericCellValue)
        End Using
        IO.File.Delete(file)
    End Sub
End Class

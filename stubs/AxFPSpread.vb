' Replacement for the FarPoint Spread ActiveX grid (AxFPSpread.AxvaSpread; ActiveX is not to be had here): a
' control that keeps its cells, draws and edits them, and reads its layout, as text, from the string resource
' "<grid name>.Layout" of its form, one directive a line: grid, size, headers (none or cols), list, hide,
' colhead, width, cells and text (see LoadLayout and ReadCells).
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace Global.FPSpread
    Public Enum TypeHAlignConstants
        TypeHAlignLeft = 0
        TypeHAlignRight = 1
        TypeHAlignCenter = 2
    End Enum
    Public Enum PrintOrientationConstants
        PrintOrientationDefault = 0
        PrintOrientationPortrait = 1
        PrintOrientationLandscape = 2
    End Enum
End Namespace

Namespace Global.AxFPSpread
    ' The event arguments: no handler of the program reads any of them.
    Public Class _DSpreadEvents_KeyPressEvent
    End Class
    ''' <summary>
    ''' Like the class above and the ones below, this event class carries no fields. The event
    ''' classes of an ActiveX wrapper generated from a type library hold the event's arguments as
    ''' public fields.
    ''' </summary>
    Public Class _DSpreadEvents_KeyDownEvent
    End Class
    Public Class _DSpreadEvents_EditChangeEvent
    End Class
    Public Class _DSpreadEvents_MouseDownEvent
    End Class
    Public Class _DSpreadEvents_ClickEvent
    End Class

    ' One cell: its layout kind (label, text, int, dec, check, mark, sum, combo), value and format.
    Friend Class Cell
        Public Kind As String = "label"
        Public Value As Object
        Public Locked As Boolean = True
        Public Back As Color = AxvaSpread.Grey
        Public Align As Integer = -1
        Public Min As Double = 0
        Public Max As Double = Double.MaxValue
        Public Places As Integer
        Public Items As String()
        Public SumCols As String
        Public SumRows As String
        Public BlankSum As Boolean

        Public Function Copy() As Cell
            Return CType(MemberwiseClone(), Cell)
        End Function
    End Class

    Friend Class SheetRow
        Public Cells As Cell()
        Public Hidden As Boolean
        Public Height As Integer
    End Class

    ''' <summary>
    ''' This derives from Control rather than AxHost, so no ActiveX control is created or hosted.
    ''' Drawing, editing and printing are all done by the code of this class.
    ''' </summary>
    Public Class AxvaSpread
        Inherits Control
        Implements ISupportInitialize

        Friend Shared ReadOnly Grey As Color = Color.FromArgb(223, 223, 223)
        Private Shared ReadOnly Measurer As Graphics = Graphics.FromImage(New Bitmap(1, 1))

        Public Event KeyPressEvent(sender As Object, e As _DSpreadEvents_KeyPressEvent)
        Public Event KeyDownEvent(sender As Object, e As _DSpreadEvents_KeyDownEvent)
        Public Event EditChange(sender As Object, e As _DSpreadEvents_EditChangeEvent)
        Public Event MouseDownEvent(sender As Object, e As _DSpreadEvents_MouseDownEvent)
        Public Event ClickEvent(sender As Object, e As _DSpreadEvents_ClickEvent)

        ''' <summary>
        ''' The designer sets this, but nothing here reads it. AxHost would apply this saved state
        ''' to the control; this stub takes its layout from the form's string resource instead, in
        ''' FindLayout.
        ''' </summary>
        Public Property OcxState As AxHost.State
        Public Property Row As Integer = -1
        Public Property Col As Integer = -1
        Public Property Row2 As Integer = -1
        Public Property Col2 As Integer = -1
        Public Property BlockMode As Boolean
        Public Property PrintOrientation As FPSpread.PrintOrientationConstants
        Public Property PrintHeader As String
        Public Property PrintMarginLeft As Integer
        Public Property PrintMarginTop As Integer

        ' rows(0) is the column-header row; Cells(0) of each row is never shown. templates(k) is the format
        ' of column k for rows added later; widths(k) its width in characters (0 = share the free width).
        Private ReadOnly rows As New List(Of SheetRow)
        Private ReadOnly templates As New List(Of Cell)
        Private ReadOnly widths As New List(Of Integer)
        Private maxCols As Integer
        Private colHeads, isList, sortable As Boolean
        Private curCol As Integer = 1
        Private curRow As Integer = 1
        Private selCol, selRow As Integer
        Private sortedCol As Integer
        Private layoutRead, dirty As Boolean

        ' What Measure works out: column widths, the visible rows, the header bars and the base row height.
        Private colW As Integer()
        Private ReadOnly shown As New List(Of Integer)
        Private headH, lineH As Integer

        Private WithEvents editor As New CellEditor With {.BorderStyle = BorderStyle.None, .Visible = False}
        Private WithEvents chooser As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Visible = False}
        Private WithEvents vbar As New VScrollBar With {.Dock = DockStyle.Right, .Visible = False}
        Private WithEvents hbar As New HScrollBar With {.Dock = DockStyle.Bottom, .Visible = False}
        Private editing, quiet As Boolean
        Private editCol, editRow As Integer
        Private lastGood As String = ""

        ' Enter and Escape belong to the cell being edited, not to the form's buttons.
        Private Class CellEditor
            Inherits TextBox
            Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
                Return keyData = Keys.Enter OrElse keyData = Keys.Escape OrElse MyBase.IsInputKey(keyData)
            End Function
        End Class

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            Controls.AddRange({editor, chooser, vbar, hbar})
            SizeSheet(20, 100)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            FindLayout(Me, EventArgs.Empty)
        End Sub

        ' The designers add the grid to its container before EndInit, but the container may join the form
        ' later; then the search waits for the topmost container to get a parent.
        Private Sub FindLayout(sender As Object, e As EventArgs)
            If layoutRead Then Return
            Dim top As Control = Me
            Do While top.Parent IsNot Nothing
                top = top.Parent
            Loop
            If TypeOf top Is Form Then
                layoutRead = True
                Dim text = New ComponentResourceManager(top.GetType()).GetString(Name & ".Layout")
                If text IsNot Nothing Then LoadLayout(text)
            Else
                AddHandler top.ParentChanged, AddressOf FindLayout
            End If
        End Sub

        ' Reads a layout, one directive a line. A line it cannot read is reported on stderr and skipped.
        Friend Sub LoadLayout(text As String)
            Dim number = 0
            For Each raw In text.Split(ChrW(10))
                number += 1
                Dim line = Regex.Replace(raw, "(^|\s)#.*$", "").Trim()
                If line = "" Then Continue For
                Dim words = line.Split({" "c, ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                Try
                    Select Case words(0).ToLowerInvariant()
                        Case "grid"
                        Case "size"
                            SizeSheet(CInt(words(1)), CInt(words(2)))
                        Case "headers"
                            colHeads = words(1) = "cols"
                        Case "list"
                            isList = True
                            sortable = words.Length > 1 AndAlso words(1) = "sort"
                        Case "hide"
                            For Each r In Numbers(words(1).Substring(1), MaxRows)
                                If r <= MaxRows Then rows(r).Hidden = True
                            Next
                        Case "colhead"
                            SetText(CInt(words(1)), 0, Rest(line, 2))
                        Case "width"
                            For Each k In Numbers(words(1).Substring(1), maxCols)
                                widths(k) = CInt(words(2))
                            Next
                        Case "cells"
                            ReadCells(words)
                        Case "text"
                            SetText(CInt(words(1)), CInt(words(2)), Rest(line, 3))
                        Case Else
                            Throw New FormatException("unknown directive")
                    End Select
                Catch ex As Exception
                    Console.Error.WriteLine("Grid layout " & Name & ", line " & number & ": " & ex.Message)
                End Try
            Next
            Changed()
        End Sub

        ' cells c<cols> r<rows> <kind>[:arg] [sum axes | combo items] [lock] [bg=...] [align=l|c|r]
        ' (sum:blank gives nothing, not 0, until a summed cell holds a number)
        Private Sub ReadCells(words As String())
            Dim axis As Func(Of Integer, Boolean) = Function(n) n < words.Length AndAlso Regex.IsMatch(words(n), "^[cr][\d*]")
            Dim colSpec = "*", rowSpec = "*", i = 1
            Do While axis(i)
                If words(i)(0) = "c"c Then colSpec = words(i).Substring(1) Else rowSpec = words(i).Substring(1)
                i += 1
            Loop
            Dim kind = words(i).Split(":"c)
            Dim proto As New Cell With {.Kind = kind(0).ToLowerInvariant()}
            If Array.IndexOf({"label", "text", "int", "dec", "check", "mark", "sum", "combo"}, proto.Kind) < 0 Then Throw New FormatException("unknown kind " & kind(0))
            If kind.Length > 1 Then
                Dim range = Regex.Match(kind(1), "^(-?\d+)-(-?\d+)$")
                If proto.Kind = "dec" Then
                    proto.Places = CInt(kind(1))
                ElseIf proto.Kind = "sum" Then
                    proto.BlankSum = kind(1) = "blank"
                ElseIf range.Success Then
                    proto.Min = CDbl(range.Groups(1).Value)
                    proto.Max = CDbl(range.Groups(2).Value)
                Else
                    proto.Max = CDbl(kind(1))
                End If
            End If
            i += 1
            Do While proto.Kind = "sum" AndAlso axis(i)
                If words(i)(0) = "c"c Then proto.SumCols = words(i).Substring(1) Else proto.SumRows = words(i).Substring(1)
                i += 1
            Loop
            Dim last = words.Length - 1, bg As String = Nothing
            proto.Locked = proto.Kind = "label" OrElse proto.Kind = "sum"
            Do While last >= i AndAlso Regex.IsMatch(words(last), "^(lock|bg=.*|align=[lcr])$")
                If words(last) = "lock" Then proto.Locked = True
                If words(last).StartsWith("bg=") Then bg = words(last).Substring(3)
                If words(last).StartsWith("align=") Then proto.Align = "lrc".IndexOf(words(last)(6))
                last -= 1
            Loop
            If proto.Kind = "combo" Then proto.Items = String.Join(" ", words, i, last - i + 1).Split("|"c)
            proto.Back = If(bg Is Nothing, If(proto.Locked, Grey, Color.White), If(bg = "grey" OrElse bg = "gray", Grey, Known(ColorTranslator.FromHtml(bg))))
            For Each r In Numbers(rowSpec, MaxRows)
                For Each k In Numbers(colSpec, maxCols)
                    Dim cell = At(k, r)
                    If cell IsNot Nothing Then
                        rows(r).Cells(k) = proto.Copy()
                        rows(r).Cells(k).Value = cell.Value
                    End If
                Next
            Next
            If rowSpec = "*" Then
                For Each k In Numbers(colSpec, maxCols)
                    If k <= maxCols Then templates(k) = proto.Copy()
                Next
            End If
        End Sub

        ' "5", "2-11", "18-19,25-26" or "*" (1 to max).
        Private Shared Function Numbers(spec As String, max As Integer) As List(Of Integer)
            If spec = "*" Then Return Enumerable.Range(1, max).ToList()
            Dim list As New List(Of Integer)
            For Each part In spec.Split(","c)
                Dim ends = part.Split("-"c)
                For n = CInt(ends(0)) To CInt(ends(ends.Length - 1))
                    list.Add(n)
                Next
            Next
            Return list
        End Function

        ' The line after its first count words.
        Private Shared Function Rest(line As String, count As Integer) As String
            Return Regex.Replace(line, "^(\S+\s*){" & count & "}", "")
        End Function

        Private Shared Function Known(c As Color) As Color
            Return If(c.ToArgb() = Color.White.ToArgb(), Color.White, c)
        End Function

        Private Sub SizeSheet(cols As Integer, rowCount As Integer)
            Do While templates.Count <= cols
                templates.Add(New Cell)
                widths.Add(0)
            Loop
            maxCols = cols
            For Each line In rows
                Dim old = line.Cells.Length
                ReDim Preserve line.Cells(cols)
                For k = old To cols
                    line.Cells(k) = templates(k).Copy()
                Next
            Next
            If rows.Count = 0 Then rows.Add(NewRow())
            MaxRows = rowCount
        End Sub

        Private Function NewRow() As SheetRow
            Dim line As New SheetRow With {.Cells = New Cell(maxCols) {}}
            For k = 0 To maxCols
                line.Cells(k) = templates(k).Copy()
            Next
            Return line
        End Function

        Private Function At(col As Integer, row As Integer) As Cell
            If row < 0 OrElse row >= rows.Count OrElse col < 0 OrElse col > maxCols Then Return Nothing
            Return rows(row).Cells(col)
        End Function

        ' What GetText gives: Nothing for a blank, a Double for a number or sum, a String otherwise.
        Private Function Data(cell As Cell, col As Integer, row As Integer) As Object
            If cell Is Nothing Then Return Nothing
            If cell.Kind = "check" Then Return If(CStr(cell.Value) = "1", "1", "0")
            If cell.Kind <> "sum" Then Return cell.Value
            Dim total As Double, counted As Boolean
            For Each r In If(cell.SumRows Is Nothing, {row}.ToList(), Numbers(cell.SumRows, MaxRows))
                For Each k In If(cell.SumCols Is Nothing, {col}.ToList(), Numbers(cell.SumCols, maxCols))
                    Dim v = If(r = row AndAlso k = col, Nothing, Data(At(k, r), k, r))
                    If TypeOf v Is Double Then total += CDbl(v) : counted = True
                Next
            Next
            If cell.BlankSum AndAlso Not counted Then Return Nothing
            Return total
        End Function

        Private Function Display(col As Integer, row As Integer) As String
            Dim cell = At(col, row)
            Dim v = Data(cell, col, row)
            If TypeOf v Is Double AndAlso cell.Kind = "dec" Then Return CDbl(v).ToString("F" & cell.Places)
            Return If(v Is Nothing, "", CStr(v))
        End Function

        Public Function GetText(col As Integer, row As Integer, ByRef var As Object) As Boolean
            var = Data(At(col, row), col, row)
            Return var IsNot Nothing
        End Function

        ' Code writes raise no events; a write to a sum cell or past the sheet is ignored.
        Public Sub SetText(col As Integer, row As Integer, var As Object)
            Dim cell = At(col, row)
            If cell Is Nothing OrElse cell.Kind = "sum" Then Return
            Store(cell, var)
            If editing AndAlso col = editCol AndAlso row = editRow Then ShowInEditor()
            Changed()
        End Sub

        Private Shared Sub Store(cell As Cell, var As Object)
            If TypeOf var Is ADODB.Field Then var = CType(var, ADODB.Field).Value
            If var Is Nothing OrElse IsDBNull(var) OrElse (TypeOf var Is String AndAlso CStr(var) = "") Then
                cell.Value = Nothing
                Return
            End If
            Dim d As Double
            Select Case cell.Kind
                Case "int", "dec"
                    If Not TypeOf var Is String Then
                        cell.Value = CDbl(var)
                    ElseIf Double.TryParse(CStr(var), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then
                        cell.Value = d
                    Else
                        cell.Value = CStr(var)
                    End If
                Case "check"
                    cell.Value = If(Val(var.ToString()) <> 0 OrElse String.Equals(var.ToString(), "True", StringComparison.OrdinalIgnoreCase), "1", "0")
                Case "combo"
                    If TypeOf var Is String AndAlso (Array.IndexOf(cell.Items, var) >= 0 OrElse Not IsNumeric(var)) Then
                        cell.Value = CStr(var)
                    ElseIf CInt(var) >= 0 AndAlso CInt(var) < cell.Items.Length Then
                        cell.Value = cell.Items(CInt(var))
                    Else
                        cell.Value = Nothing
                    End If
                Case Else
                    cell.Value = CStr(var)
            End Select
        End Sub

        ' The current cell's value as a String: "" when blank, numbers in plain invariant form.
        Public ReadOnly Property Value As String
            Get
                Return Plain(Col, Row)
            End Get
        End Property

        Private Function Plain(col As Integer, row As Integer) As String
            Dim v = Data(At(col, row), col, row)
            If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.InvariantCulture)
            Return If(v Is Nothing, "", CStr(v))
        End Function

        Public Shadows Property Text As String
            Get
                Return Display(Col, Row)
            End Get
            Set(value As String)
                SetText(Col, Row, value)
            End Set
        End Property

        Public Sub ClearRange(col As Integer, row As Integer, col2 As Integer, row2 As Integer, dataOnly As Boolean)
            For r = Math.Max(row, 1) To Math.Min(row2, MaxRows)
                For k = Math.Max(col, 1) To Math.Min(col2, maxCols)
                    If At(k, r).Kind <> "sum" Then At(k, r).Value = Nothing
                Next
            Next
            If editing Then ShowInEditor()
            Changed()
        End Sub

        ' Lock, BackColor and TypeHAlign act on (Col,Row), or in BlockMode on Col..Col2 x Row..Row2; -1 means
        ' every column or row, and then also the rows added later. A label is left alone unless it is the one
        ' cell meant.
        Private Sub Format(change As Action(Of Cell))
            Dim c1 = Col, c2 = If(BlockMode, Col2, Col), r1 = Row, r2 = If(BlockMode, Row2, Row)
            If c1 = -1 OrElse c2 = -1 Then c1 = 1 : c2 = maxCols
            Dim allRows = r1 = -1 OrElse r2 = -1
            If allRows Then r1 = 1 : r2 = MaxRows
            Dim one = c1 = c2 AndAlso r1 = r2 AndAlso Not allRows
            For r = Math.Min(r1, r2) To Math.Max(r1, r2)
                For k = Math.Min(c1, c2) To Math.Max(c1, c2)
                    Dim cell = At(k, r)
                    If cell IsNot Nothing AndAlso (one OrElse cell.Kind <> "label") Then change(cell)
                Next
            Next
            For k = Math.Max(Math.Min(c1, c2), 0) To Math.Min(Math.Max(c1, c2), maxCols)
                If allRows AndAlso templates(k).Kind <> "label" Then change(templates(k))
            Next
            Changed()
        End Sub

        Public Property Lock As Boolean
            Get
                Dim cell = At(Col, Row)
                Return cell IsNot Nothing AndAlso cell.Locked
            End Get
            Set(value As Boolean)
                Format(Sub(cell) cell.Locked = value)
            End Set
        End Property

        Public Shadows Property BackColor As Color
            Get
                Dim cell = At(Col, Row)
                Return If(cell Is Nothing, Color.White, cell.Back)
            End Get
            Set(value As Color)
                Format(Sub(cell) cell.Back = Known(value))
            End Set
        End Property

        Public Property TypeHAlign As FPSpread.TypeHAlignConstants
            Get
                Dim cell = At(Col, Row)
                Return If(cell Is Nothing, 0, Math.Max(cell.Align, 0))
            End Get
            Set(value As FPSpread.TypeHAlignConstants)
                Format(Sub(cell) cell.Align = value)
            End Set
        End Property

        Public Property RowHidden As Boolean
            Get
                Return Hidden(Row)
            End Get
            Set(value As Boolean)
                For r = If(Row = -1, 1, Row) To If(Row = -1, MaxRows, Math.Min(Row, MaxRows))
                    If r >= 1 Then rows(r).Hidden = value
                Next
                Changed()
            End Set
        End Property

        ' Lowering drops rows; raising adds blank rows in each column's format.
        Public Property MaxRows As Integer
            Get
                Return rows.Count - 1
            End Get
            Set(value As Integer)
                value = Math.Max(value, 0)
                If rows.Count > value + 1 Then rows.RemoveRange(value + 1, rows.Count - value - 1)
                Do While rows.Count <= value
                    rows.Add(NewRow())
                Loop
                If editing AndAlso editRow > value Then EndEdit()
                curRow = Math.Max(1, Math.Min(curRow, value))
                selRow = curRow
                Changed()
            End Set
        End Property

        Public ReadOnly Property ActiveRow As Integer
            Get
                Return curRow
            End Get
        End Property

        Public ReadOnly Property ActiveCol As Integer
            Get
                Return curCol
            End Get
        End Property

        Public Sub SetActiveCell(col As Integer, row As Integer)
            MoveTo(col, row)
        End Sub

        Public Sub SetSelection(col As Integer, row As Integer, col2 As Integer, row2 As Integer)
            MoveTo(col, row)
            selCol = col2
            selRow = row2
        End Sub

        Private Sub MoveTo(col As Integer, row As Integer)
            EndEdit()
            curCol = Math.Max(1, col)
            curRow = Math.Max(1, row)
            selCol = curCol
            selRow = curRow
            EnsureVisible()
            Invalidate()
        End Sub

        Private Sub Changed()
            dirty = True
            Invalidate()
        End Sub

        ' ---- Geometry ----

        Private Sub Measure()
            If Not dirty Then Return
            dirty = False
            lineH = Font.Height + 5
            shown.Clear()
            For r = 1 To MaxRows
                If Not rows(r).Hidden Then shown.Add(r)
            Next
            Dim charW = CInt(Measurer.MeasureString("0000000000", Font).Width / 10)
            Dim free = ClientSize.Width - If(shown.Count * lineH > ClientSize.Height - lineH, vbar.Width, 0)
            Dim shares = 0
            ReDim colW(maxCols)
            For k = 1 To maxCols
                If widths(k) > 0 Then colW(k) = widths(k) * charW + 8 : free -= colW(k) Else shares += 1
            Next
            For k = 1 To maxCols
                If widths(k) = 0 Then colW(k) = Math.Max(free \ Math.Max(shares, 1), 4 * charW + 8)
            Next
            ' A label too long for its cell and the blank labels after it wraps, and its row grows.
            Dim total = 0
            For r = 0 To MaxRows
                rows(r).Height = lineH
                For k = 1 To maxCols
                    Dim cell = At(k, r)
                    If (cell.Kind = "label" OrElse r = 0) AndAlso cell.Value IsNot Nothing Then
                        Dim size = Measurer.MeasureString(CStr(cell.Value), Font, colW(k) - 4)
                        If Measurer.MeasureString(CStr(cell.Value), Font).Width + 4 > Room(k, r, maxCols + 1) Then rows(r).Height = Math.Max(rows(r).Height, Math.Min(CInt(size.Height) + 6, 5 * Font.Height + 6))
                    End If
                Next
                If r > 0 AndAlso Not rows(r).Hidden Then total += rows(r).Height
            Next
            headH = If(colHeads, rows(0).Height, 0)
            Dim page = ClientSize.Height - headH
            vbar.Visible = total > page
            If Not vbar.Visible Then vbar.Value = 0
            vbar.LargeChange = Math.Max(1, page \ lineH - 1)
            vbar.Maximum = Math.Max(0, shown.Count - 1)
            hbar.Visible = colW.Sum() > ClientSize.Width - If(vbar.Visible, vbar.Width, 0)
            hbar.LargeChange = 1
            hbar.Maximum = Math.Max(0, maxCols - 1)
            If Not hbar.Visible Then hbar.Value = 0
        End Sub

        ' The width of cell (col,row) with the blank labels after it, up to column before.
        Private Function Room(col As Integer, row As Integer, before As Integer) As Integer
            Dim width = colW(col)
            Dim k = col + 1
            Do While row > 0 AndAlso k < before AndAlso At(k, row).Kind = "label" AndAlso At(k, row).Value Is Nothing
                width += colW(k)
                k += 1
            Loop
            Return width
        End Function

        ' The columns and rows on screen as {number, position, size}, headers included.
        Private Function ScreenCols() As List(Of Integer())
            Measure()
            Dim list As New List(Of Integer())
            Dim x = 0
            For k = hbar.Value + 1 To maxCols
                If x >= ClientSize.Width Then Exit For
                list.Add({k, x, colW(k)})
                x += colW(k)
            Next
            Return list
        End Function

        Private Function ScreenRows() As List(Of Integer())
            Measure()
            Dim list As New List(Of Integer())
            If colHeads Then list.Add({0, 0, headH})
            Dim y = headH
            For i = vbar.Value To shown.Count - 1
                If y >= ClientSize.Height Then Exit For
                list.Add({shown(i), y, rows(shown(i)).Height})
                y += rows(shown(i)).Height
            Next
            Return list
        End Function

        Private Function CellBox(col As Integer, row As Integer) As Rectangle
            Dim c = ScreenCols().Find(Function(k) k(0) = col)
            Dim r = ScreenRows().Find(Function(k) k(0) = row)
            If c Is Nothing OrElse r Is Nothing Then Return Rectangle.Empty
            Return New Rectangle(c(1), r(1), c(2), r(2))
        End Function

        Private Sub EnsureVisible()
            Measure()
            Dim i = shown.IndexOf(curRow)
            If i >= 0 AndAlso i < vbar.Value Then vbar.Value = i
            Do While i > vbar.Value AndAlso headH + Enumerable.Range(vbar.Value, i - vbar.Value + 1).Sum(Function(n) rows(shown(n)).Height) > ClientSize.Height - If(hbar.Visible, hbar.Height, 0)
                vbar.Value += 1
            Loop
            If curCol > maxCols Then Return
            If curCol - 1 < hbar.Value Then hbar.Value = curCol - 1
            Do While curCol - 1 > hbar.Value AndAlso Enumerable.Range(hbar.Value + 1, curCol - hbar.Value).Sum(Function(k) colW(k)) > ClientSize.Width - If(vbar.Visible, vbar.Width, 0)
                hbar.Value += 1
            Loop
        End Sub

        ' ---- Drawing and printing ----

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.Clear(MyBase.BackColor)
            DrawSheet(e.Graphics, ScreenCols(), ScreenRows(), True)
        End Sub

        Private Function HeadText(col As Integer) As String
            Return If(Display(col, 0) <> "", Display(col, 0), If(col > 26, ChrW(64 + (col - 1) \ 26), "") & ChrW(65 + (col - 1) Mod 26))
        End Function

        Private Sub DrawSheet(g As Graphics, cols As List(Of Integer()), rws As List(Of Integer()), onScreen As Boolean)
            For Each r In rws
                For Each c In cols
                    Dim box As New Rectangle(c(1), r(1), c(2), r(2))
                    Dim cell = At(c(0), r(0))
                    Using fill As New SolidBrush(BackOf(cell, r(0), onScreen))
                        g.FillRectangle(fill, box)
                    End Using
                    g.DrawLine(Pens.Silver, box.Right - 1, box.Top, box.Right - 1, box.Bottom - 1)
                    g.DrawLine(Pens.Silver, box.Left, box.Bottom - 1, box.Right - 1, box.Bottom - 1)
                    If r(0) > 0 AndAlso cell.Kind = "check" Then
                        ControlPaint.DrawCheckBox(g, New Rectangle(box.X + (box.Width - 13) \ 2, box.Y + (box.Height - 13) \ 2, 13, 13), If(CStr(cell.Value) = "1", ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                    End If
                    If onScreen AndAlso r(0) > 0 AndAlso cell.Kind = "combo" AndAlso Not cell.Locked Then
                        ControlPaint.DrawComboButton(g, New Rectangle(box.Right - 15, box.Y + 1, 13, box.Height - 3), ButtonState.Flat)
                    End If
                Next
            Next
            Using format As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
                For Each r In rws
                    For i = 0 To cols.Count - 1
                        Dim c = cols(i)
                        Dim cell = At(c(0), r(0))
                        Dim text = If(r(0) = 0, HeadText(c(0)), Display(c(0), r(0)))
                        If text = "" OrElse (cell.Kind = "check" AndAlso r(0) > 0) Then Continue For
                        Dim box As New Rectangle(c(1), r(1), c(2), r(2))
                        If cell.Kind = "label" AndAlso r(0) > 0 Then
                            box.Width = Room(c(0), r(0), cols(cols.Count - 1)(0) + 1)
                            If box.Width > c(2) Then
                                Using fill As New SolidBrush(BackOf(cell, r(0), onScreen))
                                    g.FillRectangle(fill, box.X, box.Y, box.Width - 1, box.Height - 1)
                                End Using
                            End If
                        End If
                        Dim align = If(r(0) = 0, 2, cell.Align)
                        If align < 0 Then align = If("int dec sum".Contains(cell.Kind), 1, If(cell.Kind = "mark", 2, 0))
                        format.Alignment = {StringAlignment.Near, StringAlignment.Far, StringAlignment.Center}(align)
                        format.FormatFlags = If(cell.Kind = "label" OrElse r(0) = 0, 0, StringFormatFlags.NoWrap)
                        Dim ink = If(onScreen AndAlso isList AndAlso r(0) = curRow, SystemColors.HighlightText, ForeColor)
                        Using brush As New SolidBrush(ink)
                            g.DrawString(text, Font, brush, New RectangleF(box.X + 2, box.Y + 1, box.Width - 5, box.Height - 2), format)
                        End Using
                    Next
                Next
            End Using
            If onScreen AndAlso Not isList Then
                Dim a = CellBox(curCol, curRow), b = CellBox(selCol, selRow)
                If Not a.IsEmpty Then
                    Using pen As New Pen(Color.Black, 2)
                        g.DrawRectangle(pen, Rectangle.Union(a, If(b.IsEmpty, a, b)))
                    End Using
                End If
            End If
        End Sub

        Private Function BackOf(cell As Cell, row As Integer, onScreen As Boolean) As Color
            If row = 0 Then Return SystemColors.Control
            If onScreen AndAlso isList AndAlso row = curRow Then Return SystemColors.Highlight
            Return cell.Back
        End Function

        ' Prints the visible rows on the default printer, the header and margins (twips) as set, scaled down to
        ' the page width. With no printer it gives False.
        Public Function PrintSheet(Optional flags As Object = Nothing) As Boolean
            Measure()
            Dim cols As New List(Of Integer())
            Dim x = 0
            For k = 1 To maxCols
                cols.Add({k, x, colW(k)})
                x += colW(k)
            Next
            Dim nextRow = 0
            Using doc As New PrintDocument
                AddHandler doc.PrintPage,
                    Sub(sender, e)
                        Dim area = e.MarginBounds
                        Dim top = If(PrintHeader <> "", Font.Height * 2, 0)
                        Dim scale = Math.Min(1.0F, CSng(area.Width / Math.Max(x, 1)))
                        Dim page As New List(Of Integer())
                        Dim y = 0
                        If colHeads Then page.Add({0, 0, headH}) : y = headH
                        Do While nextRow < shown.Count AndAlso (top + y + rows(shown(nextRow)).Height) * scale <= area.Height
                            page.Add({shown(nextRow), y, rows(shown(nextRow)).Height})
                            y += rows(shown(nextRow)).Height
                            nextRow += 1
                        Loop
                        ' The page is drawn on a picture first: under Mono, text drawn straight on a printer page lands
                        ' in the wrong place.
                        Using picture As New Bitmap(Math.Max(x, 1) * 3, Math.Max(top + y, 1) * 3), g = Graphics.FromImage(picture)
                            g.Clear(Color.White)
                            g.ScaleTransform(3, 3)
                            If PrintHeader <> "" Then g.DrawString(PrintHeader, Font, Brushes.Black, 0, 0)
                            g.TranslateTransform(0, top)
                            DrawSheet(g, cols, page, False)
                            e.Graphics.DrawImage(picture, area.X, area.Y, x * scale, (top + y) * scale)
                        End Using
                        e.HasMorePages = nextRow < shown.Count AndAlso page.Count > If(colHeads, 1, 0)
                    End Sub
                Try
                    doc.DefaultPageSettings.Landscape = PrintOrientation = FPSpread.PrintOrientationConstants.PrintOrientationLandscape
                    If PrintMarginLeft > 0 Then doc.DefaultPageSettings.Margins.Left = PrintMarginLeft * 100 \ 1440
                    If PrintMarginTop > 0 Then doc.DefaultPageSettings.Margins.Top = PrintMarginTop * 100 \ 1440
                    doc.Print()
                    Return True
                Catch ex As InvalidPrinterException
                    Return False
                End Try
            End Using
        End Function

        ' Writes the sheet (with its column headers when they show) to an .xls; on failure the reason goes to
        ' the log file and the answer is False.
        Public Function ExportToExcel(fileName As String, sheetName As String, logFileName As String) As Boolean
            Try
                Dim book As New NPOI.HSSF.UserModel.HSSFWorkbook()
                Dim sheet = book.CreateSheet(If(sheetName = "", "Sheet1", sheetName))
                Dim first = If(colHeads, 0, 1)
                For r = first To MaxRows
                    Dim line = sheet.CreateRow(r - first)
                    For k = 1 To maxCols
                        Dim v = Data(At(k, r), k, r)
                        If TypeOf v Is Double Then
                            line.CreateCell(k - 1).SetCellValue(CDbl(v))
                        ElseIf v IsNot Nothing Then
                            line.CreateCell(k - 1).SetCellValue(CStr(v))
                        End If
                    Next
                Next
                Using file = IO.File.Create(fileName)
                    book.Write(file)
                End Using
                Return True
            Catch ex As Exception
                Try
                    IO.File.AppendAllText(logFileName, Now & " " & ex.Message & Environment.NewLine)
                Catch
                End Try
                Return False
            End Try
        End Function

        ' ---- The user: keys, mouse, editing ----

        Private Function Editable(cell As Cell) As Boolean
            Return cell IsNot Nothing AndAlso Not isList AndAlso Not cell.Locked AndAlso cell.Kind <> "label" AndAlso cell.Kind <> "sum"
        End Function

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Return Array.IndexOf({Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Enter}, keyData) >= 0 OrElse MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            RaiseEvent KeyDownEvent(Me, New _DSpreadEvents_KeyDownEvent())
            Select Case e.KeyCode
                Case Keys.Up : StepRow(-1)
                Case Keys.Down : StepRow(1)
                Case Keys.Left : If Not isList Then MoveTo(Math.Max(1, curCol - 1), curRow)
                Case Keys.Right : If Not isList Then MoveTo(Math.Min(maxCols, curCol + 1), curRow)
                Case Keys.Enter : MoveNext()
                Case Keys.F2 : BeginEdit(Plain(curCol, curRow), False)
                Case Else : Return
            End Select
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            RaiseEvent KeyPressEvent(Me, New _DSpreadEvents_KeyPressEvent())
            Dim cell = At(curCol, curRow)
            If Not Editable(cell) OrElse Hidden(curRow) Then Return
            If cell.Kind = "check" Then
                If e.KeyChar = " "c Then Toggle(cell)
            ElseIf e.KeyChar = ChrW(8) OrElse Not Char.IsControl(e.KeyChar) Then
                BeginEdit(If(e.KeyChar = ChrW(8), "", e.KeyChar.ToString()), True)
            End If
            e.Handled = True
        End Sub

        Private Function Hidden(row As Integer) As Boolean
            Return row >= 1 AndAlso row <= MaxRows AndAlso rows(row).Hidden
        End Function

        ' Up or down to the next row that shows.
        Private Sub StepRow(stepBy As Integer)
            Measure()
            Dim i = If(stepBy > 0, shown.FindIndex(Function(r) r > curRow), shown.FindLastIndex(Function(r) r < curRow))
            If i >= 0 Then MoveTo(curCol, shown(i))
        End Sub

        ' Enter goes on to the next cell the user can change, row by row.
        Private Sub MoveNext()
            Dim total = MaxRows * maxCols
            Dim start = (curRow - 1) * maxCols + curCol - 1
            For i = 1 To total
                Dim p = (start + i) Mod total
                Dim r = p \ maxCols + 1, k = p Mod maxCols + 1
                If Not rows(r).Hidden AndAlso Editable(At(k, r)) Then MoveTo(k, r) : Return
            Next
        End Sub

        Private Sub Toggle(cell As Cell)
            cell.Value = If(CStr(cell.Value) = "1", "0", "1")
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            EndEdit()
            RaiseEvent MouseDownEvent(Me, New _DSpreadEvents_MouseDownEvent())
            Dim c = ScreenCols().Find(Function(k) e.X >= k(1) AndAlso e.X < k(1) + k(2))
            Dim r = ScreenRows().Find(Function(k) e.Y >= k(1) AndAlso e.Y < k(1) + k(2))
            If c Is Nothing OrElse r Is Nothing Then Return
            If r(0) = 0 Then
                If sortable Then Sort(c(0))
                Return
            End If
            MoveTo(c(0), r(0))
            Dim cell = At(curCol, curRow)
            If e.Button = MouseButtons.Left AndAlso Editable(cell) AndAlso cell.Kind = "check" Then Toggle(cell)
            If e.Button = MouseButtons.Left AndAlso Editable(cell) AndAlso cell.Kind = "combo" Then BeginEdit("", False)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            If CellBox(curCol, curRow).Contains(e.Location) Then RaiseEvent ClickEvent(Me, New _DSpreadEvents_ClickEvent())
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            If CellBox(curCol, curRow).Contains(e.Location) Then BeginEdit(Plain(curCol, curRow), False)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            vbar.Value = Math.Max(0, Math.Min(vbar.Maximum - vbar.LargeChange + 1, vbar.Value - Math.Sign(e.Delta) * 3))
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            EndEdit()
            Changed()
        End Sub

        ' A header click sorts the rows by that column, the other way round on a second click; the active row
        ' goes with its record.
        Private Sub Sort(col As Integer)
            Dim order = Enumerable.Range(1, MaxRows).ToList()
            Dim sign = If(sortedCol = col, -1, 1)
            order.Sort(Function(a, b)
                           Dim x = Data(At(col, a), col, a), y = Data(At(col, b), col, b), n As Integer
                           If x Is Nothing OrElse y Is Nothing Then
                               n = (x Is Nothing).CompareTo(y Is Nothing)
                           ElseIf IsNumeric(x) AndAlso IsNumeric(y) Then
                               n = CDbl(x).CompareTo(CDbl(y))
                           Else
                               n = String.Compare(CStr(x), CStr(y), StringComparison.CurrentCultureIgnoreCase)
                           End If
                           Return If(n = 0, a.CompareTo(b), sign * n)
                       End Function)
            Dim sorted = order.Select(Function(i) rows(i)).ToList()
            If curRow <= MaxRows Then curRow = sorted.IndexOf(rows(curRow)) + 1
            selRow = curRow
            rows.RemoveRange(1, MaxRows)
            rows.AddRange(sorted)
            sortedCol = If(sign = 1, col, 0)
            Changed()
        End Sub

        ' Typing replaces the value (typed), F2 and a double click edit it; the editor stores every change at
        ' once and raises EditChange.
        Private Sub BeginEdit(text As String, typed As Boolean)
            Dim cell = At(curCol, curRow)
            If Not Editable(cell) OrElse cell.Kind = "check" OrElse (typed AndAlso cell.Kind <> "combo" AndAlso Not Fits(cell, text)) Then Return
            EnsureVisible()
            editing = True
            editCol = curCol
            editRow = curRow
            Dim box = CellBox(editCol, editRow)
            If cell.Kind = "combo" Then
                quiet = True
                chooser.Items.Clear()
                chooser.Items.AddRange(cell.Items)
                chooser.SelectedIndex = Array.IndexOf(cell.Items, cell.Value)
                quiet = False
                chooser.Bounds = box
                chooser.Visible = True
                chooser.Focus()
                chooser.DroppedDown = True
                Return
            End If
            quiet = True
            editor.Text = text
            lastGood = text
            quiet = False
            editor.TextAlign = If(cell.Kind = "int" OrElse cell.Kind = "dec", HorizontalAlignment.Right, HorizontalAlignment.Left)
            editor.Bounds = New Rectangle(box.X + 2, box.Y + (box.Height - editor.Height) \ 2, box.Width - 5, editor.Height)
            editor.Visible = True
            editor.Focus()
            editor.SelectionStart = text.Length
            If typed Then editor_TextChanged(editor, EventArgs.Empty)
        End Sub

        Private Sub EndEdit()
            If Not editing Then Return
            editing = False
            Dim focused = editor.Focused OrElse chooser.Focused
            editor.Visible = False
            chooser.Visible = False
            If focused Then Focus()
            Invalidate()
        End Sub

        ' A code write to the cell being edited shows in the editor.
        Private Sub ShowInEditor()
            quiet = True
            If editor.Visible Then
                lastGood = Plain(editCol, editRow)
                editor.Text = lastGood
                editor.SelectionStart = lastGood.Length
            Else
                chooser.SelectedIndex = Array.IndexOf(At(editCol, editRow).Items, At(editCol, editRow).Value)
            End If
            quiet = False
        End Sub

        Private Function Fits(cell As Cell, text As String) As Boolean
            Dim d As Double
            Select Case cell.Kind
                Case "int"
                    Return Regex.IsMatch(text, If(cell.Min < 0, "^-?\d*$", "^\d*$")) AndAlso Not (Double.TryParse(text, d) AndAlso (d > cell.Max OrElse d < Math.Min(cell.Min, 0)))
                Case "dec"
                    Return Regex.IsMatch(text, "^-?\d*(\.\d{0," & cell.Places & "})?$")
                Case "mark"
                    Return text.Length <= 1
                Case Else
                    Return text.Length <= cell.Max
            End Select
        End Function

        Private Sub editor_TextChanged(sender As Object, e As EventArgs) Handles editor.TextChanged
            If quiet OrElse Not editing Then Return
            Dim cell = At(editCol, editRow)
            If Not Fits(cell, editor.Text) Then
                quiet = True
                editor.Text = lastGood
                editor.SelectionStart = lastGood.Length
                quiet = False
                Return
            End If
            lastGood = editor.Text
            Dim d As Double
            Store(cell, If(cell.Kind <> "int" AndAlso cell.Kind <> "dec" OrElse Double.TryParse(editor.Text, NumberStyles.Float, CultureInfo.InvariantCulture, d), editor.Text, Nothing))
            Changed()
            RaiseEvent EditChange(Me, New _DSpreadEvents_EditChangeEvent())
        End Sub

        Private Sub editor_KeyDown(sender As Object, e As KeyEventArgs) Handles editor.KeyDown, chooser.KeyDown
            If chooser.DroppedDown Then Return
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Escape, Keys.Up, Keys.Down
                    EndEdit()
                    OnKeyDown(e)
                    e.SuppressKeyPress = True
                Case Else
                    RaiseEvent KeyDownEvent(Me, New _DSpreadEvents_KeyDownEvent())
            End Select
        End Sub

        Private Sub editor_KeyPress(sender As Object, e As KeyPressEventArgs) Handles editor.KeyPress
            RaiseEvent KeyPressEvent(Me, New _DSpreadEvents_KeyPressEvent())
        End Sub

        Private Sub chooser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles chooser.SelectedIndexChanged
            If quiet OrElse Not editing Then Return
            Store(At(editCol, editRow), chooser.SelectedItem)
            Changed()
            RaiseEvent EditChange(Me, New _DSpreadEvents_EditChangeEvent())
        End Sub

        Private Sub editor_Leave(sender As Object, e As EventArgs) Handles editor.Leave, chooser.Leave
            EndEdit()
        End Sub

        Private Sub bar_ValueChanged(sender As Object, e As EventArgs) Handles vbar.ValueChanged, hbar.ValueChanged
            EndEdit()
            Invalidate()
        End Sub
    End Class
End Namespace

''' <summary>
''' Captures quantities for four CountryCD codes, 181 to 184, in spreadsheet rows 4 to 7 of one
''' school's annual survey, and checks their grand total. Load fills the grid from tbl_AnnexureA
''' through GetAnnexure. Any edit marks Save yellow and recomputes the total cell at column 5, row 7
''' from these rows plus stored codes up to 180. Save first runs Audit against the male and female
''' grand totals, then, if the button is yellow, rewrites the stored rows and reloads the grid. The
''' global EMIS number, capture code and year key every query.
''' </summary>
Public Class frmAnnexure4
    ''' <summary>
    ''' Holds the stored sum over all codes for this school, capture and year from the last
    ''' GetAnnexure; it is 0 when that sum is null.
    ''' </summary>
    Private Property all_totals As Integer
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        ' Leaves only when CheckSaveButton returns True; otherwise the form stays open.
        If modCentralRoutines.CheckSaveButton(cmdSave, Me) = True Then

            frmAnnexure3.Show()
            Dispose()
        End If
    End Sub

    Private Sub cmdMainMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMainMenu.Click
        If modCentralRoutines.CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Dispose()
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim msg As String
        ' Audit runs on every click, even with nothing unsaved, so a mismatch is always reported
        ' first.
        If Audit() = False Then
            msg = "The TOTALS in Annexure A MUST EQUAL the total number of students reported on in Table 2.4"
            Call UserMessage(msg)
            Me.Cursor = Cursors.Default
        Else
            ' Yellow is set only by grid_EditChange, so an unedited form skips the write.
            If cmdSave.BackColor <> Color.Yellow Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            SaveAnnexure()
            ' Reloading shows what was stored, so blank or zero cells come back empty.
            GetAnnexure()
            Me.Cursor = Cursors.Default
            cmdSave.BackColor = System.Windows.Forms.Control.DefaultBackColor
        End If
    End Sub

    Private Sub SaveAnnexure()

        Dim strsql As String
        Dim rowIndex As Integer = 0
        Dim countryCD As Integer = 0, quantity As Integer = 0
        Dim sQuantity As String = ""

        OpenCon()
        ' Clears every stored code above 180 for this school, capture and year before reinserting,
        ' so a cell emptied since the last save loses its row.
        strsql = "Delete * from tbl_AnnexureA where NatEmis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear = " & gYear & " and CountryCD > 180"
        cn.Execute(strsql)

        For rowIndex = 4 To 7
            grid.Row = rowIndex
            grid.Col = 2  'quantity column

            sQuantity = grid.Value.ToString

            ' A blank or non-numeric cell fails to parse and leaves quantity at 0, so no row is
            ' inserted for it.
            Integer.TryParse(sQuantity, quantity) 'convert string to integer
            If quantity <> 0 Then
                'get Country and quantity and send to SA..

                countryCD = rowIndex + 177

                OpenCon()

                ' The code is the row plus 177; for example, 12 typed in row 5 is stored as
                ' CountryCD 182 with Quantity 12.
                strsql = "Insert into tbl_AnnexureA(NatEmis,ProvinceCD,CaptureCD,CountryCD,DataYear,Quantity)VALUES(" & _
                                gEmisnumber & "," & _
                                gProvCD & "," & _
                                gcaptureCD & "," & _
                                countryCD & "," & _
                                gYear & "," & _
                                quantity & ")"
                cn.Execute(strsql)
                CloseCon()
            End If
        Next
    End Sub

    Private Sub frmAnnexure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ") - Annexure B (ZIM - ZZZ)"
        GetAnnexure()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub grid_EditChange(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles grid.EditChange
        Dim sSQL As String
        Dim quantity As Integer = 0
        Dim otherPagesTotal As Integer = 0
        Dim totalRS As ADODB.Recordset

        ' Marks unsaved changes; cmdSave_Click writes only while the button is yellow.
        cmdSave.BackColor = Color.Yellow
        Dim totaltxt As Object = Nothing

        'add up the grid's entry cells

        For rowIndex = 4 To 7
            ' Blank or non-numeric cells add nothing to the running sum.
            grid.GetText(2, rowIndex, totaltxt)
            If IsNumeric(totaltxt) Then
                quantity += CType(totaltxt, Integer)
            End If
        Next

        ' Adds the stored quantities for codes up to 180, so the total cell covers the whole
        ' annexure and not just this page.
        sSQL = "Select sum(Quantity) from tbl_AnnexureA " & _
                        "where NatEMIS = " & gEmisnumber & " and " & _
                        "CaptureCD = " & gcaptureCD & " and " & _
                        "CountryCD <= 180 and DataYear = " & gYear

        totalRS = New ADODB.Recordset
        OpenCon()
        totalRS.Open(sSQL, cn)

        ' Only the first row is read, and a null sum counts as 0.
        While Not totalRS.EOF
            If Not IsDBNull(totalRS.Fields("Expr1000").Value) Then
                otherPagesTotal = CType(totalRS.Fields("Expr1000").Value.ToString, Integer)
            Else
                otherPagesTotal = 0
            End If
            Exit While
        End While
        totalRS.Close()
        CloseCon()
        quantity += otherPagesTotal
        ' For example, cells holding 3, 5 and 2, with 40 stored for the other codes, put 50 in
        ' column 5, row 7.
        grid.SetText(5, 7, quantity)
    End Sub

    Private Sub GetAnnexure()

        Dim tb As ADODB.Recordset
        Dim totals As ADODB.Recordset
        Dim rowIndex As Integer
        Dim countryCD As Integer
        Dim sSQL As String
        Dim sSQLTotals As String

        ' Clears the entry cells and column 5 from row 4 to 33 so values from a previous load do
        ' not linger.
        grid.ClearRange(2, 4, 2, 7, True)
        grid.ClearRange(5, 4, 5, 33, True)

        tb = New ADODB.Recordset
        totals = New ADODB.Recordset

        sSQL = "SELECT * from tbl_AnnexureA " & _
"Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and CountryCD > 180 and " & _
"DataYear =" & gYear & " and ProvinceCD =" & gProvCD

        sSQLTotals = "Select sum(Quantity) from tbl_AnnexureA " & _
        "where NatEMIS = " & gEmisnumber & " and " & _
        "CaptureCD = " & gcaptureCD & " and " & _
        "DataYear = " & gYear

        OpenCon()
        tb.Open(sSQL, cn)

        While Not tb.EOF
            countryCD = CType(tb.Fields("CountryCD").Value.ToString, Integer)
            ' Only codes 181 to 184 have rows here; this check keeps rowIndex within 4 to 7.
            If countryCD < 181 Then
                tb.MoveNext()
                Continue While
            ElseIf countryCD > 184 Then
                tb.MoveNext()
                Continue While
            End If
            rowIndex = CType(tb.Fields("CountryCD").Value.ToString, Integer) - 177
            ' Zero quantities stay blank in the grid.
            If tb.Fields("Quantity").Value.ToString = "0" Then
                tb.MoveNext()
                Continue While
            End If
            grid.SetText(2, rowIndex, tb.Fields("Quantity").Value.ToString)
            tb.MoveNext()
        End While
        tb.Close()
        CloseCon()

        OpenCon()
        totals.Open(sSQLTotals, cn)

        While Not totals.EOF
            ' Shows the stored grand total over every code, replacing whatever the edit handler
            ' last computed.
            grid.SetText(5, 7, totals.Fields("Expr1000").Value.ToString)
            If Not IsDBNull(totals.Fields("Expr1000").Value) Then
                all_totals = CType(totals.Fields("Expr1000").Value.ToString, Integer)
            Else
                all_totals = 0
            End If
            Exit While
        End While
        totals.Close()
        CloseCon()

    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click

        grid.PrintHeader = "TVET College " & g_CentreName & ": " & gEmisnumber.ToString
        grid.PrintMarginTop = 530
        grid.PrintMarginLeft = 490
        grid.PrintSheet()

    End Sub

    Private Function Audit() As Boolean
        Dim vStr As Object
        Dim total As Integer
        ' Calls SetTotals_2p3 before comparing against Grand_total_females and Grand_total_males.
        SetTotals_2p3()

        vStr = Nothing

        ' Reads the total cell; for example, 120 passes only when the two grand totals add to 120,
        ' such as 70 females and 50 males.
        grid.GetText(5, 7, vStr)
        ' A blank total cell counts as 0.
        total = Val(vStr)
        'audit checks
        'Totals on annexure B in Table 2.3 
        If total <> (Grand_total_females + Grand_total_males) Then
            Return False
        End If

        Return True
    End Function


End Class

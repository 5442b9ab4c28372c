Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports ADODB
Public Class frmAnnexure3
	''' <summary>
	''' Set by GetAnnexure to the summed Quantity of every tbl_AnnexureA row for this school,
	''' capture and year, or to 0 when that sum is null.
	''' </summary>
	Private Property all_totals() As Integer

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click

		' The form only moves on when CheckSaveButton returns True. It then shows the other form
		' and disposes this one.
		If CheckSaveButton(Me.cmdSave, Me) = True Then
			frmAnnexure2.Show()
			Me.Dispose()
		End If

	End Sub
	Private Sub cmdMainMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMainMenu.Click

		If CheckSaveButton(Me.cmdSave, Me) = True Then
			frmSelectSchool.Show()
			Me.Dispose()
		End If

	End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

		'save changes if any

        If Audit() = False Then
            UserMessage("The TOTALS in Annexure A MUST EQUAL the total number of students reported on in Table 2.4")
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

		' Yellow marks unsaved edits, which grid_EditChange sets. After saving, the grid is
		' reloaded from the database and the button colour goes back to normal.
		If cmdSave.BackColor = System.Drawing.Color.Yellow Then
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			SaveAnnexure()
			GetAnnexure()
			Me.Cursor = System.Windows.Forms.Cursors.Default
			cmdSave.BackColor = System.Windows.Forms.Control.DefaultBackColor
		End If

	End Sub
	Private Sub SaveAnnexure()

		Dim row As Integer
		Dim countryCD1 As Integer
		Dim countryCD2 As Integer
		Dim strQTY1 As String
		Dim strQTY2 As String
		Dim nQTY1 As Integer
		Dim nQTY2 As Integer

		'delete all Annexure B data from database
		OpenCon()
		' Only rows with country codes above 120 belong to this grid. Codes of 120 and below are
		' left alone, and SaveAnnexure then reinserts the whole grid.
		cn.Execute("Delete * from tbl_AnnexureA where NatEmis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear = " & gYear & " and CountryCD > 120")
		CloseCon()

		strQTY1 = ""
		strQTY2 = ""
		countryCD1 = 0
		countryCD2 = 0
		nQTY1 = 0
		nQTY2 = 0

		' Rows 4 to 28 map to country codes by a fixed offset. Column 2 uses row + 117, so row 4
		' is 121 and row 28 is 145. Column 5 uses row + 142, so row 4 is 146 and row 27 is 169.
		row = 4
		Do Until row > 28

			grid.Row = row
			grid.Col = 2
			strQTY1 = grid.Value.ToString

			' A blank or non-numeric cell leaves the quantity at 0, and a zero quantity is never
			' inserted.
			Integer.TryParse(strQTY1, nQTY1)

			grid.Col = 5
			strQTY2 = grid.Value.ToString

			Integer.TryParse(strQTY2, nQTY2)

			If nQTY1 <> 0 Then

				countryCD1 = row + 117

				OpenCon()
				cn.Execute("Insert into tbl_AnnexureA(NatEmis,ProvinceCD,CaptureCD,CountryCD,DataYear,Quantity)VALUES(" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & "," & countryCD1 & "," & gYear & "," & nQTY1 & ")")
				CloseCon()

			End If

			' Row 28 of column 5 is the grand total cell, not a country, so it is never saved.
			If row <> 28 Then

				If nQTY2 <> 0 Then

					countryCD2 = row + 142

					OpenCon()
					cn.Execute("Insert into tbl_AnnexureA(NatEmis,ProvinceCD,CaptureCD,CountryCD,DataYear,Quantity)VALUES(" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & "," & countryCD2 & "," & gYear & "," & nQTY2 & ")")
					CloseCon()

				End If

			End If


			row = row + 1
		Loop

	End Sub
	Private Sub GetAnnexure()

		Dim row As Integer

		Dim rsB As New Recordset
        Dim rsTotal As New Recordset

		Dim SQL_B As String
        Dim SQL_total As String
		Dim countryCD As Integer

		' Clearing both columns includes the total cell in row 28, so values from a previous load
		' cannot linger.
		grid.ClearRange(2, 4, 2, 28, True)
		grid.ClearRange(5, 4, 5, 28, True)

		SQL_B = "SELECT * from tbl_AnnexureA Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and CountryCD > 120 and DataYear =" & gYear & " and ProvinceCD =" & gProvCD

		' This sum has no CountryCD filter, so it covers codes both above and at or below 120.
		SQL_total = "Select sum(Quantity) from tbl_AnnexureA where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear = " & gYear

		OpenCon()
		rsB.Open(SQL_B, cn)
        While rsB.EOF <> True
            countryCD = CInt(rsB.Fields("CountryCD").Value.ToString)
            ' This reverses the save mapping. For example, code 150 lies in 146 to 169, so it goes
            ' to column 5, row 150 - 142 = 8. Codes outside both ranges are ignored.
            If countryCD >= 121 And countryCD <= 145 Then
                row = CInt(rsB.Fields("CountryCD").Value.ToString) - 117

                ' A stored quantity of "0" is skipped, so its cell stays blank.
                If CStr(rsB.Fields("Quantity").Value.ToString) = "0" Then
                    GoTo nextrec
                End If

                grid.SetText(2, row, rsB.Fields("Quantity").Value.ToString)
            ElseIf countryCD >= 146 And countryCD <= 169 Then
                row = CInt(rsB.Fields("CountryCD").Value.ToString) - 142

                If CStr(rsB.Fields("Quantity").Value.ToString) = "0" Then
                    GoTo nextrec
                End If

                grid.SetText(5, row, rsB.Fields("Quantity").Value.ToString)
            End If
nextrec:
            rsB.MoveNext()
        End While
        rsB.Close()
        CloseCon()

        'get grand total
        OpenCon()
        rsTotal.Open(SQL_total, cn)

        Do While rsTotal.EOF <> True
            ' The unaliased sum is read by its generated column name. Only the first record is
            ' used, and Exit Do ends the loop.
            grid.SetText(5, 28, rsTotal.Fields("Expr1000").Value.ToString)

            If IsDBNull(rsTotal.Fields("Expr1000").Value) = False Then
                all_totals = CInt(rsTotal.Fields("Expr1000").Value.ToString)
            Else
                all_totals = 0
            End If

            Exit Do
        Loop
        rsTotal.Close()
        CloseCon()

		Exit Sub

	End Sub
	Private Sub frmAnnexure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Me.Text = gYear.ToString & " " & gInstType & " Annual Survey (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ") - Annexure B (PHL - ZWE)"

		GetAnnexure()

	End Sub
	''' <summary>
	''' Every keystroke recomputes the displayed grand total in column 5, row 28. It adds column 2
	''' rows 4 to 28, column 5 rows 4 to 27, and the saved total for codes of 120 and below.
	''' </summary>
	Private Sub grid_EditChange(ByVal eventSender As System.Object, ByVal eventArgs As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles grid.EditChange

		'totals are added in the database for this grid
		'therefore grid totals must be calculated here
		'for display purposes only and no saving is necessary
		'see other forms to see how columns only in spreadsheet (and not in database) can be saved and totals calculated

		cmdSave.BackColor = System.Drawing.Color.Yellow

		Dim gridTotal As Integer
		Dim GrandTotal As Integer
		Dim col2Row As Byte
		Dim col5Row As Byte

        Dim col2Value As Object

		Dim SQL_totals As String
        Dim rsTotals As New Recordset

		' column 2 total
		col2Row = 4

		gridTotal = 0
		GrandTotal = 0

        'add up column 2

		Do
            col2Value = Nothing

            grid.GetText(2, col2Row, col2Value)
            ' CInt of Nothing is 0, so empty cells add nothing to the total.
            gridTotal = gridTotal + CInt(col2Value)

            col2Row = col2Row + 1

        Loop While col2Row <= 28


        'add column 5, above the grand total cell
        col5Row = 4
        Do
            Dim col5Value As Object
            col5Value = Nothing


            grid.GetText(5, col5Row, col5Value)

            gridTotal = gridTotal + CInt(col5Value)

            col5Row = col5Row + 1

        Loop While col5Row <= 27

        'get grand total
        SQL_totals = "Select sum(Quantity) from tbl_AnnexureA where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and CountryCD <= 120 and DataYear = " & gYear
        ' The query counts only codes of 120 and below. The grid's own rows come from the live
        ' cells, so unsaved edits are included and stale saved values for those rows are not
        ' counted twice. For example, a grid sum of 10 and a database sum of 40 shows 50.
        OpenCon()
        rsTotals.Open(SQL_totals, cn)

        Do While rsTotals.EOF <> True
            If IsDBNull(rsTotals.Fields("Expr1000").Value) = False Then
                GrandTotal = CInt(rsTotals.Fields("Expr1000").Value.ToString)
            Else
                GrandTotal = 0
            End If

            Exit Do
        Loop
        rsTotals.Close()
        CloseCon()

		GrandTotal = GrandTotal + gridTotal

		grid.SetText(5, 28, GrandTotal)


	End Sub
	Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click

		' The header and margins apply only to this printout of the sheet.
		grid.PrintHeader = "CLC " & g_CentreName & ": " & gEmisnumber.ToString

		grid.PrintMarginTop = 530
		grid.PrintMarginLeft = 490
		grid.PrintSheet()

	End Sub
    Private Sub frmAnnexure3_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' The connection is closed on every close, and the whole application exits when the global
        ' flag is set.
        CloseCon()
        If closeApplicationFlag = True Then
            Application.Exit()
        End If

    End Sub
    Private Function Audit() As Boolean

        Dim localTotal As Object
        Dim grandTotal As Object

        Dim retVal As Boolean

        retVal = True
        ' SetTotals_2p3 is called before the Grand_total values from Table 2.4 are compared below.
        SetTotals_2p3()

        '1. South African: column TOTALS of Annexure A WOMEN & MEN must equal the number of ALL Local women plus the number of local men reported in Table 2.4.1
        localTotal = Nothing
        ' Column 5, row 25 holds the South African count, which is compared with local females
        ' plus local males.
        grid.GetText(5, 25, localTotal)

        If CInt(localTotal) <> CInt(Grand_total_local_females + Grand_total_local_males) Then
            UserMessage("THE NUMBER OF SOUTH AFRICANS MUST MATCH THE NUMBER ENTERED IN TABLE 2.4.1")
            retVal = False
        End If

        '2. All other nationalities: column TOTALS of Annexure A WOMEN & MEN must equal the number of all other women & men reported in Table 2.4 OTHER nationalities (labelled Grand_total_females + Grand_total_males)
        grandTotal = Nothing
        ' This compares the row 28 grand total. A mismatch here shows no message of its own, only
        ' the caller's message. Both checks always run, so both can fail together.
        grid.GetText(5, 28, grandTotal)

        If CInt(grandTotal) <> CInt(Grand_total_females + Grand_total_males) Then
            retVal = False
        End If

        Audit = retVal

    End Function
End Class

''' <summary>
''' Edits quantities for CountryCD codes 61 to 120 in tbl_AnnexureA, keyed by the global school
''' (EMIS), capture, year and province values, through a spreadsheet grid with two quantity columns.
''' Loading the form fills the grid through GetAnnexure. Any grid edit turns the Save button yellow,
''' which marks unsaved changes. Save deletes the stored codes in that range, reinserts each nonzero
''' cell and reloads. Every navigation button moves on only when CheckSaveButton returns True, then
''' shows the target form and disposes this one.
''' </summary>
Public Class frmAnnexure2
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If CheckSaveButton(cmdSave, Me) = True Then
            frmAnnexure.Show()
            Me.Dispose()
        End If
    End Sub
    Private Sub cmdMainMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMainMenu.Click
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If
    End Sub
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        If CheckSaveButton(cmdSave, Me) = True Then
            frmAnnexure3.Show()
            Me.Dispose()
        End If
    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' A yellow back color is the unsaved-changes flag set by grid_EditChange, so Save does
        ' nothing when there are no pending edits.
        If cmdSave.BackColor <> Color.Yellow Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Call SaveAnnexure()
        ' Reloading makes the grid match what was stored; for example, cells holding zero or
        ' non-numeric text come back blank.
        Call GetAnnexure()
        Me.Cursor = Cursors.Default
        cmdSave.BackColor = DefaultBackColor
    End Sub
    Private Sub SaveAnnexure()
        Dim row As Integer = 0
        OpenCon()
        ' All codes 61 to 120 for this school, capture and year are removed first, so a cell the
        ' user cleared leaves no old row behind.
        Dim strsql As String = "Delete * from tbl_AnnexureA where NatEmis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear = " & gYear & " and CountryCD > 60  and CountryCD < 121"
        cn.Execute(strsql)
        CloseCon()

        Dim strQTY1, strQTY2 As String
        strQTY1 = ""
        strQTY2 = ""
        Dim countryCD As Integer = 0
        Dim nQTY1 As Integer = 0
        Dim nQTY2 As Integer = 0
        ' The loop covers grid rows 4 through 33, which is 30 rows per column.
        row = 4
        Do
            grid.Row = row
            grid.Col = 2
            strQTY1 = grid.Value.ToString()
            ' If parsing fails, TryParse sets nQTY1 to 0, so blank or non-numeric cells are
            ' skipped like zeros.
            Integer.TryParse(strQTY1, nQTY1)
            grid.Col = 5
            strQTY2 = grid.Value.ToString()
            Integer.TryParse(strQTY2, nQTY2)
            If nQTY1 <> 0 Then
                ' Column 2 maps row to code by adding 57, so row 4 becomes 61 and row 33 becomes
                ' 90. Column 5 adds 87, so those rows become 91 to 120.
                countryCD = row + 57
                OpenCon()
                cn.Execute("Insert into tbl_AnnexureA(NatEmis,ProvinceCD,CaptureCD,CountryCD,DataYear,Quantity)VALUES(" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & "," & countryCD & "," & gYear & "," & nQTY1 & ")")
                CloseCon()
            End If
            If nQTY2 <> 0 Then
                countryCD = row + 87
                OpenCon()
                cn.Execute("Insert into tbl_AnnexureA(NatEmis,ProvinceCD,CaptureCD,CountryCD,DataYear,Quantity)VALUES(" & gEmisnumber & "," & gProvCD & "," & gcaptureCD & "," & countryCD & "," & gYear & "," & nQTY2 & ")")
                CloseCon()
            End If
            row = row + 1
        Loop Until row > 33
    End Sub

    Private Sub GetAnnexure()
        ' Both quantity columns are cleared first, so codes with no stored record show as blank
        ' and not as stale values.
        grid.ClearRange(2, 4, 2, 33, True)
        grid.ClearRange(5, 4, 5, 33, True)
        Dim strsql As String
        Dim nrow As Integer
        Dim rstAnnexure As ADODB.Recordset = New ADODB.Recordset
        strsql = "SELECT * from tbl_AnnexureA Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and CountryCD > 60 and CountryCD < 121 and DataYear =" & gYear & " and ProvinceCD =" & gProvCD
        OpenCon()
        rstAnnexure.Open(strsql, cn)
        Do Until rstAnnexure.EOF = True
            Select Case CInt(rstAnnexure.Fields("CountryCD").Value.ToString)
                Case 61 To 90
                    ' This reverses the save mapping. For example, code 75 goes to row 18 of
                    ' column 2, and code 100 goes to row 13 of column 5.
                    nrow = CInt(rstAnnexure.Fields("CountryCD").Value.ToString) - 57
                    ' Stored zeros are left blank, which matches Save skipping zero cells.
                    If rstAnnexure.Fields("Quantity").Value.ToString <> "0" Then
                        grid.SetText(2, nrow, rstAnnexure.Fields("Quantity").Value.ToString)
                    End If
                Case 91 To 120
                    nrow = CInt(rstAnnexure.Fields("CountryCD").Value.ToString) - 87
                    If rstAnnexure.Fields("Quantity").Value.ToString <> "0" Then
                        grid.SetText(5, nrow, rstAnnexure.Fields("Quantity").Value.ToString)
                    End If
            End Select
            rstAnnexure.MoveNext()
        Loop
        rstAnnexure.Close()
        CloseCon()
    End Sub

    Private Sub frmAnnexure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ") - Annexure B (GNQ - PER)"
        ' Pressing Enter triggers Next, which still goes through the save check.
        Me.AcceptButton = cmdNext
        Call GetAnnexure()
    End Sub

    Private Sub grid_EditChange(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles grid.EditChange
        cmdSave.BackColor = Color.Yellow
    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        grid.PrintHeader = "CLC " & g_CentreName & ": " & gEmisnumber.ToString
        grid.PrintMarginTop = 530
        grid.PrintMarginLeft = 490
        grid.PrintSheet()
    End Sub

End Class

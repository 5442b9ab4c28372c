' Edits per-country quantities for the current school, capture ID and year in a spreadsheet grid,
' then stores them in tbl_AnnexureA. Grid column 2, rows 4 to 33, holds CountryCD 1 to 30, and
' column 5 on the same rows holds CountryCD 31 to 60. Load fills the grid, any edit turns Save
' yellow, and Save deletes and reinserts the rows, then reloads them. Each navigation button
' leaves the form only when CheckSaveButton returns True.
Option Strict Off
Option Explicit On

Imports ADODB

Public Class frmAnnexure

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If CheckSaveButton(cmdSave, Me) = True Then
            With frmLearnerInfo11_2
                ' This form is disposed before the previous form is shown modally.
                Me.Dispose()
                .ShowDialog()
            End With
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
            frmAnnexure2.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' A yellow Save button is the unsaved-changes flag set by grid_EditChange, so a click with
        ' nothing edited does nothing.
        If cmdSave.BackColor <> System.Drawing.Color.Yellow Then
            Exit Sub
        Else

            Me.Cursor = Cursors.WaitCursor

            SaveAnnexure()
            ' Reloading after the save shows exactly what was stored, so zero or unparsable cells
            ' come back blank.
            GetAnnexure()

            Me.Cursor = Cursors.Default
            ' Restoring the default colour clears the unsaved-changes flag.
            cmdSave.BackColor = System.Windows.Forms.Control.DefaultBackColor
        End If
    End Sub

    Private Sub SaveAnnexure()

        Dim strInsert As String
        Dim i As Integer = 0

        'Clear out all old data for this school - Nat.Emis, Year, Capture ID
        OpenCon()
        ' Wiping every CountryCD below 61 for this school, capture and year lets the loop below
        ' rewrite the whole set without duplicates. Codes 61 and above are left as they are.
        strInsert = "Delete * from tbl_AnnexureA where NatEmis = " & gEmisnumber & " and CaptureCD = " & CStr(gcaptureCD) & " and DataYear = " & CStr(gYear) & " and CountryCD < 61"
        cn.Execute(strInsert) : CloseCon()

        Dim strQTY1 As String = ""
        Dim strQTY2 As String = ""

        Dim row As Integer = 0
        Dim countryCD As Integer = 0
        Dim nQTY1 As Integer = 0
        Dim nQTY2 As Integer = 0

        ' 30 grid rows per column make 60 country codes in all.
        For row = 4 To 33
            grid.Row = row
            ' TryParse leaves the quantity at 0 for blank or non-numeric text, so such cells are
            ' skipped rather than saved.
            grid.Col = 2 : strQTY1 = grid.Value.ToString : Integer.TryParse(strQTY1, nQTY1)
            grid.Col = 5 : strQTY2 = grid.Value.ToString : Integer.TryParse(strQTY2, nQTY2)

            If nQTY1 <> 0 Then

                ' Column 2 maps row 4 to CountryCD 1 and row 33 to CountryCD 30.
                countryCD = row - 3

                OpenCon()
                strInsert = "Insert into tbl_AnnexureA(NatEmis,ProvinceCD,CaptureCD,CountryCD,DataYear,Quantity)" & _
                                    "VALUES(" & gEmisnumber & "," & CStr(gProvCD) & "," & CStr(gcaptureCD) & ","
                strInsert = strInsert & CStr(countryCD) & "," & CStr(gYear) & "," & CStr(nQTY1) & ")"

                cn.Execute(strInsert) : CloseCon()

            End If

            If nQTY2 <> 0 Then

                'Save the column 5 country for row
                countryCD = row + 27

                OpenCon()
                strInsert = "Insert into tbl_AnnexureA(NatEmis,ProvinceCD,CaptureCD,CountryCD,DataYear,Quantity)" & _
                                    "VALUES(" & gEmisnumber & "," & CStr(gProvCD) & "," & CStr(gcaptureCD) & ","
                strInsert = strInsert & CStr(countryCD) & "," & CStr(gYear) & "," & CStr(nQTY2) & ")"
                cn.Execute(strInsert) : CloseCon()
            End If
        Next
    End Sub

    Private Sub GetAnnexure()

        ' Both quantity columns are emptied first, so cells with no stored row stay blank after
        ' loading.
        grid.ClearRange(2, 4, 2, 33, True)
        grid.ClearRange(5, 4, 5, 33, True)

        Dim rsGet As New ADODB.Recordset
        Dim strsql As String
        Dim row As Integer

        ' Unlike the delete in SaveAnnexure, this query also filters on ProvinceCD.
        strsql = "SELECT * from tbl_AnnexureA Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & CStr(gcaptureCD) _
                & " and DataYear =" & CStr(gYear) & " and CountryCD < 61 and ProvinceCD =" & CStr(gProvCD)
        OpenCon()
        rsGet.Open(strsql, cn)

        While Not rsGet.EOF
            ' This reverses the save mapping. For example, CountryCD 45 falls in 31 to 60 and goes
            ' to row 18 of column 5.
            Select Case CInt(rsGet.Fields("CountryCD").Value.ToString)
                Case 1 To 30
                    row = CInt(rsGet.Fields("CountryCD").Value.ToString) + 3
                    ' A stored zero is left as an empty cell.
                    If rsGet.Fields("Quantity").Value.ToString = "0" Then
                    Else
                        grid.SetText(2, row, rsGet.Fields("Quantity").Value.ToString)
                    End If
                Case 31 To 60
                    row = CInt(rsGet.Fields("CountryCD").Value.ToString) - 27
                    If rsGet.Fields("Quantity").Value.ToString = "0" Then Else : grid.SetText(5, row, rsGet.Fields("Quantity").Value.ToString)
            End Select
            rsGet.MoveNext()
        End While
        rsGet.Close() : CloseCon()

    End Sub

    Private Sub frmAnnexure_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey " & "(Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")" & " - Annexure B (AFG - GNB)"

        GetAnnexure()
    End Sub

    Private Sub grid_EditChange(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles grid.EditChange
        ' Any edit marks the form as unsaved.
        cmdSave.BackColor = System.Drawing.Color.Yellow
    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        grid.PrintHeader = "CLC " & g_CentreName & ": " & gEmisnumber.ToString
        grid.PrintMarginTop = 530
        grid.PrintMarginLeft = 490
        grid.PrintSheet()
    End Sub
End Class

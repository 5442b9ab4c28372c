' Shows and edits staff head-counts for one institution, survey year and capture in a spreadsheet
' grid, stored as rows of tbl_StaffCount keyed by the global EMIS number, year and capture ID. On
' load, GetStaffData turns each stored row into a grid cell, the two title rows are hidden, and
' SetGrid locks the rows that don't apply to the institution type. A key press in the grid turns
' the save button yellow. SaveStaffData deletes every stored row for the same keys, inserts one
' row per non-zero cell, then restores the button colour. The navigation buttons pass the save
' button to CheckSaveButton before opening another page, and the shared closeApplicationFlag
' decides whether closing this window ends the program.
Imports FPSpread
Imports AxFPSpread

Public Class frmStaff

    Private Sub frmStaff_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' True makes closing this window end the application. Every page-changing button sets it
        ' to False first, so its own Close or Dispose only switches pages.
        closeApplicationFlag = True
        ' The caption repeats the same three globals that key every query below, so it shows which
        ' set of records the grid is bound to.
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STAFF INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
        'Display visible Titles
        gridStaff.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridStaff.SetText(1, 2, "Staff Information")
        ' Rows 1 and 2 get their title text above but are hidden below; they are shown again only
        ' while cmdPrintPage_Click prints the sheet.
        OpenCon()
        ' Loading runs before SetGrid, so cells that SetGrid later locks still show their stored
        ' values.
        GetStaffData()
        gridStaff.Row = 1 'This sets the first row on the grid as the row to be handled. 
        gridStaff.RowHidden = True 'This hides the row
        gridStaff.Row = 2 'This sets the second row on the grid as the row to be handled. 
        gridStaff.RowHidden = True 'This hides the row
        ' Locking comes last and depends on IsCET to choose which category's rows are greyed out.
        SetGrid()

    End Sub
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        ' Only this handler calls SaveStaffData in this form.
        SaveStaffData()

    End Sub
    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click

        closeApplicationFlag = False
        ' The page changes only when CheckSaveButton returns True; otherwise this form stays open
        ' with its edits.
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectEducator.Show()
            Me.Close()
        End If

    End Sub
    Private Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click

        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            ' IsCET decides which general-information form comes before this page, the same test
            ' SetGrid uses to choose the locked rows.
            If IsCET() = True Then
                frmGeneralInfo_CET.Show()
            Else
                frmGeneralInfo2.Show()
            End If
            Me.Close()
        End If

    End Sub
    Private Sub cmdMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMenu.Click

        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If

    End Sub
    Private Sub cmdPrintPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        ' The dialog only gates printing. On OK, the title rows are shown just for the length of
        ' PrintSheet, so the printout carries the EMIS number and heading, and are then hidden
        ' again to restore the on-screen layout.
        Try
            Dim printdoc As New System.Drawing.Printing.PrintDocument
            Dim dialog As New System.Windows.Forms.PrintDialog()
            dialog.Document = printdoc
            Dim r As DialogResult
            If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                gridStaff.Row = 1 'This sets the first row on the grid as the row to be handled. 
                gridStaff.RowHidden = False 'This shows the row
                gridStaff.Row = 2 'This sets the second row on the grid as the row to be handled. 
                gridStaff.RowHidden = False 'This shows the row

                gridStaff.PrintOrientation = PrintOrientationConstants.PrintOrientationLandscape
                gridStaff.PrintSheet() 'Print the Grid
                gridStaff.Row = 1 'This sets the first row on the grid as the row to be handled. 
                gridStaff.RowHidden = True 'This hides the row
                gridStaff.Row = 2 'This sets the second row on the grid as the row to be handled. 
                gridStaff.RowHidden = True 'This hides the row
            Else
                If r = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ErrorMessage("frmEducatorData", Err.Description, "Print Routine", Err.Number)
        End Try

    End Sub
    ''' <summary>
    ''' Rewrites the whole capture rather than updating it. Every tbl_StaffCount row for the current
    ''' EMIS number, year and capture is deleted, then both grid blocks are walked and a row is
    ''' inserted for each cell with a non-zero value. Clearing a cell therefore removes its row on
    ''' the next save.
    ''' </summary>
    Private Sub SaveStaffData()
        'Save the data to the respective database tables

        Dim recID As Object
        Dim col As Short
        Dim row As Short
        Dim remunerationCD As Short
        Dim genderCD As Short
        Dim durationCD As Short
        Dim appointmentNatureCD As Short
        Dim staffCategoryCD As Short

        Try

            OpenCon()
            ' Deleting first means reinserting every cell never leaves two rows with the same
            ' codes for this capture.
            cn.Execute("Delete * from tbl_StaffCount where NatEmis = " & gEmisnumber & _
            "  and  dataYear =" & gYear & " and captureCD = " & gcaptureCD)

            'Lableled School/College
            For row = 7 To 12
                ' Columns run 4–11 and rows 7–12. The row gives staffCategoryCD in pairs, with
                ' genderCD 1 then 2. The column gives RemunerationCD in fours, DurationCD in pairs
                ' and AppointmentnatureCD alternating. Example: column 9, row 10 stores category 2,
                ' gender 2, remuneration 2, duration 1, appointment nature 2. GetStaffData must
                ' invert exactly this mapping.
                For col = 4 To 11
                    recID = Nothing
                    ' Each Select below sets one code from the row or the column. The cases cover
                    ' every row from 7 to 12 and every column from 4 to 11, so no code is carried
                    ' over from the previous cell.
                    Select Case row
                        Case 7, 8
                            staffCategoryCD = 1
                            If row = 7 Then
                                genderCD = 1
                            End If
                            If row = 8 Then
                                genderCD = 2
                            End If
                        Case 9, 10
                            staffCategoryCD = 2
                            If row = 9 Then
                                genderCD = 1
                            End If
                            If row = 10 Then
                                genderCD = 2
                            End If
                        Case 11, 12
                            staffCategoryCD = 3
                            If row = 11 Then
                                genderCD = 1
                            End If
                            If row = 12 Then
                                genderCD = 2
                            End If
                    End Select
                    Select Case col
                        Case 4, 6, 8, 10
                            appointmentNatureCD = 1
                        Case 5, 7, 9, 11
                            appointmentNatureCD = 2
                    End Select
                    Select Case col
                        Case 4, 5, 8, 9
                            durationCD = 1
                        Case 6, 7, 10, 11
                            durationCD = 2
                    End Select
                    'Remuneration
                    Select Case col
                        Case 4 To 7
                            remunerationCD = 1
                        Case 8 To 11
                            remunerationCD = 2
                    End Select
                    ' recID is reset to Nothing on each pass before GetText fills it by reference
                    ' with the cell's contents.
                    gridStaff.GetText(col, row, recID)
                    ' Val(recID) <> Nothing compares against 0, so a cell holding 0 writes no
                    ' row.
                    If recID Is Nothing Or Val(recID) <> Nothing Then
                        ' Val turns the cell text into the stored quantity by reading its leading
                        ' number, for example "12" gives 12 and "3 staff" gives 3.
                        cn.Execute("Insert into tbl_StaffCount(NatEMIS,StaffcategoryCD,GenderCD,RemunerationCD,DurationCD,AppointmentnatureCD,datayear,quantity,captureCD)VALUES(" & _
                        gEmisnumber & "," & staffCategoryCD & "," & genderCD & "," & _
                        remunerationCD & "," & durationCD & "," & appointmentNatureCD & "," & _
                        gYear & "," & Val(recID) & "," & gcaptureCD & ")")

                    End If
                Next
            Next
            'Not labeled School/College
            For row = 16 To 21
                ' Second block: one cell per category and gender, all in column 4. These are
                ' saved with RemunerationCD 3 and with DurationCD and AppointmentnatureCD 0.
                ' GetStaffData recognises them by RemunerationCD 3 alone.
                recID = Nothing
                ' Same category and gender pairs as the first block, shifted down by nine rows:
                ' row 16 is category 1, gender 1, and row 21 is category 3, gender 2.
                Select Case row
                    Case 16, 17
                        staffCategoryCD = 1
                        If row = 16 Then
                            genderCD = 1
                        End If
                        If row = 17 Then
                            genderCD = 2
                        End If
                    Case 18, 19
                        staffCategoryCD = 2
                        If row = 18 Then
                            genderCD = 1
                        End If
                        If row = 19 Then
                            genderCD = 2
                        End If
                    Case 20, 21
                        staffCategoryCD = 3
                        If row = 20 Then
                            genderCD = 1
                        End If
                        If row = 21 Then
                            genderCD = 2
                        End If
                End Select

                gridStaff.GetText(4, row, recID)
                If recID Is Nothing Or Val(recID) <> Nothing Then
                    cn.Execute("Insert into tbl_StaffCount(NatEMIS,StaffcategoryCD,GenderCD,RemunerationCD,DurationCD,AppointmentnatureCD,datayear,quantity,captureCD)VALUES(" & _
                    gEmisnumber & "," & staffCategoryCD & "," & genderCD & "," & _
                    3 & "," & 0 & "," & 0 & "," & _
                    gYear & "," & Val(recID) & "," & gcaptureCD & ")")
                End If
            Next
            ' Reached only when both loops finish without an exception. A failure jumps to the
            ' Catch, which skips this log entry and leaves the save button's colour as it was.
            SaveLogData(g_user, g_usercode, "tbl_StaffCount", gEmisnumber, Now)

            ' Returning to the system colour marks the grid as saved, until the KeyPress handler
            ' turns it yellow again.
            cmdSave.BackColor = System.Drawing.SystemColors.Control
        Catch ex As Exception
            ErrorMessage("frmStaff", Err.Description, "SaveStaffData Routine", Err.Number)
        End Try

    End Sub
    ''' <summary>
    ''' Reverses SaveStaffData's mapping. RemunerationCD picks the block, and category with gender
    ''' picks the row. In the first block, remuneration, duration and appointment nature also pick
    ''' the column. Example: category 3, gender 1, remuneration 1, duration 2 and appointment nature
    ''' 1 gives row 11, column 6.
    ''' </summary>
    Private Sub GetStaffData()
        'Retrieve data from the database and place in the Grid
        Dim col As Short
        Dim row As Short

        OpenCon()
        Try
            Dim rs As New ADODB.Recordset
            Dim strsql As String

            strsql = "Select * from tbl_staffcount where NatEmis = " & gEmisnumber & _
            "  and  dataYear =" & gYear & " and captureCD = " & gcaptureCD
            rs.Open(strsql, cn)
            Do While Not rs.EOF
                ' CDbl makes the comparison numeric whatever type the field holds. A record with
                ' RemunerationCD 0 ends the load at that point, so records read after it are not
                ' placed in the grid.
                Select Case CDbl(rs.Fields("RemunerationCD").Value)
                    Case 0
                        Exit Sub
                    Case 3
                        Select Case rs.Fields("staffcategoryCD").Value
                            Case 1
                                If rs.Fields("genderCd").Value = 1 Then
                                    row = 16
                                End If
                                If rs.Fields("genderCd").Value = 2 Then
                                    row = 17
                                End If
                            Case 2
                                If rs.Fields("genderCd").Value = 1 Then
                                    row = 18
                                End If
                                If rs.Fields("genderCd").Value = 2 Then
                                    row = 19
                                End If
                            Case 3
                                If rs.Fields("genderCd").Value = 1 Then
                                    row = 20
                                End If
                                If rs.Fields("genderCd").Value = 2 Then
                                    row = 21
                                End If
                        End Select
                        ' Second-block values always go to column 4, the only input column in that
                        ' block.
                        gridStaff.SetText(4, row, rs.Fields("quantity").Value)
                    Case Else
                        Select Case rs.Fields("staffcategoryCD").Value
                            Case 1
                                If rs.Fields("genderCd").Value = 1 Then
                                    row = 7
                                End If
                                If rs.Fields("genderCd").Value = 2 Then
                                    row = 8
                                End If
                            Case 2
                                If rs.Fields("genderCd").Value = 1 Then
                                    row = 9
                                End If
                                If rs.Fields("genderCd").Value = 2 Then
                                    row = 10
                                End If
                            Case 3
                                If rs.Fields("genderCd").Value = 1 Then
                                    row = 11
                                End If
                                If rs.Fields("genderCd").Value = 2 Then
                                    row = 12
                                End If
                        End Select
                        ' col and row carry over from the previous record. A code
                        ' outside the cases matched here therefore puts the value in the previous
                        ' record's cell.
                        Select Case rs.Fields("remunerationCD").Value
                            ' Remuneration picks the group of four columns (4–7 or 8–11), duration
                            ' the pair within it, and appointment nature the column within the
                            ' pair.
                            Case 1
                                Select Case rs.Fields("DurationCD").Value
                                    Case 1
                                        If rs.Fields("appointmentnaturecd").Value = 1 Then
                                            col = 4
                                        End If
                                        If rs.Fields("appointmentnaturecd").Value = 2 Then
                                            col = 5
                                        End If
                                    Case 2
                                        If rs.Fields("appointmentnaturecd").Value = 1 Then
                                            col = 6
                                        End If
                                        If rs.Fields("appointmentnaturecd").Value = 2 Then
                                            col = 7
                                        End If
                                End Select
                            Case 2
                                Select Case rs.Fields("DurationCD").Value
                                    Case 1
                                        If rs.Fields("appointmentnaturecd").Value = 1 Then
                                            col = 8
                                        End If
                                        If rs.Fields("appointmentnaturecd").Value = 2 Then
                                            col = 9
                                        End If
                                    Case 2
                                        If rs.Fields("appointmentnaturecd").Value = 1 Then
                                            col = 10
                                        End If
                                        If rs.Fields("appointmentnaturecd").Value = 2 Then
                                            col = 11
                                        End If
                                End Select
                        End Select
                        gridStaff.SetText(col, row, rs.Fields("quantity"))
                End Select
                rs.MoveNext()
            Loop
            rs.Close()

        Catch ex As Exception
            ErrorMessage("frmGeneralInfo", Err.Description, " GetStaffData Routine", Err.Number)
        End Try
    End Sub
    ''' <summary>
    ''' Any key press in the grid, even one that changes nothing, marks the page as having unsaved
    ''' changes by colouring the save button.
    ''' </summary>
    Private Sub gridStaff_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridStaff.KeyPressEvent

        cmdSave.BackColor = System.Drawing.Color.Yellow

    End Sub
    Private Sub frmStaff_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' The flag is cleared before Application.Exit, so that if closing events fire again for
        ' this form while the application shuts down, this branch does not run a second time.
        If closeApplicationFlag = True Then
            closeApplicationFlag = False
            Application.Exit()
        End If

    End Sub
    ''' <summary>
    ''' Greys out and locks the rows for the staff category that doesn't apply to the institution
    ''' type, and fills the {InstType} placeholder in the heading cell at column 2, row 3. CET
    ''' institutions lose category 1 (rows 7–8 and 16–17); all others lose category 2 (rows 9–10 and
    ''' 18–19). Locked cells keep what GetStaffData put in them, and SaveStaffData still reads and
    ''' saves them.
    ''' </summary>
    Private Sub SetGrid()

        Dim rowCounter As Integer
        Dim colCounter As Integer

        If IsCET() = True Then
            For colCounter = 4 To 11
                For rowCounter = 7 To 8
                    ' The spread control applies BackColor and Lock to the cell chosen by Row and
                    ' Col, so both must be set first.
                    gridStaff.Row = rowCounter
                    gridStaff.Col = colCounter
                    gridStaff.BackColor = GetDefaultBackColor()
                    gridStaff.Lock = True
                Next
            Next colCounter

            ' The second block has a single input column, so only column 4 needs locking.
            For rowCounter = 16 To 17
                gridStaff.Row = rowCounter
                gridStaff.Col = 4
                gridStaff.BackColor = GetDefaultBackColor()
                gridStaff.Lock = True
            Next rowCounter

            Dim recid As Object = Nothing
            gridStaff.GetText(2, 3, recid) 'Get data
            ' The search string includes the double quotes around the placeholder, because ""
            ' inside a VB string is one quote character. Heading text without those quotes is left
            ' unchanged.
            Dim text As String = recid.ToString.Replace("""{InstType}""", "College")
            gridStaff.SetText(2, 3, text)
            ' Exit Sub stops the non-CET locking and heading text below from also being applied.
            Exit Sub
        End If

        ' The non-CET layout locks category 2, the pair of rows in the middle of the first block.
        For colCounter = 4 To 11
            For rowCounter = 9 To 10
                gridStaff.Row = rowCounter
                gridStaff.Col = colCounter
                gridStaff.BackColor = GetDefaultBackColor()
                gridStaff.Lock = True
            Next
        Next colCounter

        For rowCounter = 18 To 19
            gridStaff.Row = rowCounter
            gridStaff.Col = 4
            gridStaff.BackColor = GetDefaultBackColor()
            gridStaff.Lock = True
        Next rowCounter

        Dim recid2 As Object = Nothing
        gridStaff.GetText(2, 3, recid2) 'Get data
        ' Non-CET institutions get a heading that covers the main centre together with any
        ' satellites.
        Dim text2 As String = recid2.ToString.Replace("""{InstType}""", "Main Centre AND all the Satellites where applicable")
        gridStaff.SetText(2, 3, text2)

    End Sub

End Class

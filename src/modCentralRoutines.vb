Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Reflection

''' <summary>
''' Holds session state shared across forms (centre number, year, capture code, user), Spread grid
''' helpers that select a cell through Row and Col before using it, and routines that build SQL from
''' those globals and run it on cn.
''' </summary>
Module modCentralRoutines
    'Global variables to be used throughout the application

    Public gYear As Short = 2021
    Public gEmisnumber As Double
    Public gProvCD As Short
    Public gInstType As String = String.Empty
    Public selrow As Short
    Public g_user As String
    Public g_usercode As Integer
    Public gcaptureCD As Short
    Public gprovince As String
    Public g_CentreName As String
    ''' <summary>
    ''' Built once at module start from gYear's initial value; later changes to gYear do not rename
    ''' the file.
    ''' </summary>
    Public gDatabaseFileName As String = $"AnnualSurveyPRIRIFEN{gYear}.mdb"
    Private flag As Boolean = False
    Public Abet1M As Short, Abet1F As Short, Abet2M As Short, Abet2F As Short, Abet3M As Short, Abet3F As Short
    Public Abet4M As Short, Abet4F As Short, Fet10M As Short, Fet10F As Short, Fet11M As Short, Fet11F As Short
    Public Fet12M As Short, Fet12F As Short, OM As Short, OF_Renamed As Short
    Dim rs As ADODB.Recordset
    Public closeApplicationFlag As Boolean = True
    Public versionNumber As String = Application.ProductVersion
    Public releaseDate As String = New FileInfo(Assembly.GetExecutingAssembly().Location).LastWriteTime.ToString()

    Dim gridYears As New List(Of Short)

    ''' <summary>
    ''' Blanks cells whose text is exactly 0 in the inclusive block StartRow..vrow by
    ''' StartCol..vcol, so 00 or 0.0 stay; each cell is selected by setting Row and Col first.
    ''' </summary>
    Sub SuppressZero(ByRef grid As AxFPSpread.AxvaSpread, ByRef vrow As Short, ByRef vcol As Short, ByRef StartRow As Short, ByRef StartCol As Short)
        Dim col As Short
        Dim row As Short
        For row = StartRow To vrow
            For col = StartCol To vcol
                grid.Row = row
                grid.Col = col
                If grid.Text = "0" Then
                    grid.Text = ""
                End If
            Next col
        Next row
    End Sub

    ''' <summary>
    ''' Blanks only the white-background cells of the same kind of inclusive block, leaving text in
    ''' cells of any other colour.
    ''' </summary>
    Public Sub CleanGrid(ByRef grid As AxFPSpread.AxvaSpread, ByRef vrow As Short, ByRef vcol As Short, ByRef StartRow As Short, ByRef StartCol As Short)
        Dim col As Short
        Dim row As Short
        For row = StartRow To vrow
            For col = StartCol To vcol
                With grid
                    .Row = row
                    .Col = col
                    If grid.BackColor.Equals(Color.White) Then
                        grid.Text = ""
                    End If
                End With
            Next col
        Next row
    End Sub

    'control total views 
    Public vtotal(11) As Short

    ''' <summary>
    ''' Sums Quantity per LevelCD for the current centre, capture code and year into vtotal, indexed
    ''' by LevelCD, so LevelCD must be 0 to 11 and each sum must fit in a Short. With no rows the
    ''' user is warned and the save button is disabled.
    ''' </summary>
    Public Sub GetLevelTotals(ByRef frm As System.Windows.Forms.Form)
        ' Zeroing first keeps a previous centre's totals from showing for levels with no data.
        Array.Clear(vtotal, 0, vtotal.Length)
        Dim Rs As New ADODB.Recordset
        Rs.Open("SELECT tbl_Learner_Enrolled.NatEmis,  Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear & " GROUP BY tbl_Learner_Enrolled.NatEmis,  tbl_Learner_Enrolled.LevelCD", cn)
        If Rs.EOF Then
            UserMessage("You cannot continue as you have not entered your control totals in Question 2.3")
            ' Find with True also searches nested containers; only the first cmdSave found is
            ' disabled.
            For Each ctl As Windows.Forms.Control In frm.Controls.Find("cmdSave", True)
                If ctl.Name = "cmdSave" Then
                    ctl.Enabled = False
                    Exit For
                End If
            Next
        Else
            Do While Not Rs.EOF
                ' A row with LevelCD 3 and Total 120 sets vtotal(3) to 120.
                vtotal(Rs.Fields("levelCD").Value) = Rs.Fields("total").Value
                Rs.MoveNext()
            Loop
            Rs.Close()
        End If
    End Sub

    ''' <summary>
    ''' Picks the WHERE clause by vDeletecontrol. Case 1 removes the centre's rows in every year and
    ''' capture code; cases 2 to 12 add year and capture code, and from 3 narrow further by LSEN_YN,
    ''' GenderCD or LanguageTypeCD. Values outside 1 to 15 delete nothing.
    ''' </summary>
    Public Sub DeleteRec(ByRef vtablename As String, ByRef vDeletecontrol As Short, Optional ByRef vIDNumber As String = "")
        Try
            Dim dummy As Object
            Select Case vDeletecontrol
                Case 1
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber, dummy)

                Case 2
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)

                Case 3
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LSEN_YN=NO and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)

                Case 4
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LSEN_YN=Yes and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)

                Case 5
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LSEN_YN=No and GenderCD=1 and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)

                Case 6
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LSEN_YN=No and GenderCD=2 and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)

                Case 7
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LSEN_YN=Yes and GenderCD=1 and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)

                Case 8
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LSEN_YN=Yes and GenderCD=2 and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)

                Case 9
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LSEN_YN=NO  and LanguageTypeCD =1 and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)

                Case 10
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LanguageTypeCD =1 and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)
                Case 11
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & "   and LanguageTypeCD =2 and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)
                Case 12
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and LSEN_YN=Yes and LanguageTypeCD =2 and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)
                Case 13
                    ' Cases 13 and 14 match one IDNumber quoted through safesql; 13 keeps to the
                    ' current year, 14 spans all years.
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and IDNumber = '" & safesql(vIDNumber) & "' and DataYear =" & gYear, dummy)
                Case 14
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE NatEmis = " & gEmisnumber & " and IDNumber = '" & safesql(vIDNumber) & "'", dummy)
                Case 15
                    ' Case 15 ignores the centre; vIDNumber goes in unquoted, so it must hold a
                    ' number.
                    cn.Execute("DELETE * FROM " & vtablename & " WHERE SatelliteNumber = " & vIDNumber & " and DataYear =" & gYear & " and captureCD = " & gcaptureCD, dummy)
            End Select
        Catch ex As Exception
            ErrorMessage("ModCentral Routines", Err.Description, "DeleteRec Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Sets KeyAscii to 0 when it is above 32 and outside KeyBegin..KeyEnd; with 48..57, 65 becomes
    ''' 0 while 53 and backspace (8) are kept.
    ''' </summary>
    Public Sub TestkeyRange(ByRef KeyAscii As Short, ByRef KeyBegin As Short, ByRef KeyEnd As Short)
        If KeyAscii > 32 Then
            If KeyAscii < KeyBegin Or KeyAscii > KeyEnd Then
                KeyAscii = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the source subject into the first free target block: blocks start at row 4 and every
    ''' TSkipConstant rows up to TmaxRow, and a block is free when its column 1 is empty. Source row
    ''' r lands on rowCopy + r - 4, so with step 10 and row 14 free, row 4 goes to 14 and row 6 to
    ''' 16; with no free block nothing is copied.
    ''' </summary>
    Public Sub InsertSubject(ByRef gridSource As AxFPSpread.AxvaSpread, ByRef gridTarget As AxFPSpread.AxvaSpread,
                             ByRef SmaxRow As Short, ByRef SmaxCol As Short,
                             ByRef TmaxRow As Short, ByRef TSkipConstant As Short)
        Dim col As Short, row As Short, rowCopy As Short
        Dim vText As Object = ""


        For rowCopy = 4 To TmaxRow Step TSkipConstant
            gridTarget.GetText(1, rowCopy, vText)
            If Len(vText) = 0 Then
                For row = 4 To SmaxRow
                    For col = 1 To SmaxCol
                        With gridSource
                            .Col = col
                            .Row = row
                            ' Only white cells and cells of this other colour are copied; the rest
                            ' keep their target contents.
                            If (.BackColor.Equals(Color.White)) Or (ColorTranslator.ToOle(.BackColor) = 15390207) Then
                                gridSource.GetText(col, row, vText)
                                gridTarget.SetText(col, (rowCopy + row) - 4, vText)
                            End If
                        End With
                    Next col

                    gridTarget.Row = CShort((rowCopy + row) - 4)
                    gridTarget.RowHidden = False
                Next row
                ' One block only, so the subject is added once.
                Exit Sub
            End If

        Next rowCopy
    End Sub

    ''' <summary>
    ''' Tstartrow 0 means no subject is selected. Otherwise rows Tstartrow to Tstartrow + TLastrow
    ''' lose the text of their white cells and are hidden, undoing InsertSubject; Tstartrow 14 with
    ''' TLastrow 5 covers rows 14 to 19.
    ''' </summary>
    Public Sub DeleteSubject(ByRef gridTarget As AxFPSpread.AxvaSpread, ByRef TmaxCol As Short, ByRef Tstartrow As Short, ByRef TLastrow As Short)
        Dim row As Short, col As Short
        If Tstartrow = 0 Then
            UserMessage("Please click on the subject name in the preview window to delete data for that subject")
        Else
            For row = Tstartrow To Tstartrow + TLastrow
                For col = 1 To TmaxCol
                    With gridTarget
                        .Row = row
                        .Col = col

                        If (.BackColor.Equals(Color.White)) Then
                            gridTarget.SetText(col, row, "")
                        End If
                    End With
                Next col
                With gridTarget
                    .Row = row
                    .RowHidden = True
                End With
            Next row
        End If
    End Sub

    ''' <summary>
    ''' Runs only for a click in column 1 below row 3 on a row whose name cell is not empty. The
    ''' name goes to source cell (1,4) and columns 2..SLastCol are copied from target rows
    ''' TActiveRow onward into source rows 4..SLastRow, reversing InsertSubject's row offset.
    ''' </summary>
    Public Sub DisplayToSubject(ByRef gridSource As AxFPSpread.AxvaSpread, ByRef gridTarget As AxFPSpread.AxvaSpread, ByRef TActiveRow As Integer, ByRef TActiveCol As Integer, ByRef SLastRow As Short, ByRef SLastCol As Short)
        Dim col As Short, row As Short
        Dim vText As Object = ""
        gridTarget.GetText(1, TActiveRow, vText)

        If TActiveCol = 1 And Len(vText) <> 0 And TActiveRow > 3 Then
            gridTarget.GetText(TActiveCol, TActiveRow, vText)
            gridSource.SetText(1, 4, vText)
            For row = 4 To SLastRow
                For col = 2 To SLastCol
                    With gridTarget
                        .Col = col
                        .Row = row
                        If (.BackColor.Equals(Color.White)) Then
                            gridTarget.GetText(col, TActiveRow + row - 4, vText)
                            gridSource.SetText(col, row, vText)
                        End If
                    End With
                Next col
            Next row
            selrow = TActiveRow
        End If

    End Sub

    ''' <summary>
    ''' A yellow button marks unsaved data. Answering No (result 7) returns False and keeps the form
    ''' open; Yes, or a button of any other colour, disposes frm and returns True.
    ''' </summary>
    Public Function CheckSaveButton(ByRef cmd As System.Windows.Forms.Button, ByRef frm As System.Windows.Forms.Form) As Boolean
        If ColorTranslator.ToOle(cmd.BackColor) = ColorTranslator.ToOle(Color.Yellow) Then
            Dim dmsg As Integer = MessageBox.Show("You have NOT saved your data. Are you sure you want to exit without saving?", "Data has NOT been Saved", MessageBoxButtons.YesNo, MessageBoxIcon.Error)
            If dmsg = 7 Then
                CheckSaveButton = False
            Else
                CheckSaveButton = True
                frm.Dispose()
            End If
        Else
            CheckSaveButton = True
            frm.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Opens a fresh connection, replacing cn, and returns True only when tbl_general_Information
    ''' has a row for the centre; on any error it reports it and returns False.
    ''' </summary>
    Public Function TestForRecord() As Boolean
        On Error GoTo ErrorRout
        Dim Rs As New ADODB.Recordset
        OpenCon()
        Rs.Open("Select Centres_name From tbl_general_Information where natemis = " & gEmisnumber, cn)

        If Rs.EOF Then
            UserMessage("You must first complete the general information for this centre.")
            TestForRecord = False
        Else
            TestForRecord = True
        End If
        Rs.Close()
        Exit Function
ErrorRout:
        ErrorMessage("ModCentral Routines", Err.Description, "TestForRecord Routine", Err.Number)
    End Function

    ''' <summary>
    ''' Doubles single quotes for use inside a quoted SQL literal: it's becomes it''s.
    ''' </summary>
    Public Function safesql(ByRef sql As String) As String
        Return sql.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Drops the first character: K42 gives 42, and a one-character key gives an empty string.
    ''' </summary>
    Public Function ListItemKeyToId(ByRef Key As String) As String
        Return Mid(Key, 2)
    End Function

    ''' <summary>
    ''' Logs one edit to DataLogTable; text values go through safesql, vemis is written as a number
    ''' and vdate as a #...# literal in the current culture's format. Errors are discarded so
    ''' logging never stops the caller.
    ''' </summary>
    Public Sub SaveLogData(ByRef vuser As String, ByRef vuserId As Integer, ByRef vtable As String, ByRef vemis As Double, ByRef vdate As DateTime)
        On Error GoTo ErrorRout
        cn.Execute("Insert into DataLogTable(SYear,UserName,USercode,DataTable,Natemis,EntryDate)VALUES('" & gYear & "','" & safesql(vuser) & "'," & vuserId & ",'" & safesql(vtable) & "'," & vemis & ",#" & vdate & "#)")
        Exit Sub
ErrorRout:
    End Sub

    ''' <summary>
    ''' Reads the globalsec row for g_usercode, copies captureID into gcaptureCD and returns whether
    ''' systemadmin is True. With no row, reading a field at EOF raises an error, so it returns
    ''' False and gcaptureCD is unchanged.
    ''' </summary>
    Public Function MaintainSecurity() As Boolean
        On Error GoTo ErrorRout
        OpenCon()
        rs = New ADODB.Recordset
        rs.Open("Select * from globalsec where usercode = " & g_usercode, cn)
        With rs
            gcaptureCD = rs.Fields("captureID").Value
            If rs.Fields("systemadmin").Value = True Then
                MaintainSecurity = True
            Else
                MaintainSecurity = False
            End If
        End With
        rs.Close()
        Exit Function
ErrorRout:
        ErrorMessage("ModCentral Routines", Err.Description, "TestForRecord Routine", Err.Number)
    End Function

    ''' <summary>
    ''' Fills gridYears with gYear - 15 down to gYear - 57, 43 years.
    ''' </summary>
    Private Sub YearAgeEnumeration()
        Dim i As Integer = 0

        gridYears.Clear()

        For j As Short = 15 To 57
            gridYears.Add(gYear - j)
        Next
    End Sub

    ''' <summary>
    ''' Writes 43 rows from rowStart, ages 15 to 57, with the birth year in yearCol and the age in
    ''' ageCol. The ends are open ranges: age 15 shows &lt;=15 and &gt;=year, age 57 shows &gt;=57
    ''' and &lt;=year; age 16 shows gYear - 16 and 16.
    ''' </summary>
    Public Sub EnumerateYearAge(ByVal grid As AxFPSpread.AxvaSpread, ByVal rowStart As Short, ByVal yearCol As Short, ByVal ageCol As Short)
        ' Capacity is 0 only before the list first gets items, so it is filled once.
        If gridYears.Capacity = 0 Then YearAgeEnumeration()

        For ageCtr As Short = 15 To 57
            Dim year As Short = gYear - ageCtr

            Select Case ageCtr
                Case 15
                    grid.SetText(yearCol, rowStart, ">=" & year.ToString)
                    grid.SetText(ageCol, rowStart, "<=" & ageCtr.ToString)
                Case 57
                    grid.SetText(yearCol, rowStart, "<=" & year.ToString)
                    grid.SetText(ageCol, rowStart, ">=" & ageCtr.ToString)
                Case Else
                    grid.SetText(yearCol, rowStart, year)
                    grid.SetText(ageCol, rowStart, ageCtr)
            End Select

            rowStart += 1

        Next
    End Sub

    Public Function GetDefaultBackColor() As Color
        Return Color.FromArgb(223, 223, 223)
    End Function

    ''' <summary>
    ''' Passes the corners to ClearRange column first: start column, start row, end column, end row.
    ''' </summary>
    Public Sub ClearLockedColumns(ByVal grid As AxFPSpread.AxvaSpread,
                                  ByVal start_row As Integer, ByVal start_col As Integer,
                                  ByVal end_row As Integer, ByVal end_col As Integer)
        grid.ClearRange(start_col, start_row, end_col, end_row, True)

    End Sub

    Dim result As ADODB.RecordsetClass
    ''' <summary>
    ''' Returns True only when the centre's first row has CentreType 3; Convert.ToInt32 rounds
    ''' gEmisnumber to an integer. With no row the loop is skipped and the result is False; a Return
    ''' inside the loop still runs Finally, which closes the recordset.
    ''' </summary>
    Public Function IsCET() As Boolean
        Dim strSQL As String = String.Format("SELECT CentreType FROM tbl_General_Information where NatEMIS = {0}", Convert.ToInt32(gEmisnumber))
        result = New ADODB.RecordsetClass
        ModDatabaseConnection.OpenCon()
        result.Open(strSQL, ModDatabaseConnection.cn, ADODB.CursorTypeEnum.adOpenStatic)
        Try
            While result.EOF = False
                If result.Fields("CentreType").Value = 3 Then
                    Return True
                Else
                    Return False
                End If
            End While
        Finally
            result.Close()
        End Try
    End Function


End Module

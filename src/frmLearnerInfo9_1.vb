' Shows and saves one institution's learner counts for the current capture and year in one
' spreadsheet grid with three sections: learning programmes in rows 6 to 21, FET programmes in
' rows 27 to 33 and NSC programmes in rows 39 to 43. On load the form opens the shared connection
' and fills each section from its own table through a Get method. GetColumns then locks the column
' pairs of levels that have no enrolment totals. Typing in the grid marks the page unsaved, and
' Save runs the three Save methods in turn; each one deletes and rewrites its table inside its own
' transaction. The navigation buttons clear closeApplicationFlag before disposing the form, so
' that closing it does not exit the application.
Imports ADODB
Public Class frmLearnerInfo9_1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Recordset shared by the three Get methods. Each one opens it, reads it and closes it before
    ''' the next one runs. GetColumns uses a local recordset of its own instead.
    ''' </summary>
    Dim rs As Recordset
    ''' <summary>
    ''' Indexed by LevelCD, from 0 to 11. GetColumns sets an entry to 1 when tbl_Learner_Enrolled
    ''' has rows for that level, and the columns of every level still at 0 are locked.
    ''' </summary>
    Dim vtotal(11) As Short

    Private Sub frmLearner9_1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        ' While this stays True, FormClosed ends the whole application. The navigation buttons
        ' clear it before they run.
        closeApplicationFlag = True
        ' Centres the form on the primary screen's working area. For example, a width of 1920 and
        ' a form 800 wide give Left = 960 - 400 = 560.
        Me.Left = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 2) - (Me.Width / 2))
        Me.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2) - (Me.Height / 2))
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey[STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & CShort(gcaptureCD) & ")"
        gridLearningProgramme.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridLearningProgramme.SetText(1, 2, "Student Information")

        ' The Get methods and GetColumns all query through cn, so the connection must be open
        ' before they run.
        Call OpenCon()
        GetLearningProgramme()
        GetFETProgrammes()
        GetNSCProgrammes()
        GetColumns()
        ' Rows 1 and 2 hold the EMIS number and title set above. They stay hidden on screen and
        ' are shown only while the sheet prints.
        gridLearningProgramme.Row = 1
        gridLearningProgramme.RowHidden = True
        gridLearningProgramme.Row = 2
        gridLearningProgramme.RowHidden = True
    End Sub

    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click


        ' Cleared first so that closing this form while moving to the menu does not end the
        ' application. The form is shown and disposed only when CheckSaveButton returns True.
        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmSelectSchool.Show()
            Call Me.Dispose()
        End If


    End Sub

    Private Sub SaveFETProgrammes()

        Dim sql_Del As String
        Dim progCD, Gen, LevCD As Short
        Dim Value As Object
        Dim vx As Object
        Dim i As Short
        Dim row As Short
        Dim cmdInsert As ADODB.Command
 
        Try
            ' Save replaces the whole section. Every row for this capture, institution and year is
            ' deleted, then one row is inserted per non-empty cell, so clearing a cell removes its
            ' stored count. A failed insert undoes the delete.
            cn.BeginTrans()
            ' The delete uses the same three keys (capture, EMIS number, year) as
            ' GetFETProgrammes, so a reload shows exactly the rows this save writes.
            sql_Del = "Delete from tbl_Learner_FETPRogrammes where CaptureCD = " & CShort(gcaptureCD) & " and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear
            cn.Execute(sql_Del, vx)

            'Start of Second Table
            For row = 27 To 33
                ' Grid rows 27 to 33 become ProgrammeCD 1 to 7.
                progCD = row - 26
                ' Columns 2 to 7 form three level pairs, with the first column of each pair gender
                ' 1 and the second gender 2. For example, column 5 gives LevCD 6 and Gen 2.
                For i = 2 To 7
                    ' Reset on every cell so that an empty cell is not taken to hold the previous
                    ' cell's value.
                    Value = Nothing
                    Select Case i
                        Case Is = 2, 3
                            LevCD = 5
                        Case Is = 4, 5
                            LevCD = 6
                        Case Is = 6, 7
                            LevCD = 7
                    End Select
                    Select Case i
                        Case 2, 4, 6
                            Gen = 1
                        Case 3, 5, 7
                            Gen = 2
                    End Select
                    gridLearningProgramme.GetText(i, row, Value)
                    ' Empty cells insert nothing, so no zero rows are stored for them.
                    If IsNothing(Value) = False Then
                        'Insert statement
                        cmdInsert = New ADODB.Command
                        cmdInsert.ActiveConnection = cn
                        ' The keys are built into the SQL text, while the cell's quantity is sent
                        ' as the single adDouble parameter bound to the question mark.
                        cmdInsert.CommandText = "INSERT INTO tbl_Learner_FETPRogrammes(NatEMIS,CaptureCD,ProvinceCD,ProgrammeCD,LevelCD,GenderCD,Quantity,DataYear)" & "VALUES (" & gEmisnumber & "," & CShort(gcaptureCD) & "," & CShort(gProvCD) & "," & CShort(progCD) & "," & CShort(LevCD) & "," & CShort(Gen) & ",?," & gYear & ")"
                        cmdInsert.Parameters.Append(cmdInsert.CreateParameter("Quantity", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Value))
                        cmdInsert.Execute(vx)
                    End If
                Next i

            Next row
            ' Committed only after every cell has been inserted, so the table never holds a partly
            ' saved section.
            cn.CommitTrans()

            ' Logged only after the commit succeeds. A failure jumps to the Catch block before
            ' this call.
            Call SaveLogData(g_user, g_usercode, "tbl_Learner_FETPRogrammes", gEmisnumber, Now)
        Catch ex As Exception
            ' Rolls back the delete as well as any inserts, so the previously stored counts
            ' remain.
            cn.RollbackTrans()
            ' A failed section leaves the page marked unsaved.
            cmdSave.BackColor = System.Drawing.Color.Yellow
            Call ErrorMessage("frmlearnerInfo9_1", Err.Description, "Save Data Routine", Err.Number)
        End Try
    End Sub
    ''' <summary>
    ''' Reverses the FET save mapping. ProgrammeCD + 26 gives the row, and the level's base column
    ''' plus GenderCD gives the column.
    ''' </summary>
    Private Sub GetFETProgrammes()
        Dim levelCol, LevCD As Short
        Dim col As Short
        Dim row As Object

     
        Try
            rs = New Recordset

            rs.Open("SELECT * from tbl_Learner_FETPRogrammes where " & " CaptureCD = " & CShort(gcaptureCD) & " and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear, cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)


            Do While rs.EOF = False
                row = rs.Fields("programmeCD").Value
                ' For example, programmeCD 2, LevelCD 6 and gender 1 give row 28, column 4, the
                ' same cell SaveFETProgrammes reads back.
                row = Val(row) + 26
                LevCD = rs.Fields("LevelCD").Value
                ' LevelCD 5, 6 and 7 give base columns 1, 3 and 5. Adding GenderCD 1 or 2 then
                ' lands on columns 2 to 7.
                Select Case LevCD
                    Case Is = 5
                        levelCol = 1
                    Case Is = 6
                        levelCol = 3
                    Case Is = 7
                        levelCol = 5
                End Select
                col = rs.Fields("Gendercd").Value + levelCol
                gridLearningProgramme.SetText(col, row, rs.Fields("quantity").Value)

                rs.MoveNext()
            Loop

            rs.Close()
        Catch ex As Exception
            Call ErrorMessage("frmlearnerInfo9_1", Err.Description, "get Data Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the NSC section, which holds grid rows 39 to 43 (ProgrammeCD 1 to 5) and two
    ''' columns, 8 and 9.
    ''' </summary>
    Private Sub SaveNSCProgrammes()

        Dim sql_Del As String
        Dim row As Short
        Dim progCD As Short
        Dim vx, Value As Object
        Dim LevelCD As Short
        Dim Col, Gen As Short
        Dim cmdInsert As ADODB.Command
    
        Try

            cn.BeginTrans()
            sql_Del = "Delete from tbl_Learner_NSCProgrammes where CaptureCD = " & CShort(gcaptureCD) & " and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear
            cn.Execute(sql_Del, vx)

            'Start of Second Table
            For row = 39 To 43
                progCD = row - 38
                ' Gen walks the grid columns 8 and 9. Column 8 yields 1 and column 9 yields 2 in
                ' the variable LevelCD.
                For Gen = 8 To 9
                    Value = Nothing
                    Select Case Gen
                        Case Is = 8
                            LevelCD = 1
                        Case Is = 9
                            LevelCD = 2
                    End Select
                    Col = 8
                    gridLearningProgramme.GetText(Gen, row, Value)
                    If IsNothing(Value) = False Then
                        'Insert statement
                        cmdInsert = New ADODB.Command
                        cmdInsert.ActiveConnection = cn
                        ' The LevelCD field receives Col, which is always 8, and the GenderCD
                        ' field receives the 1 or 2 derived from the column. GetNSCProgrammes
                        ' reads that GenderCD back to find the column.
                        cmdInsert.CommandText = "INSERT INTO tbl_Learner_NSCProgrammes(NatEMIS,CaptureCD,ProvinceCD,ProgrammeCD,LevelCD,GenderCD,Quantity,DataYear)" & "VALUES (" & gEmisnumber & "," & CShort(gcaptureCD) & "," & CShort(gProvCD) & "," & CShort(progCD) & "," & CShort(Col) & "," & CShort(LevelCD) & ",?," & gYear & ")"
                        cmdInsert.Parameters.Append(cmdInsert.CreateParameter("Quantity", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Value))
                        cmdInsert.Execute(vx)
                    End If
                Next Gen
            Next row
            cn.CommitTrans()

            Call SaveLogData(g_user, g_usercode, "tbl_Learner_NSCProgrammes", gEmisnumber, Now)

        Catch ex As Exception
            cn.RollbackTrans()
            cmdSave.BackColor = System.Drawing.Color.Yellow
            Call ErrorMessage("frmlearnerInfo9_1", Err.Description, "Save Data Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Fills NSC rows 39 to 43 from the table. For example, programmeCD 3 with GenderCD 2 lands at
    ''' row 41, column 9.
    ''' </summary>
    Private Sub GetNSCProgrammes()
        Dim row, levelCol, LevelCD As Short
        Dim col As Short
        Dim Value As Object


        Try
            rs = New Recordset

            rs.Open("SELECT * from tbl_Learner_NSCProgrammes where " & " CaptureCD = " & CShort(gcaptureCD) & " and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear, cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            Do While rs.EOF = False
                Value = rs.Fields("programmeCD").Value
                row = Val(Value) + 38
                LevelCD = rs.Fields("LevelCD").Value
                levelCol = 7
                ' Base column 7 plus GenderCD 1 or 2 gives column 8 or 9, matching the columns
                ' SaveNSCProgrammes reads.
                col = rs.Fields("Gendercd").Value + levelCol
                gridLearningProgramme.SetText(col, row, rs.Fields("quantity").Value)

                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            Call ErrorMessage("frmlearnerInfo9_1", Err.Description, "get Data Routine", Err.Number)
        End Try
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click


        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo10.Show()
            Call Me.Dispose()
        End If


    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click


        closeApplicationFlag = False
        If CheckSaveButton(cmdSave, Me) = True Then
            frmLearnerInfo9.Show()
            Call Me.Dispose()
        End If

    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim result As System.Windows.Forms.DialogResult
        Dim prtdocument As New System.Drawing.Printing.PrintDocument
        Dim PrintDialog1 As New PrintDialog        ' New instance for print dialog

        Try
            PrintDialog1.Document = prtdocument                 ' Add printdocument to printdialog
            ' Rows 1 and 2 are unhidden only for the print so the printed sheet carries the EMIS
            ' number and title, then hidden again.
            If (PrintDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                gridLearningProgramme.Row = 1
                gridLearningProgramme.RowHidden = False
                gridLearningProgramme.Row = 2
                gridLearningProgramme.RowHidden = False
                gridLearningProgramme.PrintSheet()
                gridLearningProgramme.Row = 1
                gridLearningProgramme.RowHidden = True
                gridLearningProgramme.Row = 2
                gridLearningProgramme.RowHidden = True
            ElseIf result = System.Windows.Forms.DialogResult.Cancel Then

                Exit Sub
            End If
        Catch ex As Exception
            Call ErrorMessage("frmLearner9_1", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Each save catches its own errors, so a failure in one section still lets the following
        ' sections save. The page is marked saved here, and a section that fails marks it unsaved
        ' again.
        cmdSave.BackColor = System.Drawing.SystemColors.Control
        ' Learning programmes are saved first, then FET, then NSC. Each section commits or rolls
        ' back on its own.
        Call SaveLearningProgramme()
        Call SaveFETProgrammes()
        Call SaveNSCProgrammes()

    End Sub

    ''' <summary>
    ''' Locks and greys the grid columns of every level that has no enrolment rows for this capture
    ''' and year.
    ''' </summary>
    Private Sub GetColumns()
        Dim Row As Short
        Dim rs As Recordset
        Dim vx As Object

        Dim col As Short


        Row = 0
        rs = New Recordset

        ' Returns one row per LevelCD with its summed quantity. Only which levels appear is used
        ' here, not the totals.
        rs.Open("SELECT tbl_Learner_Enrolled.NatEmis,  Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD " & "FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & CShort(gcaptureCD) & " and DataYear =" & gYear & " " & "GROUP BY tbl_Learner_Enrolled.NatEmis,  tbl_Learner_Enrolled.LevelCD", cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' With no enrolment rows at all, Save is disabled and every vtotal entry stays 0, so all
        ' three sections end up locked.
        If rs.EOF = True Then
            vx = "You cannot continue as you have not entered your control totals in Question 2.3"
            Call UserMessage(vx)
            Me.cmdSave.Enabled = False
        End If

        Do While rs.EOF = False
            ' LevelCD must fall between 0 and 11 to index vtotal.
            vtotal(rs.Fields("levelCD").Value) = 1
            rs.MoveNext()
        Loop

        rs.Close()

        'SCHOOL PROGRAMME
        '================================================================
        For row = 6 To 21
            ' Here col is a level from 1 to 4, and level n owns grid columns 2n and 2n+1. For
            ' example, level 3 with no totals locks columns 6 and 7 on every row from 6 to 21.
            For col = 1 To 4
                If vtotal(col) = 0 Then
                    ' With BlockMode on, the BackColor and Lock settings below apply to the whole
                    ' range from Row/Col to Row2/Col2 rather than one cell.
                    gridLearningProgramme.BlockMode = True
                    Select Case col
                        Case 1
                            gridLearningProgramme.Row = row
                            gridLearningProgramme.Col = 2
                            gridLearningProgramme.Row2 = row
                            gridLearningProgramme.Col2 = 3
                        Case 2
                            gridLearningProgramme.Row = row
                            gridLearningProgramme.Col = 4
                            gridLearningProgramme.Row2 = row
                            gridLearningProgramme.Col2 = 5
                        Case 3
                            gridLearningProgramme.Row = row
                            gridLearningProgramme.Col = 6
                            gridLearningProgramme.Row2 = row
                            gridLearningProgramme.Col2 = 7
                        Case 4
                            gridLearningProgramme.Row = row
                            gridLearningProgramme.Col = 8
                            gridLearningProgramme.Row2 = row
                            gridLearningProgramme.Col2 = 9
                    End Select

                    gridLearningProgramme.BackColor = GetDefaultBackColor
                    gridLearningProgramme.Lock = True
                    gridLearningProgramme.BlockMode = False
                End If
            Next col
        Next row

        'FET PROGRAMME
        '================================================================
        For row = 27 To 33
            For col = 2 To 7
                If vtotal(col) = 0 Then
                    gridLearningProgramme.BlockMode = True
                    ' Levels 5, 6 and 7 own FET columns 2-3, 4-5 and 6-7, matching LevelCD 5 to 7
                    ' in SaveFETProgrammes.
                    Select Case col
                        Case 5
                            gridLearningProgramme.Row = row
                            gridLearningProgramme.Col = 2
                            gridLearningProgramme.Row2 = row
                            gridLearningProgramme.Col2 = 3
                        Case 6
                            gridLearningProgramme.Row = row
                            gridLearningProgramme.Col = 4
                            gridLearningProgramme.Row2 = row
                            gridLearningProgramme.Col2 = 5
                        Case 7
                            gridLearningProgramme.Row = row
                            gridLearningProgramme.Col = 6
                            gridLearningProgramme.Row2 = row
                            gridLearningProgramme.Col2 = 7
                    End Select

                    gridLearningProgramme.BackColor = GetDefaultBackColor
                    gridLearningProgramme.Lock = True
                    gridLearningProgramme.BlockMode = False
                End If
            Next col
        Next row

        'NSC PROGRAMME
        '================================================================
        For row = 39 To 43
            ' Level 8 alone governs both NSC columns, 8 and 9.
            col = 8
            If vtotal(col) = 0 Then
                gridLearningProgramme.BlockMode = True
                gridLearningProgramme.Row = row
                gridLearningProgramme.Col = col
                gridLearningProgramme.Row2 = row
                gridLearningProgramme.Col2 = col + 1
                gridLearningProgramme.BackColor = GetDefaultBackColor
                gridLearningProgramme.Lock = True
                gridLearningProgramme.BlockMode = False
            End If
        Next row
    End Sub

    ''' <summary>
    ''' Rewrites the learning programme section. Grid rows 6 to 21 become LearningProgrammeCD 3 to
    ''' 18, and columns 2 to 9 become four levels, each split into gender 1 and gender 2.
    ''' </summary>
    Private Sub SaveLearningProgramme()

        Dim sql_Del As String
        Dim col, row As Short
        Dim progCD, Gen, LevCD As Short
        Dim vx, Value As Object
        Dim cmdInsert As ADODB.Command

        Try

            cn.BeginTrans()
            sql_Del = "Delete from tbl_Learner_LearningProgramme where " & " CaptureCD = " & CShort(gcaptureCD) & " and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear
            cn.Execute(sql_Del, vx)

            'Start of First Table
            For row = 6 To 21
                ' For example, row 10 column 7 gives progCD 7, LevCD 3 and Gen 2.
                progCD = row - 3
                For col = 2 To 9
                    Value = Nothing

                    Select Case col
                        Case Is = 2, 3
                            LevCD = 1
                        Case Is = 4, 5
                            LevCD = 2
                        Case Is = 6, 7
                            LevCD = 3
                        Case Is = 8, 9
                            LevCD = 4
                    End Select
                    Select Case col
                        Case 2, 4, 6, 8
                            Gen = 1
                        Case 3, 5, 7, 9
                            Gen = 2
                    End Select

                    gridLearningProgramme.GetText(col, row, Value)
                    If IsNothing(Value) = False Then
                        'Insert statement
                        cmdInsert = New ADODB.Command
                        cmdInsert.ActiveConnection = cn
                        cmdInsert.CommandText = "INSERT INTO tbl_Learner_LearningProgramme(NatEMIS,CaptureCD,ProvinceCD,LearningProgrammeCD,LevelCD,GenderCD,Quantity,DataYear)" & "VALUES (" & gEmisnumber & "," & CShort(gcaptureCD) & "," & CShort(gProvCD) & "," & CShort(progCD) & "," & CShort(LevCD) & "," & CShort(Gen) & ",?," & gYear & ")"
                        cmdInsert.Parameters.Append(cmdInsert.CreateParameter("Quantity", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Value))
                        cmdInsert.Execute(vx)
                    End If
                Next col
            Next row
            cn.CommitTrans()
            Call SaveLogData(g_user, g_usercode, "tbl_Learner_LearningProgramme", gEmisnumber, Now)
        Catch ex As Exception
            cn.RollbackTrans()
            cmdSave.BackColor = System.Drawing.Color.Yellow
            Call ErrorMessage("frmLearnerInfo9_1", Err.Description, "Save Data Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the save mapping. For example, learningProgrammeCD 7, LevelCD 3 and GenderCD 2 give
    ''' row 7 + 3 = 10 and column 5 + 2 = 7.
    ''' </summary>
    Private Sub GetLearningProgramme()
        Dim levelCol, LevCD As Short
        Dim col As Short
        Dim row As Object


        Try
            rs = New Recordset

            rs.Open("SELECT * from tbl_Learner_LearningProgramme where " & " CaptureCD = " & CShort(gcaptureCD) & " and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear, cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            Do While rs.EOF = False
                row = rs.Fields("learningProgrammeCD").Value
                row = Val(row) + 3
                LevCD = rs.Fields("LevelCD").Value
                Select Case LevCD
                    Case Is = 1
                        levelCol = 1
                    Case Is = 2
                        levelCol = 3
                    Case Is = 3
                        levelCol = 5
                    Case Is = 4
                        levelCol = 7
                End Select
                col = rs.Fields("Gendercd").Value + levelCol
                gridLearningProgramme.SetText(col, row, rs.Fields("quantity").Value)
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            Call ErrorMessage("frmLearnerInfo9_1", Err.Description, "Get Data Routine", Err.Number)
        End Try
    End Sub

    Private Sub gridLearningProgramme_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridLearningProgramme.KeyPressEvent
        ' Yellow marks unsaved edits. Save sets it back to Control, and a section whose save fails
        ' sets it yellow again.
        cmdSave.BackColor = System.Drawing.Color.Yellow
    End Sub

    Private Sub frmLearner9_1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The shared connection is closed on every close, whether or not the application then
        ' exits.
        CloseCon()
        ' Closing this form exits the application unless a navigation button has cleared the
        ' flag first.
        If closeApplicationFlag = True Then
            Application.Exit()
        End If

    End Sub
End Class

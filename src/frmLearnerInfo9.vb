' Shows, edits and saves learner counts for the current EMIS number, capture and year. The counts
' sit in a grid with one row per learning language code and one column per level and gender pair.
' On load the grid is filled from tbl_Learner_LearningLanguage, and then the column pairs of
' levels with no rows in tbl_Learner_Enrolled are locked. Saving deletes the stored rows and
' inserts one row per filled cell. A key press turns the save button yellow. The navigation
' buttons go through CheckSaveButton and clear the shared closeApplicationFlag before opening
' another form.
Imports ADODB
Imports System.Drawing.Printing
Friend Class frmLearnerInfo9
	Inherits System.Windows.Forms.Form
	
	
	
	''' <summary>
	''' Slots 1 to 4 flag levels that have enrolment totals: GetColumns sets a slot to 1 and the
	''' close handler resets it to 0. A LevelCD outside 0 to 11 would raise an index error in
	''' GetColumns, which has no Try block.
	''' </summary>
	Private vtotal(11) As Short
	Dim rs As Recordset
	
	
	Private Sub frmLearnerInfo9_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
        ' Stays True unless a navigation button clears it, so closing this form any other way ends
        ' the application.
        closeApplicationFlag = True
		
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey[" & "STUDENT INFORMATION" & "]" & " - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
		
		OpenCon()
		
        ' Stored values must be placed before GetColumns locks column pairs, and before rows 1 and
        ' 2 are hidden.
        GetLearningProgramme()
        ' Rows 1 and 2 carry the EMIS number and title; they are hidden on screen and shown only
        ' while printing.
        gridLearningProgramme.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridLearningProgramme.SetText(1, 2, "Student Information")

        GetColumns()

        gridLearningProgramme.Row = 1
        gridLearningProgramme.RowHidden = True

        gridLearningProgramme.Row = 2
        gridLearningProgramme.RowHidden = True

        SuppressZero(gridLearningProgramme, 17, 13, 4, 2)
	End Sub
	
	Private Sub frmLearnerInfo9_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		
		Dim i As Short
		' Only the four level slots are used, so only those are cleared.
		For i = 1 To 4
			vtotal(i) = 0
		Next 
		
		ModDatabaseConnection.CloseCon()
		If closeApplicationFlag = True Then
			System.Windows.Forms.Application.Exit()
		End If
	End Sub
	
	
	Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
		SaveLearningProgramme()

	End Sub
	
    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        closeApplicationFlag = False
        ' The move happens only when CheckSaveButton returns True; the flag is cleared first so
        ' disposing this form does not end the application.
        If CheckSaveButton(Me.cmdSave, Me) Then
            frmLearnerInfo9_1.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        If CheckSaveButton(Me.cmdSave, Me) Then
            frmSNELearners2.Show()
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False
        If CheckSaveButton(Me.cmdSave, Me) Then
            frmSelectSchool.Show()
            Me.Dispose()
        End If
    End Sub
	
	Private Sub cmdPrintPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintPage.Click
        Dim PrintVB As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer

        Try


            Dim Doc As New System.Drawing.Printing.PrintDocument
            Dim PrintDia As New PrintDialog()
            PrintDia.Document = Doc
            Dim RES As DialogResult
            If PrintDia.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The two header rows are shown just for PrintSheet and hidden again afterwards,
                ' so the printout carries the EMIS number and title.
                gridLearningProgramme.Row = 1
                gridLearningProgramme.RowHidden = False

                gridLearningProgramme.Row = 2
                gridLearningProgramme.RowHidden = False


                gridLearningProgramme.PrintSheet()

                gridLearningProgramme.Row = 1
                gridLearningProgramme.RowHidden = True

                gridLearningProgramme.Row = 2
                gridLearningProgramme.RowHidden = True


            ElseIf RES = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception
            ErrorMessage("frmLearnerInfo9", Err.Description, "Print Routine", Err.Number)

        End Try

	End Sub

    ''' <summary>
    ''' Draws a bitmap snapshot of GroupBox2 at the top-left corner of the page margins.
    ''' </summary>
    Private Sub Doc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim Left As Single = e.MarginBounds.Left
        Dim Top As Single = e.MarginBounds.Top
        Dim img As Image
        img = New Drawing.Bitmap(GroupBox2.Width, GroupBox2.Height)
        GroupBox2.DrawToBitmap(img, New Rectangle(0, 0, GroupBox2.Width, GroupBox2.Height))
        e.Graphics.DrawImage(img, Left, Top)
    End Sub
	
	Private Sub SaveLearningProgramme()
		Dim col As Short
		Dim levelCD As Short
		Dim GenderCD As Short
		Dim row As Short
        Dim quantity As Object

        Try


            ' Every stored row for this EMIS number, capture and year is removed first, so a save
            ' replaces the data, and a cell left empty ends with no row at all.
            cn.Execute("Delete from tbl_Learner_LearningLanguage where  CaptureCD = " & gcaptureCD & " and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear)

            ' Rows 6 to 27 hold 22 language codes, stored as row minus 5: row 6 is code 1 and row
            ' 27 is code 22.
            For row = 6 To 27

                For col = 2 To 9
                    quantity = Nothing

                    ' Columns come in pairs per level, and the even column is gender 1, the odd
                    ' one gender 2. For example, column 7 gives level 3 and gender 2.
                    Select Case col
                        Case 2, 3
                            levelCD = 1
                        Case 4, 5
                            levelCD = 2
                        Case 6, 7
                            levelCD = 3
                        Case 8, 9
                            levelCD = 4

                    End Select

                    Select Case col
                        Case 2, 4, 6, 8
                            GenderCD = 1
                        Case 3, 5, 7, 9
                            GenderCD = 2

                    End Select
                    gridLearningProgramme.GetText(col, row, quantity)


                    ' Only cells for which GetText leaves quantity set produce an insert.
                    If Not quantity Is Nothing Then

                        Dim cmdInsert As New ADODB.Command
                        cmdInsert.ActiveConnection = cn
                        cmdInsert.CommandText = "INSERT INTO tbl_Learner_LearningLanguage(NatEMIS,CaptureCD,ProvinceCD,LearninglanguageCD,LevelCD,GenderCD,Quantity,DataYear)VALUES (" _
                        & gEmisnumber & "," & gcaptureCD & "," & gProvCD & "," & row - 5 & "," & levelCD & "," & GenderCD & ",?," & gYear & ")"
                        ' Quantity goes in as a text parameter of up to 255 characters; the other
                        ' values are joined into the SQL text.
                        cmdInsert.Parameters.Append(cmdInsert.CreateParameter("Quantity", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, quantity))
                        cmdInsert.Execute()


                    End If
                Next col
            Next row

            SaveLogData(g_user, g_usercode, "tbl_Learner_LearningLanguage", gEmisnumber, Now)
            ' Restores the normal colour, clearing the yellow unsaved marker set by the key press
            ' handler.
            cmdSave.BackColor = System.Drawing.SystemColors.Control


        Catch ex As Exception
            ErrorMessage("frmLearnerInfo9", Err.Description, "Save Data Routine", Err.Number)

        End Try


	End Sub
	
	Private Sub GetLearningProgramme()
		Dim levelCol As Short
		Dim row As Short
        Dim col As Short

        Try


            rs = New Recordset
            rs.Open("SELECT * from tbl_Learner_LearningLanguage where  CaptureCD = " & gcaptureCD & " and NatEMIS = " & gEmisnumber & " and DataYear =" & gYear, cn)
            While Not rs.EOF

                ' Reverses the save mapping: row is code plus 5, and column is GenderCD plus 2 ×
                ' LevelCD − 1. For example, level 3 and gender 2 give 2 + 5 = 7, the column the
                ' save reads for that pair.
                row = Val(rs.Fields("learningLanguageCD").Value) + 5
                ' A LevelCD outside 1 to 4 keeps the levelCol of the previous record, or 0 for the
                ' first record.
                Select Case CShort(rs.Fields("LevelCD").Value)
                    Case 1
                        levelCol = 1
                    Case 2
                        levelCol = 3
                    Case 3
                        levelCol = 5
                    Case 4
                        levelCol = 7

                End Select
                col = rs.Fields("Gendercd").Value + levelCol
                gridLearningProgramme.SetText(col, row, rs.Fields("quantity"))
                rs.MoveNext()
            End While
            rs.Close()

        Catch ex As Exception
            ErrorMessage("frmLearnerInfo9", Err.Description, "Get Data Routine", Err.Number)

        End Try


	End Sub
	
	Private Sub GetColumns()
        Dim i As Short
        Dim rstemp As Recordset
        rstemp = New Recordset

        ' Only which levels appear matters; the summed totals are not read. With no rows at all,
        ' the message is shown and saving is disabled.
        rstemp.Open("SELECT tbl_Learner_Enrolled.NatEmis, " & " Sum(tbl_Learner_Enrolled.Quantity) AS Total, tbl_Learner_Enrolled.LevelCD FROM tbl_Learner_Enrolled where natemis = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and DataYear =" & gYear & " GROUP BY tbl_Learner_Enrolled.NatEmis, " & " tbl_Learner_Enrolled.LevelCD", cn)
        If rstemp.EOF Then
            UserMessage("You cannot continue as you have not entered your control totals in Question 2.3")
            cmdSave.Enabled = False
        End If

        While Not rstemp.EOF
            ' Marks each level that has enrolment rows.
            vtotal(CInt(rstemp.Fields("levelCD").Value)) = 1
            rstemp.MoveNext()
        End While
        rstemp.Close()

        'lock those cells for levels with no control totals

        For i = 1 To 4

            'for those levels with NO control totals, lock the cells so they cant enter students on a grade where they don't have students e.g. grades without streams
            If vtotal(i) = 0 Then
                ' In block mode, the Col and Col2 set below pick the level's column pair, which is
                ' then recoloured and locked so no counts are entered for that level.
                Me.gridLearningProgramme.BlockMode = True

                'set up the grid for next entry
                Select Case i
                    Case 1
                        Me.gridLearningProgramme.Col = 2
                        Me.gridLearningProgramme.Col2 = 3
                    Case 2
                        Me.gridLearningProgramme.Col = 4
                        Me.gridLearningProgramme.Col2 = 5
                    Case 3
                        Me.gridLearningProgramme.Col = 6
                        Me.gridLearningProgramme.Col2 = 7
                    Case 4
                        Me.gridLearningProgramme.Col = 8
                        Me.gridLearningProgramme.Col2 = 9

                End Select
                gridLearningProgramme.BackColor = GetDefaultBackColor()
                gridLearningProgramme.Lock = True

                ' Block mode is switched off so that later Col and Row settings address single
                ' cells again.
                gridLearningProgramme.BlockMode = False


            End If
        Next i
    End Sub
	
	Private Sub gridLearningProgramme_KeyPressEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridLearningProgramme.KeyPressEvent
		' Any key press in the grid marks the data as unsaved; SaveLearningProgramme restores the
		' colour after a save that raises no error.
		cmdSave.BackColor = System.Drawing.Color.Yellow
	End Sub
End Class

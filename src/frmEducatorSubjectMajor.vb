' Lets a user view and edit one educator's qualification codes for the current data year in a
' spreadsheet grid, then write them back. Loading reads codes below 33 into fixed grid rows and
' marks each one with "1" in column 3. It also reads the qualification category and the two
' qualified answers into rows 3, 6 and 7. Saving first checks rows 6 and 7, then in one
' transaction replaces the year's codes with the rows marked "1" and updates the information row.
' The educator id must be set through EducatorId or Edid before the form loads; the connection,
' year and EMIS number are shared globals.
Imports System.Windows.Forms.Form
Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic
Public Class frmEducatorSubjectMajor

    Private m_EMISNumber As Double
    ''' <summary>
    ''' Educator id used in every query. Both EducatorId and Edid write it, and its quotes are
    ''' doubled each time it is put into SQL.
    ''' </summary>
    Private Vedid As String

    ''' <summary>
    ''' Recordset kept at class level; only GetEducatorqualifications opens and closes it.
    ''' </summary>
    Private rs As ADODB.Recordset

    WriteOnly Property EducatorId() As String
        Set(ByVal Value As String)
            Vedid = Value
        End Set
    End Property
    WriteOnly Property EmisNumber() As Double
        Set(ByVal Value As Double)
            m_EMISNumber = Value
        End Set
    End Property

    WriteOnly Property Edid() As String
        Set(ByVal value As String)
            Me.Vedid = value
        End Set
    End Property

    ''' <summary>
    ''' When CheckSaveButton allows leaving, this reloads the educator list on the selection form
    ''' and disposes this form. The flag is cleared so that closing this form does not end the
    ''' application.
    ''' </summary>
    Private Sub cmdEducatorList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEducatorList.Click
        If CheckSaveButton(cmdSave, Me) = True Then
            With frmSelectEducator
                OpenCon()
                .GetEducators()
                Me.Dispose()
                closeApplicationFlag = False
            End With
        End If
    End Sub
    ''' <summary>
    ''' The next form receives the educator id before this form is disposed, and is shown
    ''' afterwards.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        If CheckSaveButton(Me.cmdSave, Me) = True Then
            With frmEducatorQualification
                .EducatorId = Vedid
                Me.Dispose()
                .Show()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Returns to the educator data form in edit mode, passing the same id and the global EMIS
    ''' number.
    ''' </summary>
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If CheckSaveButton(Me.cmdSave, Me) = True Then
            With frmEducatorData
                .EducatorId = Vedid
                .FormMode = "Edit"
                .EmisNumber = gEmisnumber
                Me.Dispose()
                .Show()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Only OK in the print dialog prints anything. The grid's own PrintSheet does the printing, so
    ''' the PrintDocument only backs the dialog.
    ''' </summary>
    Private Sub cmdPrintPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintPage.Click
        Try
            Dim dr As DialogResult
            Dim PrintDoc As New Printing.PrintDocument
            Dim PrintDlg As PrintDialog = New PrintDialog()
            PrintDlg.Document = PrintDoc
            If PrintDlg.ShowDialog() = DialogResult.OK Then
                Me.Printgrid()
                Exit Sub
            ElseIf dr = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        Catch ex As System.Exception
            ErrorMessage("frmEducatorSubjectmajor", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub
    ''' <summary>
    ''' Marks each stored code and fills the three information cells. Any error is shown in a
    ''' message box and leaves the grid partly filled.
    ''' </summary>
    Private Sub GetEducatorqualifications()
        Try
            Dim i As Short
            Dim row As Short
            i = 0
            rs = New ADODB.Recordset
            Dim rsinfo As New ADODB.Recordset
            rs.Open("select * from tbl_Educator_qualificationtypes where IDnumber = '" & Replace(Vedid, "'", "''") & "' and qualificationCD < 33 and datayear = " & gYear, cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While Not rs.EOF
                ' Codes map to rows with a gap between groups: 1 gives 10 and 4 gives 13, 5 gives
                ' 15 and 17 gives 27, 18 gives 29 and 22 gives 33, 23 gives 35 and 32 gives 44.
                ' Rows 14, 28 and 34 are never marked, and 44 is the last row the save loop reads.
                Select Case rs.Fields("qualificationCD").Value
                    Case 1 To 4
                        row = rs.Fields("qualificationCD").Value + 9
                    Case 5 To 17
                        row = rs.Fields("qualificationCD").Value + 10
                    Case 18 To 22
                        row = rs.Fields("qualificationCD").Value + 11
                    Case 23 To 32
                        row = rs.Fields("qualificationCD").Value + 12
                End Select
                Me.gridQual.SetText(3, row, "1")
                'TURN CELL COLOR TO YELLOW
                Me.gridQual.Col = 2
                Me.gridQual.Row = row
                Me.gridQual.BackColor = Color.Yellow
                rs.MoveNext()
            End While
            rs.Close()
            ' The information row is read by id only, not by year. Its category and answers go to
            ' column 3 of rows 3, 6 and 7.
            rsinfo.Open("Select * from tbl_educator_information where IDNumber ='" & Replace(Vedid, "'", "''") & "'", cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Me.gridQual.SetText(3, 3, rsinfo.Fields.Item("QualificationCategory").Value)
            Me.gridQual.SetText(3, 6, rsinfo.Fields.Item("MathematicsQualified").Value)
            Me.gridQual.SetText(3, 7, rsinfo.Fields.Item("NaturalScienceQualified").Value)
            rsinfo.Close()
        Catch ex As System.Exception
            MsgBox(Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Called only from cmdSAVE_Click, after its check of rows 6 and 7. Errors are rolled back and
    ''' shown here rather than passed to the caller.
    ''' </summary>
    Private Sub SaveEducatorQualifications()
        Try
            ' Only codes below 33 for this year are removed, so rows with other codes survive. The
            ' inserts below then rebuild the set from the grid, so saving twice does not duplicate
            ' rows. The delete is undone when the save stops before the end.
            cn.BeginTrans()
            cn.Execute("Delete from  tbl_Educator_qualificationtypes where IDnumber = '" & Replace(Vedid, "'", "''") & "' and qualificationCD < 33 and datayear = " & gYear)
            Dim i As Short
            Dim qualificationCategory As Object = Nothing
            Dim mathematicsQualified As Object = Nothing
            Dim naturalScienceQualified As Object = Nothing
            Dim qualificationtype As Object = Nothing
            Dim loopindex As Short
            Call Me.gridQual.GetText(3, 3, qualificationtype)
            If Not qualificationtype Is Nothing Then
                ' The category must be 0 or lie between 10 and 14. An out-of-range value clears
                ' the cell and ends the save, keeping the stored rows.
                If (qualificationtype < 10 Or qualificationtype > 14) And qualificationtype <> 0 Then
                    cn.RollbackTrans()
                    MsgBox("Please Insert a value for qualification category from a range of 10 to 14 or 0 to continue")
                    Me.gridQual.SetText(3, 3, "")
                    Exit Sub
                End If
            End If
            ' Rows 10 to 44 cover every row the load can mark. A row counts only when column 3
            ' holds exactly "1". The code stored is read from column 1 of that row, not worked out
            ' from the row number.
            For loopindex = 10 To 44

                qualificationtype = Nothing
                Call Me.gridQual.GetText(3, loopindex, qualificationtype)
                If qualificationtype <> "" Then
                    If qualificationtype = "1" Then
                        qualificationtype = Nothing
                        Call Me.gridQual.GetText(1, loopindex, qualificationtype)
                        If Not qualificationtype Is Nothing Then
                            i = Val(qualificationtype)
                        End If
                        cn.Execute("insert into tbl_Educator_qualificationtypes(NatEMIS,datayear,IDNumber,qualificationCD)VALUES(" & gEmisnumber & "," & gYear & ",'" & Replace(Vedid, "'", "''") & "'," & i & ")")
                    End If
                End If
            Next

            Call gridQual.GetText(3, 3, qualificationCategory)
            Call gridQual.GetText(3, 6, mathematicsQualified)
            Call gridQual.GetText(3, 7, naturalScienceQualified)
            ' Without a category, the information row is left unchanged. The three values are
            ' parsed with the invariant culture, so an empty answer or a decimal comma throws. The
            ' whole save, deletes included, is then rolled back.
            If qualificationCategory IsNot Nothing Then
                Dim cmdUpdate As New ADODB.Command
                cmdUpdate.ActiveConnection = cn
                ' The values go in as parameters, while the id is still joined into the text with
                ' its quotes doubled.
                cmdUpdate.CommandText = "update tbl_educator_information set QualificationCategory = ?, 
                            MathematicsQualified = ?, NaturalScienceQualified = ?
                            where IDnumber = '" & Replace(Vedid, "'", "''") & "'"
                cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("QualificationCategory", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, , Double.Parse(CStr(qualificationCategory), Globalization.CultureInfo.InvariantCulture)))
                cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("MathematicsQualified", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, , Double.Parse(CStr(mathematicsQualified), Globalization.CultureInfo.InvariantCulture)))
                cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("NaturalScienceQualified", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, , Double.Parse(CStr(naturalScienceQualified), Globalization.CultureInfo.InvariantCulture)))
                cmdUpdate.Execute()
            End If
            cn.CommitTrans()

            ' Restores the default color, which a mouse press in the grid had turned yellow. This
            ' is reached only after a commit.
            cmdSave.BackColor = SystemColors.Control
        Catch ex As System.Exception
            cn.RollbackTrans()
            MessageBox.Show(ex.ToString, "FormEducatorSubjectMajor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' A blank, zero or non-numeric answer in row 6 or 7 blocks the save, because Val returns 0 for
    ''' each of them; for example "abc" gives 0.
    ''' </summary>
    Private Sub cmdSAVE_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click

        Dim answer1 As Object = Nothing
        Dim answer2 As Object = Nothing
        Dim strMsg As String
        Call Me.gridQual.GetText(3, 6, answer1)
        Call Me.gridQual.GetText(3, 7, answer2)
        If ((answer1 Is Nothing Or answer2 Is Nothing) Or Val(answer1) = 0) Or Val(answer2) = 0 Then
            strMsg = "You must complete question 3.27 before you can save."
            UserMessage(strMsg)
            Exit Sub
        End If
        Try
            SaveEducatorQualifications()
            ' SaveEducatorQualifications catches its own errors, so this log entry is written
            ' after every call, including one that was rolled back.
            SaveLogData(g_user, g_usercode, "Staff Qualifications: " & Vedid, gEmisnumber, Now)
        Catch ex As System.Exception
            MsgBox(Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the connection before any reading. It writes header text into rows 1 and 2 and hides
    ''' them on screen, then loads the stored qualifications.
    ''' </summary>
    Private Sub frmEducatorSubjectMajor_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STAFF INFORMATION]" & " - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
        OpenCon()
        Me.gridQual.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber & "")
        Me.gridQual.Row = 1
        gridQual.RowHidden = True
        Me.gridQual.SetText(1, 2, "Staff Details")
        Me.gridQual.Row = 2
        gridQual.RowHidden = True
        Call GetEducatorqualifications()
    End Sub
    ''' <summary>
    ''' Closes the shared connection on every close. The application ends only while the global flag
    ''' is still set, and cmdEducatorList_Click clears that flag.
    ''' </summary>
    Private Sub frmEducatorSubjectMajor_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        CloseCon()
        If closeApplicationFlag = True Then
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Rows 1 and 2 are shown only while the sheet prints, so the printout carries the EMIS number
    ''' and header; they are hidden again afterwards. Any error ends the routine without a message.
    ''' </summary>
    Sub Printgrid()
        Try
            With gridQual
                .Row = 1
                .RowHidden = False
                .Row = 2
                .RowHidden = False
                .PrintSheet()
                .Row = 1
                .RowHidden = True
                .Row = 2
                .RowHidden = True
            End With
        Catch ex As System.Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Any mouse press in the grid turns the save button yellow, whether or not a value changes.
    ''' </summary>
    Private Sub gridQual_MouseDownEvent(sender As Object, e As AxFPSpread._DSpreadEvents_MouseDownEvent) Handles gridQual.MouseDownEvent
        cmdSave.BackColor = Color.Yellow
    End Sub

    Private Sub gridQual_EditChange(sender As Object, e As AxFPSpread._DSpreadEvents_EditChangeEvent) Handles gridQual.EditChange
        Dim value As Object = Nothing
        Dim intRow As Short = gridQual.ActiveRow
        Dim intCol As Short = gridQual.ActiveCol


    End Sub

End Class

' A centre selection menu for an annual survey. The user finds centres by EMIS number prefix, by
' name prefix or by the whole province, and GetSchools lists them in a Spread grid with province
' in column 1, EMIS number in column 2 and name in column 3. Clicking a row or pressing a menu
' button writes the chosen centre into the globals gEmisnumber and g_CentreName, and SetButtons
' enables or disables buttons depending on IsCET. MoveToForm guards every move onward: it needs a
' non-zero EMIS in the active row before it shows the next form and closes this one. GetSchools
' opens and closes the shared connection on each call.
Imports AxFPSpread.AxvaSpread
Public Class frmSelectSchool
    Inherits Form
    ''' <summary>
    ''' Reused by GetSchools, which assigns a new Recordset on every call and closes it after
    ''' reading.
    ''' </summary>
    Private rs As ADODB.Recordset
    Dim vcol As Short
    Dim vSchoolCode As Double
    Dim vSite_Name As String
    Dim vProv As Short
    Dim vSite_Centre As String

    ''' <summary>
    ''' [frmSelectSchool_Load]
    ''' This will load when the form has loaded and the boxes / variables can be used.
    ''' </summary>
    Private Sub frmSelectSchool_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim temp As Object = Nothing

        ' gInstType is shown here before SetButtons at the end of Load sets it again, so the title
        ' reflects the value it held on entry.
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [MAIN MENU] - (CaptureID = " & CStr(gcaptureCD) & ")"

        OpenCon()

        '   Set up the sql text on start of the form
        optEMIS.Select()
        gridSchools.SetText(1, 1, " EMIS NUMBER: " & gEmisnumber)
        gridSchools.SetText(1, 2, " Student Information")
        ' Loads every centre in the user's province; the SQL reads the global gProvCD directly.
        Call GetSchools("optprov", gProvCD)
        optEMIS.Focus()
        gridSchools.GetText(2, gridSchools.ActiveRow, temp)
        ' The cell comes back as an Object; an empty cell becomes 0 so SetButtons always receives
        ' a number.
        gEmisnumber = IIf(temp = "", 0, temp)
        SetButtons(gEmisnumber)
    End Sub

    Private Sub frmSelectSchool_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Call CloseCon()
        ' This form still counts in OpenForms during FormClosed, so a count of 1 means no other
        ' form remains and the application ends.
        If My.Application.OpenForms.Count = 1 Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' cmdSearch_Click
    ''' Find the correct school apart of the routine.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles cmdSearch.Click
        ' Checks run in order: empty text is rejected first, then the EMIS mode requires numeric
        ' text and the Name mode rejects it; with the All option checked nothing is searched.
        Dim strStatement As String
        'Check if the textbox is empty
        If txtSearch.Text = "" Then
            Call modExtendedMsgBox.UserMessage("Please enter the search text.")
            Exit Sub
        ElseIf optEMIS.Checked = True Then 'Check if the EMIS radio buttons is checked
            ' Clear the txt school name textbox
            txtSchoolName.Text = ""
            'Check if the txtbox has text for just numbers
            If IsNumeric(txtSearch.Text) = False Then
                Call modExtendedMsgBox.UserMessage("Please enter a valid EMIS number.")
                txtSearch.Text = ""
                txtSchoolName.Text = ""
                Exit Sub
            Else
                'set the variable for the GetSchools routine
                strStatement = "optEMIS"
            End If
        ElseIf optName.Checked = True Then 'Check if the Name radio buttons is checked
            'set the variable for the GetSchools routine
            strStatement = "optName"
            ' Clear the txt school name textbox
            txtSchoolName.Text = ""
            ' Purely numeric text such as "1234" is refused here, while mixed text such as "12A"
            ' goes through to a name search.
            If IsNumeric(txtSearch.Text) = True Then
                Call modExtendedMsgBox.UserMessage("Please enter a centre name.")
                txtSearch.Text = ""
                Exit Sub
            End If
        Else
            'If no radio buttons is checked then exit the routine
            Exit Sub
        End If
        ' Load up the schools based on search text
        Call GetSchools(strStatement)
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles cmdNew.Click
        Dim vemis As String
        gEmisnumber = 0
        vemis = InputBox("Please enter the EMIS number of a centre.", "", "")
        ' When TryParse fails it leaves gEmisnumber at 0, so text like "abc" reaches the check
        ' below and is refused, while blank input exits silently.
        Try
            If Double.TryParse(vemis, gEmisnumber) = False Then
                If String.IsNullOrEmpty(vemis.Trim) Then
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        ' The digit count comes from the string form of the Double: 123456789 gives nine
        ' characters and passes, while 12345 gives five and is refused.
        If Len(CStr(gEmisnumber)) <> 9 Or gEmisnumber = 0 Then
            Call modExtendedMsgBox.UserMessage("The EMIS number you entered is incorrect." & vbNewLine & _
                                               "You are required to enter a valid National EMIS number of 9 digits that starts with the provincial code.")
            gEmisnumber = 0
            Exit Sub
        End If
        frmGeneralInfo1.Show()
    
    End Sub

    Private Sub cmdMenu1_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdMenu1.Click
        Dim vrow As Integer = 0
        Dim vemis As Object = Nothing
        vrow = gridSchools.ActiveRow
        gridSchools.GetText(2, vrow, vemis)
        ' An empty EMIS cell maps to 0; otherwise the cell text is converted to the Double.
        gEmisnumber = IIf(vemis = "", 0, vemis)
        If vemis <> "" Then
            If gEmisnumber = 0 Then
                gEmisnumber = Val(InputBox("Please enter the EMIS number of a centre.", "", ""))
                ' With And, a value of 0 (for instance an empty or cancelled prompt, since Val("")
                ' is 0) passes silently; only non-zero values that are not nine digits are
                ' refused.
                If Len(CStr(gEmisnumber)) <> 9 And gEmisnumber <> 0 Then
                    Call modExtendedMsgBox.UserMessage("The EMIS number that you you entered is incorrect." & vbNewLine & _
                                                       "You are required to enter a valid National EMIS number of 9 digits that starts with the provincial code.")
                    gEmisnumber = 0
                    Exit Sub
                End If
            End If

            ' IsCET chooses between the CET and the general information form; MoveToForm then
            ' reads the grid row again on its own.
            If IsCET() = False Then
                Call MoveToForm(frmGeneralInfo1)
            Else
                Call MoveToForm(frmGeneralInfo_CET)
            End If
        Else
            ' When the active row has no EMIS, the entered number is only stored in gEmisnumber
            ' and no form is opened.
            If gEmisnumber = 0 Then
                gEmisnumber = Val(InputBox("Please enter the EMIS number of a centre.", "", ""))
                If Len(CStr(gEmisnumber)) <> 9 And gEmisnumber <> 0 Then
                    Call modExtendedMsgBox.UserMessage("The EMIS number that you you entered is incorrect." & vbNewLine & _
                                                       "You are required to enter a valid National EMIS number of 9 digits that starts with the provincial code.")
                    gEmisnumber = 0
                    Exit Sub
                End If
            End If
        End If
    End Sub

    Private Sub cmdMenu2_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdMenu2.Click
        'Proceed to the Educators
        Call MoveToForm(frmStaff)
    End Sub

    Private Sub cmdMenu3_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdMenu3.Click
        'Proceed to the Learners
        Call MoveToForm(frmLearnerMenu)
    End Sub

    Private Sub cmdMenu4_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdMenu4.Click
        Call MoveToForm(frmSelectEducator)

    End Sub

    Private Sub cmdMenu5_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdMenu5.Click
        Dim vrow As Short = 0
        Dim vlcode As Object = Nothing
        vrow = gridSchools.ActiveRow
        ' Column 3 holds the centre name, which is stored before MoveToForm checks the EMIS
        ' number.
        gridSchools.GetText(3, vrow, vlcode)
        If vlcode IsNot Nothing Then g_CentreName = vlcode
        Call MoveToForm(frmSelectSatellite)
    End Sub

    Private Sub cmdAdministration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdministration.Click
        'Administrative functions
        frmDataCaptured.Show()
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdPrint.Click

        'print the contents of the grid
        Dim vNumberPrintCopies As Integer
        Dim printerName As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim printResult As DialogResult
        Try
            Dim printDocument As New System.Drawing.Printing.PrintDocument()
            Dim cdPrint As New PrintDialog()
            cdPrint.Document = printDocument

            If cdPrint.ShowDialog() = DialogResult.OK Then
                ' PrintSheet prints the grid's whole sheet once the dialog returns OK.
                gridSchools.PrintSheet()
                Exit Sub

            ElseIf printResult = DialogResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception

            ' Any exception raised while setting up or showing the print dialog is reported
            ' through ErrorMessage.
            ErrorMessage("frmSelectSchool", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    Private Sub cmdprevious_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles cmdprevious.Click
        frmPasswordExisting.Show()
        ' Goes back to the password form and releases this form.
        Dispose()
    End Sub

    Private Sub cmdDone_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles cmdDone.Click
        ' The connection is closed before the application ends.
        Call CloseCon()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' GetSchools
    ''' Loads all the schools.
    ''' </summary>
    ''' <param name="OptSearch"></param>
    ''' <param name="ProvinceCode"></param>
    Public Sub GetSchools(ByRef OptSearch As String, Optional ByRef ProvinceCode As Short = 0)
        Dim row As Short
        Try
            'Clear and Case set spreadsheet and write column headings
            OpenCon()
            ' Columns 1 to 3 are cleared over all current rows. MaxRows changes only when the
            ' query returns rows, so an empty result leaves the old row count with blank cells.
            gridSchools.ClearRange(1, 1, 3, gridSchools.MaxRows, True)
            row = 1
            rs = New ADODB.Recordset
            Dim strSQL As String = String.Empty
            ' Select the correct sql statement
            'NOTE That all searches with EMIS numbers, Site Names, Site Centres and Site Types must come from the tbl_General_Information table and not the tbl_School_Sites table.
            If OptSearch = "optEMIS" Then
                ' LIKE with a trailing % gives a prefix match: search text "123" lists every EMIS
                ' number starting with 123. The text goes through safesql before it is placed in
                ' the SQL.
                strSQL = "Select ProvinceCD,NatEMIS,Centres_name,CentreType from tbl_General_Information where NatEMIS like  '" & safesql(txtSearch.Text) & "%' ORDER BY CentreType DESC, Centres_name ASC"
            ElseIf OptSearch = "optName" Then
                strSQL = "Select ProvinceCD,NatEMIS,Centres_name,CentreType from tbl_General_Information where Centres_Name like  '" & safesql(txtSearch.Text) & "%'  ORDER BY CentreType DESC, Centres_name ASC"
            ElseIf OptSearch = "optprov" Then
                ' Uses the global gProvCD rather than the ProvinceCode argument. If OptSearch
                ' matches none of the three options, strSQL stays empty, the Open call fails and
                ' the catch block reports it.
                strSQL = "SELECT NatEMIS,Centres_name,ProvinceCD,CentreType FROM tbl_General_Information where provincecd = " & gProvCD & " ORDER BY CentreType DESC, Centres_name ASC"
            End If
            'Open the recordset
            rs.Open(strSQL, cn, ADODB.CursorTypeEnum.adOpenStatic)
            'Count the records for the spreadsheet
            If rs.EOF = False Then
                With gridSchools
                    ' A static cursor gives a real RecordCount, so the grid gets exactly one row
                    ' per centre found.
                    .MaxRows = rs.RecordCount
                    .Col = 1
                    ' Column 1 (province) is centred and column 3 (name) is left-aligned.
                    .TypeHAlign = FPSpread.TypeHAlignConstants.TypeHAlignCenter
                    .Col = 3
                    .TypeHAlign = FPSpread.TypeHAlignConstants.TypeHAlignLeft
                End With
            End If 'Set the position correctly
            Do While rs.EOF = False
                ' A zero EMIS leaves column 2 blank, and MoveToForm then treats that row as having
                ' no centre.
                If rs.Fields("NatEMIS").Value <> 0 Then gridSchools.SetText(2, row, rs.Fields("NatEMIS").Value)
                gridSchools.SetText(3, row, rs.Fields("Centres_name").Value)
                gridSchools.SetText(1, row, rs.Fields("ProvinceCD").Value)
                rs.MoveNext()
                ' row is a Short, so past 32767 rows the addition overflows and the catch below
                ' reports the error.
                row += 1
            Loop
            rs.Close()
            ' Close the connection
            CloseCon()
        Catch ex As Exception
            ' Any failure during the query or the fill is caught here, after which the grid may be
            ' only partly loaded.
            ErrorMessage("frmEducator", Err.Description, "Getschools Routine", Err.Number)
        End Try

    End Sub

    Private Sub DeleteRecord(ByRef vtable As String, ByRef vemis As Double)
        ' Removes every row of the named table whose NatEmis equals vemis; the table name is
        ' concatenated into the statement.
        cn.Execute("Delete from " & vtable & " Where NatEmis = " & vemis,
                   Type.Missing)
    End Sub

    Private Sub optAll_CheckedChanged(ByVal eventSender As System.Object, _
                                      ByVal eventArgs As System.EventArgs) Handles optAll.CheckedChanged
        If eventSender.Checked Then
            ' Choosing All reloads the province list at once instead of waiting for the Search
            ' button.
            Call GetSchools("optprov", gProvCD)
            txtSearch.Text = ""
            txtSearch.MaxLength = 32767
        End If
    End Sub

    Private Sub optEMIS_CheckedChanged(ByVal eventSender As System.Object, _
                                       ByVal eventArgs As System.EventArgs) Handles optEMIS.CheckedChanged
        If eventSender.Checked Then
            txtSearch.Text = ""
            ' Limits input to nine characters, the length of a National EMIS number.
            txtSearch.MaxLength = 9
        End If
    End Sub

    Private Sub optName_CheckedChanged(ByVal eventSender As System.Object, _
                                       ByVal eventArgs As System.EventArgs) Handles optName.CheckedChanged
        If eventSender.Checked Then
            txtSearch.Text = ""
            txtSearch.MaxLength = 32767
        End If
    End Sub

    ''' <summary>
    ''' All onward navigation passes through here: the EMIS comes from column 2 of the active row,
    ''' and an empty cell or 0 stops with a message.
    ''' </summary>
    Private Sub MoveToForm(ByRef formName As Form)
        Dim vrow As Integer = 0
        Dim vemis As Object = Nothing
        vrow = gridSchools.ActiveRow
        Try
            ' An ActiveRow of 0 returns without any message.
            If vrow <> 0 Then
                gridSchools.GetText(2, vrow, vemis)
                If vemis = "" Then
                    gEmisnumber = 0
                Else
                    gEmisnumber = vemis
                End If
                If gEmisnumber = 0 Then
                    Call modExtendedMsgBox.UserMessage("Please select or add a new centre to continue.")
                    Exit Sub
                Else
                    ' The target is shown before this form closes, so when FormClosed runs another
                    ' form is open and the application keeps running.
                    formName.Show()
                    Me.Close()
                End If
            End If
        Catch ex As Exception
            ErrorMessage("frmSelectSchool", Err.Description, "MoveToForm Routine", Err.Number)
        End Try

    End Sub

    Private Sub gridSchools_ClickEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_ClickEvent) Handles gridSchools.ClickEvent
        Dim vrow As Short = 0
        Dim vschoolname As Object = Nothing
        Dim vSchoolNumber As Object = Nothing
        'store the clicked row and correct column values into variables
        vrow = gridSchools.ActiveRow
        gridSchools.GetText(3, vrow, vschoolname)
        gridSchools.GetText(2, vrow, vSchoolNumber)
        ' With Or, the selection goes ahead if either the number or the name cell has a value.
        If Not IsNothing(vSchoolNumber) Or Not IsNothing(vschoolname) Then
            txtSchoolName.Text = CStr(vschoolname)
            'Set label to indicate that the focus is on a school and the student details must be completed before changing the school
            GroupBox1.Text = "Selected Centre"
            g_CentreName = vschoolname
            ' Val gives 0 for an empty cell, so a row with only a name leaves gEmisnumber at 0,
            ' and MoveToForm later refuses that row.
            gEmisnumber = Val(vSchoolNumber)
            SetButtons(gEmisnumber)
        End If
    End Sub


    Private Sub txtSearch_KeyPress(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch.KeyPress
        ' Each keystroke clears the displayed selection, but gEmisnumber keeps the last chosen
        ' centre.
        txtSchoolName.Text = ""
        GroupBox1.Text = "Select Centre"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmLearnerInfo7.Show()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnexureB.Click
        Call MoveToForm(frmAnnexure)
    End Sub
    ''' <summary>
    ''' The decision comes from IsCET, not from the argument. CET centres lose the Annexure B,
    ''' satellite and learner buttons and set gInstType to "CETs"; other centres get them back and
    ''' "CLCs".
    ''' </summary>
    Private Sub SetButtons(ByVal gEmisnumber As Double)
        If IsCET() Then
            cmdAnnexureB.Enabled = False
            cmdMenu5.Enabled = False
            cmdMenu3.Enabled = False
            gInstType = "CETs"
        Else
            cmdAnnexureB.Enabled = True
            cmdMenu5.Enabled = True
            cmdMenu3.Enabled = True
            gInstType = "CLCs"
        End If
    End Sub
End Class

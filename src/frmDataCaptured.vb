' Shows statistics on the data already captured for one province. Three text boxes count the
' centres with general information, the centres with learner enrolments for the current year and
' capture, and the distinct educator ID numbers. The gridschools grid lists one row per centre in
' one of three views, chosen with option buttons. Every query routine uses the shared connection
' cn, opened by OpenCon, and reuses the field rs. The grid's active row supplies the EMIS number
' that the change and delete buttons put in gEmisnumber before calling other forms or DeleteRec,
' and both then reload the general list.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Class frmDataCaptured
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared by every query routine on this form; each one assigns a new Recordset and closes it
    ''' before returning on success, so no two routines hold it open at once.
    ''' </summary>
    Dim rs As ADODB.Recordset
    ''' <summary>
    ''' This becomes the sheet name in the Excel export. Each option handler sets it when its
    ''' option is selected.
    ''' </summary>
    Dim reportString As String

    Private Sub frmDataCaptured_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form in the primary screen's working area; for example, a 1000-pixel-wide
        ' form in a 1920-pixel area gets Left 460.
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
        Me.Text = "Statistics relating to centre data already captured for " & gYear
        Me.optGen.Select()
        ' The connection must be open before any of the routines below, since each one queries
        ' through cn.
        Call OpenCon()
        ' Each of the three grid loaders empties the grid and refills it, so only the last one,
        ' Getgeneral, is left on screen; the earlier calls only fill the grid briefly.
        Call getLearnerEnrolData()
        Call getEducatorData()
        Call Getgeneral()
        ' These three routines fill only the count boxes and do not touch the grid; a box keeps
        ' its designer text when its query returns no rows.
        Call getTotalGeneral()
        Call getEducator()
        Call getLearnerEnrollment()
        Me.Label4.Text = "Click on this icon" & Environment.NewLine & "for help in the" & Environment.NewLine & "programme"
    End Sub

    Private Sub cmdChangeEMIS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeEMIS.Click
        Dim CenterRow As Short
        Dim CenterNumber As Object = Nothing
        ' Column 1 of the active row holds the EMIS number loaded by whichever grid view is
        ' showing.
        CenterRow = gridschools.ActiveRow
        Call gridschools.GetText(1, CenterRow, CenterNumber)
        ' GetText leaves CenterNumber as Nothing when the cell has no value, which is treated the
        ' same as no selection.
        If Not CenterNumber Is Nothing Then
            gEmisnumber = CenterNumber
            ' A cell value of zero is refused as well, before the dialog opens.
            If gEmisnumber = 0 Then
                Call UserMessage("Please select a centre to update the EMIS number")
                Exit Sub
            End If
            With frmEmisNumber
                ' The EMIS dialog receives the current number through its text box, not through a
                ' parameter.
                .txtoriginalEMIS.Text = gEmisnumber
                .ShowDialog()
            End With
            ' The dialog is modal, so this runs only after it closes. The global is cleared so
            ' later screens do not act on this centre. The grid returns to the general list, and
            ' the general option is selected with it.
            gEmisnumber = 0
            optGen.Checked = True
            Call Getgeneral()
        Else
            Call UserMessage("Please select a centre to update the EMIS number")
            Exit Sub
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo Err_cmdDelete_Click
        Dim rowCount As Short
        Dim CenterNumber As Object = Nothing
        rowCount = 0
        ' Unlike the change button, this does not test for Nothing before the value is assigned to
        ' gEmisnumber.
        rowCount = gridschools.ActiveRow
        Call gridschools.GetText(1, rowCount, CenterNumber)
        gEmisnumber = CenterNumber
        If gEmisnumber = 0 Then
            Call UserMessage("Please select a centre to delete")
            Exit Sub
        End If
        ' Two separate confirmations are needed, and answering no to either one leaves every table
        ' untouched.
        If UserWarning("This action will delete all the data and CANNOT be reversed. Are you sure you want to continue?") = False Then Exit Sub
        If UserWarning("Are you sure you want to delete?") = False Then Exit Sub
        ' Delete control 1 clears tbl_General_Information for the centre in every year; 2 clears
        ' each other table for this capture and year only.
        Call DeleteRec("tbl_General_Information", 1, "")
        ' If any delete raises an error, control jumps to the handler: the later tables are not
        ' deleted, the grid is not reloaded and gEmisnumber keeps this centre's number.
        Call DeleteRec("tbl_CentreManagement", 2, "")
        Call DeleteRec("tbl_StaffCount", 2, "")
        Call DeleteRec("tbl_Time_Operational", 2, "")
        Call DeleteRec("tbl_Levels_Offered", 2, "")
        Call DeleteRec("tbl_Duration_Operational", 2, "")
        Call DeleteRec("tbl_Annual_Fee", 2, "")
        Call DeleteRec("tbl_Learner_AgeEnrolment", 2, "")
        Call DeleteRec("tbl_Learner_AgePromotion", 2, "")
        Call DeleteRec("tbl_Learner_Disability", 2, "")
        Call DeleteRec("tbl_Learner_EmploymentStatus", 2, "")
        Call DeleteRec("tbl_Learner_FETProgrammes", 2, "")
        Call DeleteRec("tbl_Learner_Enrolled", 2, "")
        Call DeleteRec("tbl_Learner_FirstTime_Enrolment", 2, "")
        Call DeleteRec("tbl_Learner_Language", 2, "")
        Call DeleteRec("tbl_Learner_LearningLanguage", 2, "")
        Call DeleteRec("tbl_Learner_LearningProgramme", 2, "")
        Call DeleteRec("tbl_Learner_OrdinarySchools", 2, "")
        Call DeleteRec("tbl_Learner_Placement_Test", 2, "")
        Call DeleteRec("tbl_Learner_Race", 2, "")
        Call DeleteRec("tbl_Learner_Success", 2, "")
        Call DeleteRec("tbl_Levels_Offered", 2, "")
        Call DeleteRec("tbl_Time_Operational", 2, "")
        Call DeleteRec("tbl_OccupationalQualifications", 2, "")
        Call DeleteRec("tbl_LearningProgramme", 2, "")
        ' The grid is reset to the general list because the deleted centre would otherwise stay
        ' visible in the current view.
        optGen.Checked = True
        Call Getgeneral()
        gEmisnumber = 0
        Exit Sub
Err_cmdDelete_Click:
        Call ErrorMessage("frmDataCaptured", Err.Description, "Delete centre routine", Err.Number)
        Exit Sub
    End Sub

    Private Sub cmdExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExport.Click
        Dim gridok As Boolean
        Dim I As System.Windows.Forms.DialogResult
        Dim d As New SaveFileDialog
        On Error GoTo Err_cmdExporttoexcelClick
        ' The filter only limits the dialog's choice of files; the grid control itself writes the
        ' workbook.
        d.Filter = "Excel Files (*.xls)|*.xls"
        I = d.ShowDialog
        If I = DialogResult.Cancel Then
            Exit Sub
        Else
            If d.FileName = "" Then
                Call UserMessage("You must provide a path and name for your export file.")
                Exit Sub
            End If
            ' The sheet is named after the last option that was selected. The third argument is
            ' the fixed path the grid control is given for its log file.
            gridok = Me.gridschools.ExportToExcel(d.FileName, reportString, "C:\LOGFILE.TXT")
            If gridok = True Then
                Call UserMessage("Export complete.")
            Else
                Call UserMessage("Export did not succeed.")
            End If
        End If
        Exit Sub
Err_cmdExporttoexcelClick:
        Call ErrorMessage("frmEducatorData", Err.Description, "Print Routine", Err.Number)
        Exit Sub
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Dim helpForm As New frmHelp
        With helpForm
            ' FormSource tells the help form which screen called it. A new, non-modal help window
            ' opens on each click.
            .FormSource = "DataCaptured"
            .Show()
        End With
    End Sub

    Private Sub cmdMenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMenu.Click
        ' Reopens the connection before the school selection form reloads its list, then disposes
        ' of this form.
        Call OpenCon()
        frmSelectSchool.GetSchools("optprov", 0)
        MyBase.Dispose()
    End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Dim I As System.Windows.Forms.DialogResult
        Try
            Dim doc As New System.Drawing.Printing.PrintDocument()
            Dim dlg As New PrintDialog()
            dlg.Document = doc
            ' The print dialog only decides whether to print; the grid prints itself through
            ' PrintSheet and is not handed the dialog's document.
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Me.gridschools.PrintSheet()
            ElseIf I = DialogResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception
            Call ErrorMessage("frmDataCaptured", Err.Description, "Print Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    Private Sub cmdSecurity_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSecurity.Click
        frmUsers.Show()
    End Sub
    Private Sub getTotalGeneral()
        On Error GoTo Err_getTotalGeneral
        rs = New ADODB.Recordset
        ' A static cursor is used so that RecordCount gives the real number of distinct centres,
        ' which fills the box directly. This count covers every year in the province.
        rs.Open("SELECT Distinct NatEMIS from tbl_General_Information where  provincecd = " & gProvCD, cn, ADODB.CursorTypeEnum.adOpenStatic)
        If rs.EOF = False Then
            Me.txtGeneral.Text = rs.RecordCount
        End If
        rs.Close()
        Exit Sub
Err_getTotalGeneral:
        Call ErrorMessage("frmDataCaptured", Err.Description, "getTotalGeneral routine", Err.Number)
        Exit Sub
    End Sub

    Private Sub getLearnerEnrollment()
        On Error GoTo Err_getLearnerEnrollment
        rs = New ADODB.Recordset
        ' Unlike the grid's enrolment view, this count is also limited to the current capture
        ' code, so the two can differ.
        rs.Open("SELECT Distinct NatEMIS from tbl_Learner_Enrolled where DataYear = " & gYear & " and CaptureCD = " & gcaptureCD & " and provincecd = " & gProvCD, cn, ADODB.CursorTypeEnum.adOpenStatic)
        If rs.EOF = False Then
            Me.txtLearnerEnrol.Text = rs.RecordCount
        End If
        rs.Close()
        Exit Sub
Err_getLearnerEnrollment:
        Call ErrorMessage("frmDataCaptured", Err.Description, "getLearnerEnrollment routine", Err.Number)
        Exit Sub
    End Sub

    Private Sub getEducator()
        On Error GoTo Err_getEducator
        rs = New ADODB.Recordset
        ' No year or province filter is applied, so this counts distinct ID numbers across the
        ' whole educator table.
        rs.Open("SELECT Distinct IDNumber from tbl_Educator_information ", cn, ADODB.CursorTypeEnum.adOpenStatic)
        If rs.EOF = False Then
            Me.txtEducator.Text = rs.RecordCount
        End If
        rs.Close()
        Exit Sub
Err_getEducator:
        Call ErrorMessage("frmDataCaptured", Err.Description, "getEducator routine", Err.Number)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Public, so other forms can refresh this grid. It fills only columns 1 and 2 and blanks the
    ''' column 3 header, since this view has no total.
    ''' </summary>
    Public Sub Getgeneral()
        rs = New ADODB.Recordset
        On Error GoTo Err_Getgeneral
        ' Setting MaxRows to zero removes the previous view's rows before the new ones are
        ' written.
        gridschools.MaxRows = 0
        Dim counter As Short
        ' Row 0 is the header row, so data starts at row 1. For example, with three centres,
        ' MaxRows becomes 3 and rows 1 to 3 are filled in cursor order.
        counter = 1
        gridschools.SetText(3, 0, " ")
        rs.Open("SELECT distinct tbl_General_Information.NatEMIS, tbl_General_Information.Centres_Name  FROM tbl_General_Information where  provincecd = " & gProvCD, cn, ADODB.CursorTypeEnum.adOpenStatic)
        If rs.EOF = False Then
            ' The row count is set from RecordCount before the loop, so counter never passes
            ' MaxRows.
            gridschools.MaxRows = rs.RecordCount
            gridschools.Col = 1
            gridschools.TypeHAlign = FPSpread.TypeHAlignConstants.TypeHAlignCenter
        End If
        While rs.EOF = False
            Call gridschools.SetText(1, counter, rs("natemis"))
            Call gridschools.SetText(2, counter, rs("Centres_name"))
            rs.MoveNext()
            counter = counter + 1
        End While
        rs.Close()
        Exit Sub
Err_Getgeneral:
        Call ErrorMessage("frmDataCaptured", Err.Description, "Getgeneral routine", Err.Number)
        Exit Sub
    End Sub

    Private Sub getLearnerEnrolData()
        On Error GoTo Err_getLearnerEnrolData
        rs = New ADODB.Recordset
        gridschools.MaxRows = 0
        Dim counter As Short
        counter = 1
        gridschools.SetText(3, 0, "Total Learners")
        ' The left join keeps enrolment rows whose centre has no general-information row;
        ' Centres_Name is then null for them. Quantities are summed per centre and name, so a
        ' centre with enrolment rows of 12 and 8 shows a total of 20.
        rs.Open("SELECT tbl_Learner_Enrolled.NatEmis, tbl_General_Information.Centres_Name, Sum(tbl_Learner_Enrolled.Quantity) AS Total FROM tbl_Learner_Enrolled LEFT JOIN tbl_General_Information ON tbl_Learner_Enrolled.NatEmis = tbl_General_Information.NatEmis Where tbl_Learner_Enrolled.datayear = " & gYear & " and tbl_Learner_Enrolled.provincecd = " & gProvCD & " GROUP BY tbl_Learner_Enrolled.NatEmis, tbl_General_Information.Centres_Name", cn, ADODB.CursorTypeEnum.adOpenStatic)
        If rs.EOF = False Then
            gridschools.MaxRows = rs.RecordCount
            gridschools.Col = 1
            gridschools.TypeHAlign = FPSpread.TypeHAlignConstants.TypeHAlignCenter
        End If
        While rs.EOF = False
            Call gridschools.SetText(1, counter, rs("natemis").Value)
            Call gridschools.SetText(2, counter, rs("Centres_Name").Value)
            Call gridschools.SetText(3, counter, rs("Total").Value)
            rs.MoveNext()
            counter = counter + 1
        End While
        rs.Close()
        Exit Sub
Err_getLearnerEnrolData:
        Call ErrorMessage("frmDataCaptured", Err.Description, "getLearnerEnrolData routine", Err.Number)
        Exit Sub
    End Sub

    Private Sub getEducatorData()
        On Error GoTo Err_getEducatorData
        rs = New ADODB.Recordset
        gridschools.MaxRows = 0
        Dim counter As Short
        counter = 1
        ' Only this loader sets the column 1 and 2 headers; the other views write only the column
        ' 3 header.
        gridschools.SetText(1, 0, "Emisnumber")
        gridschools.SetText(2, 0, "ECD Centre Name")
        gridschools.SetText(3, 0, "Total educators")
        ' The inner join leaves out staff whose centre has no general-information row. Only the
        ' centres of this province and the staff of this year are counted, one row per centre.
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cn
        ' The count is of IDNumber rows, not distinct numbers, so an educator recorded twice for a
        ' centre counts twice. A centre with four staff rows shows 4.
        cmd.CommandText = " SELECT distinct  tbl_General_Information.Centres_Name, tbl_Educator_information.NatEmis, Count(tbl_Educator_information.IDNumber) AS CountOfIDNumber  FROM tbl_Educator_information INNER JOIN tbl_General_Information ON tbl_Educator_information.NatEmis = tbl_General_Information.NatEmis WHERE tbl_General_Information.provincecd = ? AND tbl_Educator_information.DataYear = ? GROUP BY tbl_General_Information.Centres_Name, tbl_Educator_information.NatEmis;"
        ' ADODB binds the parameters by position, so the appends must stay in the same order as
        ' the question marks: province first, then year.
        cmd.Parameters.Append(cmd.CreateParameter("provincecd", ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, , gProvCD))
        cmd.Parameters.Append(cmd.CreateParameter("DataYear", ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, , gYear))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic)
        If rs.EOF = False Then
            gridschools.MaxRows = rs.RecordCount
            gridschools.Col = 1
            gridschools.TypeHAlign = FPSpread.TypeHAlignConstants.TypeHAlignCenter
        End If
        While rs.EOF = False
            Call gridschools.SetText(1, counter, rs("Natemis").Value)
            Call gridschools.SetText(2, counter, rs("Centres_Name").Value)
            Call gridschools.SetText(3, counter, rs("CountOfIDNumber").Value)
            rs.MoveNext()
            counter = counter + 1
        End While
        rs.Close()
        Exit Sub
Err_getEducatorData:
        Call ErrorMessage("frmDataCaptured", Err.Description, "getEducatorData routine", Err.Number)
        Exit Sub
    End Sub

    Private Sub optLearnerEnrollment_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optLearnerEnrollment.CheckedChanged
        ' CheckedChanged fires both when the button is selected and when it is deselected, so the
        ' reload and the sheet name happen only on selection.
        If eventSender.Checked Then
            reportString = "Student Enrollment Data"
            getLearnerEnrolData()
        End If
    End Sub

    Private Sub optEducator_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optEducator.CheckedChanged
        If eventSender.Checked Then
            reportString = "Educator Data"
            getEducatorData()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other option handlers, this does not check Checked. It reloads the general list
    ''' both when selected and when deselected; only a selection names the export sheet.
    ''' </summary>
    Private Sub optGen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optGen.CheckedChanged
        ' Repeats the query in Getgeneral but opens the connection first, so it also works when it
        ' is triggered before or after other routines have run.
        If sender.Checked Then reportString = "General Data"
        rs = New ADODB.Recordset
        On Error GoTo Err_Getgeneral
        gridschools.MaxRows = 0
        Dim counter As Integer
        counter = 1
        gridschools.SetText(3, 0, " ")
        ' The connection is opened here because this handler can fire while the form loads,
        ' possibly before the OpenCon call in the Load handler.
        Call OpenCon()
        rs.Open("SELECT distinct tbl_General_Information.NatEMIS, tbl_General_Information.Centres_Name  FROM tbl_General_Information where  provincecd = " & gProvCD, cn, ADODB.CursorTypeEnum.adOpenStatic)
        If rs.EOF = False Then
            gridschools.MaxRows = rs.RecordCount
            gridschools.Col = 1
            gridschools.TypeHAlign = FPSpread.TypeHAlignConstants.TypeHAlignCenter
        End If
        While rs.EOF = False
            Call gridschools.SetText(1, counter, rs("natemis").Value)
            Call gridschools.SetText(2, counter, rs("Centres_name").Value)
            rs.MoveNext()
            counter = counter + 1
        End While
        rs.Close()
        Exit Sub
Err_Getgeneral:
        Call ErrorMessage("frmDataCaptured", Err.Description, "Getgeneral routine", Err.Number)
        Exit Sub
    End Sub
End Class

' Lists the current institution's active staff members in a grid and launches the screens that
' add, edit, rename, deactivate or further describe them. GetEducators fills the grid from
' tbl_Educator_Information. Each action button reads the ID from column 2 of the grid's active
' row, then either opens another form or runs a parameterised update and reloads the grid. Queries
' share the module-level rs recordset and the shared connection cn, which OpenCon and CloseCon
' open and close. closeApplicationFlag decides whether closing this form exits the application,
' and the navigation buttons clear it before leaving.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.ComponentModel
Partial Public Class frmSelectEducator
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Shared recordset that GetEducators and testEducatorID each replace with a new instance
	''' before opening a query.
	''' </summary>
	Dim rs As ADODB.Recordset
	Dim vcol As Short
	Dim vSchoolCode As Double
    Dim VSchoolName As String
    Dim vProv As Short
    ''' <summary>
    ''' Filled by grid GetText calls: vEducator takes the name from column 1 and vIDNumber the ID
    ''' from column 2. Object lets GetText write any cell value into them.
    ''' </summary>
    Dim vEducator As Object
    Dim vIDNumber As Object
    Private m_EMISNumber As Double
	Dim Vedid As String
	Dim gridcol As Short
	Dim gridrow As Short
	Dim GridTxt As Object
	Dim m_mode As String


    Public Sub frmSelectEducator_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        ' With the flag set, closing this window through its own close box reaches
        ' Application.Exit in FormClosing.
        closeApplicationFlag = True
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey " & "[STAFF LIST] - " & "(Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
        Call OpenCon()
        Call GetEducators()
        ' Next and Previous are enabled only when IsCET returns False.
        If IsCET() Then
            Me.cmdNext.Enabled = False
            Me.cmdPrevious.Enabled = False
        Else
            Me.cmdNext.Enabled = True
            Me.cmdPrevious.Enabled = True
        End If
        closeApplicationFlag = True
    End Sub

    Private Sub frmSelectEducator_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Call CloseCon()
    End Sub

    Private Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNew.Click
        Dim vNewEducator As String
        ' InputBox returns an empty string on Cancel, so a cancelled prompt and a blank entry get
        ' the same message.
        vNewEducator = InputBox("Please enter the ID number of the Staff member.")
        If String.IsNullOrEmpty(vNewEducator) Then
            Dim strMessage As String = "You must enter an ID number to continue."
            UserMessage(strMessage)
            Exit Sub
        End If
        ' The existence check ignores ActiveStatus. An ID already stored, even for an inactive
        ' record, opens frmEducatorData in Edit mode instead of New.
        Dim ExistingEducator As Boolean = testEducatorID(vNewEducator)
        If Not ExistingEducator Then
            With frmEducatorData
                .EducatorId = vNewEducator
                .EmisNumber = gEmisnumber
                .FormMode = "New"
                frmEducatorData.Show()
            End With
        Else
            With frmEducatorData
                .EducatorId = vNewEducator
                .EmisNumber = gEmisnumber
                .FormMode = "Edit"
                frmEducatorData.Show()
            End With
        End If
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim i As Short
        ' Column 2 holds the ID as written by GetEducators. An unfilled row yields an empty
        ' string, which is treated as no selection.
        i = gridEducator.ActiveRow
        vIDNumber = Nothing
        gridEducator.GetText(2, i, vIDNumber)
        Dim strMsg As String
        If vIDNumber <> "" Then
            If vIDNumber.Length <> 0 Then
                ' The connection is closed before the next form opens. GetEducators and
                ' testEducatorID reopen it with OpenCon when they next run.
                Call CloseCon()
                With frmEducatorData
                    .EducatorId = vIDNumber
                    .FormMode = "Edit"
                    .EmisNumber = gEmisnumber
                    .Show()
                End With
            Else
                strMsg = "Please select a Staff member to continue."
                Call UserMessage(strMsg)
            End If
        Else
            strMsg = "Please select a Staff member to continue."
            Call UserMessage(strMsg)
        End If
    End Sub

    Private Sub cmdSpecialisation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpecialisation.Click
        Dim i As Short
        i = gridEducator.ActiveRow
        vIDNumber = Nothing
        gridEducator.GetText(2, i, vIDNumber)
        Dim strMsg As String
        If vIDNumber <> "" Then
            If CStr(vIDNumber) <> "" Then
                Call CloseCon()
                With frmEducatorSubjectMajor
                    .EducatorId = vIDNumber
                    .EmisNumber = gEmisnumber
                    .Show()
                End With
            Else
                strMsg = "Please select a Staff member to continue."
                Call UserMessage(strMsg)
            End If
        Else
            strMsg = "Please select a Staff member to continue."
            Call UserMessage(strMsg)
        End If
    End Sub

    Private Sub cmdQualifications_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQualifications.Click
        Dim i As Short
        i = gridEducator.ActiveRow
        vIDNumber = Nothing
        gridEducator.GetText(2, i, vIDNumber)
        Dim strMsg As String
        If vIDNumber <> "" Then
            ' This handler also treats an ID of "0" as no selection.
            If vIDNumber <> "0" Then
                CloseCon()
                With frmEducatorQualification
                    .EducatorId = vIDNumber
                    .EmisNumber = gEmisnumber
                    .Show()
                End With
            Else
                strMsg = "Please select a Staff member to continue."
                Call UserMessage(strMsg)
            End If
        Else
            strMsg = "Please select a Staff member to continue."
            Call UserMessage(strMsg)
        End If
    End Sub

    Private Sub cmdUpdateID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdateID.Click

        Dim numID, EducName As String
        Dim vEdRow As Short
        Dim iCount As Double
        Dim strTemp As String
        Dim strMessage As String
        numID = Nothing

        vEducator = Nothing

        vEdRow = gridEducator.ActiveRow
        strTemp = Nothing
        ' The ID is read into a String before being copied to the Object field, so the
        ' empty-string test below compares text.
        gridEducator.GetText(2, vEdRow, strTemp)
        vIDNumber = strTemp
        If vIDNumber = "" Then
            strMessage = "You must select a Staff member to continue."
            Call UserMessage(strMessage)
            Exit Sub
        End If
        gridEducator.GetText(1, vEdRow, vEducator)
        EducName = "Staff member: " & vIDNumber

        numID = InputBox("Enter the correct ID number for " & vEducator, EducName)

        ' The duplicate check runs before the empty check, so even a cancelled prompt queries the
        ' table first.
        If testEducatorID(numID) = True Then
            strMessage = "This ID number already exists, please enter a different ID number to continue."
            Call UserMessage(strMessage)
            Exit Sub
        ElseIf numID <> "" Then
            ' The three updates move the ID in the information, qualification-type and training
            ' tables. Parameters bind in order: the new ID fills the first ? and the old ID the
            ' second.
            ExecuteWithIds("update tbl_educator_information set Idnumber = ? where Idnumber = ?", numID, vIDNumber)
            ExecuteWithIds("update tbl_Educator_QualificationTypes set idnumber = ? where Idnumber = ?", numID, vIDNumber)
            ExecuteWithIds("update tbl_Educator_Training set Idnumber = ? where Idnumber = ?", numID, vIDNumber)
        Else
            strMessage = "You have not entered a new ID number for the Staff member"
            Call UserMessage(strMessage)
        End If
        ' The grid is reloaded so the renamed row shows its new ID.
        vIDNumber = 0
        Call GetEducators()

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim vEdRow As Short
        Dim strMessage As String
        Try
            vIDNumber = Nothing

            vEducator = Nothing

            vEdRow = gridEducator.ActiveRow
            gridEducator.GetText(2, vEdRow, vIDNumber)
            gridEducator.GetText(1, vEdRow, vEducator)
            If Not vIDNumber Is Nothing Then
                If vIDNumber = "" Then
                    strMessage = "Please select a Staff member to remove."
                    Call UserMessage(strMessage)
                    Exit Sub
                End If
            End If

            strMessage = "This action will remove " & vEducator & " from this centre. Are you sure you want to continue?"
            If Not UserQuestion(strMessage) Then Exit Sub
            OpenCon()
            ' Removal only sets ActiveStatus to False. The row then drops out of GetEducators,
            ' which selects ActiveStatus=true.
            ExecuteWithIds("Update tbl_Educator_information set ActiveStatus = False where IDNumber = ?", vIDNumber)
            Call CloseCon()
            Call GetEducators()

        Catch ex As Exception
            strMessage = "frmSelectEducator"
            Call ErrorMessage(strMessage, Err.Description, "Load Schools Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' Clearing the flag first means this form's closing handler will not call Application.Exit
        ' while the next form takes over.
        closeApplicationFlag = False
        frmSelectSatellite.Show()
        Me.Dispose()
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        closeApplicationFlag = False
        frmAnnexure.Show()
        Me.Dispose()
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click

        Dim pDocument As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim pResult As DialogResult
        Try
            Dim doc As New System.Drawing.Printing.PrintDocument()
            Dim printDialog As New System.Windows.Forms.PrintDialog
            printDialog.Document = doc
            ' The dialog only gates printing. On OK the grid prints itself through PrintSheet,
            ' while the PrintDocument is used only to host the dialog.
            If printDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                gridEducator.PrintSheet()
            ElseIf pResult = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        Catch ex As Exception
            Call ErrorMessage("frmSelectEducator", Err.Description, "Print Routine", Err.Number)
            Exit Sub
        End Try
	End Sub
		
	Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
		closeApplicationFlag = False
		frmSelectSchool.Show()
		Me.Dispose()

	End Sub

	Private Sub cmdRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestore.Click
        ' The flag is cleared, but this form stays open behind the inactive-staff form.
        closeApplicationFlag = False
        frmInactiveEducators.Show()
	End Sub
	
	Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' A fresh help form is created on each click, and FormSource tells it which screen asked.
        Dim frm_OBJ As New frmHelp()
        With frm_OBJ
            .FormSource = "SelectEducator"
            .Show()
        End With
	End Sub
	
    ''' <summary>
    ''' Rebuilds the grid from active staff whose NatEMIS equals gEmisnumber, one row per record
    ''' starting at row 1. For example, three matching records fill rows 1 to 3 with "Initials
    ''' Surname", IDNumber and PersalNo, and txtNumber shows 3.
    ''' </summary>
    Public Sub GetEducators()
        Dim iCount As Short
        Dim vEducator As String
        Try
            Call OpenCon()
            ' Clears columns 1 to 3 over rows 1 to 100 so rows left from a longer previous list do
            ' not remain.
            gridEducator.ClearRange(1, 1, 3, 100, True)
            iCount = 1
            rs = New ADODB.Recordset
            ' gEmisnumber is appended unquoted, so the filter compares NatEMIS as a number. The
            ' static cursor makes RecordCount report the real total for txtNumber.
            rs.Open("Select IDNumber,Initials,Surname,PersalNo,ActiveStatus from tbl_Educator_Information where ActiveStatus=true and NatEMIS =" & gEmisnumber, cn, ADODB.CursorTypeEnum.adOpenStatic)
            txtNumber.Text = rs.RecordCount
            Do While rs.EOF = False
                vEducator = rs.Fields("initials").Value & "  " & rs.Fields("surname").Value
                gridEducator.SetText(1, iCount, vEducator)
                gridEducator.SetText(2, iCount, rs.Fields("IDNumber").Value)
                gridEducator.SetText(3, iCount, rs.Fields("PersalNo").Value)
                ' Each filled row is made visible, in case it was hidden earlier.
                gridEducator.Row = iCount
                gridEducator.RowHidden = False
                rs.MoveNext()
                iCount = iCount + 1
            Loop
            rs.Close()
        Catch ex As Exception
            Dim strMess As String = "frmSelectSchool"
            Call ErrorMessage(strMess, Err.Description, "Load Schools Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when any row in tbl_educator_information, active or not, has the given ID.
    ''' safesql is applied to the value before it is quoted into the SQL. The connection is left
    ''' open afterwards.
    ''' </summary>
    Private Function testEducatorID(ByRef Vedid As String) As Boolean
        Dim ExistingEducator As Boolean = False
        rs = New ADODB.Recordset
        Dim strTemp As String = Vedid
        Call OpenCon()
        rs.Open("select idnumber from tbl_educator_information where idnumber = '" & safesql(strTemp) & "'", cn)
        If Not rs.EOF Then
            ExistingEducator = True
        End If
        rs.Close()
        Return ExistingEducator
    End Function

    ''' <summary>
    ''' Runs an action query against cn, which must already be open. Each value is appended as a
    ''' positional text parameter of up to 255 characters, in the same order as the ? markers in
    ''' sql.
    ''' </summary>
    Private Sub ExecuteWithIds(ByVal sql As String, ByVal ParamArray values() As Object)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cn
        cmd.CommandText = sql
        For Each value As Object In values
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(value)))
        Next
        cmd.Execute()
    End Sub

    Private Sub frmSelectEducator_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The flag is reset before Application.Exit. Exit raises FormClosing again on the open
        ' forms, and the reset stops this handler from calling Exit a second time.
        If closeApplicationFlag Then closeApplicationFlag = False : Application.Exit()
    End Sub

End Class

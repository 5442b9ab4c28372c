' Lets the user pick the survey database file, province and year before the password form opens.
' On load it checks for updates, removes listed language folders beside the program, fills the
' province list and restores the last path and province from saved settings. The Start button
' checks that all three fields are filled and stores them in shared globals and settings. It then
' shows the password form only if a test query against the chosen database succeeds.
Imports System.Resources
Imports AutoUpdaterDotNET
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Public Class frmSelectDatabase

    Private fso As Scripting.FileSystemObject
    Private vfolder As Scripting.Folder
    Private nfolder As Scripting.Folder
    Private vfile As Scripting.File

    Private Sub frmSelectDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblStatus.Text = "Provinces must use the " & gYear & " database called " & gDatabaseFileName & "."
        CheckUpdates()
        DeleteLanguageFolders()
        Console.WriteLine(Application.ProductVersion)
        cboYear.Text = gYear.ToString
        '-- Set the provinces on the dropdown
        cboProvCD.Items.Clear()
        ' Each item's data is its province code, 1 to 9, in the same order as the item indexes 0
        ' to 8; GetRegistry depends on that order when it maps a code back to an index.
        cboProvCD.Items.Add(New VB6.ListBoxItem("Western Cape", 1))
        cboProvCD.Items.Add(New VB6.ListBoxItem("Eastern Cape", 2))
        cboProvCD.Items.Add(New VB6.ListBoxItem("Northern Cape", 3))
        cboProvCD.Items.Add(New VB6.ListBoxItem("Free State", 4))
        cboProvCD.Items.Add(New VB6.ListBoxItem("KwaZulu Natal", 5))
        cboProvCD.Items.Add(New VB6.ListBoxItem("North West", 6))
        cboProvCD.Items.Add(New VB6.ListBoxItem("Gauteng", 7))
        cboProvCD.Items.Add(New VB6.ListBoxItem("Mpumalanga", 8))
        cboProvCD.Items.Add(New VB6.ListBoxItem("Limpopo", 9))

        ' Runs after the list is filled, because matching the saved province name needs the items
        ' to exist.
        GetRegistry()

    End Sub

    Private Sub cboProvCD_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cboProvCD.KeyPress
        ' Every key is replaced by Chr(0) and marked handled, so typing never changes the text; a
        ' province can only be picked from the list.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = 0
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub cboYear_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cboYear.KeyPress
        ' Typing is discarded here the same way, so the year stays at gYear unless picked from the
        ' list.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = 0
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Try
            cd1Open = New System.Windows.Forms.OpenFileDialog

            cd1Open.Filter = "Database Files (*.mdb)|*.mdb"
            cd1Open.FilterIndex = 2
            ' A cancelled dialog leaves the path box and vDBpath as they were.
            If cd1Open.ShowDialog() <> DialogResult.OK Then Exit Sub
            ' vDBpath is set at once, but cmdStart_Click sets it again from txtPath, so a path
            ' typed or restored later still wins.
            vDBpath = cd1Open.FileName
            txtPath.Text = cd1Open.FileName
            If txtPath.Text <> "" Then
                cmdStart.BackColor = Color.Yellow
            End If
        Catch ex As Exception
            UserMessage(ex.Message)
        End Try
    End Sub

    Private Sub cmdStart_Click(sender As Object, e As EventArgs) Handles cmdStart.Click
        Try
            Cursor = Cursors.WaitCursor
            Dim strMessage As String

            ' All three fields must be non-empty; otherwise nothing is stored and the user is told
            ' what is missing.
            If txtPath.Text <> "" And cboProvCD.Text <> "" And cboYear.Text <> "" Then
                ' The item data becomes the global province code, for example Gauteng gives 7.
                gProvCD = VB6.GetItemData(cboProvCD, cboProvCD.SelectedIndex)
                gprovince = cboProvCD.Text
                gYear = cboYear.Text
                vDBpath = txtPath.Text
                ' Settings are saved before the database test, so a path that then fails the test
                ' is still remembered for the next start.
                SaveRegistry()
            Else
                strMessage = "Please insert your database path, survey year and province name to continue."
                UserMessage(strMessage)
                Cursor = Cursors.Default
                Exit Sub
            End If


            ' Testdatabase returns False on any failure to connect or query, which leads to the
            ' message below instead of the password form.
            If Testdatabase() = True Then

            Else
                strMessage = "You have either selected the incorrect database or this database no longer exists in that path. " & _
                vbCrLf & vbCrLf & "The correct database is called " & gDatabaseFileName & " " & _
                vbCrLf & vbCrLf & "If you are unable to locate the correct database, please request assistance from the Information" & _
                " Systems Directorate at PRIRIFEN."
                UserMessage(strMessage)
                cmdBrowse.BackColor = Color.Yellow
                cmdStart.BackColor = GetDefaultBackColor()
                Cursor = Cursors.Default
                Exit Sub
            End If
            Cursor = Cursors.Default
            ' Hiding this form instead of closing it keeps the program running while the password
            ' form is shown.
            frmPasswordExisting.Show()
            Me.Hide()

        Catch ex As Exception
            Cursor = Cursors.Default
            ErrorMessage("frmSelectDatabase", Err.Description, "Load Network Database Routine", Err.Number)
        End Try
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click

        Application.Exit()

    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        Dim thisHelp = New frmHelp
        With thisHelp
            .FormSource = "SelectDatabase"
            .Show()
        End With

    End Sub

    Private Sub SaveRegistry()
        SaveSetting("PRIRIFEN ANNUAL SURVEY", "Startup", "Database", IO.Path.Combine(My.Application.Info.DirectoryPath, gDatabaseFileName))
        SaveSetting("PRIRIFEN ANNUAL SURVEY", "Startup", "Province", IO.Path.Combine(My.Application.Info.DirectoryPath, gDatabaseFileName))
        ' These two later writes set the values GetRegistry reads back on the next start: the
        ' chosen database path and the province display text.
        SaveSetting("PRIRIFEN ANNUAL SURVEY", "Startup", "Database", vDBpath)
        SaveSetting("PRIRIFEN ANNUAL SURVEY", "Startup", "Province", cboProvCD.Text)
    End Sub

    Sub GetRegistry()

        txtPath.Text = GetSetting("PRIRIFEN ANNUAL SURVEY", "Startup", "Database", "")
        ' A saved path whose file no longer exists is cleared, so it can't be started by mistake.
        If Not IO.File.Exists(txtPath.Text) Then
            txtPath.Text = ""
        End If
        cboProvCD.Text = GetSetting("PRIRIFEN ANNUAL SURVEY", "Startup", "Province", "")

        Dim tsProv As String = cboProvCD.Text
        ' Each item is selected in turn until its text matches the saved name. Its code minus one
        ' is then its index, so Free State (code 4) selects index 3. If nothing matches, the last
        ' pass leaves no selection (index -1).
        For i As Int16 = 0 To cboProvCD.Items.Count - 1
            cboProvCD.SelectedIndex = i
            If cboProvCD.Text = tsProv Then
                i = VB6.GetItemData(cboProvCD, cboProvCD.SelectedIndex)
                cboProvCD.SelectedIndex = i - 1
                Exit For
            Else
                cboProvCD.SelectedIndex = -1
            End If
        Next

    End Sub

    Private Sub txtPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPath.TextChanged
        If txtPath.Text <> "" Then
            cmdStart.BackColor = Color.Yellow
        End If
    End Sub

    Private Function Testdatabase() As Boolean
        Dim rs As ADODB.Recordset

        Try
            ' The result starts as True and is set to False only in the Catch, so any error in
            ' opening, querying or closing counts as a bad database.
            Testdatabase = True
            OpenCon()
            rs = New ADODB.Recordset
            ' Querying a table that the survey database is expected to hold tells a wrong .mdb
            ' file apart from a right one.
            rs.Open("Select answer from lst_YesNo", cn)
            rs.Close()
            CloseCon()

        Catch ex As Exception
            CloseCon()
            Testdatabase = False
            cmdStart.BackColor = GetDefaultBackColor()
        End Try

    End Function

    Private Sub DeleteLanguageFolders()
        ' Each entry is a subfolder name with a leading backslash, appended directly to the
        ' startup path.
        Dim LinSkippedLangs As New List(Of String) From {"\da", "\de", "\es", "\fr", "\it-IT", "\nl", "\pl", "\ru", "\sv"}
        Dim lstrdeletelangpath As String = String.Empty
        For Each lang As String In LinSkippedLangs
            lstrdeletelangpath = Application.StartupPath + lang
            If IO.Directory.Exists(lstrdeletelangpath) Then
                Try
                    IO.Directory.Delete(lstrdeletelangpath, True)
                Catch ex As Exception
                    ' A folder that can't be deleted shows a message, and the loop goes on with
                    ' the remaining languages.
                    MsgBox("Could not delete language folders")
                End Try
            End If
        Next
    End Sub

    Private Sub CheckUpdates()
        ' Hands the update check to AutoUpdater, which reads the release feed at the given
        ' address.
        AutoUpdater.Start("https://updates.example/Downloads/ObviRel.xml")
    End Sub
End Class

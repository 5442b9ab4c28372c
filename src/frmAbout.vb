''' <summary>
''' An About dialog that centres itself on the primary screen when it loads, then fills its labels
''' with the version text, the survey year and a release date taken from the running assembly file's
''' last-write time. The OK button closes it.
''' </summary>
Public Class frmAbout

   Private Const READ_CONTROL = &H20000
   Private Const KEY_QUERY_VALUE As Short = &H1s
   Private Const KEY_SET_VALUE As Short = &H2s
   Private Const KEY_CREATE_SUB_KEY As Short = &H4s
   Private Const KEY_ENUMERATE_SUB_KEYS As Short = &H8s
   Private Const KEY_NOTIFY As Short = &H10s
   Private Const KEY_CREATE_LINK As Short = &H20s
   ''' <summary>
   ''' Each access flag is a distinct bit, so adding them equals OR-ing them: &amp;H3F from the KEY_
   ''' flags plus &amp;H20000 gives &amp;H2003F.
   ''' </summary>
   Private Const KEY_ALL_ACCESS As Double = (KEY_QUERY_VALUE + KEY_SET_VALUE + KEY_CREATE_SUB_KEY + KEY_ENUMERATE_SUB_KEYS + KEY_NOTIFY + KEY_CREATE_LINK + READ_CONTROL)

   'Registry Key ROOT Types...
   Private Const HKEY_LOCAL_MACHINE = &H80000002
   Private Const ERROR_SUCCESS As Short = 0
   Private Const REG_SZ As Short = 1                      'Unicode nul terminated string
   Private Const REG_DWORD As Short = 4                   '32-bit number
   Private Const gREGKEYSYSINFOLOC = "SOFTWARE\Microsoft\Shared Tools Location"
   Private Const gREGVALSYSINFOLOC = "MSINFO"
   Private Const gREGKEYSYSINFO = "SOFTWARE\Microsoft\Shared Tools\MSINFO"
   Private Const gREGVALSYSINFO = "PATH"

#Region "Systeminfo"
   Private Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
   Private Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
   Private Declare Function RegCloseKey Lib "advapi32" (ByVal hKey As Integer) As Integer
#End Region

   Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

      'Set initial location of the form to be centered on the screen
      Me.Left = CInt((Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2)
      Me.Top = CInt((Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2)

      lblDisclaimer.Text = String.Format("This product is supplied free of charge by the Northwind Agency. It is supplied 'as is' without any warranty of any kind,  express or implied. The NWA does not warrant that the operations of the product will be uninterrupted or error free,  nor do they assume any responsibility or liability whatsoever for any damages suffered as a result of the use of, or inability to use, the product.")

      lblNameYear.Text = Application.ProductName
      lblNameYear.BackColor = Color.White
      lblVersion.BackColor = Color.White
      lblBuildDate.BackColor = Color.White

      Dim strVerNum As String = versionNumber

      ' A version string of "1.2" shows as "Version: 1.2".
      lblVersion.Text = String.Format("{0}: {1}", "Version", strVerNum)

      ' This replaces the product name assigned above, so the label ends up showing the survey
      ' title and year.
      lblNameYear.Text = String.Format("Annual Survey Tool {0}", gYear)

      Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
      ' The assembly's on-disk location is used to read file timestamps.
      Dim currentFile As System.IO.FileInfo = New System.IO.FileInfo(currentAssembly.Location())

      ' The date is whenever the executable file was last written, so copying or rebuilding it
      ' changes the shown date. It is formatted as a culture-specific long date below the caption.
      lblBuildDate.Text = String.Format("Release Date:" & vbNewLine & "{0}", currentFile.LastWriteTime.ToLongDateString)

   End Sub

   Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
      Me.Close()
   End Sub
End Class

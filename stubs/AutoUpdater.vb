' Small replacement for the AutoUpdater.NET library (not served here): reads the update XML at the given
' url in the background and, where it names a newer version than the program's, tells the user where to
' get it. Any failure (no network) stays silent and holds nothing up.
Imports System.Xml

Namespace Global.AutoUpdaterDotNET
    Public Class AutoUpdater
        Public Shared Sub Start(appCast As String)
            Dim worker As New System.Threading.Thread(Sub() Check(appCast))
            worker.IsBackground = True
            worker.Start()
        End Sub

        Private Shared Sub Check(appCast As String)
            Try
                Dim doc As New XmlDocument()
                Using client As New System.Net.WebClient()
                    doc.LoadXml(client.DownloadString(appCast))
                End Using
                Dim latest As New Version(doc.SelectSingleNode("//version").InnerText.Trim())
                Dim current As Version = System.Reflection.Assembly.GetEntryAssembly().GetName().Version
                If latest > current Then
                    Dim url As XmlNode = doc.SelectSingleNode("//url")
                    System.Windows.Forms.MessageBox.Show("Version " & latest.ToString() & " is available. You are using version " &
                        current.ToString() & "." & vbCrLf & "Get it from: " & If(url Is Nothing, appCast, url.InnerText.Trim()),
                        "Update available")
                End If
            Catch
            End Try
        End Sub
    End Class
End Namespace

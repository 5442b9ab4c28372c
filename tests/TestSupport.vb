' Test helpers: answer the program's message boxes as a user would, and keep their texts.
Imports System.Reflection

''' <summary>While alive, closes each message box, input box or print dialog the program shows, with the next queued
''' answer (a DialogResult, or a String typed into an input box; OK when none is queued), and keeps its text in
''' Messages.</summary>
Public NotInheritable Class Dialogs
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly answers As New Queue(Of Object)
    Private WithEvents poll As New Timer With {.Interval = 20}

    Public Sub New(ParamArray replies() As Object)
        For Each reply In replies
            answers.Enqueue(reply)
        Next
        poll.Start()
    End Sub

    Private Sub poll_Tick(sender As Object, e As EventArgs) Handles poll.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.Modal AndAlso box.Visible AndAlso box.DialogResult = DialogResult.None AndAlso
                    box.GetType().Assembly IsNot GetType(Global.ObviRel.frmSelectDatabase).Assembly Then
                Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Messages.Add(If(text Is Nothing, box.Text, CStr(text.GetValue(box))))
                Dim answer = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
                If TypeOf answer Is String Then
                    box.Controls.OfType(Of TextBox)().First().Text = answer
                    answer = DialogResult.OK
                End If
                box.DialogResult = answer
            End If
        Next
    End Sub

    Public ReadOnly Property Last As String
        Get
            Return If(Messages.Count = 0, Nothing, Messages(Messages.Count - 1))
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        poll.Stop()
        poll.Dispose()
    End Sub
End Class

Public Module TestDatabase
    ''' <summary>Makes a new survey database from the program's schema script, in a folder of its own, and points
    ''' the program at it, as Select Database does.</summary>
    Public Function FreshDatabase() As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "obvirel-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim path = IO.Path.Combine(folder, "AnnualSurveyPRIRIFEN2021.mdb")
        Dim script = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AnnualSurveyPRIRIFEN2021.sql")
        Dim info As New ProcessStartInfo("sqlite3", """" & path & """ "".read '" & script & "'""") With {.UseShellExecute = False}
        Using sqlite = Process.Start(info)
            sqlite.WaitForExit()
            If sqlite.ExitCode <> 0 Then Throw New InvalidOperationException("sqlite3 failed on " & script)
        End Using
        Global.ObviRel.ModDatabaseConnection.vDBpath = path
        Return path
    End Function
End Module

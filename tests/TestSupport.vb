' Test helpers: answer the program's message boxes as a user would, and keep their texts.
Imports System.Reflection

''' <summary>While alive, closes each message box the program shows, with the next queued answer (OK when
''' none is queued), and keeps its text in Messages.</summary>
Public NotInheritable Class Dialogs
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly answers As New Queue(Of DialogResult)
    Private WithEvents poll As New Timer With {.Interval = 20}

    Public Sub New(ParamArray replies() As DialogResult)
        For Each reply In replies
            answers.Enqueue(reply)
        Next
        poll.Start()
    End Sub

    Private Sub poll_Tick(sender As Object, e As EventArgs) Handles poll.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible AndAlso box.DialogResult = DialogResult.None Then
                Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                box.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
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

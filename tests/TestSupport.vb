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
                    box.Controls.OfType(Of TextBox)().Cast(Of Control).Concat(box.Controls.OfType(Of ComboBox)().Where(
                        Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList)).First().Text = answer
                    If box.AcceptButton IsNot Nothing Then box.AcceptButton.PerformClick() : Continue For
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

''' <summary>The program started as a user starts it, and what a user does on its grids.</summary>
Public Module Session
    ''' <summary>Select Database shown with this path and the province at this place of its list (0 = Western Cape,
    ''' 6 = Gauteng), then Continue pressed.</summary>
    Public Sub SelectDatabase(path As String, province As Integer)
        Dim forms = Global.ObviRel.My.MyProject.Forms
        forms.frmSelectDatabase.Show()
        forms.frmSelectDatabase.txtPath.Text = path
        forms.frmSelectDatabase.cboProvCD.SelectedIndex = province
        forms.frmSelectDatabase.cmdStart.PerformClick()
    End Sub

    ''' <summary>This name and password typed into the login, then OK pressed.</summary>
    Public Sub LogIn(user As String, password As String)
        Dim forms = Global.ObviRel.My.MyProject.Forms
        forms.frmPasswordExisting.txtUser.Text = user
        forms.frmPasswordExisting.txtUserPassword.Text = password
        forms.frmPasswordExisting.cmdOk.PerformClick()
    End Sub

    ''' <summary>Select Database on the database at path for the province at this place of its list, Continue, and
    ''' the login with this name and password.</summary>
    Public Sub Start(path As String, province As Integer, user As String, password As String)
        SelectDatabase(path, province)
        LogIn(user, password)
    End Sub

    ''' <summary>Select Database on a fresh survey database for Gauteng (province 7), Continue, and the login as
    ''' Administrator; gives the main menu. The rows are put into the database first.</summary>
    Public Function StartAsAdministrator(ParamArray rows() As String) As Global.ObviRel.frmSelectSchool
        Dim path = FreshDatabase()
        Dim db As New ADODB.Connection
        db.Properties("Data Source").Value = path
        db.Open()
        For Each row In rows
            db.Execute(row)
        Next
        db.Close()
        Start(path, 6, "Administrator", "admin")
        Return Global.ObviRel.My.MyProject.Forms.frmSelectSchool
    End Function

    ''' <summary>Closes every form the test left open, without ending the test run.</summary>
    Public Sub CloseAll()
        Global.ObviRel.modCentralRoutines.closeApplicationFlag = False
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
            open.Dispose()
        Next
        Global.ObviRel.modCentralRoutines.closeApplicationFlag = True
    End Sub

    Private Function Inside(grid As Object, name As String, ParamArray args() As Object) As Object
        Return grid.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, args)
    End Function

    ''' <summary>A user's click on a shown cell.</summary>
    Public Sub ClickCell(grid As AxFPSpread.AxvaSpread, col As Integer, row As Integer)
        Dim box As Drawing.Rectangle = Inside(grid, "CellBox", col, row)
        Dim at As New MouseEventArgs(MouseButtons.Left, 1, box.X + box.Width \ 2, box.Y + box.Height \ 2, 0)
        Inside(grid, "OnMouseDown", at)
        Inside(grid, "OnMouseClick", at)
    End Sub

    ''' <summary>A user typing text into a cell, which the grid reports as the user's edit.</summary>
    Public Sub TypeInto(grid As AxFPSpread.AxvaSpread, col As Integer, row As Integer, text As String)
        Key(grid, col, row, text(0))
        Dim editor As TextBox = grid.GetType().GetField("_editor", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(grid)
        editor.Text = text
    End Sub

    ''' <summary>The user moves to a cell and types one key there.</summary>
    Public Sub Key(grid As AxFPSpread.AxvaSpread, col As Integer, row As Integer, typed As Char)
        grid.SetActiveCell(col, row)
        Inside(grid, "OnKeyPress", New KeyPressEventArgs(typed))
    End Sub

    ''' <summary>Writes (col, row, value) triples into the grid.</summary>
    Public Sub Fill(grid As AxFPSpread.AxvaSpread, ParamArray cells() As Object)
        For i = 0 To cells.Length - 1 Step 3
            grid.SetText(CInt(cells(i)), CInt(cells(i + 1)), cells(i + 2))
        Next
    End Sub

    ''' <summary>The value the grid gives for a cell.</summary>
    Public Function Cell(grid As AxFPSpread.AxvaSpread, col As Integer, row As Integer) As Object
        Dim value As Object = Nothing
        grid.GetText(col, row, value)
        Return value
    End Function

    ''' <summary>Runs SQL with ? parameters on the survey database, on a connection of its own; gives the first value
    ''' of the first row, if any.</summary>
    Public Function Query(sql As String, ParamArray values() As Object) As Object
        Dim cn As New ADODB.Connection
        cn.Properties("Data Source").Value = Global.ObviRel.ModDatabaseConnection.vDBpath
        cn.Open()
        Try
            Dim rs = New ADODB.Command With {.ActiveConnection = cn, .CommandText = sql}.Execute(Nothing, values)
            Return If(rs.EOF, Nothing, rs.Fields(0).Value)
        Finally
            cn.Close()
        End Try
    End Function
End Module

''' <summary>Closes the form as its close box does, and tells whether the program then asked to end. Every open form
''' refuses that ending, as a form may, so the test run goes on.</summary>
Public Module CloseBox
    Public Function ClosingEndsTheProgram(form As Form) As Boolean
        Dim asked = False
        Dim refuse As FormClosingEventHandler = Sub(sender, e)
                                                    If e.CloseReason = CloseReason.ApplicationExitCall Then
                                                        asked = True
                                                        e.Cancel = True
                                                    End If
                                                End Sub
        Dim open = Application.OpenForms.Cast(Of Form).ToList()
        open.ForEach(Sub(f) AddHandler f.FormClosing, refuse)
        form.Close()
        open.ForEach(Sub(f) RemoveHandler f.FormClosing, refuse)
        Return asked
    End Function
End Module

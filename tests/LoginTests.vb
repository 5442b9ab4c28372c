' Select Database, the login, the disclaimer; and the log row each save writes.
Imports System.Globalization
Imports ObviRel.My.MyProject

Public Class LoginTests
    Implements IDisposable

    ''' <summary>
    ''' Tests match only this start with StartsWith, since the full message continues past it.
    ''' </summary>
    Private Const IncorrectDatabase = "You have either selected the incorrect database or this database no longer exists in that path. "

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>Select Database shown with this path and province, then Continue pressed.</summary>
    Private Function Continue_(path As String, province As Integer) As String
        ' Last is Nothing when Continue raises no box, which is how the successful case is
        ' recognised.
        Using boxes As New Dialogs
            SelectDatabase(path, province)
            Return boxes.Last
        End Using
    End Function

    ''' <summary>The login shown on a fresh survey database, then OK pressed with this name and password.</summary>
    Private Function LogIn(user As String, password As String) As String
        ' Each call starts on a new database, so several logins in one test do not affect each
        ' other.
        FreshDatabase()
        Using boxes As New Dialogs
            Forms.frmPasswordExisting.Show()
            Session.LogIn(user, password)
            Return boxes.Last
        End Using
    End Function

    <Fact>
    Public Sub ContinueWithAFieldEmptyAsksForAll()
        Assert.Equal("Please insert your database path, survey year and province name to continue.", Continue_("", 0))
    End Sub

    <Fact>
    Public Sub ContinueWithAnotherFileSaysIncorrectDatabase()
        ' An existing file that is not the survey database must be refused, and the login must not
        ' appear.
        Dim path = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "not the survey")
        Assert.StartsWith(IncorrectDatabase, Continue_(path, 0))
        Assert.False(Forms.frmPasswordExisting.Visible)
    End Sub

    <Fact>
    Public Sub ContinueWithTheSurveyDatabaseOpensLoginAndIsRememberedAtNextStart()
        Dim path = FreshDatabase()
        ' The province passed as 6 ends as code 7 in gProvCD.
        Assert.Null(Continue_(path, 6))
        Assert.True(Forms.frmPasswordExisting.Visible)
        Assert.Equal(7, Global.ObviRel.modCentralRoutines.gProvCD)
        Dim first = Forms.frmSelectDatabase
        ' After the default instance is disposed, My.Forms makes a new form on next access, so the
        ' path and province it shows must come from what was stored, not from the old form.
        first.Dispose()
        Forms.frmSelectDatabase.Show()
        Assert.NotSame(first, Forms.frmSelectDatabase)
        Assert.Equal(path, Forms.frmSelectDatabase.txtPath.Text)
        Assert.Equal("Gauteng", Forms.frmSelectDatabase.cboProvCD.Text)
    End Sub

    <Fact>
    Public Sub LoginAsksForWhatIsMissing()
        Assert.Equal("Please enter your Username and Password to continue.", LogIn("", ""))
        Assert.Equal("Please enter your Username to continue.", LogIn("", "admin"))
        ' A password of one space counts as missing.
        Assert.Equal("Please enter your Password to continue.", LogIn("Administrator", " "))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Assert.Equal("You have entered an incorrect Password. Please enter a correct Password.", LogIn("Administrator", "Admin"))
        ' A wrong password clears the user name box.
        Assert.Equal("", Forms.frmPasswordExisting.txtUser.Text)
    End Sub

    <Fact>
    Public Sub WrongUserNameIsRefused()
        Assert.Equal("You have entered an incorrect Username. Please enter a correct Username.", LogIn("Admin", "admin"))
    End Sub

    <Fact>
    Public Sub AdministratorLogsInToTheMainMenu()
        ' No box is raised on success; the globals below hold the user, user code and capture
        ' code.
        Assert.Null(LogIn("Administrator", "admin"))
        Assert.Equal("Administrator", Global.ObviRel.modCentralRoutines.g_user)
        Assert.Equal(1, Global.ObviRel.modCentralRoutines.g_usercode)
        Assert.Equal(1S, Global.ObviRel.modCentralRoutines.gcaptureCD)
        Assert.False(Forms.frmPasswordExisting.Visible)
        Assert.True(Forms.frmSelectSchool.Visible)
        Assert.Contains("[MAIN MENU] - (CaptureID = 1)", Forms.frmSelectSchool.Text)
    End Sub

    <Fact>
    Public Sub DisclaimerOpensAbout()
        Dim shown As String = Nothing
        ' The About form is checked on the timer's UI-thread tick while the disclaimer click is
        ' running, and closed once its title has been read.
        Using closer As New Timer With {.Interval = 20}
            AddHandler closer.Tick, Sub()
                                        If Forms.frmAbout.Visible Then
                                            shown = Forms.frmAbout.lblNameYear.Text
                                            Forms.frmAbout.Close()
                                        End If
                                    End Sub
            closer.Start()
            FreshDatabase()
            Forms.frmPasswordExisting.Show()
            Forms.frmPasswordExisting.cmdDisclaimer.PerformClick()
        End Using
        Assert.Equal("Annual Survey Tool 2021", shown)
    End Sub

    <Fact>
    Public Sub SaveWritesItsLogRowDatedAsTheCultureWritesIt()
        FreshDatabase()
        ' SaveLogData writes through the shared connection, which must be open first.
        Global.ObviRel.ModDatabaseConnection.OpenCon()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Under en-GB dates are written day first; the 25 March date reads back unchanged only if
        ' the written day and month are read in the same order, since 25 is not a valid month. The
        ' Finally block restores the thread's culture for later tests.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        Try
            Global.ObviRel.modCentralRoutines.SaveLogData("Administrator", 1, "tbl_StaffCount", 700000001, New Date(2021, 3, 25, 14, 22, 1))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Dim rs As New ADODB.Recordset
        rs.Open("select * from DataLogTable", Global.ObviRel.ModDatabaseConnection.cn)
        Assert.Equal("tbl_StaffCount", rs.Fields("DataTable").Value)
        Assert.Equal(New Date(2021, 3, 25, 14, 22, 1), rs.Fields("EntryDate").Value)
    End Sub
End Class

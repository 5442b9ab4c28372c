' Users and EMIS numbers: the Users and Update EMIS number screens of Administrative Functions.
Imports ObviRel

''' <summary>
''' Each test drives the program's own forms through their default instances. Dispose releases every
''' timer a test started and then disposes all open forms, so forms left by one test do not carry
''' into the next.
''' </summary>
Public Class UserTests
    Implements IDisposable

    ''' <summary>
    ''' Timers made by WhenOpen are kept here so that Dispose can release the ones still ticking
    ''' because their form never appeared.
    ''' </summary>
    Private ReadOnly polls As New List(Of Timer)
    ''' <summary>
    ''' These are the same default instances the Session helpers drive, so a form reached here is
    ''' the one the program itself showed.
    ''' </summary>
    Private ReadOnly Forms As Global.ObviRel.My.MyProject.MyForms = Global.ObviRel.My.MyProject.Forms

    ''' <summary>Started on the database (a fresh one unless given) for Western Cape and logged in; then main menu →
    ''' Administrative Functions → User Management.</summary>
    Private Function OpenUsers(Optional path As String = Nothing, Optional user As String = "Administrator", Optional password As String = "admin") As frmUsers
        ' A fresh database is made only when no path is given, so tests that seeded rows can pass
        ' their own. Place 0 in the province list is Western Cape.
        Start(If(path, FreshDatabase()), 0, user, password)
        ' Each PerformClick runs its handler before returning, so the next line finds the form the
        ' click opened.
        Forms.frmSelectSchool.cmdAdministration.PerformClick()
        Forms.frmDataCaptured.cmdSecurity.PerformClick()
        Return Forms.frmUsers
    End Function

    ''' <summary>Runs the action on the form titled so, once it is open: the way to answer a modal dialog.</summary>
    Private Sub WhenOpen(title As String, action As Action(Of Form))
        ' A timer is used rather than acting inline. A click that shows a modal dialog does not
        ' return until the dialog closes, so the answer has to come from the message loop the
        ' dialog runs.
        Dim poll As New Timer With {.Interval = 20}
        polls.Add(poll)
        AddHandler poll.Tick, Sub()
                                  ' Matching needs both the caption and visibility, so a form with
                                  ' that title that exists but is hidden is not acted on.
                                  Dim open = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = title AndAlso f.Visible)
                                  If open Is Nothing Then Return
                                  ' The timer stops before the action runs. A dialog shown by the
                                  ' action pumps messages too, so without this the handler could
                                  ' find the same form again and act twice.
                                  poll.Stop()
                                  action(open)
                              End Sub
        poll.Start()
    End Sub

    ''' <summary>Adds a user through Add New User, typing the name and password into Maintain User.</summary>
    Private Sub AddUser(users As frmUsers, name As String, password As String)
        ' This is queued before the click because cmdAdd does not return while Maintain User is
        ' open. Dialogs only answers forms from outside the program's assembly, so Save must be
        ' what closes this one.
        WhenOpen("Maintain User", Sub(f)
                                      Dim dialog = DirectCast(f, frmMaintainUsers)
                                      dialog.txtUserName.Text = name
                                      dialog.txtPassword.Text = password
                                      dialog.cmdSave.PerformClick()
                                  End Sub)
        users.cmdAdd.PerformClick()
    End Sub

    ''' <summary>Update EMIS number for the first centre of the administration screen: the number typed and saved,
    ''' then Cancel if the dialog is still open; gives what its number box held then (Nothing once it closed).</summary>
    Private Function UpdateEmis(admin As frmDataCaptured, number As String) As String
        ' This stays Nothing when Save closed the dialog. Otherwise it takes what the number box
        ' showed after Save, read before Cancel closes the dialog.
        Dim left As String = Nothing
        ' The first centre's cell is made active before the click, as a user would select it.
        admin.gridschools.SetActiveCell(1, 1)
        WhenOpen("Update EMIS number", Sub(f)
                                           Dim dialog = DirectCast(f, frmEmisNumber)
                                           dialog.txtNewEMIS.Text = number
                                           dialog.cmdSave.PerformClick()
                                           ' If the dialog is still visible after Save, the number
                                           ' was refused. Cancel then closes it so that
                                           ' cmdChangeEMIS can return.
                                           If dialog.Visible Then
                                               left = dialog.txtNewEMIS.Text
                                               dialog.cmdCancel.PerformClick()
                                           End If
                                       End Sub)
        ' This blocks until the dialog closes. The timer types and saves in the meantime, so left
        ' is already set when it returns.
        admin.cmdChangeEMIS.PerformClick()
        Return left
    End Function

    ''' <summary>
    ''' Only top-level nodes are read, in tree order. Tests compare the result with arrays, so the
    ''' order matters.
    ''' </summary>
    Private Shared Function UserNames(users As frmUsers) As IEnumerable(Of String)
        Return users.tvUsers.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)
    End Function

    Private Shared Sub SelectUser(users As frmUsers, name As String)
        ' Single throws when the name is missing or appears twice, so a duplicate user in the tree
        ' fails the test here. Setting SelectedNode raises the tree's selection events, as a click
        ' does.
        users.tvUsers.SelectedNode = users.tvUsers.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = name)
    End Sub

    ''' <summary>
    ''' Every right box is set: the named ones are checked and all others are cleared. Each call
    ''' therefore states the whole set of rights rather than adding to it.
    ''' </summary>
    Private Shared Sub Tick(users As frmUsers, ParamArray rights() As String)
        For Each n As TreeNode In users.tvwrights.Nodes
            n.Checked = rights.Contains(n.Name)
        Next
    End Sub

    ''' <summary>Runs SQL on the test database with the sqlite3 tool and gives its output.</summary>
    Private Shared Function Sql(statement As String) As String
        ' The statement is wrapped in double quotes on the command line, so SQL strings inside it
        ' must use single quotes. Several statements separated by semicolons run in one call.
        Dim info As New ProcessStartInfo("sqlite3", """" & ModDatabaseConnection.vDBpath & """ """ & statement & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using sqlite = Process.Start(info)
            ' Output is read to the end before waiting, so a long result cannot fill the pipe and
            ' stall sqlite3. Trim drops the final newline, leaving columns joined by | and rows by
            ' line feeds, as the assertions expect.
            Sql = sqlite.StandardOutput.ReadToEnd().Trim()
            sqlite.WaitForExit()
        End Using
    End Function

    ''' <summary>A GlobalSec row with the password stored encoded, as the program keeps it.</summary>
    Private Shared Sub SeedUser(code As Integer, name As String, password As String, admin As Integer, user As Integer, capture As Integer)
        ' Encode_Decode_Password changes both of its arguments, as the encoding test shows. The
        ' key is therefore a copy, which keeps code intact for the insert.
        Dim key = code
        Encode_Decode_Password(password, key)
        ' Values go in the table's column order: code, name, encoded password, then the admin,
        ' user and capture fields.
        Sql($"insert into GlobalSec values ({code}, '{name}', '{password}', {admin}, {user}, {capture})")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Timers are released first so that none fires on a form CloseAll is disposing.
        polls.ForEach(Sub(p) p.Dispose())
        CloseAll()
    End Sub

    <Fact>
    Public Sub UsersListsUsersAndTicksTheRightsOfTheOneClicked()
        Using New Dialogs()
            Dim users = OpenUsers()
            Assert.Equal({"Administrator"}, UserNames(users))
            SelectUser(users, "Administrator")
            Assert.Equal("Administrator", users.txtSel.Text)
            ' There are four right boxes in tree order; the fresh Administrator has the first
            ' three ticked and the fourth clear.
            Assert.Equal({True, True, True, False}, users.tvwrights.Nodes.Cast(Of TreeNode).Select(Function(n) n.Checked))
        End Using
    End Sub

    <Fact>
    Public Sub SaveRightsRefusesBothCapturesThenSavesKeepingAdministration()
        Using d As New Dialogs()
            Dim users = OpenUsers()
            SelectUser(users, "Administrator")
            ' With both capture boxes ticked, the first save is refused and writes nothing.
            Tick(users, "Admin", "User", "SingleCapture", "DoubleCapture")
            users.cmdSave.PerformClick()
            ' Clearing Admin for the administrator gives the warning and then a save that keeps
            ' SystemAdmin at 1. The row 1|1|2 shows admin and user kept, and CaptureID 2 from
            ' DoubleCapture.
            Tick(users, "User", "DoubleCapture")
            users.cmdSave.PerformClick()
            Assert.Equal({"Only one capture ID can be activated at a time.Please make your selection before saving.", "The administrator must have system administration rights.", "Your data has been saved."}, d.Messages)
            Assert.Equal("1|1|2", Sql("select SystemAdmin, SystemUser, CaptureID from GlobalSec"))
        End Using
    End Sub

    <Fact>
    Public Sub AddedUserLogsInOnceItsRightsAreSet()
        Using d As New Dialogs()
            Dim users = OpenUsers()
            AddUser(users, "clerk", "Clerk@2021")
            SelectUser(users, "clerk")
            ' User plus DoubleCapture gives the clerk capture 2, which is checked below as
            ' gcaptureCD after login.
            Tick(users, "User", "DoubleCapture")
            users.cmdSave.PerformClick()
            users.cmdDone.PerformClick()
            ' Going back from the main menu returns to the login, so LogIn can fill it again.
            Forms.frmSelectSchool.cmdprevious.PerformClick()
            LogIn("clerk", "Clerk@2021")
            Assert.Equal({"Your data has been saved."}, d.Messages)
            Assert.Equal("clerk", g_user)
            ' Administrator holds code 1 in a fresh database, so the first added user gets 2.
            Assert.Equal(2, g_usercode)
            Assert.Equal(2, gcaptureCD)
            Assert.True(Forms.frmSelectSchool.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EditUserAsksThePasswordThenChangesIt()
        ' The answers follow the order of the prompts: wrong goes into the first password box and
        ' OK closes its refusal. Admin goes into the second edit's box. N3w?pass goes into the
        ' third, after the password has changed.
        Using d As New Dialogs("wrong", DialogResult.OK, "admin", "N3w?pass")
            Dim users = OpenUsers()
            SelectUser(users, "Administrator")
            users.cmdEdit.PerformClick()
            Assert.Equal({"Security", "This is not the correct password."}, d.Messages)
            Dim shown As New List(Of String)
            ' The first pass saves the new password. The second is opened with the new password
            ' and then cancelled, with Nothing marking cancel.
            For Each typed In {"N3w?pass", Nothing}
                ' This is queued before each cmdEdit, because Edit blocks while Maintain User is
                ' open.
                WhenOpen("Maintain User", Sub(f)
                                              Dim dialog = DirectCast(f, frmMaintainUsers)
                                              shown.Add(dialog.txtUserName.Text)
                                              dialog.txtPassword.Text = typed
                                              If typed Is Nothing Then dialog.cmdCancel.PerformClick() Else dialog.cmdSave.PerformClick()
                                          End Sub)
                SelectUser(users, "Administrator")
                users.cmdEdit.PerformClick()
            Next
            ' Both openings show the selected user's name already filled in.
            Assert.Equal({"Administrator", "Administrator"}, shown)
            Forms.frmSelectSchool.cmdprevious.PerformClick()
            LogIn("Administrator", "admin")
            ' After the change, the old password fails at login and only the new one reaches the
            ' main menu.
            Assert.Equal("You have entered an incorrect Password. Please enter a correct Password.", d.Last)
            LogIn("Administrator", "N3w?pass")
            Assert.True(Forms.frmSelectSchool.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DeleteUserSparesTheAdministratorAndDeletesOnlyWhenConfirmed()
        ' OK closes the refusal for the administrator. No declines the first delete of temp, and
        ' Yes confirms the second.
        Using d As New Dialogs(DialogResult.OK, DialogResult.No, DialogResult.Yes)
            Dim users = OpenUsers()
            AddUser(users, "temp", "temp")
            SelectUser(users, "Administrator")
            users.cmdDelete.PerformClick()
            SelectUser(users, "temp")
            users.cmdDelete.PerformClick()
            SelectUser(users, "temp")
            users.cmdDelete.PerformClick()
            Assert.Equal({"You cannot delete the administrator.", "Are you sure you want to delete User: temp?", "Are you sure you want to delete User: temp?"}, d.Messages)
            Assert.Equal({"Administrator"}, UserNames(users))
            Assert.Equal("Administrator", Sql("select username from GlobalSec"))
        End Using
    End Sub

    <Fact>
    Public Sub DoneStaysOpenUntilTheNewUserHasRights()
        Using d As New Dialogs()
            Dim users = OpenUsers()
            AddUser(users, "clerk", "clerk")
            users.cmdDone.PerformClick()
            ' A new user with no rights keeps Users open on Done.
            Assert.Equal("Maintain user dialog box cannot be closed. A user must be a ""System User"" or ""System Administrator"" and have ""Capturing rights"". Please complete the user rights and click on done to continue.", d.Last)
            Assert.True(users.Visible)
            SelectUser(users, "clerk")
            ' Admin with SingleCapture meets the rule, so after saving, the second Done closes the
            ' screen.
            Tick(users, "Admin", "SingleCapture")
            users.cmdSave.PerformClick()
            users.cmdDone.PerformClick()
            Assert.False(users.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateEmisMovesTheCentresGeneralStaffAndLearnerRows()
        Dim path = FreshDatabase()
        ' Every table gets one row on 100000001, so the counts below show each table moved to the
        ' new number with nothing left behind.
        Sql("insert into tbl_General_Information (NatEMIS, ProvinceCD, Centres_Name, CentreType) values (100000001, 1, 'Centre One', 1);" &
            "insert into tbl_StaffCount (NatEMIS, StaffCategoryCD, GenderCD, DataYear, Quantity, CaptureCD) values (100000001, 1, 1, 2021, 4, 1);" &
            "insert into tbl_Educator_Information (NatEmis, DataYear, IDNumber, CaptureCD) values (100000001, 2021, '7001015009087', 1);" &
            "insert into tbl_Learner_Enrolled (NatEMIS, CaptureCD, ProvinceCD, LevelCD, GenderCD, Quantity, DataYear) values (100000001, 1, 1, 1, 1, 12, 2021);" &
            "insert into tbl_Satellite_Information (MainCentreNumber, ProvinceCD, Satellite_Name) values (100000001, 1, 'Site');")
        Using d As New Dialogs()
            ' Maintain Users and Done first: the screen behind it must still reach the database.
            OpenUsers(path).cmdDone.PerformClick()
            Dim admin = Forms.frmDataCaptured
            UpdateEmis(admin, "100000009")
            ' The number is accepted without any message box.
            Assert.Empty(d.Messages)
            ' The expected result reads as zero rows left on the old number in the general table,
            ' then one row on the new number in each of the five tables.
            Assert.Equal("0|1|1|1|1|1", Sql("select (select count(*) from tbl_General_Information where NatEMIS = 100000001)," &
                "(select count(*) from tbl_General_Information where NatEMIS = 100000009), (select count(*) from tbl_StaffCount where NatEMIS = 100000009)," &
                "(select count(*) from tbl_Educator_Information where NatEmis = 100000009), (select count(*) from tbl_Learner_Enrolled where NatEMIS = 100000009)," &
                "(select count(*) from tbl_Satellite_Information where MainCentreNumber = 100000009)"))
            Dim shown As Object = Nothing
            admin.gridschools.GetText(1, 1, shown)
            ' The grid's first cell now gives the new number.
            Assert.Equal(100000009.0, CDbl(shown))
        End Using
    End Sub

    <Fact>
    Public Sub CancelEndsTheDialogAndToolAdministrationAnswersAgain()
        Dim path = FreshDatabase()
        Sql("insert into tbl_General_Information (NatEMIS, ProvinceCD, Centres_Name, CentreType) values (100000001, 1, 'Centre One', 1)")
        Start(path, 0, "Administrator", "admin")
        Forms.frmSelectSchool.cmdAdministration.PerformClick()
        Dim admin = Forms.frmDataCaptured
        admin.gridschools.SetActiveCell(1, 1)
        ' Cancel is pressed without typing, so no number changes.
        WhenOpen("Update EMIS number", Sub(f) DirectCast(f, frmEmisNumber).cmdCancel.PerformClick())
        admin.cmdChangeEMIS.PerformClick()
        ' The administration screen is enabled again once the dialog ends, and its menu button
        ' then disposes it.
        Assert.True(admin.Enabled)
        admin.cmdMenu.PerformClick()
        Assert.True(admin.IsDisposed)
        ' The value is read on a separate connection and compared as a Double; it still holds the
        ' old number.
        Assert.Equal(100000001.0, Query("select NatEMIS from tbl_General_Information"))
    End Sub

    <Fact>
    Public Sub PasswordIsEncodedWithTheUsercodeAndDecodedByEncodingAgain()
        Dim password = "admin", key = 1
        ' With key 1 and key 2, the same text gives different results. Encoding again with the key
        ' reset to 1 restores the original, because the routine also changes the key.
        Encode_Decode_Password(password, key)
        Assert.Equal("GOQvf", password)
        Assert.NotEqual(1, key)
        key = 1
        Encode_Decode_Password(password, key)
        Assert.Equal("admin", password)
        Dim other = "admin", key2 = 2
        Encode_Decode_Password(other, key2)
        Assert.Equal("TZNcy", other)
        ' Only positions 1, 3 and 5, a hyphen, a space and an exclamation mark, are checked, and
        ' they come out as they went in.
        Dim kept = "a-b c!", key3 = 7
        Encode_Decode_Password(kept, key3)
        Assert.Equal({"-"c, " "c, "!"c}, {kept(1), kept(3), kept(5)})
    End Sub

    <Fact>
    Public Sub RightsAreSavedByOrdinalEachBoxInItsOwnColumn()
        Dim path = FreshDatabase()
        ' The clerk is seeded with no admin or user right and capture 1.
        SeedUser(2, "clerk", "clerk", 0, 0, 1)
        Using New Dialogs()
            Dim users = OpenUsers(path)
            SelectUser(users, "clerk")
            Tick(users, "User", "DoubleCapture")
            users.cmdSave.PerformClick()
            ' User sets SystemUser to 1 and DoubleCapture sets CaptureID to 2.
            Assert.Equal("0|1|2", Sql("select SystemAdmin, SystemUser, CaptureID from GlobalSec where UserCode = 2"))
            Tick(users, "Admin")
            users.cmdSave.PerformClick()
            ' Ticking Admin alone clears User and both capture boxes, yet CaptureID stays 2. The
            ' result 1|0|2 shows that clearing both captures leaves the stored value unchanged.
            Assert.Equal("1|0|2", Sql("select SystemAdmin, SystemUser, CaptureID from GlobalSec where UserCode = 2"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteSparesTheNationalUserAndTheUserLoggedIn()
        Dim path = FreshDatabase()
        SeedUser(2, "National", "national", 1, 1, 1)
        SeedUser(3, "clerk", "clerk", 0, 1, 1)
        Using d As New Dialogs()
            ' Logging in as clerk makes the second delete the logged-in-user case.
            Dim users = OpenUsers(path, "clerk", "clerk")
            SelectUser(users, "National")
            users.cmdDelete.PerformClick()
            SelectUser(users, "clerk")
            users.cmdDelete.PerformClick()
            Assert.Equal({"You cannot delete the National User.", "You cannot delete the user that is currently logged in:"}, d.Messages)
            ' All three rows remain: Administrator from the fresh database and the two seeded
            ' users.
            Assert.Equal("3", Sql("select count(*) from GlobalSec"))
        End Using
    End Sub

    <Fact>
    Public Sub DoneAsksRightsOfTheLastUserReadOnly()
        Dim path = FreshDatabase()
        ' The user without rights has code 2, and the last user, clerk, has user and capture
        ' rights. With that order, Done closes with no message.
        SeedUser(2, "norights", "norights", 0, 0, 0)
        SeedUser(3, "clerk", "clerk", 0, 1, 1)
        Using d As New Dialogs()
            Dim users = OpenUsers(path)
            users.cmdDone.PerformClick()
            Assert.Empty(d.Messages)
            Assert.False(users.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub MaintainUserRefusesAnEmptyNameOrPasswordAndANameInUse()
        Using d As New Dialogs()
            Dim users = OpenUsers()
            WhenOpen("Maintain User", Sub(f)
                                          Dim dialog = DirectCast(f, frmMaintainUsers)
                                          ' Save with both boxes empty is refused for the name.
                                          ' With the name filled, it is refused for the password.
                                          ' With both filled, it is refused because the name
                                          ' matches Administrator apart from case.
                                          dialog.cmdSave.PerformClick()
                                          dialog.txtUserName.Text = "administrator"
                                          dialog.cmdSave.PerformClick()
                                          dialog.txtPassword.Text = "pw"
                                          dialog.cmdSave.PerformClick()
                                          ' Cancel closes the dialog so that cmdAdd returns, and
                                          ' nothing has been added.
                                          dialog.cmdCancel.PerformClick()
                                      End Sub)
            users.cmdAdd.PerformClick()
            Assert.Equal({"Please enter the user's name.", "Please enter the user's password.", "There is already a user called administrator. Please enter another name."}, d.Messages)
            Assert.Equal("1", Sql("select count(*) from GlobalSec"))
        End Using
    End Sub

    <Fact>
    Public Sub AddAfterAnEditAddsANewUser()
        ' Admin answers the password prompt that Edit shows before Maintain User opens.
        Using New Dialogs("admin")
            Dim users = OpenUsers()
            SelectUser(users, "Administrator")
            WhenOpen("Maintain User", Sub(f) DirectCast(f, frmMaintainUsers).cmdCancel.PerformClick())
            users.cmdEdit.PerformClick()
            ' Even after Maintain User was last opened for an edit, Add inserts a new row with
            ' code 2 instead of changing Administrator.
            AddUser(users, "clerk", "clerk")
            Assert.Equal("1|Administrator" & vbLf & "2|clerk", Sql("select UserCode, UserName from GlobalSec order by UserCode"))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateEmisMovesNothingForANumberAnyCentreHasOrWhenATableFails()
        Dim path = FreshDatabase()
        ' The second centre's number is the one the first will try to take. StaffCount holds one
        ' row on the first centre.
        Sql("insert into tbl_General_Information (NatEMIS, ProvinceCD, Centres_Name, CentreType) values (100000001, 1, 'Centre One', 1), (200000002, 2, 'Elsewhere', 1);" &
            "insert into tbl_StaffCount (NatEMIS, Quantity) values (100000001, 4);")
        Using d As New Dialogs()
            Start(path, 0, "Administrator", "admin")
            Forms.frmSelectSchool.cmdAdministration.PerformClick()
            ' When the number is refused, the dialog stays open with its number box empty after
            ' Save. UpdateEmis reads that box before cancelling.
            Dim cleared = UpdateEmis(Forms.frmDataCaptured, "200000002")
            Assert.Equal({"You already have a centre with the EMIS number 200000002 and cannot use this number again. Please enter another valid EMIS number."}, d.Messages)
            Assert.Equal("", cleared)
            ' A table that fails after others were renumbered leaves them all on the old number.
            Sql("drop table tbl_AnnexureA")
            UpdateEmis(Forms.frmDataCaptured, "100000009")
            ' The error is reported in a message box, which the poller closes and records.
            Assert.StartsWith("Error Description:", d.Last)
            Assert.Equal("1|1", Sql("select (select count(*) from tbl_General_Information where NatEMIS = 100000001), (select count(*) from tbl_StaffCount where NatEMIS = 100000001)"))
        End Using
    End Sub
End Class

' Maintains the user accounts and rights stored in the GlobalSec table through ADODB. LoadUsers
' fills tvUsers with one root node per user, keyed "K" plus usercode, with the stored password in
' the node's Tag. Selecting a user rebuilds the four rights nodes in tvwrights and ticks them from
' that user's row; cmdSave writes the ticks back by column position. txtSel holds the selected
' user's name, and an empty value means no user is selected, which blocks saving and assigning
' rights. The form-level recordset rs is shared by the database routines, and Done closes the form
' only once CheckRights returns True.
Option Strict Off
Option Explicit On
Imports ADODB
Friend Class frmUsers
  Inherits System.Windows.Forms.Form
	''' <summary>
	''' Each routine that uses rs assigns a New Recordset to it before opening, so one routine's
	''' cursor is never reused by another.
	''' </summary>
	Dim rs As Recordset
  Private Sub frmUsers_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    ' Centres the form in the primary screen's working area; for example, a 1920-wide area and an
    ' 800-wide form give Left = 560.
    Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Width) / 2
    Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Height) / 2
    LoadUsers()
    ' Cleared between loading users and rebuilding rights so that no user counts as selected when
    ' the form opens.
    txtSel.Text = ""
    LoadRights()
  End Sub

	Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
    txtSel.Text = ""
		frmMaintainUsers.ShowDialog()
		' Rights are rebuilt and users reloaded after the dialog closes, so a user added there
		' appears in the tree.
		LoadRights()
		LoadUsers()
	End Sub
	
	Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
    Dim vuser As String
    Dim vid As Integer
    Dim pass As String
		
    Dim n As System.Windows.Forms.TreeNode
    Try
      If tvUsers.SelectedNode Is Nothing Then Exit Sub

      n = tvUsers.SelectedNode
      ' Strips the leading "K" from the node key; for example, "K15" gives "15".
      vuser = Mid(n.Name, 2, Len(n.Name))
      rs = New Recordset
      rs.Open("Select usercode from globalsec where Usercode = " & vuser, cn)
      If rs.EOF = False Then
        ' If no row matches, vid stays 0 when the password is encoded.
        vid = rs.Fields("usercode").Value
      End If
      rs.Close()

      pass = InputBox("Please enter this user's password", "Security")
      If Len(pass) = 0 Then Exit Sub
      Encode_Decode_Password(pass, vid)
      ' The Tag was set by LoadUsers to the stored userpassword column, and it is compared with
      ' the entered text after Encode_Decode_Password has been called on that text with the
      ' usercode.
      If pass = n.Tag Then
        With frmMaintainUsers
          .UserName = n.Text
          ' CInt then CStr normalises the key text, so "015" is passed as "15".
          .SaveID = CStr(CInt(vuser))
          .ShowDialog()
        End With
        LoadRights()
        LoadUsers()
      Else
        UserMessage("This is not the correct password.")
      End If
      txtSel.Text = ""

    Catch ex As Exception
      ErrorMessage("frmLearnerInfo1", Err.Description, "cmdEdit Button", Err.Number)
    End Try

	End Sub
	
	Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
    Dim i As Short
    Dim n As System.Windows.Forms.TreeNode
    Try
      If txtSel.Text = "" Or tvUsers.SelectedNode Is Nothing Then
        UserMessage("Please select a user.")
        Exit Sub
      End If

      n = tvUsers.SelectedNode
      ' The Administrator account is forced to keep node 0, System Administration, ticked before
      ' anything is written.
      If n.Text = "Administrator" Then
        If tvwrights.Nodes(0).Checked = False Then
          UserMessage("The administrator must have system administration rights.")
          tvwrights.Nodes(0).Checked = True
        End If
      End If

      rs = New Recordset
      rs.Open("select * from GlobalSec where username ='" & safesql(n.Text) & "' and usercode = " & ListItemKeyToId(n.Name), cn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

      ' Checked before any field is assigned, so a rejected save leaves the row untouched.
      If tvwrights.Nodes("SingleCapture").Checked = True And tvwrights.Nodes("DoubleCapture").Checked = True Then
        UserMessage("Only one capture ID can be activated at a time.Please make your selection before saving.")
        Exit Sub
      End If
      With rs
        ' Writes fields 3 to 5 of the select * row by position: i=1 maps node 0 (Admin) to field
        ' 3, i=2 maps node 1 (User) to field 4, and i=3 writes the capture ID to field 5 as 1 or
        ' 2. If neither capture node is ticked, field 5 keeps its stored value.
        For i = 1 To 3
          Select Case i
            Case 1 To 2
              If tvwrights.Nodes.Item(i - 1).Checked = True Then
                .Fields(i + 2).Value = True
              Else
                .Fields(i + 2).Value = False
              End If
            Case 3
              If tvwrights.Nodes("SingleCapture").Checked = True Then .Fields(i + 2).Value = 1
              If tvwrights.Nodes("DoubleCapture").Checked = True Then .Fields(i + 2).Value = 2
          End Select

        Next
        .Update()
      End With


      rs.Close()
      ' Clears the yellow highlight that tvwrights_AfterCheck sets when rights change.
      cmdSave.BackColor = System.Drawing.SystemColors.Control
      UserMessage("Your data has been saved.")

    Catch ex As Exception
      ErrorMessage("frmUsers", Err.Description, "Save user Button", Err.Number)
    End Try

	End Sub

  Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
    Try

      Dim n As System.Windows.Forms.TreeNode
      n = tvUsers.SelectedNode
      txtSel.Text = ""

      If n Is Nothing Then Exit Sub

      ' Only root nodes represent users, so any node with a parent is refused.
      If Not (tvUsers.SelectedNode.Parent Is Nothing) Then
        UserMessage("You must click on a user to change the password.")
        Exit Sub
      End If
      If tvUsers.SelectedNode.Text = "Administrator" Then
        UserMessage("You cannot delete the administrator.")
        Exit Sub
      End If
      If tvUsers.SelectedNode.Text = "National" Then
        UserMessage("You cannot delete the National User.")
        Exit Sub
      End If
      ' g_user holds the name of the user who is logged in.
      If tvUsers.SelectedNode.Text = g_user Then
        UserMessage("You cannot delete the user that is currently logged in:")
        Exit Sub
      End If


      n = tvUsers.SelectedNode

      If UserQuestion("Are you sure you want to delete User: " & n.Text & "?") = False Then
        Exit Sub
      End If

      ' Matches on both name and usercode, then reloads both trees so the deleted user and its
      ' rights disappear.
      cn.Execute("Delete * from GlobalSec where username = '" & safesql(n.Text) & "' and Usercode = " & ListItemKeyToId(n.Name))
      LoadRights()
      LoadUsers()
    Catch ex As Exception
      ErrorMessage("frmUsers", Err.Description, "Delete user Button", Err.Number)
    End Try


	End Sub

  Private Sub cmdDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDone.Click
    ' The dialog stays open until CheckRights passes.
    If CheckRights() = False Then
            UserMessage("Maintain user dialog box cannot be closed. A user must be a ""System User"" or ""System Administrator"" and have ""Capturing rights"". Please complete the user rights and click on done to continue.")
      Exit Sub
    Else
      Me.Close()
    End If

  End Sub

  Public Sub LoadUsers()

    Try

      Dim n As System.Windows.Forms.TreeNode
      ' Cleared first so that a reload does not duplicate nodes.
      tvUsers.Nodes.Clear()
      OpenCon()
      rs = New Recordset
      rs.Open("select UserName,userpassword,usercode from GlobalSec order by username", cn)
      Do Until rs.EOF
        ' The "Developers" row is never listed, so it cannot be selected, edited or deleted here.
        If rs.Fields("username").Value <> "Developers" Then
          ' Uses image index 8. The key format "K" plus usercode is what ListItemKeyToId reverses.
          n = tvUsers.Nodes.Add("K" & rs.Fields("usercode").Value, rs.Fields("username").Value, 8)
          n.Tag = (rs.Fields("userpassword").Value)
        End If
        rs.MoveNext()
      Loop
      rs.Close()

    Catch ex As Exception
      ErrorMessage("frmUsers", Err.Description, "LoadUsers Routine", Err.Number)
    End Try

  End Sub

  Public Sub LoadRights()

    ' Hidden while the nodes are rebuilt. Recreating the nodes drops any ticks, so callers that
    ' want rights shown must call GetUserRights afterwards.
    tvwrights.Visible = False

    tvwrights.Nodes.Clear()

    tvwrights.Nodes.Add("Admin", "System Administration")
    tvwrights.Nodes.Add("User", "System User")
    tvwrights.Nodes.Add("SingleCapture", "Single Capture")
    tvwrights.Nodes.Add("DoubleCapture", "Double Capture")
    tvwrights.Visible = True

  End Sub

  Private Sub tvwrights_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)

    ' Expands or collapses the DoubleCapture node to match its tick.
    If tvwrights.Nodes("DoubleCapture").Checked = True Then
      tvwrights.Nodes("DoubleCapture").Expand()
    Else
      tvwrights.Nodes("DoubleCapture").Collapse()
    End If


  End Sub

  Private Sub tvwrights_AfterCheck(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs)

    Dim n As System.Windows.Forms.TreeNode
    n = eventArgs.Node
    ' With no user selected, only a message is shown; otherwise the save button turns yellow to
    ' flag unsaved changes.
    If txtSel.Text = "" Then
      UserMessage("Please select a user before you assign rights.")
      Exit Sub
    Else
      cmdSave.BackColor = System.Drawing.Color.Yellow
    End If

  End Sub

  Private Sub tvUsers_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvUsers.AfterSelect

    Dim i As Short
    For i = 0 To tvwrights.Nodes.Count - 1
      tvwrights.Nodes(i).Checked = False
      ' Black marks a right that is not stored, and GetUserRights turns stored rights blue.
      tvwrights.Nodes(i).ForeColor = Color.Black
    Next
    For i = 0 To tvUsers.Nodes.Count - 1
      tvUsers.Nodes(i).ForeColor = Color.Black
    Next

    LoadRights()
    ' Parses the usercode from the key; for example, "K7" gives 7.
    GetUserRights(CInt(ListItemKeyToId(tvUsers.SelectedNode.Name)))
    ' Setting txtSel marks a user as selected, which cmdSave requires.
    txtSel.Text = tvUsers.SelectedNode.Text

  End Sub

	Private Sub GetUserRights(ByRef vid As Integer)
    Try

      OpenCon()
      rs = New Recordset
      rs.Open("Select * from globalsec where usercode = " & vid, cn)
      If rs.EOF = False Then
        If rs.Fields("SystemAdmin").Value = True Then
          tvwrights.Nodes("Admin").Checked = True
          tvwrights.Nodes("Admin").ForeColor = Color.Blue
        End If

        If rs.Fields("SystemUser").Value = True Then
          tvwrights.Nodes("User").Checked = True
          tvwrights.Nodes("User").ForeColor = Color.Blue
        End If

        ' CaptureID 1 ticks Single and 2 ticks Double; any other value leaves both unticked.
        If rs.Fields("CaptureID").Value = 1 Then
          tvwrights.Nodes("SingleCapture").Checked = True
          tvwrights.Nodes("SingleCapture").ForeColor = Color.Blue
        End If

        If rs.Fields("CaptureID").Value = 2 Then
          tvwrights.Nodes("DoubleCapture").Checked = True
          tvwrights.Nodes("DoubleCapture").ForeColor = Color.Blue
        End If


      End If

      rs.Close()

    Catch ex As Exception
      ErrorMessage("frmUsers", Err.Description, "GetUserRights Routine", Err.Number)
    End Try

  End Sub
  Private Function CheckRights() As Boolean
    rs = New Recordset
    OpenCon()
    rs.Open("Select * from globalsec ", cn)
    ' Each row overwrites the result, so the value returned comes from the last row read. For
    ' example, an admin row with captureID 1 followed by a row with captureID 0 yields False, and
    ' an empty table also yields False.
    Do Until rs.EOF
      If (rs.Fields("systemadmin").Value = True Or rs.Fields("systemUser").Value = True) And rs.Fields("captureID").Value >= 1 Then
        CheckRights = True
      Else
        CheckRights = False
      End If
      rs.MoveNext()
    Loop

  End Function

  Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

  End Sub
  Public Function ListItemKeyToId(ByVal Key As String) As String
    ' Returns everything after the first character as a String, for example "K12" gives "12";
    ' callers concatenate it into SQL or convert it with CInt.
    Return Mid(Key, 2)
  End Function

  
End Class

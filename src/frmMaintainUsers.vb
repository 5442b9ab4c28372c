Option Strict Off
Option Explicit On
''' <summary>
''' Adds a user, or changes the name and password of the user frmUsers names in SaveID. The rights
''' are set afterwards in frmUsers.
''' </summary>
Partial Public Class frmMaintainUsers
    Inherits System.Windows.Forms.Form
    ''' <summary>The name shown for an edit. frmUsers sets it only for Edit User/Password.</summary>
    Public Property UserName As String
    ''' <summary>The usercode of the user being edited. Empty adds a new user.</summary>
    Public Property SaveID As String

    Private Sub frmMaintainUsers_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        txtUserName.Text = UserName
        txtPassword.Text = ""
        txtUserName.Select()
    End Sub

    ''' <summary>
    ''' frmUsers reuses the default instance and sets nothing for Add New User, so an edit must not
    ''' be left behind for the next add.
    ''' </summary>
    Private Sub frmMaintainUsers_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        UserName = ""
        SaveID = ""
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim rs As ADODB.Recordset
        Dim cmd As ADODB.Command
        Dim vcode As Integer
        Dim vkey As Integer
        Dim pwd As String
        Try
            If Trim(txtUserName.Text) = "" Then
                UserMessage("Please enter the user's name.")
                Exit Sub
            End If
            If Trim(txtPassword.Text) = "" Then
                UserMessage("Please enter the user's password.")
                Exit Sub
            End If

            ' The login takes the first user with the name typed, so no other user may have it.
            cmd = New ADODB.Command
            cmd.ActiveConnection = cn
            cmd.CommandText = "select usercode from GlobalSec where username = ? and usercode <> ?"
            cmd.Parameters.Append(cmd.CreateParameter("username", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(txtUserName.Text)))
            cmd.Parameters.Append(cmd.CreateParameter("usercode", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(SaveID)))
            rs = New ADODB.Recordset
            rs.Open(cmd)
            If Not rs.EOF Then
                rs.Close()
                UserMessage("There is already a user called " & Trim(txtUserName.Text) & ". Please enter another name.")
                Exit Sub
            End If
            rs.Close()

            If SaveID = "" Then
                rs = New ADODB.Recordset
                rs.Open("select max(usercode) as maxcode from GlobalSec", cn)
                vcode = Val("" & rs.Fields("maxcode").Value) + 1
                rs.Close()
            Else
                vcode = CInt(SaveID)
            End If

            ' The password is stored encoded with the usercode as key, as the login decodes it. Both
            ' arguments are changed by the routine, so it is given copies.
            pwd = txtPassword.Text
            vkey = vcode
            Encode_Decode_Password(pwd, vkey)

            cmd = New ADODB.Command
            cmd.ActiveConnection = cn
            If SaveID = "" Then
                ' A new user has no rights until they are saved in frmUsers.
                cmd.CommandText = "insert into GlobalSec (username, userpassword, usercode, SystemAdmin, SystemUser, CaptureID) values (?, ?, ?, 0, 0, 0)"
            Else
                cmd.CommandText = "update GlobalSec set username = ?, userpassword = ? where usercode = ?"
            End If
            cmd.Parameters.Append(cmd.CreateParameter("username", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(txtUserName.Text)))
            cmd.Parameters.Append(cmd.CreateParameter("userpassword", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, pwd))
            cmd.Parameters.Append(cmd.CreateParameter("usercode", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, vcode))
            cmd.Execute()
            Me.Close()

        Catch ex As Exception
            ErrorMessage("frmMaintainUsers", Err.Description, "Save Button", Err.Number)
        End Try
    End Sub
End Class

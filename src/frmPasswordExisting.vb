Imports ADODB
Imports System.Windows

Public Class frmPasswordExisting
    Dim rs As Recordset
    Dim vcount As Int16
    Private Sub frmPasswordExisting_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen's working area; for example, a 1920-wide area and
        ' a 400-wide form give a left of 760.
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
        OpenCon()
        ' On one named machine the user box is prefilled, but the password still has to be typed.
        If SystemInformation.ComputerName = "WORKSTATION-01" Then
            txtUser.Text = "Administrator"
        End If
    End Sub

    Private Sub cmdDisclaimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDisclaimer.Click
        frmAbout.ShowDialog()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Application.Exit()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Try
            If validation() Then
                If vcount = 3 Then
                    UserMessage("You do not have the correct passwords")
                    Me.Close()
                End If
                ' Settings are reloaded and the connection reopened before the lookup, because
                ' CheckUserPassword runs its query on the shared cn.
                frmSelectDatabase.GetRegistry()
                OpenCon()
                If CheckUserPassword() = False Then
                    Exit Sub
                Else
                    ' Must be cleared before Me.Close, because the FormClosed handler exits the
                    ' whole application while the flag is True.
                    closeApplicationFlag = False
                    g_user = Me.txtUser.Text
                    CloseCon()
                    Me.Close()
                    frmSelectSchool.Show()
                End If
            End If
          
        Catch ex As Exception
            ErrorMessage("frmPasswordExisting", ex.ToString(), "CheckUserPassword Routine", Err.Number)
        End Try
    End Sub
    Private Function validation() As Boolean
        Dim focusSet As TextBox = New TextBox
        Dim errorMessages As String = ""
        Dim isValid As Boolean = True


        ' Trim makes whitespace-only entries count as blank, but the untrimmed text is what gets
        ' queried and compared later.
        If String.IsNullOrEmpty(Me.txtUser.Text.Trim) And String.IsNullOrEmpty(Me.txtUserPassword.Text.Trim) Then
            UserMessage("Please enter your Username and Password to continue.")
            focusSet = Me.txtUser
            isValid = False

        ElseIf String.IsNullOrEmpty(Me.txtUser.Text.Trim) Then
            UserMessage("Please enter your Username to continue.")
            focusSet = Me.txtUser
            isValid = False

        ElseIf String.IsNullOrEmpty(Me.txtUserPassword.Text.Trim) Then
            UserMessage("Please enter your Password to continue.")
            focusSet = Me.txtUserPassword
            isValid = False
        End If

        Return isValid
    End Function
    ''' <summary>
    ''' Returns True only when the name exists and the typed password equals the stored value as it
    ''' stands after Encode_Decode_Password is applied with the user's code. A failed match clears
    ''' both boxes and resets g_usercode to 0. An exception leaves the default False, so cmdOk_Click
    ''' stops.
    ''' </summary>
    Private Function CheckUserPassword() As Boolean
        Dim pwd As String
        Dim userCode As Integer
        Try
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = cn
            cmd.CommandText = "select usercode,userpassword,captureID from globalsec where username = ?"
            ' The name goes in as a bound parameter of up to 255 characters instead of being
            ' joined into the SQL text.
            cmd.Parameters.Append(cmd.CreateParameter("username", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Me.txtUser.Text))

            rs = New ADODB.Recordset()
            With rs
                .Open(cmd)
                ' An empty result means no such user name; only the first matching row is read.
                If Not .EOF Then
                    pwd = rs.Fields("userpassword").Value
                    ' These globals are set before the password is checked, so gcaptureCD keeps
                    ' the looked-up value even after a wrong password.
                    g_usercode = rs.Fields("usercode").Value
                    gcaptureCD = rs.Fields("CaptureID").Value
                    userCode = rs.Fields("usercode").Value
                    Encode_Decode_Password(pwd, userCode)
                    If Me.txtUserPassword.Text <> pwd Then
                        UserMessage("You have entered an incorrect Password. Please enter a correct Password.")
                        CheckUserPassword = False
                        g_usercode = 0
                        rs.Close()
                        Me.txtUserPassword.Text = ""
                        Me.txtUser.Text = ""
                        Me.txtUser.Select()
                        Exit Function
                    Else
                        Return True
                    End If
                Else
                    UserMessage("You have entered an incorrect Username. Please enter a correct Username.")
                    CheckUserPassword = False
                    rs.Close()
                    Me.txtUser.Text = ""
                    Me.txtUserPassword.Text = ""
                    Me.txtUser.Select()
                    Exit Function
                End If
            End With
        Catch ex As Exception
            ErrorMessage("frmPasswordExisting", Err.Description, "CheckUserPassword Routine", Err.Number)
        End Try
    End Function

    Private Sub frmPasswordExisting_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' While closeApplicationFlag is still True, closing this form by any means, including the
        ' title-bar button, ends the application.
        If closeApplicationFlag = True Then
            Application.Exit()
        Else

        End If
    End Sub
End Class

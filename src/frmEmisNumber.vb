' Moves a centre from one EMIS number to another in every table that stores it. The save handler
' first checks that no centre in tbl_General_Information already has the new number. It then
' rewrites the number table by table through UpdateTable, inside one transaction on the shared
' connection cn. Both text boxes are read through SqlNumber, so text that is not a number raises
' an error and ends in the catch block. Cancel closes the form with nothing changed.
Partial Public Class frmEmisNumber
    Inherits System.Windows.Forms.Form

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim rstemis As ADODB.Recordset
        Dim vTable As String
        Try
            rstemis = New ADODB.Recordset

            ' The new number reaches the query through SqlNumber, so empty or non-numeric text
            ' throws here, before any transaction has begun, and vTable is still Nothing.
            rstemis.Open("Select NatEMIS from tbl_General_Information where natemis = " & SqlNumber(txtNewEMIS.Text), cn)

            ' Any row means the number is taken. This also refuses a new number equal to the
            ' original, because that centre's own row matches.
            If Not rstemis.EOF Then
                UserMessage("You already have a centre with the EMIS number " & txtNewEMIS.Text & " and cannot use this number again. Please enter another valid EMIS number.")
                txtNewEMIS.Text = ""
                rstemis.Close()
                Exit Sub
            End If
            rstemis.Close()

            ' The tables are renumbered in one transaction, so an error at any table leaves every
            ' table on the original number.
            cn.BeginTrans()
            'Begin with all the tables
            vTable = "DataLogTable"
            ' vTable is assigned before each call, so if any update fails the catch block finds a
            ' name and rolls back.
            Call UpdateTable(vTable)
            vTable = "tbl_General_Information"
            Call UpdateTable(vTable)
            vTable = "tbl_staffcount"
            Call UpdateTable(vTable)
            vTable = "tbl_Educator_Information"
            Call UpdateTable(vTable)
            vTable = "tbl_Educator_QualificationTypes"
            Call UpdateTable(vTable)
            vTable = "tbl_Educator_Training"
            Call UpdateTable(vTable)
            vTable = "tbl_Annual_Fee"
            Call UpdateTable(vTable)
            vTable = "tbl_CentreManagement"
            Call UpdateTable(vTable)
            vTable = "tbl_Duration_Operational"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_AgeEnrolment"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_AgePromotion"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_Disability"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_Enrolled"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_Enrolled_Citizenship"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_FirstTime_Enrolment"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_Language"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_LearningLanguage"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_LearningProgramme"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_NSCProgrammes"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_EmploymentStatus"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_OrdinarySchools"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_Placement_Test"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_Race"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_Success"
            Call UpdateTable(vTable)
            vTable = "tbl_Levels_Offered"
            Call UpdateTable(vTable)
            vTable = "tbl_Time_Operational"
            Call UpdateTable(vTable)
            vTable = "tbl_Learner_FETProgrammes"
            Call UpdateTable(vTable)
            vTable = "tbl_OccupationalQualifications"
            Call UpdateTable(vTable)
            vTable = "tbl_LearningProgramme"
            Call UpdateTable(vTable)
            vTable = "tbl_AnnexureA"
            Call UpdateTable(vTable)
            vTable = "tbl_Satellite_Information"
            Call UpdateTable(vTable)
            cn.CommitTrans()
            ' The captured-data form is refreshed and gEmisnumber is reset to 0 only after the
            ' commit succeeds.
            frmDataCaptured.Getgeneral()
            gEmisnumber = 0
            Me.Close()


        Catch ex As Exception
            ' vTable holds a table name only once the transaction has begun.
            If vTable IsNot Nothing Then cn.RollbackTrans()
            ErrorMessage("frmEMISNumber", Err.Description, "Update EMIS number routine", Err.Number)

        End Try
    End Sub

    Private Sub UpdateTable(ByRef vtable As String)
        ' tbl_Satellite_Information links a satellite to its main centre through MainCentreNumber
        ' rather than natemis, so there only that link is moved.
        If vtable = "tbl_Satellite_Information" Then
            cn.Execute("Update " & vtable & " set MainCentreNumber = " & SqlNumber(txtNewEMIS.Text) & " where MainCentreNumber = " & SqlNumber(txtoriginalEMIS.Text))
        Else
            ' With original 100 and new 200 on tbl_Learner_Race this runs "Update tbl_Learner_Race
            ' set natemis = 200 where natemis = 100". Rows holding other numbers are untouched.
            cn.Execute("Update " & vtable & " set natemis = " & SqlNumber(txtNewEMIS.Text) & " where natemis = " & SqlNumber(txtoriginalEMIS.Text))
        End If
    End Sub

    Private Function SqlNumber(ByVal value As String) As String
        ' CDbl reads the text in the current culture and the result is written in the invariant
        ' culture, so any decimal separator in the SQL is a dot. For example "12345" becomes
        ' 12345, and text that is not a number makes CDbl throw.
        Return CDbl(value).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub txtNewEMIS_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtNewEMIS.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' Any key pressed in the new-number box turns Save yellow.
        cmdSave.BackColor = Color.Yellow
    End Sub
End Class

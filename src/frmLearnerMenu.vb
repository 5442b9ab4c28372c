''' <summary>
''' The student section's menu, opened by "Student Information" on the main menu. Each button opens
''' one learner page; the pages lead on to each other with Next and Previous.
''' </summary>
Public Class frmLearnerMenu

    Private Sub frmLearnerMenu_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Closing this window with its own close box ends the application; the buttons clear the
        ' flag before they leave.
        closeApplicationFlag = True
        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STUDENT INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
    End Sub

    Private Sub frmLearnerMenu_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If closeApplicationFlag = True Then
            Application.Exit()
        End If
    End Sub

    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        closeApplicationFlag = False
        ' The main menu closed itself when it opened this form.
        frmSelectSchool.Show()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' This menu is disposed before the page opens, as the pages do when they move on, so the page's
    ''' Load setting closeApplicationFlag cannot make this form's closing end the application.
    ''' </summary>
    Private Sub OpenPage(ByVal page As Form)
        closeApplicationFlag = False
        Me.Dispose()
        page.Show()
    End Sub

    Private Sub cmdEnrolment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnrolment.Click
        OpenPage(frmLearnerInfo2)
    End Sub

    Private Sub cmdRace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRace.Click
        OpenPage(frmLearnerInfo2_1)
    End Sub

    Private Sub cmdAgeMale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAgeMale.Click
        OpenPage(frmLearnerInfo3)
    End Sub

    Private Sub cmdAgeFemale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAgeFemale.Click
        OpenPage(frmLearnerInfo4)
    End Sub

    Private Sub cmdPromotedMale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPromotedMale.Click
        OpenPage(frmLearnerInfo5)
    End Sub

    Private Sub cmdPromotedFemale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPromotedFemale.Click
        OpenPage(frmLearnerInfo5_2)
    End Sub

    Private Sub cmdLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLanguage.Click
        OpenPage(frmLearnerInfo6)
    End Sub

    Private Sub cmdQualification_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQualification.Click
        OpenPage(frmLearnerInfo7)
    End Sub

    Private Sub cmdProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProgram.Click
        OpenPage(frmLearnerInfo7_2)
    End Sub

    Private Sub cmdFirstTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFirstTime.Click
        OpenPage(frmLearnerInfo7_3)
    End Sub

    Private Sub cmdSNEMale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSNEMale.Click
        OpenPage(frmSNELearners)
    End Sub

    Private Sub cmdSNEFemale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSNEFemale.Click
        OpenPage(frmSNELearners2)
    End Sub

    Private Sub cmdLearningLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLearningLanguage.Click
        OpenPage(frmLearnerInfo9)
    End Sub

    Private Sub cmdLearningProgramme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLearningProgramme.Click
        OpenPage(frmLearnerInfo9_1)
    End Sub

    Private Sub cmdPlacement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlacement.Click
        OpenPage(frmLearnerInfo10)
    End Sub

    Private Sub cmdRepeating_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRepeating.Click
        OpenPage(frmLearnerInfo11_2)
    End Sub
End Class

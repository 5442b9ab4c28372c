<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLearnerMenu
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdMenu = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdEnrolment = New System.Windows.Forms.Button()
        Me.cmdRace = New System.Windows.Forms.Button()
        Me.cmdAgeMale = New System.Windows.Forms.Button()
        Me.cmdAgeFemale = New System.Windows.Forms.Button()
        Me.cmdPromotedMale = New System.Windows.Forms.Button()
        Me.cmdPromotedFemale = New System.Windows.Forms.Button()
        Me.cmdLanguage = New System.Windows.Forms.Button()
        Me.cmdQualification = New System.Windows.Forms.Button()
        Me.cmdProgram = New System.Windows.Forms.Button()
        Me.cmdFirstTime = New System.Windows.Forms.Button()
        Me.cmdSNEMale = New System.Windows.Forms.Button()
        Me.cmdSNEFemale = New System.Windows.Forms.Button()
        Me.cmdLearningLanguage = New System.Windows.Forms.Button()
        Me.cmdLearningProgramme = New System.Windows.Forms.Button()
        Me.cmdPlacement = New System.Windows.Forms.Button()
        Me.cmdRepeating = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cmdMenu)
        Me.GroupBox1.Location = New System.Drawing.Point(344, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(136, 505)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(18, 212)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 45)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "TAB button to move between controls"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdMenu
        '
        Me.cmdMenu.Location = New System.Drawing.Point(7, 20)
        Me.cmdMenu.Name = "cmdMenu"
        Me.cmdMenu.Size = New System.Drawing.Size(123, 23)
        Me.cmdMenu.TabIndex = 0
        Me.cmdMenu.Text = "Menu"
        Me.cmdMenu.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdEnrolment)
        Me.GroupBox2.Controls.Add(Me.cmdRace)
        Me.GroupBox2.Controls.Add(Me.cmdAgeMale)
        Me.GroupBox2.Controls.Add(Me.cmdAgeFemale)
        Me.GroupBox2.Controls.Add(Me.cmdPromotedMale)
        Me.GroupBox2.Controls.Add(Me.cmdPromotedFemale)
        Me.GroupBox2.Controls.Add(Me.cmdLanguage)
        Me.GroupBox2.Controls.Add(Me.cmdQualification)
        Me.GroupBox2.Controls.Add(Me.cmdProgram)
        Me.GroupBox2.Controls.Add(Me.cmdFirstTime)
        Me.GroupBox2.Controls.Add(Me.cmdSNEMale)
        Me.GroupBox2.Controls.Add(Me.cmdSNEFemale)
        Me.GroupBox2.Controls.Add(Me.cmdLearningLanguage)
        Me.GroupBox2.Controls.Add(Me.cmdLearningProgramme)
        Me.GroupBox2.Controls.Add(Me.cmdPlacement)
        Me.GroupBox2.Controls.Add(Me.cmdRepeating)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(326, 505)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Student Information"
        '
        'cmdEnrolment
        '
        Me.cmdEnrolment.Location = New System.Drawing.Point(13, 20)
        Me.cmdEnrolment.Name = "cmdEnrolment"
        Me.cmdEnrolment.Size = New System.Drawing.Size(300, 23)
        Me.cmdEnrolment.TabIndex = 0
        Me.cmdEnrolment.Text = "2.3 and 2.4 Enrolment and Citizenship"
        Me.cmdEnrolment.UseVisualStyleBackColor = True
        '
        'cmdRace
        '
        Me.cmdRace.Location = New System.Drawing.Point(13, 50)
        Me.cmdRace.Name = "cmdRace"
        Me.cmdRace.Size = New System.Drawing.Size(300, 23)
        Me.cmdRace.TabIndex = 1
        Me.cmdRace.Text = "3.1 Population Group"
        Me.cmdRace.UseVisualStyleBackColor = True
        '
        'cmdAgeMale
        '
        Me.cmdAgeMale.Location = New System.Drawing.Point(13, 80)
        Me.cmdAgeMale.Name = "cmdAgeMale"
        Me.cmdAgeMale.Size = New System.Drawing.Size(300, 23)
        Me.cmdAgeMale.TabIndex = 2
        Me.cmdAgeMale.Text = "3.2.1 Male Students by Age"
        Me.cmdAgeMale.UseVisualStyleBackColor = True
        '
        'cmdAgeFemale
        '
        Me.cmdAgeFemale.Location = New System.Drawing.Point(13, 110)
        Me.cmdAgeFemale.Name = "cmdAgeFemale"
        Me.cmdAgeFemale.Size = New System.Drawing.Size(300, 23)
        Me.cmdAgeFemale.TabIndex = 3
        Me.cmdAgeFemale.Text = "3.2.2 Female Students by Age"
        Me.cmdAgeFemale.UseVisualStyleBackColor = True
        '
        'cmdPromotedMale
        '
        Me.cmdPromotedMale.Location = New System.Drawing.Point(13, 140)
        Me.cmdPromotedMale.Name = "cmdPromotedMale"
        Me.cmdPromotedMale.Size = New System.Drawing.Size(300, 23)
        Me.cmdPromotedMale.TabIndex = 4
        Me.cmdPromotedMale.Text = "Promoted Male Students by Age"
        Me.cmdPromotedMale.UseVisualStyleBackColor = True
        '
        'cmdPromotedFemale
        '
        Me.cmdPromotedFemale.Location = New System.Drawing.Point(13, 170)
        Me.cmdPromotedFemale.Name = "cmdPromotedFemale"
        Me.cmdPromotedFemale.Size = New System.Drawing.Size(300, 23)
        Me.cmdPromotedFemale.TabIndex = 5
        Me.cmdPromotedFemale.Text = "Promoted Female Students by Age"
        Me.cmdPromotedFemale.UseVisualStyleBackColor = True
        '
        'cmdLanguage
        '
        Me.cmdLanguage.Location = New System.Drawing.Point(13, 200)
        Me.cmdLanguage.Name = "cmdLanguage"
        Me.cmdLanguage.Size = New System.Drawing.Size(300, 23)
        Me.cmdLanguage.TabIndex = 6
        Me.cmdLanguage.Text = "Home Language and LOLT"
        Me.cmdLanguage.UseVisualStyleBackColor = True
        '
        'cmdQualification
        '
        Me.cmdQualification.Location = New System.Drawing.Point(13, 230)
        Me.cmdQualification.Name = "cmdQualification"
        Me.cmdQualification.Size = New System.Drawing.Size(300, 23)
        Me.cmdQualification.TabIndex = 7
        Me.cmdQualification.Text = "3.6 Occupational Qualifications"
        Me.cmdQualification.UseVisualStyleBackColor = True
        '
        'cmdProgram
        '
        Me.cmdProgram.Location = New System.Drawing.Point(13, 260)
        Me.cmdProgram.Name = "cmdProgram"
        Me.cmdProgram.Size = New System.Drawing.Size(300, 23)
        Me.cmdProgram.TabIndex = 8
        Me.cmdProgram.Text = "3.7 Skills and Other Programmes"
        Me.cmdProgram.UseVisualStyleBackColor = True
        '
        'cmdFirstTime
        '
        Me.cmdFirstTime.Location = New System.Drawing.Point(13, 290)
        Me.cmdFirstTime.Name = "cmdFirstTime"
        Me.cmdFirstTime.Size = New System.Drawing.Size(300, 23)
        Me.cmdFirstTime.TabIndex = 9
        Me.cmdFirstTime.Text = "First-time Enrolment and 3.9 Employment Status"
        Me.cmdFirstTime.UseVisualStyleBackColor = True
        '
        'cmdSNEMale
        '
        Me.cmdSNEMale.Location = New System.Drawing.Point(13, 320)
        Me.cmdSNEMale.Name = "cmdSNEMale"
        Me.cmdSNEMale.Size = New System.Drawing.Size(300, 23)
        Me.cmdSNEMale.TabIndex = 10
        Me.cmdSNEMale.Text = "Disability: Male Students"
        Me.cmdSNEMale.UseVisualStyleBackColor = True
        '
        'cmdSNEFemale
        '
        Me.cmdSNEFemale.Location = New System.Drawing.Point(13, 350)
        Me.cmdSNEFemale.Name = "cmdSNEFemale"
        Me.cmdSNEFemale.Size = New System.Drawing.Size(300, 23)
        Me.cmdSNEFemale.TabIndex = 11
        Me.cmdSNEFemale.Text = "Disability: Female Students"
        Me.cmdSNEFemale.UseVisualStyleBackColor = True
        '
        'cmdLearningLanguage
        '
        Me.cmdLearningLanguage.Location = New System.Drawing.Point(13, 380)
        Me.cmdLearningLanguage.Name = "cmdLearningLanguage"
        Me.cmdLearningLanguage.Size = New System.Drawing.Size(300, 23)
        Me.cmdLearningLanguage.TabIndex = 12
        Me.cmdLearningLanguage.Text = "Learning Language"
        Me.cmdLearningLanguage.UseVisualStyleBackColor = True
        '
        'cmdLearningProgramme
        '
        Me.cmdLearningProgramme.Location = New System.Drawing.Point(13, 410)
        Me.cmdLearningProgramme.Name = "cmdLearningProgramme"
        Me.cmdLearningProgramme.Size = New System.Drawing.Size(300, 23)
        Me.cmdLearningProgramme.TabIndex = 13
        Me.cmdLearningProgramme.Text = "Learning, FET and NSC Programmes"
        Me.cmdLearningProgramme.UseVisualStyleBackColor = True
        '
        'cmdPlacement
        '
        Me.cmdPlacement.Location = New System.Drawing.Point(13, 440)
        Me.cmdPlacement.Name = "cmdPlacement"
        Me.cmdPlacement.Size = New System.Drawing.Size(300, 23)
        Me.cmdPlacement.TabIndex = 14
        Me.cmdPlacement.Text = "3.14 Placement Tests and Ordinary Schools"
        Me.cmdPlacement.UseVisualStyleBackColor = True
        '
        'cmdRepeating
        '
        Me.cmdRepeating.Location = New System.Drawing.Point(13, 470)
        Me.cmdRepeating.Name = "cmdRepeating"
        Me.cmdRepeating.Size = New System.Drawing.Size(300, 23)
        Me.cmdRepeating.TabIndex = 15
        Me.cmdRepeating.Text = "Repeating Students"
        Me.cmdRepeating.UseVisualStyleBackColor = True
        '
        'frmLearnerMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 529)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmLearnerMenu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Student Information"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdMenu As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdEnrolment As System.Windows.Forms.Button
    Friend WithEvents cmdRace As System.Windows.Forms.Button
    Friend WithEvents cmdAgeMale As System.Windows.Forms.Button
    Friend WithEvents cmdAgeFemale As System.Windows.Forms.Button
    Friend WithEvents cmdPromotedMale As System.Windows.Forms.Button
    Friend WithEvents cmdPromotedFemale As System.Windows.Forms.Button
    Friend WithEvents cmdLanguage As System.Windows.Forms.Button
    Friend WithEvents cmdQualification As System.Windows.Forms.Button
    Friend WithEvents cmdProgram As System.Windows.Forms.Button
    Friend WithEvents cmdFirstTime As System.Windows.Forms.Button
    Friend WithEvents cmdSNEMale As System.Windows.Forms.Button
    Friend WithEvents cmdSNEFemale As System.Windows.Forms.Button
    Friend WithEvents cmdLearningLanguage As System.Windows.Forms.Button
    Friend WithEvents cmdLearningProgramme As System.Windows.Forms.Button
    Friend WithEvents cmdPlacement As System.Windows.Forms.Button
    Friend WithEvents cmdRepeating As System.Windows.Forms.Button
End Class

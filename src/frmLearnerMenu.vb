Public Class frmLearnerMenu
    Inherits System.Windows.Forms.Form
End Class

Public Class frmMaintainUsers
    Inherits System.Windows.Forms.Form
    Public Property UserName As String
    Public Property SaveID As String
End Class

''' <summary>
''' Holds shared pictures and icons; other forms read its public controls.
''' </summary>
Friend Class frmImages
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
End Class

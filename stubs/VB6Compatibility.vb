' Stand-in for Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility library, not on this machine):
' only the members the program calls.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>A combo or list item that shows its text and carries its item data.</summary>
    Public Class ListBoxItem
        Public ItemString As String
        Public ItemData As Integer

        Public Sub New(ItemString As String, ItemData As Integer)
            Me.ItemString = ItemString
            Me.ItemData = ItemData
        End Sub

        Public Overrides Function ToString() As String
            Return ItemString
        End Function
    End Class

    Public Module Support
        ''' <summary>The item data of the combo's item at Index, or 0 where the item carries none.</summary>
        Public Function GetItemData(cbo As System.Windows.Forms.ComboBox, Index As Integer) As Integer
            If Index < 0 OrElse Index >= cbo.Items.Count Then Return 0
            Dim item = TryCast(cbo.Items(Index), ListBoxItem)
            If item Is Nothing Then Return 0
            Return item.ItemData
        End Function

        Public Function GetHInstance() As System.IntPtr
            Return System.Runtime.InteropServices.Marshal.GetHINSTANCE(GetType(Support).Module)
        End Function
    End Module
End Namespace

' Replacement for the FarPoint Spread ActiveX grid (AxFPSpread.AxvaSpread; ActiveX is not to be had here). SKELETON.
Namespace Global.FPSpread
    Public Enum TypeHAlignConstants
        TypeHAlignLeft = 0
        TypeHAlignRight = 1
        TypeHAlignCenter = 2
    End Enum
    Public Enum PrintOrientationConstants
        PrintOrientationDefault = 0
        PrintOrientationPortrait = 1
        PrintOrientationLandscape = 2
    End Enum
End Namespace

Namespace Global.AxFPSpread
    Public Class _DSpreadEvents_KeyPressEvent
    End Class
    Public Class _DSpreadEvents_KeyDownEvent
    End Class
    Public Class _DSpreadEvents_EditChangeEvent
    End Class
    Public Class _DSpreadEvents_MouseDownEvent
    End Class
    Public Class _DSpreadEvents_ClickEvent
    End Class

    Public Class AxvaSpread
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Public Event KeyPressEvent(sender As Object, e As _DSpreadEvents_KeyPressEvent)
        Public Event KeyDownEvent(sender As Object, e As _DSpreadEvents_KeyDownEvent)
        Public Event EditChange(sender As Object, e As _DSpreadEvents_EditChangeEvent)
        Public Event MouseDownEvent(sender As Object, e As _DSpreadEvents_MouseDownEvent)
        Public Event ClickEvent(sender As Object, e As _DSpreadEvents_ClickEvent)

        Public Property OcxState As System.Windows.Forms.AxHost.State
        Public Property Row As Integer = -1
        Public Property Col As Integer = -1
        Public Property Row2 As Integer = -1
        Public Property Col2 As Integer = -1
        Public Property BlockMode As Boolean
        Public Property RowHidden As Boolean
        Public Property Lock As Boolean
        Public Property MaxRows As Integer
        Public Property ActiveRow As Integer = 1
        Public Property ActiveCol As Integer = 1
        Public ReadOnly Property Value As String
        Public Property TypeHAlign As FPSpread.TypeHAlignConstants
        Public Property PrintOrientation As FPSpread.PrintOrientationConstants
        Public Property PrintHeader As String
        Public Property PrintMarginLeft As Integer
        Public Property PrintMarginTop As Integer
        Public Shadows Property BackColor As System.Drawing.Color
        Public Shadows Property Text As String

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public Sub SetText(col As Integer, row As Integer, var As Object)
        End Sub
        Public Function GetText(col As Integer, row As Integer, ByRef var As Object) As Boolean
            var = Nothing
            Return False
        End Function
        Public Function PrintSheet(Optional flags As Object = Nothing) As Boolean
            Return False
        End Function
        Public Sub ClearRange(col As Integer, row As Integer, col2 As Integer, row2 As Integer, dataOnly As Boolean)
        End Sub
        Public Sub SetActiveCell(col As Integer, row As Integer)
        End Sub
        Public Sub SetSelection(col As Integer, row As Integer, col2 As Integer, row2 As Integer)
        End Sub
        Public Function ExportToExcel(fileName As String, sheetName As String, logFileName As String) As Boolean
            Return False
        End Function
    End Class
End Namespace

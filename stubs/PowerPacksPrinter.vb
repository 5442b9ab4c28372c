' Stand-in for the PowerPacks VB6 Printer (not on this machine): the program only creates it, and prints
' through the grid's PrintSheet and System.Drawing.Printing.
Namespace Global.Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
    Public Class Printer
    End Class
End Namespace

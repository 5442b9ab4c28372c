' Form for one step of an annual survey capture; on load it titles itself from shared module
' values, and the Previous button closes it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Class frmLearnerInfo8
	Inherits System.Windows.Forms.Form
	
	Dim rs As ADODB.Recordset
	
	Private Sub cmdPrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrevious.Click
		Me.Close()
	End Sub
	
	Private Sub frmLearnerInfo8_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' The title is rebuilt on each load from gYear, gInstType, gEmisnumber and gcaptureCD, so
		' it shows whatever those shared values hold when the form opens.
		Me.Text = modCentralRoutines.gYear.ToString & " " & modCentralRoutines.gInstType & " Annual Survey - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
	End Sub
	
	Private Sub gridBarrierassesment_MouseDown(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single)
		Dim TestObj As Object
		TestObj = New Object
		
		TestObj.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Yellow)
		
	End Sub
	
End Class

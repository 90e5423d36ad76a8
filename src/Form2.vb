Partial Class Form2
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' The designer loads two fixed entries, Task1 and Task2.
	''' </summary>
	Public Sub New()
		'
		' The Me.InitializeComponent call is required for Windows Forms designer support.
		'
		Me.InitializeComponent()
	End Sub
	
	Public Sub ListBox1SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		
	End Sub
End Class

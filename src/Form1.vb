Partial Class Form1
	Inherits System.Windows.Forms.Form
	
	Public Sub New()
		'
		' The Me.InitializeComponent call is required for Windows Forms designer support.
		'
		Me.InitializeComponent()
		
		' display message according to the previous conditions
		If WarningMessageId = "A" Then
			' Other ids keep the designer text.
			textBox1.Text = "Sorting by WBS use hidden filter" & vbCrLf & "Reset the filter with 'Clear Filter icon' on Quick Access Toolbar"
		End If
		
	End Sub
	
	Public Sub OKClick(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.Close()
	End Sub
	
	''' <summary>
	''' Each message id has its own workbook flag, MELDANIA_WarningDisplay plus the id; ticking the box
	''' stores False.
	''' </summary>
	Public Sub CheckBoxDoNotRememberCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		' set or reset the warning message display flag precedent choice
		XL.ActiveWorkbook.Names("MELDANIA_WarningDisplay" & WarningMessageId).Value = Not checkBoxDoNotRemember.Checked
	End Sub
	
End Class

Partial Class Form2
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Designer variable used to keep track of non-visual components.
	''' </summary>
	Private components As System.ComponentModel.IContainer
	
	''' <summary>
	''' Disposes resources used by the form.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Private listBox1 As System.Windows.Forms.ListBox
	
	''' <summary>
	''' This method is required for Windows Forms designer support.
	''' Do not change the method contents inside the source code editor. The Forms designer might
	''' not be able to load this method if it was changed manually.
	''' </summary>
	Private Sub InitializeComponent()
		Me.listBox1 = New System.Windows.Forms.ListBox()
		Me.SuspendLayout()
		' 
		' listBox1
		' 
		Me.listBox1.DisplayMember = "None"
		Me.listBox1.FormattingEnabled = True
		Me.listBox1.ItemHeight = 17
		Me.listBox1.Items.AddRange(New Object() {"Task1", "Task2"})
		Me.listBox1.Location = New System.Drawing.Point(136, 11)
		Me.listBox1.Name = "listBox1"
		Me.listBox1.Size = New System.Drawing.Size(488, 497)
		Me.listBox1.TabIndex = 0
		Me.listBox1.ValueMember = "None"
		AddHandler Me.listBox1.SelectedIndexChanged, AddressOf Me.ListBox1SelectedIndexChanged
		' 
		' Form2
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(8F, 17F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(629, 520)
		Me.Controls.Add(Me.listBox1)
		Me.Name = "Form2"
		Me.Text = "Task Selector"
		Me.ResumeLayout(False)
	End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Help
	Inherits System.Windows.Forms.Form
	
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Me.textBox1 = New System.Windows.Forms.TextBox()
		Me.buttonShowLog = New System.Windows.Forms.Button()
		Me.Install = New System.Windows.Forms.Button()
		Me.buttonRegister = New System.Windows.Forms.Button()
		Me.LinkToHome = New System.Windows.Forms.LinkLabel()
		Me.SuspendLayout()
		'
		'textBox1
		'
		Me.textBox1.AcceptsReturn = True
		Me.textBox1.AcceptsTab = True
		Me.textBox1.Font = New System.Drawing.Font("Calibri", 10.90909!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.textBox1.Location = New System.Drawing.Point(153, 13)
		Me.textBox1.Multiline = True
		Me.textBox1.Name = "textBox1"
		Me.textBox1.Size = New System.Drawing.Size(481, 269)
		Me.textBox1.TabIndex = 1
		AddHandler Me.textBox1.TextChanged, AddressOf Me.TextBox1TextChanged
		'
		'buttonShowLog
		'
		Me.buttonShowLog.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.buttonShowLog.Font = New System.Drawing.Font("Calibri", 9.818182!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.buttonShowLog.Location = New System.Drawing.Point(14, 235)
		Me.buttonShowLog.Name = "buttonShowLog"
		Me.buttonShowLog.Size = New System.Drawing.Size(111, 43)
		Me.buttonShowLog.TabIndex = 2
		Me.buttonShowLog.Text = "View Log"
		Me.buttonShowLog.UseVisualStyleBackColor = True
		AddHandler Me.buttonShowLog.Click, AddressOf Me.ButtonShowLogClick
		'
		'Install
		'
		Me.Install.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Install.Font = New System.Drawing.Font("Calibri", 10.90909!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Install.Location = New System.Drawing.Point(14, 180)
		Me.Install.Name = "Install"
		Me.Install.Size = New System.Drawing.Size(111, 42)
		Me.Install.TabIndex = 3
		Me.Install.Text = "Install"
		Me.Install.UseVisualStyleBackColor = True
		Me.Install.Visible = False
		AddHandler Me.Install.Click, AddressOf Me.InstallClick
		'
		'buttonRegister
		'
		Me.buttonRegister.BackColor = System.Drawing.SystemColors.Control
		Me.buttonRegister.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
		Me.buttonRegister.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.buttonRegister.Font = New System.Drawing.Font("Calibri", 10.90909!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.buttonRegister.Location = New System.Drawing.Point(14, 13)
		Me.buttonRegister.Name = "buttonRegister"
		Me.buttonRegister.Size = New System.Drawing.Size(111, 42)
		Me.buttonRegister.TabIndex = 0
		Me.buttonRegister.Text = "Register"
		Me.buttonRegister.UseVisualStyleBackColor = False
		AddHandler Me.buttonRegister.Click, AddressOf Me.ButtonRegisterClick
		'
		'LinkToHome
		'
		Me.LinkToHome.Font = New System.Drawing.Font("Verdana", 9.272727!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LinkToHome.Location = New System.Drawing.Point(153, 285)
		Me.LinkToHome.Name = "LinkToHome"
		Me.LinkToHome.Size = New System.Drawing.Size(481, 23)
		Me.LinkToHome.TabIndex = 4
		Me.LinkToHome.TabStop = True
		Me.LinkToHome.Text = "Visit our Website"
		AddHandler Me.LinkToHome.LinkClicked, AddressOf Me.LinkToHomeLinkClicked
		'
		'Help
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(9!, 18!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(648, 313)
		Me.Controls.Add(Me.LinkToHome)
		Me.Controls.Add(Me.Install)
		Me.Controls.Add(Me.buttonShowLog)
		Me.Controls.Add(Me.textBox1)
		Me.Controls.Add(Me.buttonRegister)
		Me.Name = "Help"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Help"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub

	Private LinkToHome As System.Windows.Forms.LinkLabel
	Private Install As System.Windows.Forms.Button
	Private buttonShowLog As System.Windows.Forms.Button
	Private textBox1 As System.Windows.Forms.TextBox
	Private buttonRegister As System.Windows.Forms.Button
End Class

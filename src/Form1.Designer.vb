Partial Class Form1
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
	Private pictureBox1 As System.Windows.Forms.PictureBox
	Private textBox1 As System.Windows.Forms.TextBox
	Private label1 As System.Windows.Forms.Label
	Private checkBoxDoNotRemember As System.Windows.Forms.CheckBox
	Private OK As System.Windows.Forms.Button
	
	''' <summary>
	''' This method is required for Windows Forms designer support.
	''' Do not change the method contents inside the source code editor. The Forms designer might
	''' not be able to load this method if it was changed manually.
	''' </summary>
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
		Me.OK = New System.Windows.Forms.Button()
		Me.checkBoxDoNotRemember = New System.Windows.Forms.CheckBox()
		Me.label1 = New System.Windows.Forms.Label()
		Me.textBox1 = New System.Windows.Forms.TextBox()
		Me.pictureBox1 = New System.Windows.Forms.PictureBox()
		CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		' 
		' OK
		' 
		Me.OK.Font = New System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OK.Location = New System.Drawing.Point(6, 107)
		Me.OK.Name = "OK"
		Me.OK.Size = New System.Drawing.Size(70, 37)
		Me.OK.TabIndex = 0
		Me.OK.Text = "OK"
		Me.OK.UseVisualStyleBackColor = True
		AddHandler Me.OK.Click, AddressOf Me.OKClick
		' 
		' checkBoxDoNotRemember
		' 
		Me.checkBoxDoNotRemember.AutoSize = True
		Me.checkBoxDoNotRemember.Location = New System.Drawing.Point(501, 118)
		Me.checkBoxDoNotRemember.Name = "checkBoxDoNotRemember"
		Me.checkBoxDoNotRemember.Size = New System.Drawing.Size(18, 17)
		Me.checkBoxDoNotRemember.TabIndex = 1
		Me.checkBoxDoNotRemember.UseVisualStyleBackColor = True
		AddHandler Me.checkBoxDoNotRemember.CheckedChanged, AddressOf Me.CheckBoxDoNotRememberCheckedChanged
		' 
		' label1
		' 
		Me.label1.Font = New System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.label1.Location = New System.Drawing.Point(327, 115)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(166, 20)
		Me.label1.TabIndex = 2
		Me.label1.Text = "Do Not Remember Me"
		' 
		' textBox1
		' 
		Me.textBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.textBox1.Font = New System.Drawing.Font("Calibri", 10.90909F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.textBox1.Location = New System.Drawing.Point(72, -1)
		Me.textBox1.Multiline = True
		Me.textBox1.Name = "textBox1"
		Me.textBox1.Size = New System.Drawing.Size(474, 91)
		Me.textBox1.TabIndex = 3
		Me.textBox1.Text = "No Warning"
		' 
		' pictureBox1
		' 
		Me.pictureBox1.BackColor = System.Drawing.Color.White
		Me.pictureBox1.Image = CType(resources.GetObject("pictureBox1.Image"), System.Drawing.Image)
		Me.pictureBox1.InitialImage = CType(resources.GetObject("pictureBox1.InitialImage"), System.Drawing.Image)
		Me.pictureBox1.Location = New System.Drawing.Point(-3, -1)
		Me.pictureBox1.Name = "pictureBox1"
		Me.pictureBox1.Size = New System.Drawing.Size(79, 91)
		Me.pictureBox1.TabIndex = 4
		Me.pictureBox1.TabStop = False
		' 
		' Form1
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(9F, 18F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(543, 148)
		Me.Controls.Add(Me.pictureBox1)
		Me.Controls.Add(Me.textBox1)
		Me.Controls.Add(Me.label1)
		Me.Controls.Add(Me.checkBoxDoNotRemember)
		Me.Controls.Add(Me.OK)
		Me.Name = "Form1"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "MELDANIA"
		Me.TopMost = True
		CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
End Class

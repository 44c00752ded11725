Imports Pronto

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Templates
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Private mainMenu1 As System.Windows.Forms.MainMenu

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.mainMenu1 = New System.Windows.Forms.MainMenu()
		Me.Button = New Pronto.Controls.Button()
		Me.CheckBox1 = New Pronto.Controls.CheckBox()
		Me.TextBox1 = New Pronto.Controls.TextBox()
		Me.SuspendLayout()
		'
		'Button
		'
		Me.Button.IsTitleButton = False
		Me.Button.Location = New System.Drawing.Point(90, 48)
		Me.Button.Name = "Button"
		Me.Button.Size = New System.Drawing.Size(72, 20)
		Me.Button.TabIndex = 5
		Me.Button.Text = "Button"
		'
		'CheckBox1
		'
		Me.CheckBox1.Location = New System.Drawing.Point(90, 154)
		Me.CheckBox1.Name = "CheckBox1"
		Me.CheckBox1.Size = New System.Drawing.Size(148, 20)
		Me.CheckBox1.TabIndex = 4
		'
		'TextBox1
		'
		Me.TextBox1.Location = New System.Drawing.Point(90, 74)
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Size = New System.Drawing.Size(148, 23)
		Me.TextBox1.TabIndex = 3
		Me.TextBox1.Text = "This is a simple textbox"
		'
		'Templates
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoScroll = True
		Me.ClientSize = New System.Drawing.Size(329, 221)
		Me.Controls.Add(Me.Button)
		Me.Controls.Add(Me.CheckBox1)
		Me.Controls.Add(Me.TextBox1)
		Me.Menu = Me.mainMenu1
		Me.Name = "Templates"
		Me.Text = "Templates"
		Me.ResumeLayout(False)

	End Sub

	Friend WithEvents CheckBox1 As Pronto.Controls.CheckBox
	Friend WithEvents TextBox1 As Pronto.Controls.TextBox
	Friend WithEvents Button As Pronto.Controls.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DirSizes
	Inherits System.Windows.Forms.Form

	'Form overrides dispose.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)

	End Sub

#Region "Windows Form Designer generated code "
<System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
		Me.L_Size = New System.Windows.Forms.Label()
		Me.TB_Size = New Pronto.Controls.TextBox()
		Me.TB_Dirs = New Pronto.Controls.TextBox()
		Me.L_Dirs = New System.Windows.Forms.Label()
		Me.TB_Files = New Pronto.Controls.TextBox()
		Me.L_Files = New System.Windows.Forms.Label()
		Me.BT_OK = New System.Windows.Forms.Button()
		Me.L_Byte = New System.Windows.Forms.Label()
		Me.TB_Free = New Pronto.Controls.TextBox()
		Me.L_Free = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'L_Size
		'
		Me.L_Size.Location = New System.Drawing.Point(10, 8)
		Me.L_Size.Name = "L_Size"
		Me.L_Size.Size = New System.Drawing.Size(64, 16)
		Me.L_Size.Text = "&Size:"
		'
		'TB_Size
		'
		Me.TB_Size.Location = New System.Drawing.Point(80, 8)
		Me.TB_Size.Name = "TB_Size"
		Me.TB_Size.ReadOnly = True
		Me.TB_Size.Size = New System.Drawing.Size(100, 23)
		Me.TB_Size.TabIndex = 6
		'
		'TB_Dirs
		'
		Me.TB_Dirs.Location = New System.Drawing.Point(80, 37)
		Me.TB_Dirs.Name = "TB_Dirs"
		Me.TB_Dirs.ReadOnly = True
		Me.TB_Dirs.Size = New System.Drawing.Size(100, 23)
		Me.TB_Dirs.TabIndex = 4
		'
		'L_Dirs
		'
		Me.L_Dirs.Location = New System.Drawing.Point(10, 37)
		Me.L_Dirs.Name = "L_Dirs"
		Me.L_Dirs.Size = New System.Drawing.Size(64, 16)
		Me.L_Dirs.Text = "&Dirs:"
		'
		'TB_Files
		'
		Me.TB_Files.Location = New System.Drawing.Point(80, 66)
		Me.TB_Files.Name = "TB_Files"
		Me.TB_Files.ReadOnly = True
		Me.TB_Files.Size = New System.Drawing.Size(100, 23)
		Me.TB_Files.TabIndex = 2
		'
		'L_Files
		'
		Me.L_Files.Location = New System.Drawing.Point(10, 66)
		Me.L_Files.Name = "L_Files"
		Me.L_Files.Size = New System.Drawing.Size(64, 16)
		Me.L_Files.Text = "&Files:"
		'
		'BT_OK
		'
		Me.BT_OK.Location = New System.Drawing.Point(80, 135)
		Me.BT_OK.Name = "BT_OK"
		Me.BT_OK.Size = New System.Drawing.Size(72, 20)
		Me.BT_OK.TabIndex = 1
		Me.BT_OK.Text = "OK"
		'
		'L_Byte
		'
		Me.L_Byte.Location = New System.Drawing.Point(186, 8)
		Me.L_Byte.Name = "L_Byte"
		Me.L_Byte.Size = New System.Drawing.Size(48, 20)
		Me.L_Byte.Text = "byte"
		'
		'TB_Free
		'
		Me.TB_Free.Location = New System.Drawing.Point(80, 95)
		Me.TB_Free.Name = "TB_Free"
		Me.TB_Free.ReadOnly = True
		Me.TB_Free.Size = New System.Drawing.Size(100, 23)
		Me.TB_Free.TabIndex = 9
		'
		'L_Free
		'
		Me.L_Free.Location = New System.Drawing.Point(10, 95)
		Me.L_Free.Name = "L_Free"
		Me.L_Free.Size = New System.Drawing.Size(64, 16)
		Me.L_Free.Text = "Fr&ee:"
		'
		'DirSizes
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.ClientSize = New System.Drawing.Size(306, 183)
		Me.Controls.Add(Me.TB_Free)
		Me.Controls.Add(Me.L_Free)
		Me.Controls.Add(Me.L_Byte)
		Me.Controls.Add(Me.BT_OK)
		Me.Controls.Add(Me.TB_Files)
		Me.Controls.Add(Me.L_Files)
		Me.Controls.Add(Me.TB_Dirs)
		Me.Controls.Add(Me.L_Dirs)
		Me.Controls.Add(Me.TB_Size)
		Me.Controls.Add(Me.L_Size)
		Me.Name = "DirSizes"
		Me.Text = "Directory Size"
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents L_Size As System.Windows.Forms.Label
    Friend WithEvents TB_Size As Pronto.Controls.TextBox
    Friend WithEvents TB_Dirs As Pronto.Controls.TextBox
    Friend WithEvents L_Dirs As System.Windows.Forms.Label
    Friend WithEvents TB_Files As Pronto.Controls.TextBox
    Friend WithEvents L_Files As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents TB_Free As Pronto.Controls.TextBox
    Friend WithEvents L_Free As System.Windows.Forms.Label
    Friend WithEvents L_Byte As System.Windows.Forms.Label
#End Region
End Class

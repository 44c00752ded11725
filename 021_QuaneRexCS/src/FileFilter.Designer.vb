<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileFilter
	Inherits System.Windows.Forms.Form

	'Form overrides dispose.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)

	End Sub

#Region "Windows Form Designer generated code "
<System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
		Me.CB_ShowHidden = New System.Windows.Forms.CheckBox()
		Me.CB_ShowSystem = New System.Windows.Forms.CheckBox()
		Me.CB_ShowInternal = New System.Windows.Forms.CheckBox()
		Me.BT_OK = New System.Windows.Forms.Button()
		Me.BT_Cancel = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'CB_ShowHidden
		'
		Me.CB_ShowHidden.Location = New System.Drawing.Point(16, 13)
		Me.CB_ShowHidden.Name = "CB_ShowHidden"
		Me.CB_ShowHidden.Size = New System.Drawing.Size(216, 20)
		Me.CB_ShowHidden.TabIndex = 4
		Me.CB_ShowHidden.Text = "show& hidden files"
		'
		'CB_ShowSystem
		'
		Me.CB_ShowSystem.Location = New System.Drawing.Point(16, 39)
		Me.CB_ShowSystem.Name = "CB_ShowSystem"
		Me.CB_ShowSystem.Size = New System.Drawing.Size(216, 20)
		Me.CB_ShowSystem.TabIndex = 3
		Me.CB_ShowSystem.Text = "show s&ystem files"
		'
		'CB_ShowInternal
		'
		Me.CB_ShowInternal.Location = New System.Drawing.Point(16, 65)
		Me.CB_ShowInternal.Name = "CB_ShowInternal"
		Me.CB_ShowInternal.Size = New System.Drawing.Size(216, 16)
		Me.CB_ShowInternal.TabIndex = 2
		Me.CB_ShowInternal.Text = "show &internal files"
		'
		'BT_OK
		'
		Me.BT_OK.Location = New System.Drawing.Point(42, 100)
		Me.BT_OK.Name = "BT_OK"
		Me.BT_OK.Size = New System.Drawing.Size(72, 20)
		Me.BT_OK.TabIndex = 1
		Me.BT_OK.Text = "OK"
		'
		'BT_Cancel
		'
		Me.BT_Cancel.Location = New System.Drawing.Point(132, 100)
		Me.BT_Cancel.Name = "BT_Cancel"
		Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
		Me.BT_Cancel.TabIndex = 0
		Me.BT_Cancel.Text = "cancel"
		'
		'FileFilter
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.ClientSize = New System.Drawing.Size(263, 149)
		Me.Controls.Add(Me.BT_Cancel)
		Me.Controls.Add(Me.BT_OK)
		Me.Controls.Add(Me.CB_ShowInternal)
		Me.Controls.Add(Me.CB_ShowSystem)
		Me.Controls.Add(Me.CB_ShowHidden)
		Me.Name = "FileFilter"
		Me.Text = "FileFilter"
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents CB_ShowHidden As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ShowSystem As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ShowInternal As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As Button
    Friend WithEvents BT_Cancel As Button
#End Region
End Class

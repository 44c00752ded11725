Partial Friend Class MessageSettings
	Inherits System.Windows.Forms.Form

    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents LB_Presentation As System.Windows.Forms.ListBox
    Friend WithEvents L_Timeout As System.Windows.Forms.Label
    Friend WithEvents TB_Timeout As Pronto.Controls.TextBox
    Friend WithEvents CB_timeout As System.Windows.Forms.CheckBox
    Friend WithEvents L_Presentation As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.LB_Presentation = New System.Windows.Forms.ListBox
        Me.L_Presentation = New System.Windows.Forms.Label
        Me.L_Timeout = New System.Windows.Forms.Label
        Me.TB_Timeout = New Pronto.Controls.TextBox
        Me.CB_timeout = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 153)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 153)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'LB_Presentation
        '
        Me.LB_Presentation.Items.Add("suppress messages")
        Me.LB_Presentation.Items.Add("speak")
        Me.LB_Presentation.Items.Add("speak and show")
        Me.LB_Presentation.Items.Add("show only")
        Me.LB_Presentation.Location = New System.Drawing.Point(140, 6)
        Me.LB_Presentation.Name = "LB_Presentation"
        Me.LB_Presentation.Size = New System.Drawing.Size(124, 66)
        Me.LB_Presentation.TabIndex = 13
        '
        'L_Presentation
        '
        Me.L_Presentation.Location = New System.Drawing.Point(10, 6)
        Me.L_Presentation.Name = "L_Presentation"
        Me.L_Presentation.Size = New System.Drawing.Size(118, 20)
        Me.L_Presentation.Text = "presentation"
        '
        'L_Timeout
        '
        Me.L_Timeout.Location = New System.Drawing.Point(10, 93)
        Me.L_Timeout.Name = "L_Timeout"
        Me.L_Timeout.Size = New System.Drawing.Size(100, 20)
        Me.L_Timeout.Text = "timeout:"
        '
        'TB_Timeout
        '
        Me.TB_Timeout.Location = New System.Drawing.Point(140, 93)
        Me.TB_Timeout.Name = "TB_Timeout"
        Me.TB_Timeout.NumericEntry = True
        Me.TB_Timeout.Size = New System.Drawing.Size(100, 23)
        Me.TB_Timeout.TabIndex = 15
        '
        'CB_timeout
        '
        Me.CB_timeout.Location = New System.Drawing.Point(10, 74)
        Me.CB_timeout.Name = "CB_timeout"
        Me.CB_timeout.Size = New System.Drawing.Size(255, 20)
        Me.CB_timeout.TabIndex = 21
        Me.CB_timeout.Text = "hide after timeout"
        '
        'MessageSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 182)
        Me.Controls.Add(Me.CB_timeout)
        Me.Controls.Add(Me.TB_Timeout)
        Me.Controls.Add(Me.L_Timeout)
        Me.Controls.Add(Me.L_Presentation)
        Me.Controls.Add(Me.LB_Presentation)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "MessageSettings"
        Me.Text = "Message Settings"
        Me.ResumeLayout(False)

    End Sub

End Class

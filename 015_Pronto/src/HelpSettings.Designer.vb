Partial Class HelpSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CB_Enabled As System.Windows.Forms.CheckBox
    Friend WithEvents L_DelayTime As System.Windows.Forms.Label
    Friend WithEvents TB_DelayTime As Pronto.Controls.TextBox
    Friend WithEvents L_PitchShift As System.Windows.Forms.Label
    Friend WithEvents TB_PitchShift As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CB_Enabled = New System.Windows.Forms.CheckBox
        Me.L_DelayTime = New System.Windows.Forms.Label
        Me.TB_DelayTime = New Pronto.Controls.TextBox
        Me.L_PitchShift = New System.Windows.Forms.Label
        Me.TB_PitchShift = New Pronto.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'CB_Enabled
        '
        Me.CB_Enabled.Location = New System.Drawing.Point(8, 24)
        Me.CB_Enabled.Name = "CB_Enabled"
        Me.CB_Enabled.Size = New System.Drawing.Size(200, 20)
        Me.CB_Enabled.TabIndex = 4
        Me.CB_Enabled.Text = "automatic help on"
        '
        'L_DelayTime
        '
        Me.L_DelayTime.Location = New System.Drawing.Point(8, 53)
        Me.L_DelayTime.Name = "L_DelayTime"
        Me.L_DelayTime.Size = New System.Drawing.Size(100, 20)
        Me.L_DelayTime.Text = "&delay (ms):"
        '
        'TB_DelayTime
        '
        Me.TB_DelayTime.Location = New System.Drawing.Point(122, 53)
        Me.TB_DelayTime.Name = "TB_DelayTime"
        Me.TB_DelayTime.Size = New System.Drawing.Size(100, 23)
        Me.TB_DelayTime.TabIndex = 3
        '
        'L_PitchShift
        '
        Me.L_PitchShift.Location = New System.Drawing.Point(8, 82)
        Me.L_PitchShift.Name = "L_PitchShift"
        Me.L_PitchShift.Size = New System.Drawing.Size(100, 20)
        Me.L_PitchShift.Text = "&pitch shift:"
        '
        'TB_PitchShift
        '
        Me.TB_PitchShift.Location = New System.Drawing.Point(122, 82)
        Me.TB_PitchShift.Name = "TB_PitchShift"
        Me.TB_PitchShift.Size = New System.Drawing.Size(100, 23)
        Me.TB_PitchShift.TabIndex = 2
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 150)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 150)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'HelpSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_PitchShift)
        Me.Controls.Add(Me.L_PitchShift)
        Me.Controls.Add(Me.TB_DelayTime)
        Me.Controls.Add(Me.L_DelayTime)
        Me.Controls.Add(Me.CB_Enabled)
        Me.Name = "HelpSettings"
        Me.Text = "automatic help"
        Me.ResumeLayout(False)

    End Sub

End Class

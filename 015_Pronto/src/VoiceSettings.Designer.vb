<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VoiceSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_cancel = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.L_pitch = New System.Windows.Forms.Label
        Me.L_rate = New System.Windows.Forms.Label
        Me.L_volume = New System.Windows.Forms.Label
        Me.L_voice = New System.Windows.Forms.Label
        Me.LB_Voice = New Pronto.Controls.ListBox
        Me.TB_pitch = New Pronto.Controls.TextBox
        Me.TB_rate = New Pronto.Controls.TextBox
        Me.TB_volume = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'BT_cancel
        '
        Me.BT_cancel.Location = New System.Drawing.Point(154, 160)
        Me.BT_cancel.Name = "BT_cancel"
        Me.BT_cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_cancel.TabIndex = 2
        Me.BT_cancel.Text = "cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(50, 160)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 3
        Me.BT_OK.Text = "OK"
        '
        'L_pitch
        '
        Me.L_pitch.Location = New System.Drawing.Point(192, 125)
        Me.L_pitch.Name = "L_pitch"
        Me.L_pitch.Size = New System.Drawing.Size(53, 20)
        Me.L_pitch.Text = "pitch:"
        '
        'L_rate
        '
        Me.L_rate.Location = New System.Drawing.Point(108, 125)
        Me.L_rate.Name = "L_rate"
        Me.L_rate.Size = New System.Drawing.Size(47, 20)
        Me.L_rate.Text = "rate:"
        '
        'L_volume
        '
        Me.L_volume.Location = New System.Drawing.Point(8, 125)
        Me.L_volume.Name = "L_volume"
        Me.L_volume.Size = New System.Drawing.Size(56, 20)
        Me.L_volume.Text = "volume:"
        '
        'L_voice
        '
        Me.L_voice.Location = New System.Drawing.Point(8, 11)
        Me.L_voice.Name = "L_voice"
        Me.L_voice.Size = New System.Drawing.Size(100, 20)
        Me.L_voice.Text = "Voice"
        '
        'LB_Voice
        '
        Me.LB_Voice.Cyclic = True
        Me.LB_Voice.Location = New System.Drawing.Point(110, 11)
        Me.LB_Voice.Name = "LB_Voice"
        Me.LB_Voice.Size = New System.Drawing.Size(152, 98)
        Me.LB_Voice.TabIndex = 25
        '
        'TB_pitch
        '
        Me.TB_pitch.AllowBrailleCodeChanges = False
        Me.TB_pitch.Location = New System.Drawing.Point(245, 125)
        Me.TB_pitch.Name = "TB_pitch"
        Me.TB_pitch.NumericEntry = True
        Me.TB_pitch.Size = New System.Drawing.Size(32, 20)
        Me.TB_pitch.TabIndex = 17
        '
        'TB_rate
        '
        Me.TB_rate.AllowBrailleCodeChanges = False
        Me.TB_rate.Location = New System.Drawing.Point(154, 125)
        Me.TB_rate.Name = "TB_rate"
        Me.TB_rate.NumericEntry = True
        Me.TB_rate.Size = New System.Drawing.Size(32, 20)
        Me.TB_rate.TabIndex = 18
        '
        'TB_volume
        '
        Me.TB_volume.AllowBrailleCodeChanges = False
        Me.TB_volume.Location = New System.Drawing.Point(70, 125)
        Me.TB_volume.Name = "TB_volume"
        Me.TB_volume.NumericEntry = True
        Me.TB_volume.Size = New System.Drawing.Size(32, 20)
        Me.TB_volume.TabIndex = 19
        '
        'VoiceSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(282, 192)
        Me.Controls.Add(Me.LB_Voice)
        Me.Controls.Add(Me.L_voice)
        Me.Controls.Add(Me.TB_pitch)
        Me.Controls.Add(Me.L_pitch)
        Me.Controls.Add(Me.TB_rate)
        Me.Controls.Add(Me.L_rate)
        Me.Controls.Add(Me.TB_volume)
        Me.Controls.Add(Me.L_volume)
        Me.Controls.Add(Me.BT_cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "VoiceSettings"
        Me.Text = "VoiceSettings"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BT_cancel As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents TB_pitch As Pronto.Controls.TextBox
    Friend WithEvents L_pitch As System.Windows.Forms.Label
    Friend WithEvents TB_rate As Pronto.Controls.TextBox
    Friend WithEvents L_rate As System.Windows.Forms.Label
    Friend WithEvents TB_volume As Pronto.Controls.TextBox
    Friend WithEvents L_volume As System.Windows.Forms.Label
    Friend WithEvents LB_Voice As Pronto.Controls.ListBox
    Friend WithEvents L_voice As System.Windows.Forms.Label
End Class

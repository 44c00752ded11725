Partial Class SpeakerSettings
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_voice As System.Windows.Forms.Label
    Friend WithEvents LB_Voice As Pronto.Controls.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents L_Verbosity As System.Windows.Forms.Label
    Friend WithEvents L_NumberOption As System.Windows.Forms.Label
    Friend WithEvents LB_Verbosity As Pronto.Controls.ListBox
    Friend WithEvents LB_NumberOption As Pronto.Controls.ListBox
    Friend WithEvents BT_ConfigAutoVoiceSel As System.Windows.Forms.Button
    Friend WithEvents BT_VoiceSettings As System.Windows.Forms.Button
    Friend WithEvents CB_AutoVoiceSel As System.Windows.Forms.CheckBox
    Friend WithEvents BT_cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_voice = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_cancel = New System.Windows.Forms.Button
        Me.L_Verbosity = New System.Windows.Forms.Label
        Me.L_NumberOption = New System.Windows.Forms.Label
        Me.LB_NumberOption = New Pronto.Controls.ListBox
        Me.LB_Verbosity = New Pronto.Controls.ListBox
        Me.LB_Voice = New Pronto.Controls.ListBox
        Me.BT_ConfigAutoVoiceSel = New System.Windows.Forms.Button
        Me.BT_VoiceSettings = New System.Windows.Forms.Button
        Me.CB_AutoVoiceSel = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'L_voice
        '
        Me.L_voice.Location = New System.Drawing.Point(8, 3)
        Me.L_voice.Name = "L_voice"
        Me.L_voice.Size = New System.Drawing.Size(100, 20)
        Me.L_voice.Text = "Voice"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 167)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_cancel
        '
        Me.BT_cancel.Location = New System.Drawing.Point(152, 167)
        Me.BT_cancel.Name = "BT_cancel"
        Me.BT_cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_cancel.TabIndex = 0
        Me.BT_cancel.Text = "cancel"
        '
        'L_Verbosity
        '
        Me.L_Verbosity.Location = New System.Drawing.Point(8, 115)
        Me.L_Verbosity.Name = "L_Verbosity"
        Me.L_Verbosity.Size = New System.Drawing.Size(100, 20)
        Me.L_Verbosity.Text = "verbosity:"
        '
        'L_NumberOption
        '
        Me.L_NumberOption.Location = New System.Drawing.Point(8, 136)
        Me.L_NumberOption.Name = "L_NumberOption"
        Me.L_NumberOption.Size = New System.Drawing.Size(100, 20)
        Me.L_NumberOption.Text = "number option:"
        '
        'LB_NumberOption
        '
        Me.LB_NumberOption.Location = New System.Drawing.Point(110, 136)
        Me.LB_NumberOption.Name = "LB_NumberOption"
        Me.LB_NumberOption.Size = New System.Drawing.Size(152, 20)
        Me.LB_NumberOption.TabIndex = 13
        '
        'LB_Verbosity
        '
        Me.LB_Verbosity.Location = New System.Drawing.Point(110, 115)
        Me.LB_Verbosity.Name = "LB_Verbosity"
        Me.LB_Verbosity.Size = New System.Drawing.Size(152, 20)
        Me.LB_Verbosity.TabIndex = 12
        '
        'LB_Voice
        '
        Me.LB_Voice.Cyclic = True
        Me.LB_Voice.Location = New System.Drawing.Point(110, 3)
        Me.LB_Voice.Name = "LB_Voice"
        Me.LB_Voice.Size = New System.Drawing.Size(152, 40)
        Me.LB_Voice.TabIndex = 8
        '
        'BT_ConfigAutoVoiceSel
        '
        Me.BT_ConfigAutoVoiceSel.Location = New System.Drawing.Point(10, 72)
        Me.BT_ConfigAutoVoiceSel.Name = "BT_ConfigAutoVoiceSel"
        Me.BT_ConfigAutoVoiceSel.Size = New System.Drawing.Size(252, 20)
        Me.BT_ConfigAutoVoiceSel.TabIndex = 20
        Me.BT_ConfigAutoVoiceSel.Text = "configure regional voices"
        '
        'BT_VoiceSettings
        '
        Me.BT_VoiceSettings.Location = New System.Drawing.Point(10, 92)
        Me.BT_VoiceSettings.Name = "BT_VoiceSettings"
        Me.BT_VoiceSettings.Size = New System.Drawing.Size(252, 20)
        Me.BT_VoiceSettings.TabIndex = 21
        Me.BT_VoiceSettings.Text = "edit voice-settings"
        '
        'CB_AutoVoiceSel
        '
        Me.CB_AutoVoiceSel.Location = New System.Drawing.Point(7, 48)
        Me.CB_AutoVoiceSel.Name = "CB_AutoVoiceSel"
        Me.CB_AutoVoiceSel.Size = New System.Drawing.Size(252, 20)
        Me.CB_AutoVoiceSel.TabIndex = 25
        Me.CB_AutoVoiceSel.Text = "use regional voices"
        '
        'SpeakerSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(282, 192)
        Me.Controls.Add(Me.CB_AutoVoiceSel)
        Me.Controls.Add(Me.BT_VoiceSettings)
        Me.Controls.Add(Me.BT_ConfigAutoVoiceSel)
        Me.Controls.Add(Me.LB_NumberOption)
        Me.Controls.Add(Me.LB_Verbosity)
        Me.Controls.Add(Me.L_NumberOption)
        Me.Controls.Add(Me.L_Verbosity)
        Me.Controls.Add(Me.BT_cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_Voice)
        Me.Controls.Add(Me.L_voice)
        Me.Name = "SpeakerSettings"
        Me.Text = "SpeakerSettings"
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class EditLocalize
  Inherits System.Windows.Forms.Form

  Friend WithEvents L_Braille As System.Windows.Forms.Label
  Friend WithEvents TB_braille As System.Windows.Forms.TextBox
  Friend WithEvents L_speech As System.Windows.Forms.Label
  Friend WithEvents TB_speech As System.Windows.Forms.TextBox
  Friend WithEvents L_shortcut As System.Windows.Forms.Label
  Friend WithEvents TB_shortcut As System.Windows.Forms.TextBox
  Friend WithEvents L_Help As System.Windows.Forms.Label
  Friend WithEvents TB_help As System.Windows.Forms.TextBox
  Friend WithEvents L_remark As System.Windows.Forms.Label
  Friend WithEvents TB_remark As System.Windows.Forms.TextBox
  Friend WithEvents Bt_OK As System.Windows.Forms.Button
  Friend WithEvents Bt_cancel As System.Windows.Forms.Button
  Friend WithEvents TB_wave As System.Windows.Forms.TextBox
  Friend WithEvents L_wave As System.Windows.Forms.Label
  Friend WithEvents TB_AutoSpeech As System.Windows.Forms.TextBox
  Friend WithEvents L_AutoSpeech As System.Windows.Forms.Label
  Friend WithEvents TB_AutoWave As System.Windows.Forms.TextBox
  Friend WithEvents BT_Strings As System.Windows.Forms.Button
  Friend WithEvents TB_LinkP18 As System.Windows.Forms.TextBox
  Friend WithEvents L_LinkP18 As System.Windows.Forms.Label
  Friend WithEvents TB_LinkQS As System.Windows.Forms.TextBox
  Friend WithEvents L_LinkQS As System.Windows.Forms.Label
  Friend WithEvents TB_ListElements As System.Windows.Forms.TextBox
  Friend WithEvents L_ListElements As System.Windows.Forms.Label
  Friend WithEvents L_AutoWave As System.Windows.Forms.Label

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

  ' OPMERKING: de volgende procedure is vereist door de Windows Form Designer
  ' Deze kan worden gewijzigd in de Windows Form Designer.  
  ' Gebruik de code-editor niet om deze te wijzigen.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.L_Braille = New System.Windows.Forms.Label
    Me.TB_braille = New System.Windows.Forms.TextBox
    Me.L_speech = New System.Windows.Forms.Label
    Me.TB_speech = New System.Windows.Forms.TextBox
    Me.L_shortcut = New System.Windows.Forms.Label
    Me.TB_shortcut = New System.Windows.Forms.TextBox
    Me.L_Help = New System.Windows.Forms.Label
    Me.TB_help = New System.Windows.Forms.TextBox
    Me.L_remark = New System.Windows.Forms.Label
    Me.TB_remark = New System.Windows.Forms.TextBox
    Me.Bt_OK = New System.Windows.Forms.Button
    Me.Bt_cancel = New System.Windows.Forms.Button
    Me.TB_wave = New System.Windows.Forms.TextBox
    Me.L_wave = New System.Windows.Forms.Label
    Me.TB_AutoSpeech = New System.Windows.Forms.TextBox
    Me.L_AutoSpeech = New System.Windows.Forms.Label
    Me.TB_AutoWave = New System.Windows.Forms.TextBox
    Me.L_AutoWave = New System.Windows.Forms.Label
    Me.BT_Strings = New System.Windows.Forms.Button
    Me.TB_LinkP18 = New System.Windows.Forms.TextBox
    Me.L_LinkP18 = New System.Windows.Forms.Label
    Me.TB_LinkQS = New System.Windows.Forms.TextBox
    Me.L_LinkQS = New System.Windows.Forms.Label
    Me.TB_ListElements = New System.Windows.Forms.TextBox
    Me.L_ListElements = New System.Windows.Forms.Label
    Me.SuspendLayout()
    '
    'L_Braille
    '
    Me.L_Braille.Location = New System.Drawing.Point(10, 0)
    Me.L_Braille.Name = "L_Braille"
    Me.L_Braille.Size = New System.Drawing.Size(70, 20)
    Me.L_Braille.Text = "braille:"
    '
    'TB_braille
    '
    Me.TB_braille.Location = New System.Drawing.Point(80, 0)
    Me.TB_braille.Name = "TB_braille"
    Me.TB_braille.Size = New System.Drawing.Size(192, 23)
    Me.TB_braille.TabIndex = 16
    '
    'L_speech
    '
    Me.L_speech.Location = New System.Drawing.Point(10, 20)
    Me.L_speech.Name = "L_speech"
    Me.L_speech.Size = New System.Drawing.Size(70, 20)
    Me.L_speech.Text = "speech:"
    '
    'TB_speech
    '
    Me.TB_speech.Location = New System.Drawing.Point(80, 20)
    Me.TB_speech.Name = "TB_speech"
    Me.TB_speech.Size = New System.Drawing.Size(192, 23)
    Me.TB_speech.TabIndex = 14
    '
    'L_shortcut
    '
    Me.L_shortcut.Location = New System.Drawing.Point(10, 60)
    Me.L_shortcut.Name = "L_shortcut"
    Me.L_shortcut.Size = New System.Drawing.Size(70, 20)
    Me.L_shortcut.Text = "shortcut:"
    '
    'TB_shortcut
    '
    Me.TB_shortcut.Location = New System.Drawing.Point(80, 60)
    Me.TB_shortcut.Name = "TB_shortcut"
    Me.TB_shortcut.Size = New System.Drawing.Size(192, 23)
    Me.TB_shortcut.TabIndex = 12
    '
    'L_Help
    '
    Me.L_Help.Location = New System.Drawing.Point(10, 80)
    Me.L_Help.Name = "L_Help"
    Me.L_Help.Size = New System.Drawing.Size(70, 20)
    Me.L_Help.Text = "help:"
    '
    'TB_help
    '
    Me.TB_help.Location = New System.Drawing.Point(80, 80)
    Me.TB_help.Name = "TB_help"
    Me.TB_help.Size = New System.Drawing.Size(192, 23)
    Me.TB_help.TabIndex = 10
    '
    'L_remark
    '
    Me.L_remark.Location = New System.Drawing.Point(10, 140)
    Me.L_remark.Name = "L_remark"
    Me.L_remark.Size = New System.Drawing.Size(70, 20)
    Me.L_remark.Text = "remark:"
    '
    'TB_remark
    '
    Me.TB_remark.Location = New System.Drawing.Point(80, 140)
    Me.TB_remark.Name = "TB_remark"
    Me.TB_remark.Size = New System.Drawing.Size(192, 23)
    Me.TB_remark.TabIndex = 8
    '
    'Bt_OK
    '
    Me.Bt_OK.Location = New System.Drawing.Point(12, 184)
    Me.Bt_OK.Name = "Bt_OK"
    Me.Bt_OK.Size = New System.Drawing.Size(72, 19)
    Me.Bt_OK.TabIndex = 7
    Me.Bt_OK.Text = "OK"
    '
    'Bt_cancel
    '
    Me.Bt_cancel.Location = New System.Drawing.Point(87, 184)
    Me.Bt_cancel.Name = "Bt_cancel"
    Me.Bt_cancel.Size = New System.Drawing.Size(72, 19)
    Me.Bt_cancel.TabIndex = 6
    Me.Bt_cancel.Text = "cancel"
    '
    'TB_wave
    '
    Me.TB_wave.Location = New System.Drawing.Point(80, 40)
    Me.TB_wave.Name = "TB_wave"
    Me.TB_wave.Size = New System.Drawing.Size(192, 23)
    Me.TB_wave.TabIndex = 4
    '
    'L_wave
    '
    Me.L_wave.Location = New System.Drawing.Point(10, 40)
    Me.L_wave.Name = "L_wave"
    Me.L_wave.Size = New System.Drawing.Size(70, 20)
    Me.L_wave.Text = "wave:"
    '
    'TB_AutoSpeech
    '
    Me.TB_AutoSpeech.Location = New System.Drawing.Point(80, 100)
    Me.TB_AutoSpeech.Name = "TB_AutoSpeech"
    Me.TB_AutoSpeech.Size = New System.Drawing.Size(192, 23)
    Me.TB_AutoSpeech.TabIndex = 2
    '
    'L_AutoSpeech
    '
    Me.L_AutoSpeech.Location = New System.Drawing.Point(10, 100)
    Me.L_AutoSpeech.Name = "L_AutoSpeech"
    Me.L_AutoSpeech.Size = New System.Drawing.Size(70, 20)
    Me.L_AutoSpeech.Text = "AutoSpeech:"
    '
    'TB_AutoWave
    '
    Me.TB_AutoWave.Location = New System.Drawing.Point(80, 120)
    Me.TB_AutoWave.Name = "TB_AutoWave"
    Me.TB_AutoWave.Size = New System.Drawing.Size(192, 23)
    Me.TB_AutoWave.TabIndex = 0
    '
    'L_AutoWave
    '
    Me.L_AutoWave.Location = New System.Drawing.Point(10, 120)
    Me.L_AutoWave.Name = "L_AutoWave"
    Me.L_AutoWave.Size = New System.Drawing.Size(70, 20)
    Me.L_AutoWave.Text = "AutoWave:"
    '
    'BT_Strings
    '
    Me.BT_Strings.Location = New System.Drawing.Point(163, 184)
    Me.BT_Strings.Name = "BT_Strings"
    Me.BT_Strings.Size = New System.Drawing.Size(108, 19)
    Me.BT_Strings.TabIndex = 18
    Me.BT_Strings.Text = "edit strings"
    '
    'TB_LinkP18
    '
    Me.TB_LinkP18.Location = New System.Drawing.Point(80, 141)
    Me.TB_LinkP18.Name = "TB_LinkP18"
    Me.TB_LinkP18.Size = New System.Drawing.Size(192, 23)
    Me.TB_LinkP18.TabIndex = 28
    '
    'L_LinkP18
    '
    Me.L_LinkP18.Location = New System.Drawing.Point(10, 141)
    Me.L_LinkP18.Name = "L_LinkP18"
    Me.L_LinkP18.Size = New System.Drawing.Size(70, 20)
    Me.L_LinkP18.Text = "P18 link:"
    '
    'TB_LinkQS
    '
    Me.TB_LinkQS.Location = New System.Drawing.Point(80, 161)
    Me.TB_LinkQS.Name = "TB_LinkQS"
    Me.TB_LinkQS.Size = New System.Drawing.Size(191, 23)
    Me.TB_LinkQS.TabIndex = 31
    '
    'L_LinkQS
    '
    Me.L_LinkQS.Location = New System.Drawing.Point(10, 161)
    Me.L_LinkQS.Name = "L_LinkQS"
    Me.L_LinkQS.Size = New System.Drawing.Size(70, 20)
    Me.L_LinkQS.Text = "QS link:"
    '
    'TB_ListElements
    '
    Me.TB_ListElements.Location = New System.Drawing.Point(80, 142)
    Me.TB_ListElements.Name = "TB_ListElements"
    Me.TB_ListElements.Size = New System.Drawing.Size(191, 23)
    Me.TB_ListElements.TabIndex = 43
    '
    'L_ListElements
    '
    Me.L_ListElements.Location = New System.Drawing.Point(11, 142)
    Me.L_ListElements.Name = "L_ListElements"
    Me.L_ListElements.Size = New System.Drawing.Size(70, 20)
    Me.L_ListElements.Text = "ListElements:"
    '
    'EditLocalize
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
    Me.ClientSize = New System.Drawing.Size(282, 204)
    Me.Controls.Add(Me.TB_ListElements)
    Me.Controls.Add(Me.L_ListElements)
    Me.Controls.Add(Me.TB_LinkQS)
    Me.Controls.Add(Me.L_LinkQS)
    Me.Controls.Add(Me.TB_LinkP18)
    Me.Controls.Add(Me.L_LinkP18)
    Me.Controls.Add(Me.BT_Strings)
    Me.Controls.Add(Me.TB_AutoWave)
    Me.Controls.Add(Me.L_AutoWave)
    Me.Controls.Add(Me.TB_AutoSpeech)
    Me.Controls.Add(Me.L_AutoSpeech)
    Me.Controls.Add(Me.TB_wave)
    Me.Controls.Add(Me.L_wave)
    Me.Controls.Add(Me.Bt_cancel)
    Me.Controls.Add(Me.Bt_OK)
    Me.Controls.Add(Me.TB_remark)
    Me.Controls.Add(Me.L_remark)
    Me.Controls.Add(Me.TB_help)
    Me.Controls.Add(Me.L_Help)
    Me.Controls.Add(Me.TB_shortcut)
    Me.Controls.Add(Me.L_shortcut)
    Me.Controls.Add(Me.TB_speech)
    Me.Controls.Add(Me.L_speech)
    Me.Controls.Add(Me.TB_braille)
    Me.Controls.Add(Me.L_Braille)
    Me.Name = "EditLocalize"
    Me.Text = "EditLocalize"
    Me.ResumeLayout(False)

  End Sub

End Class

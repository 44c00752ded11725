Partial Class KeyboardSettings
	Inherits System.Windows.Forms.Form

	'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents BT_Cancel As System.Windows.Forms.Button
	Friend WithEvents BT_OK As System.Windows.Forms.Button
	Friend WithEvents CB_SpeedInput As System.Windows.Forms.CheckBox
	Friend WithEvents CB_B7_IsBackspace As System.Windows.Forms.CheckBox
	Friend WithEvents CB_B8_IsCarriageReturn As System.Windows.Forms.CheckBox
	Friend WithEvents L_KeyboardEcho As System.Windows.Forms.Label
	Friend WithEvents L_DeleteEcho As System.Windows.Forms.Label
	Friend WithEvents LB_KeyboardEcho As Pronto.Controls.ListBox
	Friend WithEvents CB_UseQwertInBrlmode As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Autorepeat As System.Windows.Forms.CheckBox
    Friend WithEvents L_AutoRepeatInitialDelay As System.Windows.Forms.Label
    Friend WithEvents TB_AutoRepeatInitialDelay As Pronto.Controls.TextBox
    Friend WithEvents L_AutoRepeatRate As System.Windows.Forms.Label
    Friend WithEvents TB_AutoRepeatRate As Pronto.Controls.TextBox
    Friend WithEvents CB_CapsLockBeep As System.Windows.Forms.CheckBox
    Friend WithEvents L_KeyboardLayout As System.Windows.Forms.Label
    Friend WithEvents LB_KeyboardLayout As System.Windows.Forms.ListBox
    Friend WithEvents BT_OneHandSettings As Pronto.Controls.Button
    Friend WithEvents CB_OneHand As System.Windows.Forms.CheckBox
    Friend WithEvents L_AutoScrollInterval As System.Windows.Forms.Label
    Friend WithEvents CB_Autoscroll As System.Windows.Forms.CheckBox
    Friend WithEvents TB_AutoScrollInterval As Pronto.Controls.TextBox
    Friend WithEvents LB_DeleteEcho As Pronto.Controls.ListBox

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.CB_B7_IsBackspace = New System.Windows.Forms.CheckBox
        Me.CB_B8_IsCarriageReturn = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.CB_SpeedInput = New System.Windows.Forms.CheckBox
        Me.L_KeyboardEcho = New System.Windows.Forms.Label
        Me.L_DeleteEcho = New System.Windows.Forms.Label
        Me.LB_KeyboardEcho = New Pronto.Controls.ListBox
        Me.LB_DeleteEcho = New Pronto.Controls.ListBox
        Me.CB_UseQwertInBrlmode = New System.Windows.Forms.CheckBox
        Me.CB_Autorepeat = New System.Windows.Forms.CheckBox
        Me.L_AutoRepeatInitialDelay = New System.Windows.Forms.Label
        Me.TB_AutoRepeatInitialDelay = New Pronto.Controls.TextBox
        Me.L_AutoRepeatRate = New System.Windows.Forms.Label
        Me.TB_AutoRepeatRate = New Pronto.Controls.TextBox
        Me.CB_CapsLockBeep = New System.Windows.Forms.CheckBox
        Me.L_KeyboardLayout = New System.Windows.Forms.Label
        Me.LB_KeyboardLayout = New System.Windows.Forms.ListBox
        Me.BT_OneHandSettings = New Pronto.Controls.Button
        Me.CB_OneHand = New System.Windows.Forms.CheckBox
        Me.L_AutoScrollInterval = New System.Windows.Forms.Label
        Me.CB_Autoscroll = New System.Windows.Forms.CheckBox
        Me.TB_AutoScrollInterval = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(173, 336)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(70, 20)
        Me.BT_Cancel.TabIndex = 8
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_B7_IsBackspace
        '
        Me.CB_B7_IsBackspace.Location = New System.Drawing.Point(10, 14)
        Me.CB_B7_IsBackspace.Name = "CB_B7_IsBackspace"
        Me.CB_B7_IsBackspace.Size = New System.Drawing.Size(200, 20)
        Me.CB_B7_IsBackspace.TabIndex = 2
        Me.CB_B7_IsBackspace.Text = "B7 is &Backspace"
        '
        'CB_B8_IsCarriageReturn
        '
        Me.CB_B8_IsCarriageReturn.Location = New System.Drawing.Point(148, 14)
        Me.CB_B8_IsCarriageReturn.Name = "CB_B8_IsCarriageReturn"
        Me.CB_B8_IsCarriageReturn.Size = New System.Drawing.Size(166, 20)
        Me.CB_B8_IsCarriageReturn.TabIndex = 3
        Me.CB_B8_IsCarriageReturn.Text = "B8 is &CarriageReturn"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(83, 336)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(70, 20)
        Me.BT_OK.TabIndex = 7
        Me.BT_OK.Text = "OK"
        '
        'CB_SpeedInput
        '
        Me.CB_SpeedInput.Location = New System.Drawing.Point(10, 30)
        Me.CB_SpeedInput.Name = "CB_SpeedInput"
        Me.CB_SpeedInput.Size = New System.Drawing.Size(143, 20)
        Me.CB_SpeedInput.TabIndex = 4
        Me.CB_SpeedInput.Text = "D&oppelhub in editor"
        '
        'L_KeyboardEcho
        '
        Me.L_KeyboardEcho.Location = New System.Drawing.Point(10, 85)
        Me.L_KeyboardEcho.Name = "L_KeyboardEcho"
        Me.L_KeyboardEcho.Size = New System.Drawing.Size(120, 20)
        Me.L_KeyboardEcho.Text = "&KeyboardEcho"
        '
        'L_DeleteEcho
        '
        Me.L_DeleteEcho.Location = New System.Drawing.Point(10, 102)
        Me.L_DeleteEcho.Name = "L_DeleteEcho"
        Me.L_DeleteEcho.Size = New System.Drawing.Size(120, 20)
        Me.L_DeleteEcho.Text = "&DeleteEcho"
        '
        'LB_KeyboardEcho
        '
        Me.LB_KeyboardEcho.Cyclic = True
        Me.LB_KeyboardEcho.Location = New System.Drawing.Point(140, 85)
        Me.LB_KeyboardEcho.Name = "LB_KeyboardEcho"
        Me.LB_KeyboardEcho.Size = New System.Drawing.Size(160, 18)
        Me.LB_KeyboardEcho.TabIndex = 5
        '
        'LB_DeleteEcho
        '
        Me.LB_DeleteEcho.Cyclic = True
        Me.LB_DeleteEcho.Location = New System.Drawing.Point(140, 102)
        Me.LB_DeleteEcho.Name = "LB_DeleteEcho"
        Me.LB_DeleteEcho.Size = New System.Drawing.Size(160, 18)
        Me.LB_DeleteEcho.TabIndex = 6
        '
        'CB_UseQwertInBrlmode
        '
        Me.CB_UseQwertInBrlmode.Location = New System.Drawing.Point(10, -2)
        Me.CB_UseQwertInBrlmode.Name = "CB_UseQwertInBrlmode"
        Me.CB_UseQwertInBrlmode.Size = New System.Drawing.Size(267, 20)
        Me.CB_UseQwertInBrlmode.TabIndex = 1
        Me.CB_UseQwertInBrlmode.Text = "use Qwert-keyboard in braillemode"
        '
        'CB_Autorepeat
        '
        Me.CB_Autorepeat.Location = New System.Drawing.Point(10, 125)
        Me.CB_Autorepeat.Name = "CB_Autorepeat"
        Me.CB_Autorepeat.Size = New System.Drawing.Size(290, 20)
        Me.CB_Autorepeat.TabIndex = 9
        Me.CB_Autorepeat.Text = "Autorepeat for Qwert-keyboard"
        '
        'L_AutoRepeatInitialDelay
        '
        Me.L_AutoRepeatInitialDelay.Location = New System.Drawing.Point(10, 141)
        Me.L_AutoRepeatInitialDelay.Name = "L_AutoRepeatInitialDelay"
        Me.L_AutoRepeatInitialDelay.Size = New System.Drawing.Size(80, 20)
        Me.L_AutoRepeatInitialDelay.Text = "initial delay"
        '
        'TB_AutoRepeatInitialDelay
        '
        Me.TB_AutoRepeatInitialDelay.Location = New System.Drawing.Point(87, 141)
        Me.TB_AutoRepeatInitialDelay.Name = "TB_AutoRepeatInitialDelay"
        Me.TB_AutoRepeatInitialDelay.NumericEntry = True
        Me.TB_AutoRepeatInitialDelay.Size = New System.Drawing.Size(56, 23)
        Me.TB_AutoRepeatInitialDelay.TabIndex = 11
        '
        'L_AutoRepeatRate
        '
        Me.L_AutoRepeatRate.Location = New System.Drawing.Point(159, 141)
        Me.L_AutoRepeatRate.Name = "L_AutoRepeatRate"
        Me.L_AutoRepeatRate.Size = New System.Drawing.Size(76, 20)
        Me.L_AutoRepeatRate.Text = "repeat rate"
        '
        'TB_AutoRepeatRate
        '
        Me.TB_AutoRepeatRate.Location = New System.Drawing.Point(241, 141)
        Me.TB_AutoRepeatRate.Name = "TB_AutoRepeatRate"
        Me.TB_AutoRepeatRate.NumericEntry = True
        Me.TB_AutoRepeatRate.Size = New System.Drawing.Size(59, 23)
        Me.TB_AutoRepeatRate.TabIndex = 13
        '
        'CB_CapsLockBeep
        '
        Me.CB_CapsLockBeep.Location = New System.Drawing.Point(10, 68)
        Me.CB_CapsLockBeep.Name = "CB_CapsLockBeep"
        Me.CB_CapsLockBeep.Size = New System.Drawing.Size(124, 20)
        Me.CB_CapsLockBeep.TabIndex = 18
        Me.CB_CapsLockBeep.Text = "CapsLock Beep"
        '
        'L_KeyboardLayout
        '
        Me.L_KeyboardLayout.Location = New System.Drawing.Point(10, 176)
        Me.L_KeyboardLayout.Name = "L_KeyboardLayout"
        Me.L_KeyboardLayout.Size = New System.Drawing.Size(124, 20)
        Me.L_KeyboardLayout.Text = "keyboard-layout"
        '
        'LB_KeyboardLayout
        '
        Me.LB_KeyboardLayout.Location = New System.Drawing.Point(140, 176)
        Me.LB_KeyboardLayout.Name = "LB_KeyboardLayout"
        Me.LB_KeyboardLayout.Size = New System.Drawing.Size(160, 34)
        Me.LB_KeyboardLayout.TabIndex = 24
        '
        'BT_OneHandSettings
        '
        Me.BT_OneHandSettings.Location = New System.Drawing.Point(241, 35)
        Me.BT_OneHandSettings.Name = "BT_OneHandSettings"
        Me.BT_OneHandSettings.Size = New System.Drawing.Size(70, 20)
        Me.BT_OneHandSettings.TabIndex = 40
        Me.BT_OneHandSettings.Text = "one-hand settings"
        '
        'CB_OneHand
        '
        Me.CB_OneHand.Location = New System.Drawing.Point(148, 35)
        Me.CB_OneHand.Name = "CB_OneHand"
        Me.CB_OneHand.Size = New System.Drawing.Size(87, 20)
        Me.CB_OneHand.TabIndex = 39
        Me.CB_OneHand.Text = "one-hand mode"
        '
        'L_AutoScrollInterval
        '
        Me.L_AutoScrollInterval.Location = New System.Drawing.Point(10, 254)
        Me.L_AutoScrollInterval.Name = "L_AutoScrollInterval"
        Me.L_AutoScrollInterval.Size = New System.Drawing.Size(124, 20)
        Me.L_AutoScrollInterval.Text = "interval (ms)"
        '
        'CB_Autoscroll
        '
        Me.CB_Autoscroll.Location = New System.Drawing.Point(10, 231)
        Me.CB_Autoscroll.Name = "CB_Autoscroll"
        Me.CB_Autoscroll.Size = New System.Drawing.Size(290, 20)
        Me.CB_Autoscroll.TabIndex = 56
        Me.CB_Autoscroll.Text = "Autoscroll"
        '
        'TB_AutoScrollInterval
        '
        Me.TB_AutoScrollInterval.Location = New System.Drawing.Point(140, 254)
        Me.TB_AutoScrollInterval.Name = "TB_AutoScrollInterval"
        Me.TB_AutoScrollInterval.NumericEntry = True
        Me.TB_AutoScrollInterval.Size = New System.Drawing.Size(160, 23)
        Me.TB_AutoScrollInterval.TabIndex = 57
        '
        'KeyboardSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(412, 374)
        Me.ControlBox = False
        Me.Controls.Add(Me.TB_AutoScrollInterval)
        Me.Controls.Add(Me.L_AutoScrollInterval)
        Me.Controls.Add(Me.CB_Autoscroll)
        Me.Controls.Add(Me.BT_OneHandSettings)
        Me.Controls.Add(Me.CB_OneHand)
        Me.Controls.Add(Me.LB_KeyboardLayout)
        Me.Controls.Add(Me.L_KeyboardLayout)
        Me.Controls.Add(Me.CB_CapsLockBeep)
        Me.Controls.Add(Me.TB_AutoRepeatRate)
        Me.Controls.Add(Me.L_AutoRepeatRate)
        Me.Controls.Add(Me.TB_AutoRepeatInitialDelay)
        Me.Controls.Add(Me.L_AutoRepeatInitialDelay)
        Me.Controls.Add(Me.CB_Autorepeat)
        Me.Controls.Add(Me.CB_UseQwertInBrlmode)
        Me.Controls.Add(Me.LB_DeleteEcho)
        Me.Controls.Add(Me.LB_KeyboardEcho)
        Me.Controls.Add(Me.L_DeleteEcho)
        Me.Controls.Add(Me.L_KeyboardEcho)
        Me.Controls.Add(Me.CB_SpeedInput)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_B8_IsCarriageReturn)
        Me.Controls.Add(Me.CB_B7_IsBackspace)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "KeyboardSettings"
        Me.Text = "keyboard settings"
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class MenuPresentation
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CB_ShowScDevice As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ShowScBraille As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ShowScDisp As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ShowScQwert As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CB_ShowScDevice = New System.Windows.Forms.CheckBox
        Me.CB_ShowScBraille = New System.Windows.Forms.CheckBox
        Me.CB_ShowScDisp = New System.Windows.Forms.CheckBox
        Me.CB_ShowScQwert = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'CB_ShowScDevice
        '
        Me.CB_ShowScDevice.Location = New System.Drawing.Point(8, 24)
        Me.CB_ShowScDevice.Name = "CB_ShowScDevice"
        Me.CB_ShowScDevice.Size = New System.Drawing.Size(250, 20)
        Me.CB_ShowScDevice.TabIndex = 5
        Me.CB_ShowScDevice.Text = "device-key shortcuts"
        '
        'CB_ShowScBraille
        '
        Me.CB_ShowScBraille.Location = New System.Drawing.Point(8, 50)
        Me.CB_ShowScBraille.Name = "CB_ShowScBraille"
        Me.CB_ShowScBraille.Size = New System.Drawing.Size(250, 20)
        Me.CB_ShowScBraille.TabIndex = 4
        Me.CB_ShowScBraille.Text = "braille-key shortcuts"
        '
        'CB_ShowScDisp
        '
        Me.CB_ShowScDisp.Location = New System.Drawing.Point(8, 76)
        Me.CB_ShowScDisp.Name = "CB_ShowScDisp"
        Me.CB_ShowScDisp.Size = New System.Drawing.Size(250, 20)
        Me.CB_ShowScDisp.TabIndex = 3
        Me.CB_ShowScDisp.Text = "display-key shortcuts"
        '
        'CB_ShowScQwert
        '
        Me.CB_ShowScQwert.Location = New System.Drawing.Point(8, 102)
        Me.CB_ShowScQwert.Name = "CB_ShowScQwert"
        Me.CB_ShowScQwert.Size = New System.Drawing.Size(250, 20)
        Me.CB_ShowScQwert.TabIndex = 2
        Me.CB_ShowScQwert.Text = "qwerty-key shortcuts"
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
        'MenuPresentation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_ShowScQwert)
        Me.Controls.Add(Me.CB_ShowScDisp)
        Me.Controls.Add(Me.CB_ShowScBraille)
        Me.Controls.Add(Me.CB_ShowScDevice)
        Me.Name = "MenuPresentation"
        Me.Text = "menu shortcuts"
        Me.ResumeLayout(False)

    End Sub

End Class

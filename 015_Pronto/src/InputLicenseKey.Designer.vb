Partial Class InputLicenseKey
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Key As System.Windows.Forms.Label
    Friend WithEvents TB_Key As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Key = New System.Windows.Forms.Label
        Me.TB_Key = New Pronto.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Key
        '
        Me.L_Key.Location = New System.Drawing.Point(8, 24)
        Me.L_Key.Name = "L_Key"
        Me.L_Key.Size = New System.Drawing.Size(258, 20)
        Me.L_Key.Text = "license key:"
        '
        'TB_Key
        '
        Me.TB_Key.Location = New System.Drawing.Point(8, 46)
        Me.TB_Key.Name = "TB_Key"
        Me.TB_Key.Size = New System.Drawing.Size(258, 23)
        Me.TB_Key.TabIndex = 2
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
        'InputLicenseKey
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Key)
        Me.Controls.Add(Me.L_Key)
        Me.Name = "InputLicenseKey"
        Me.Text = "license key"
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class Grade2Input
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Text As System.Windows.Forms.Label
    Friend WithEvents TB_Text As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Text = New System.Windows.Forms.Label
        Me.TB_Text = New Pronto.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Text
        '
        Me.L_Text.Location = New System.Drawing.Point(8, 24)
        Me.L_Text.Name = "L_Text"
        Me.L_Text.Size = New System.Drawing.Size(100, 20)
        Me.L_Text.Text = "&text:"
        '
        'TB_Text
        '
        Me.TB_Text.Location = New System.Drawing.Point(122, 24)
        Me.TB_Text.Name = "TB_Text"
        Me.TB_Text.Size = New System.Drawing.Size(144, 23)
        Me.TB_Text.TabIndex = 2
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
        'Grade2Input
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Text)
        Me.Controls.Add(Me.L_Text)
        Me.Name = "Grade2Input"
        Me.Text = "grade 2 input"
        Me.ResumeLayout(False)

    End Sub

End Class

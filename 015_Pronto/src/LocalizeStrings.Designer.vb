Partial Class LocalizeStrings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Objects As System.Windows.Forms.Label
    Friend WithEvents LB_Objects As Pronto.Controls.ListBox
    Friend WithEvents L_Strings As System.Windows.Forms.Label
    Friend WithEvents LB_Strings As Pronto.Controls.ListBox
    Friend WithEvents L_Text As System.Windows.Forms.Label
    Friend WithEvents TB_Text As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Objects = New System.Windows.Forms.Label
        Me.LB_Objects = New Pronto.Controls.ListBox
        Me.L_Strings = New System.Windows.Forms.Label
        Me.LB_Strings = New Pronto.Controls.ListBox
        Me.L_Text = New System.Windows.Forms.Label
        Me.TB_Text = New Pronto.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Objects
        '
        Me.L_Objects.Location = New System.Drawing.Point(8, 4)
        Me.L_Objects.Name = "L_Objects"
        Me.L_Objects.Size = New System.Drawing.Size(100, 20)
        Me.L_Objects.Text = "&objects:"
        '
        'LB_Objects
        '
        Me.LB_Objects.Location = New System.Drawing.Point(122, 4)
        Me.LB_Objects.Name = "LB_Objects"
        Me.LB_Objects.Size = New System.Drawing.Size(144, 40)
        Me.LB_Objects.TabIndex = 4
        '
        'L_Strings
        '
        Me.L_Strings.Location = New System.Drawing.Point(8, 48)
        Me.L_Strings.Name = "L_Strings"
        Me.L_Strings.Size = New System.Drawing.Size(100, 20)
        Me.L_Strings.Text = "&strings:"
        '
        'LB_Strings
        '
        Me.LB_Strings.Location = New System.Drawing.Point(122, 48)
        Me.LB_Strings.Name = "LB_Strings"
        Me.LB_Strings.Size = New System.Drawing.Size(144, 60)
        Me.LB_Strings.TabIndex = 3
        '
        'L_Text
        '
        Me.L_Text.Location = New System.Drawing.Point(8, 112)
        Me.L_Text.Name = "L_Text"
        Me.L_Text.Size = New System.Drawing.Size(100, 20)
        Me.L_Text.Text = "&text:"
        '
        'TB_Text
        '
        Me.TB_Text.Location = New System.Drawing.Point(122, 112)
        Me.TB_Text.Name = "TB_Text"
        Me.TB_Text.Size = New System.Drawing.Size(144, 23)
        Me.TB_Text.TabIndex = 2
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 160)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 160)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'LocalizeStrings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Text)
        Me.Controls.Add(Me.L_Text)
        Me.Controls.Add(Me.LB_Strings)
        Me.Controls.Add(Me.L_Strings)
        Me.Controls.Add(Me.LB_Objects)
        Me.Controls.Add(Me.L_Objects)
        Me.Name = "LocalizeStrings"
        Me.Text = "localize strings"
        Me.ResumeLayout(False)

    End Sub

End Class

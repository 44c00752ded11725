Partial Class BrailleCursor
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Dots As System.Windows.Forms.Label
    Friend WithEvents CB_Inverted As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Blinking As System.Windows.Forms.CheckBox
    Friend WithEvents TB_Interval As Pronto.Controls.TextBox
    Friend WithEvents L_Interval As System.Windows.Forms.Label
    Friend WithEvents TB_Dots As Pronto.Controls.TextBox

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Dots = New System.Windows.Forms.Label
        Me.TB_Dots = New Pronto.Controls.TextBox
        Me.CB_Inverted = New System.Windows.Forms.CheckBox
        Me.CB_Blinking = New System.Windows.Forms.CheckBox
        Me.TB_Interval = New Pronto.Controls.TextBox
        Me.L_Interval = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 150)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 7
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 150)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 6
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Dots
        '
        Me.L_Dots.Location = New System.Drawing.Point(8, 24)
        Me.L_Dots.Name = "L_Dots"
        Me.L_Dots.Size = New System.Drawing.Size(100, 20)
        Me.L_Dots.Text = "&Dots:"
        '
        'TB_Dots
        '
        Me.TB_Dots.Location = New System.Drawing.Point(122, 24)
        Me.TB_Dots.Name = "TB_Dots"
        Me.TB_Dots.Size = New System.Drawing.Size(100, 23)
        Me.TB_Dots.TabIndex = 4
        '
        'CB_Inverted
        '
        Me.CB_Inverted.Location = New System.Drawing.Point(8, 53)
        Me.CB_Inverted.Name = "CB_Inverted"
        Me.CB_Inverted.Size = New System.Drawing.Size(200, 20)
        Me.CB_Inverted.TabIndex = 3
        Me.CB_Inverted.Text = "inverted instead of added"
        '
        'CB_Blinking
        '
        Me.CB_Blinking.Location = New System.Drawing.Point(8, 90)
        Me.CB_Blinking.Name = "CB_Blinking"
        Me.CB_Blinking.Size = New System.Drawing.Size(200, 20)
        Me.CB_Blinking.TabIndex = 2
        Me.CB_Blinking.Text = "blinking"
        '
        'TB_Interval
        '
        Me.TB_Interval.Location = New System.Drawing.Point(122, 117)
        Me.TB_Interval.Name = "TB_Interval"
        Me.TB_Interval.Size = New System.Drawing.Size(100, 23)
        Me.TB_Interval.TabIndex = 0
        '
        'L_Interval
        '
        Me.L_Interval.Location = New System.Drawing.Point(8, 117)
        Me.L_Interval.Name = "L_Interval"
        Me.L_Interval.Size = New System.Drawing.Size(100, 20)
        Me.L_Interval.Text = "interval(ms):"
        '
        'BrailleCursor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.TB_Interval)
        Me.Controls.Add(Me.L_Interval)
        Me.Controls.Add(Me.CB_Blinking)
        Me.Controls.Add(Me.CB_Inverted)
        Me.Controls.Add(Me.TB_Dots)
        Me.Controls.Add(Me.L_Dots)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "BrailleCursor"
        Me.Text = "Braille-Cursor"
        Me.ResumeLayout(False)

    End Sub

End Class

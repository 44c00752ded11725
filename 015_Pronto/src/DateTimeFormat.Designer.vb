Partial Class DateTimeFormat
    Inherits System.Windows.Forms.Form

    Friend WithEvents TB_LongTimePattern As Pronto.Controls.TextBox
    Friend WithEvents TB_ShortTimePattern As Pronto.Controls.TextBox
    Friend WithEvents L_LongTimePattern As System.Windows.Forms.Label
    Friend WithEvents L_ShortTimePattern As System.Windows.Forms.Label
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_SetDefaults As System.Windows.Forms.Button
    Friend WithEvents TB_LongDatePattern As Pronto.Controls.TextBox
    Friend WithEvents TB_ShortDatePattern As Pronto.Controls.TextBox
    Friend WithEvents L_LongDatePattern As System.Windows.Forms.Label
    Friend WithEvents L_ShortDatePattern As System.Windows.Forms.Label
    Friend WithEvents TB_TinyDatePattern As Pronto.Controls.TextBox
    Friend WithEvents L_TinyDatePattern As System.Windows.Forms.Label
    Friend WithEvents CB_UseLongDatePattern As System.Windows.Forms.CheckBox
    Friend WithEvents CB_UseLongTimePattern As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.L_LongTimePattern = New System.Windows.Forms.Label
        Me.L_ShortTimePattern = New System.Windows.Forms.Label
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.CB_UseLongTimePattern = New System.Windows.Forms.CheckBox
        Me.BT_SetDefaults = New System.Windows.Forms.Button
        Me.L_LongDatePattern = New System.Windows.Forms.Label
        Me.L_ShortDatePattern = New System.Windows.Forms.Label
        Me.TB_LongDatePattern = New Pronto.Controls.TextBox
        Me.TB_ShortDatePattern = New Pronto.Controls.TextBox
        Me.TB_LongTimePattern = New Pronto.Controls.TextBox
        Me.TB_ShortTimePattern = New Pronto.Controls.TextBox
        Me.TB_TinyDatePattern = New Pronto.Controls.TextBox
        Me.L_TinyDatePattern = New System.Windows.Forms.Label
        Me.CB_UseLongDatePattern = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'L_LongTimePattern
        '
        Me.L_LongTimePattern.Location = New System.Drawing.Point(12, 92)
        Me.L_LongTimePattern.Name = "L_LongTimePattern"
        Me.L_LongTimePattern.Size = New System.Drawing.Size(138, 20)
        Me.L_LongTimePattern.Text = "long time pattern"
        '
        'L_ShortTimePattern
        '
        Me.L_ShortTimePattern.Location = New System.Drawing.Point(12, 69)
        Me.L_ShortTimePattern.Name = "L_ShortTimePattern"
        Me.L_ShortTimePattern.Size = New System.Drawing.Size(138, 20)
        Me.L_ShortTimePattern.Text = "short time pattern"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(204, 160)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 12
        Me.BT_Cancel.Text = "cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(124, 160)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 13
        Me.BT_OK.Text = "OK"
        '
        'CB_UseLongTimePattern
        '
        Me.CB_UseLongTimePattern.Location = New System.Drawing.Point(12, 136)
        Me.CB_UseLongTimePattern.Name = "CB_UseLongTimePattern"
        Me.CB_UseLongTimePattern.Size = New System.Drawing.Size(269, 20)
        Me.CB_UseLongTimePattern.TabIndex = 14
        Me.CB_UseLongTimePattern.Text = "use Long Timepattern for S4"
        '
        'BT_SetDefaults
        '
        Me.BT_SetDefaults.Location = New System.Drawing.Point(3, 160)
        Me.BT_SetDefaults.Name = "BT_SetDefaults"
        Me.BT_SetDefaults.Size = New System.Drawing.Size(115, 20)
        Me.BT_SetDefaults.TabIndex = 17
        Me.BT_SetDefaults.Text = "Set To Defaults"
        '
        'L_LongDatePattern
        '
        Me.L_LongDatePattern.Location = New System.Drawing.Point(12, 46)
        Me.L_LongDatePattern.Name = "L_LongDatePattern"
        Me.L_LongDatePattern.Size = New System.Drawing.Size(138, 20)
        Me.L_LongDatePattern.Text = "long date pattern"
        '
        'L_ShortDatePattern
        '
        Me.L_ShortDatePattern.Location = New System.Drawing.Point(12, 23)
        Me.L_ShortDatePattern.Name = "L_ShortDatePattern"
        Me.L_ShortDatePattern.Size = New System.Drawing.Size(138, 20)
        Me.L_ShortDatePattern.Text = "short date pattern"
        '
        'TB_LongDatePattern
        '
        Me.TB_LongDatePattern.Location = New System.Drawing.Point(156, 46)
        Me.TB_LongDatePattern.Name = "TB_LongDatePattern"
        Me.TB_LongDatePattern.NumericEntry = True
        Me.TB_LongDatePattern.Size = New System.Drawing.Size(125, 23)
        Me.TB_LongDatePattern.TabIndex = 20
        '
        'TB_ShortDatePattern
        '
        Me.TB_ShortDatePattern.Location = New System.Drawing.Point(156, 23)
        Me.TB_ShortDatePattern.Name = "TB_ShortDatePattern"
        Me.TB_ShortDatePattern.NumericEntry = True
        Me.TB_ShortDatePattern.Size = New System.Drawing.Size(125, 23)
        Me.TB_ShortDatePattern.TabIndex = 21
        '
        'TB_LongTimePattern
        '
        Me.TB_LongTimePattern.Location = New System.Drawing.Point(156, 92)
        Me.TB_LongTimePattern.Name = "TB_LongTimePattern"
        Me.TB_LongTimePattern.NumericEntry = True
        Me.TB_LongTimePattern.Size = New System.Drawing.Size(125, 23)
        Me.TB_LongTimePattern.TabIndex = 8
        '
        'TB_ShortTimePattern
        '
        Me.TB_ShortTimePattern.Location = New System.Drawing.Point(156, 69)
        Me.TB_ShortTimePattern.Name = "TB_ShortTimePattern"
        Me.TB_ShortTimePattern.NumericEntry = True
        Me.TB_ShortTimePattern.Size = New System.Drawing.Size(125, 23)
        Me.TB_ShortTimePattern.TabIndex = 9
        '
        'TB_TinyDatePattern
        '
        Me.TB_TinyDatePattern.Location = New System.Drawing.Point(156, 0)
        Me.TB_TinyDatePattern.Name = "TB_TinyDatePattern"
        Me.TB_TinyDatePattern.NumericEntry = True
        Me.TB_TinyDatePattern.Size = New System.Drawing.Size(125, 23)
        Me.TB_TinyDatePattern.TabIndex = 25
        '
        'L_TinyDatePattern
        '
        Me.L_TinyDatePattern.Location = New System.Drawing.Point(12, 0)
        Me.L_TinyDatePattern.Name = "L_TinyDatePattern"
        Me.L_TinyDatePattern.Size = New System.Drawing.Size(138, 20)
        Me.L_TinyDatePattern.Text = "tiny date pattern"
        '
        'CB_UseLongDatePattern
        '
        Me.CB_UseLongDatePattern.Location = New System.Drawing.Point(12, 119)
        Me.CB_UseLongDatePattern.Name = "CB_UseLongDatePattern"
        Me.CB_UseLongDatePattern.Size = New System.Drawing.Size(269, 20)
        Me.CB_UseLongDatePattern.TabIndex = 27
        Me.CB_UseLongDatePattern.Text = "use Long Datepattern for S4"
        '
        'DateTimeFormat
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(288, 202)
        Me.Controls.Add(Me.CB_UseLongDatePattern)
        Me.Controls.Add(Me.TB_TinyDatePattern)
        Me.Controls.Add(Me.L_TinyDatePattern)
        Me.Controls.Add(Me.TB_LongDatePattern)
        Me.Controls.Add(Me.TB_ShortDatePattern)
        Me.Controls.Add(Me.L_LongDatePattern)
        Me.Controls.Add(Me.L_ShortDatePattern)
        Me.Controls.Add(Me.BT_SetDefaults)
        Me.Controls.Add(Me.CB_UseLongTimePattern)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_LongTimePattern)
        Me.Controls.Add(Me.TB_ShortTimePattern)
        Me.Controls.Add(Me.L_LongTimePattern)
        Me.Controls.Add(Me.L_ShortTimePattern)
        Me.Name = "DateTimeFormat"
        Me.Text = "Time Pattern"
        Me.ResumeLayout(False)

    End Sub
End Class

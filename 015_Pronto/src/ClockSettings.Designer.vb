Imports Pronto.Controls

Partial Class ClockSettings

    Friend WithEvents L_Date As System.Windows.Forms.Label
    Friend WithEvents L_Time As System.Windows.Forms.Label
    Friend WithEvents TB_Date As TextBox
    Friend WithEvents TB_Time As TextBox
    Friend WithEvents L_TimeZone As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BT_DateTimePattern As System.Windows.Forms.Button
    Friend WithEvents LB_TimeZone As System.Windows.Forms.ListBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Date = New System.Windows.Forms.Label
        Me.L_Time = New System.Windows.Forms.Label
        Me.LB_TimeZone = New System.Windows.Forms.ListBox
        Me.L_TimeZone = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.TB_Time = New Controls.TextBox
        Me.TB_Date = New Controls.TextBox
        Me.BT_DateTimePattern = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Date
        '
        Me.L_Date.Location = New System.Drawing.Point(5, 3)
        Me.L_Date.Name = "L_Date"
        Me.L_Date.Size = New System.Drawing.Size(100, 20)
        Me.L_Date.Text = "date:"
        '
        'L_Time
        '
        Me.L_Time.Location = New System.Drawing.Point(5, 28)
        Me.L_Time.Name = "L_Time"
        Me.L_Time.Size = New System.Drawing.Size(100, 20)
        Me.L_Time.Text = "time:"
        '
        'LB_TimeZone
        '
        Me.LB_TimeZone.Location = New System.Drawing.Point(5, 95)
        Me.LB_TimeZone.Name = "LB_TimeZone"
        Me.LB_TimeZone.Size = New System.Drawing.Size(248, 66)
        Me.LB_TimeZone.TabIndex = 3
        '
        'L_TimeZone
        '
        Me.L_TimeZone.Location = New System.Drawing.Point(5, 75)
        Me.L_TimeZone.Name = "L_TimeZone"
        Me.L_TimeZone.Size = New System.Drawing.Size(100, 20)
        Me.L_TimeZone.Text = "TimeZone:"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(40, 167)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(150, 167)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'TB_Time
        '
        Me.TB_Time.Location = New System.Drawing.Point(100, 28)
        Me.TB_Time.Name = "TB_Time"
        Me.TB_Time.NumericEntry = True
        Me.TB_Time.Size = New System.Drawing.Size(125, 23)
        Me.TB_Time.TabIndex = 4
        '
        'TB_Date
        '
        Me.TB_Date.Location = New System.Drawing.Point(100, 3)
        Me.TB_Date.Name = "TB_Date"
        Me.TB_Date.NumericEntry = True
        Me.TB_Date.Size = New System.Drawing.Size(125, 23)
        Me.TB_Date.TabIndex = 5
        '
        'BT_DateTimePattern
        '
        Me.BT_DateTimePattern.Location = New System.Drawing.Point(5, 54)
        Me.BT_DateTimePattern.Name = "BT_DateTimePattern"
        Me.BT_DateTimePattern.Size = New System.Drawing.Size(220, 20)
        Me.BT_DateTimePattern.TabIndex = 8
        Me.BT_DateTimePattern.Text = "edit Date- and TimePattern"
        '
        'ClockSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(638, 455)
        Me.Controls.Add(Me.BT_DateTimePattern)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.L_TimeZone)
        Me.Controls.Add(Me.LB_TimeZone)
        Me.Controls.Add(Me.TB_Time)
        Me.Controls.Add(Me.TB_Date)
        Me.Controls.Add(Me.L_Time)
        Me.Controls.Add(Me.L_Date)
        Me.Name = "ClockSettings"
        Me.Text = "Clock Settings"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class

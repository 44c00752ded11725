Partial Class AutoSuspendSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_AutoSuspend As System.Windows.Forms.Label
    Friend WithEvents TB_AutoSuspend As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents CB_EnableAutoSuspend As System.Windows.Forms.CheckBox
    Friend WithEvents CB_BeepBeforeSuspend As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_AutoSuspend = New System.Windows.Forms.Label
        Me.TB_AutoSuspend = New Pronto.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.CB_EnableAutoSuspend = New System.Windows.Forms.CheckBox
        Me.CB_BeepBeforeSuspend = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'L_AutoSuspend
        '
        Me.L_AutoSuspend.Location = New System.Drawing.Point(8, 72)
        Me.L_AutoSuspend.Name = "L_AutoSuspend"
        Me.L_AutoSuspend.Size = New System.Drawing.Size(160, 20)
        Me.L_AutoSuspend.Text = "AutoSuspend-time"
        '
        'TB_AutoSuspend
        '
        Me.TB_AutoSuspend.Location = New System.Drawing.Point(176, 72)
        Me.TB_AutoSuspend.Name = "TB_AutoSuspend"
        Me.TB_AutoSuspend.Size = New System.Drawing.Size(100, 20)
        Me.TB_AutoSuspend.TabIndex = 4
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(32, 160)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 3
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(136, 160)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 2
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_EnableAutoSuspend
        '
        Me.CB_EnableAutoSuspend.Location = New System.Drawing.Point(16, 32)
        Me.CB_EnableAutoSuspend.Name = "CB_EnableAutoSuspend"
        Me.CB_EnableAutoSuspend.Size = New System.Drawing.Size(256, 20)
        Me.CB_EnableAutoSuspend.TabIndex = 1
        Me.CB_EnableAutoSuspend.Text = "&enable autosuspend"
        '
        'CB_BeepBeforeSuspend
        '
        Me.CB_BeepBeforeSuspend.Location = New System.Drawing.Point(16, 109)
        Me.CB_BeepBeforeSuspend.Name = "CB_BeepBeforeSuspend"
        Me.CB_BeepBeforeSuspend.Size = New System.Drawing.Size(256, 20)
        Me.CB_BeepBeforeSuspend.TabIndex = 0
        Me.CB_BeepBeforeSuspend.Text = "&beep before suspend"
        '
        'AutoSuspendSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(290, 213)
        Me.Controls.Add(Me.CB_BeepBeforeSuspend)
        Me.Controls.Add(Me.CB_EnableAutoSuspend)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_AutoSuspend)
        Me.Controls.Add(Me.L_AutoSuspend)
        Me.Name = "AutoSuspendSettings"
        Me.Text = "AutoSuspend"
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class ProntoTimer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents L_Duration As System.Windows.Forms.Label
    Friend WithEvents TB_Duration As Pronto.Controls.TextBox
    Friend WithEvents BT_Start As System.Windows.Forms.Button
    Friend WithEvents BT_Stop As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents L_TimeElapsed As System.Windows.Forms.Label
    Friend WithEvents TB_TimeElapsed As Pronto.Controls.TextBox
    Friend WithEvents TB_TimeRemaining As Pronto.Controls.TextBox
    Friend WithEvents L_TimeRemaining As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.L_TimeElapsed = New System.Windows.Forms.Label
        Me.TB_TimeElapsed = New Pronto.Controls.TextBox
        Me.L_Duration = New System.Windows.Forms.Label
        Me.TB_Duration = New Pronto.Controls.TextBox
        Me.BT_Start = New System.Windows.Forms.Button
        Me.BT_Stop = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.TB_TimeRemaining = New Pronto.Controls.TextBox
        Me.L_TimeRemaining = New System.Windows.Forms.Label
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(20, 150)
        Me.BT_OK.Size = New System.Drawing.Size(75, 20)
        Me.BT_OK.Text = "OK"
        '
        'L_TimeElapsed
        '
        Me.L_TimeElapsed.Location = New System.Drawing.Point(20, 20)
        Me.L_TimeElapsed.Text = "Time:"
        '
        'TB_TimeElapsed
        '
        Me.TB_TimeElapsed.Location = New System.Drawing.Point(120, 20)
        Me.TB_TimeElapsed.ReadOnly = True
        Me.TB_TimeElapsed.Text = ""
        '
        'L_Duration
        '
        Me.L_Duration.Location = New System.Drawing.Point(20, 80)
        Me.L_Duration.Text = "Duration:"
        '
        'TB_Duration
        '
        Me.TB_Duration.Location = New System.Drawing.Point(120, 80)
        Me.TB_Duration.Text = ""
        '
        'BT_Start
        '
        Me.BT_Start.Location = New System.Drawing.Point(20, 120)
        Me.BT_Start.Size = New System.Drawing.Size(75, 20)
        Me.BT_Start.Text = "start"
        '
        'BT_Stop
        '
        Me.BT_Stop.Location = New System.Drawing.Point(105, 120)
        Me.BT_Stop.Size = New System.Drawing.Size(75, 20)
        Me.BT_Stop.Text = "stop"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(105, 150)
        Me.BT_Cancel.Size = New System.Drawing.Size(75, 20)
        Me.BT_Cancel.Text = "cancel"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'TB_TimeRemaining
        '
        Me.TB_TimeRemaining.Location = New System.Drawing.Point(120, 50)
        Me.TB_TimeRemaining.ReadOnly = True
        Me.TB_TimeRemaining.Text = ""
        '
        'L_TimeRemaining
        '
        Me.L_TimeRemaining.Location = New System.Drawing.Point(20, 50)
        Me.L_TimeRemaining.Text = "Rest:"
        '
        'ProntoTimer
        '
        Me.ClientSize = New System.Drawing.Size(314, 206)
        Me.Controls.Add(Me.TB_TimeRemaining)
        Me.Controls.Add(Me.L_TimeRemaining)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_Stop)
        Me.Controls.Add(Me.BT_Start)
        Me.Controls.Add(Me.TB_Duration)
        Me.Controls.Add(Me.L_Duration)
        Me.Controls.Add(Me.TB_TimeElapsed)
        Me.Controls.Add(Me.L_TimeElapsed)
        Me.Controls.Add(Me.BT_OK)
        Me.Text = "Timer"

    End Sub

End Class

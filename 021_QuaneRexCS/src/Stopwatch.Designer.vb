Partial Class Stopwatch
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents L_Time As System.Windows.Forms.Label
    Friend WithEvents TB_Time As Pronto.Controls.TextBox
    Friend WithEvents BT_Resume As System.Windows.Forms.Button
    Friend WithEvents BT_Pause As System.Windows.Forms.Button
    Friend WithEvents BT_Stop As System.Windows.Forms.Button
    Friend WithEvents BT_Start As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Stopwatch As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Signals As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Start As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Pause As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Resume As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Stop As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Seconds As System.Windows.Forms.MenuItem
    Friend WithEvents MI_TenSeconds As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Minutes As System.Windows.Forms.MenuItem
    Friend WithEvents MI_NoSignal As System.Windows.Forms.MenuItem
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents MI_ShowStatus As System.Windows.Forms.MenuItem
    Friend WithEvents BT_ShowStatus As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Time = New System.Windows.Forms.Label
        Me.TB_Time = New Pronto.Controls.TextBox
        Me.BT_Resume = New System.Windows.Forms.Button
        Me.BT_Pause = New System.Windows.Forms.Button
        Me.BT_Stop = New System.Windows.Forms.Button
        Me.BT_Start = New System.Windows.Forms.Button
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MI_Stopwatch = New System.Windows.Forms.MenuItem
        Me.MI_Start = New System.Windows.Forms.MenuItem
        Me.MI_Pause = New System.Windows.Forms.MenuItem
        Me.MI_Resume = New System.Windows.Forms.MenuItem
        Me.MI_Stop = New System.Windows.Forms.MenuItem
        Me.MI_ShowStatus = New System.Windows.Forms.MenuItem
        Me.MI_Signals = New System.Windows.Forms.MenuItem
        Me.MI_Seconds = New System.Windows.Forms.MenuItem
        Me.MI_TenSeconds = New System.Windows.Forms.MenuItem
        Me.MI_Minutes = New System.Windows.Forms.MenuItem
        Me.MI_NoSignal = New System.Windows.Forms.MenuItem
        Me.BT_ShowStatus = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(88, 144)
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Time
        '
        Me.L_Time.Location = New System.Drawing.Point(16, 30)
        Me.L_Time.Text = "Time:"
        '
        'TB_Time
        '
        Me.TB_Time.Location = New System.Drawing.Point(128, 30)
        Me.TB_Time.ReadOnly = True
        Me.TB_Time.Size = New System.Drawing.Size(136, 20)
        Me.TB_Time.Text = ""
        '
        'BT_Resume
        '
        Me.BT_Resume.Location = New System.Drawing.Point(130, 65)
        Me.BT_Resume.Size = New System.Drawing.Size(60, 20)
        Me.BT_Resume.Text = "resume &p"
        '
        'BT_Pause
        '
        Me.BT_Pause.Location = New System.Drawing.Point(70, 65)
        Me.BT_Pause.Size = New System.Drawing.Size(60, 20)
        Me.BT_Pause.Text = "&pause"
        '
        'BT_Stop
        '
        Me.BT_Stop.Location = New System.Drawing.Point(210, 65)
        Me.BT_Stop.Size = New System.Drawing.Size(60, 20)
        Me.BT_Stop.Text = "st&op"
        '
        'BT_Start
        '
        Me.BT_Start.Location = New System.Drawing.Point(10, 65)
        Me.BT_Start.Size = New System.Drawing.Size(60, 20)
        Me.BT_Start.Text = "&start"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.MI_Stopwatch)
        Me.MenuItem1.MenuItems.Add(Me.MI_Signals)
        Me.MenuItem1.Text = "Menu"
        '
        'MI_Stopwatch
        '
        Me.MI_Stopwatch.MenuItems.Add(Me.MI_Start)
        Me.MI_Stopwatch.MenuItems.Add(Me.MI_Pause)
        Me.MI_Stopwatch.MenuItems.Add(Me.MI_Resume)
        Me.MI_Stopwatch.MenuItems.Add(Me.MI_Stop)
        Me.MI_Stopwatch.MenuItems.Add(Me.MI_ShowStatus)
        Me.MI_Stopwatch.Text = "&Stopwatch"
        '
        'MI_Start
        '
        Me.MI_Start.Text = "&Start B4{sc}B4"
        '
        'MI_Pause
        '
        Me.MI_Pause.Text = "&Pause B5{sc}B5"
        '
        'MI_Resume
        '
        Me.MI_Resume.Text = "&Resume B5{sc}B5"
        '
        'MI_Stop
        '
        Me.MI_Stop.Text = "St&op B6{sc}B6"
        '
        'MI_ShowStatus
        '
        Me.MI_ShowStatus.Text = "Show Stat&us B8{sc}B8"
        '
        'MI_Signals
        '
        Me.MI_Signals.MenuItems.Add(Me.MI_Seconds)
        Me.MI_Signals.MenuItems.Add(Me.MI_TenSeconds)
        Me.MI_Signals.MenuItems.Add(Me.MI_Minutes)
        Me.MI_Signals.MenuItems.Add(Me.MI_NoSignal)
        Me.MI_Signals.Text = "S&ignals"
        '
        'MI_Seconds
        '
        Me.MI_Seconds.Text = "second B1{sc}B1"
        '
        'MI_TenSeconds
        '
        Me.MI_TenSeconds.Text = "10-seconds B2{sc}B2"
        '
        'MI_Minutes
        '
        Me.MI_Minutes.Text = "minute B3{sc}B3"
        '
        'MI_NoSignal
        '
        Me.MI_NoSignal.Text = "no signal B7{sc}B7"
        '
        'BT_ShowStatus
        '
        Me.BT_ShowStatus.Location = New System.Drawing.Point(10, 100)
        Me.BT_ShowStatus.Size = New System.Drawing.Size(120, 20)
        Me.BT_ShowStatus.Text = "show status"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Stopwatch
        '
        Me.ClientSize = New System.Drawing.Size(282, 207)
        Me.Controls.Add(Me.BT_ShowStatus)
        Me.Controls.Add(Me.BT_Resume)
        Me.Controls.Add(Me.BT_Pause)
        Me.Controls.Add(Me.BT_Stop)
        Me.Controls.Add(Me.BT_Start)
        Me.Controls.Add(Me.TB_Time)
        Me.Controls.Add(Me.L_Time)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Menu = Me.MainMenu1
        Me.Text = "Stopwatch"

    End Sub

End Class

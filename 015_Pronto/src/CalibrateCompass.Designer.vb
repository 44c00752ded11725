Partial Class CalibrateCompass

    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Start As System.Windows.Forms.Button
    Friend WithEvents BT_Stop As System.Windows.Forms.Button
    Private WithEvents Timer1 As System.Windows.Forms.Timer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Start = New System.Windows.Forms.Button
        Me.BT_Stop = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.BT_OK.Location = New System.Drawing.Point(96, 168)
        Me.BT_OK.Text = "OK"
        Me.BT_Start.Location = New System.Drawing.Point(24, 24)
        Me.BT_Start.Size = New System.Drawing.Size(216, 20)
        Me.BT_Start.Text = "start calibration"
        Me.BT_Stop.Location = New System.Drawing.Point(24, 48)
        Me.BT_Stop.Size = New System.Drawing.Size(216, 20)
        Me.BT_Stop.Text = "stop calibration"
        Me.Timer1.Interval = 20
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Stop)
        Me.Controls.Add(Me.BT_Start)
        Me.Controls.Add(Me.BT_OK)
        Me.Text = "Calibrate Compass"

    End Sub

End Class

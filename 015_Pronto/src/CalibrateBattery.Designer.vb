Partial Class CalibrateBattery
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents TB_Info As Pronto.Controls.TextBox
    Friend WithEvents L_Info As System.Windows.Forms.Label
    Friend WithEvents BT_StartCal As System.Windows.Forms.Button
    Friend WithEvents CB_ACPower As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ChargeDone As System.Windows.Forms.CheckBox
    Friend WithEvents CB_BQ_CalRunning As System.Windows.Forms.CheckBox
    Private WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents CB_AdcCalibrated As System.Windows.Forms.CheckBox
    Friend WithEvents CB_DischargeInProgress As System.Windows.Forms.CheckBox
    Friend WithEvents CB_DischargeComplete As System.Windows.Forms.CheckBox
    Friend WithEvents CB_AccLearningInProgress As System.Windows.Forms.CheckBox
    Friend WithEvents CB_AccLearningComplete As System.Windows.Forms.CheckBox
    Friend WithEvents BT_StartAccLearning As System.Windows.Forms.Button
    Friend WithEvents BT_StopOrClearCalibration As System.Windows.Forms.Button
    Friend WithEvents BT_StopOrClearLearning As System.Windows.Forms.Button
    Friend WithEvents CB_BqCalibrated As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.TB_Info = New Pronto.Controls.TextBox()
        Me.L_Info = New System.Windows.Forms.Label()
        Me.BT_StartCal = New System.Windows.Forms.Button()
        Me.CB_ACPower = New System.Windows.Forms.CheckBox()
        Me.CB_ChargeDone = New System.Windows.Forms.CheckBox()
        Me.CB_BQ_CalRunning = New System.Windows.Forms.CheckBox()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.CB_AdcCalibrated = New System.Windows.Forms.CheckBox()
        Me.CB_BqCalibrated = New System.Windows.Forms.CheckBox()
        Me.CB_DischargeInProgress = New System.Windows.Forms.CheckBox()
        Me.CB_DischargeComplete = New System.Windows.Forms.CheckBox()
        Me.CB_AccLearningInProgress = New System.Windows.Forms.CheckBox()
        Me.CB_AccLearningComplete = New System.Windows.Forms.CheckBox()
        Me.BT_StartAccLearning = New System.Windows.Forms.Button()
        Me.BT_StopOrClearCalibration = New System.Windows.Forms.Button()
        Me.BT_StopOrClearLearning = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(243, 168)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(28, 20)
        Me.BT_OK.TabIndex = 8
        Me.BT_OK.Text = "OK"
        '
        'TB_Info
        '
        Me.TB_Info.Location = New System.Drawing.Point(120, 146)
        Me.TB_Info.Name = "TB_Info"
        Me.TB_Info.ReadOnly = True
        Me.TB_Info.Size = New System.Drawing.Size(136, 23)
        Me.TB_Info.TabIndex = 7
        '
        'L_Info
        '
        Me.L_Info.Location = New System.Drawing.Point(8, 146)
        Me.L_Info.Name = "L_Info"
        Me.L_Info.Size = New System.Drawing.Size(100, 20)
        Me.L_Info.Text = "info:"
        '
        'BT_StartCal
        '
        Me.BT_StartCal.Location = New System.Drawing.Point(16, 168)
        Me.BT_StartCal.Name = "BT_StartCal"
        Me.BT_StartCal.Size = New System.Drawing.Size(104, 20)
        Me.BT_StartCal.TabIndex = 5
        Me.BT_StartCal.Text = "start calibration"
        '
        'CB_ACPower
        '
        Me.CB_ACPower.Enabled = False
        Me.CB_ACPower.Location = New System.Drawing.Point(16, -2)
        Me.CB_ACPower.Name = "CB_ACPower"
        Me.CB_ACPower.Size = New System.Drawing.Size(160, 20)
        Me.CB_ACPower.TabIndex = 4
        Me.CB_ACPower.Text = "AC-Power"
        '
        'CB_ChargeDone
        '
        Me.CB_ChargeDone.Enabled = False
        Me.CB_ChargeDone.Location = New System.Drawing.Point(16, 12)
        Me.CB_ChargeDone.Name = "CB_ChargeDone"
        Me.CB_ChargeDone.Size = New System.Drawing.Size(168, 20)
        Me.CB_ChargeDone.TabIndex = 3
        Me.CB_ChargeDone.Text = "Charge Done"
        '
        'CB_BQ_CalRunning
        '
        Me.CB_BQ_CalRunning.Enabled = False
        Me.CB_BQ_CalRunning.Location = New System.Drawing.Point(16, 27)
        Me.CB_BQ_CalRunning.Name = "CB_BQ_CalRunning"
        Me.CB_BQ_CalRunning.Size = New System.Drawing.Size(176, 20)
        Me.CB_BQ_CalRunning.TabIndex = 2
        Me.CB_BQ_CalRunning.Text = "Calibration running"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'CB_AdcCalibrated
        '
        Me.CB_AdcCalibrated.Enabled = False
        Me.CB_AdcCalibrated.Location = New System.Drawing.Point(16, 42)
        Me.CB_AdcCalibrated.Name = "CB_AdcCalibrated"
        Me.CB_AdcCalibrated.Size = New System.Drawing.Size(176, 20)
        Me.CB_AdcCalibrated.TabIndex = 1
        Me.CB_AdcCalibrated.Text = "ADC calibrated"
        '
        'CB_BqCalibrated
        '
        Me.CB_BqCalibrated.Enabled = False
        Me.CB_BqCalibrated.Location = New System.Drawing.Point(16, 57)
        Me.CB_BqCalibrated.Name = "CB_BqCalibrated"
        Me.CB_BqCalibrated.Size = New System.Drawing.Size(176, 20)
        Me.CB_BqCalibrated.TabIndex = 0
        Me.CB_BqCalibrated.Text = "BQ calibrated"
        '
        'CB_DischargeInProgress
        '
        Me.CB_DischargeInProgress.Location = New System.Drawing.Point(16, 72)
        Me.CB_DischargeInProgress.Name = "CB_DischargeInProgress"
        Me.CB_DischargeInProgress.Size = New System.Drawing.Size(240, 20)
        Me.CB_DischargeInProgress.TabIndex = 9
        Me.CB_DischargeInProgress.Text = "discharge in progress"
        '
        'CB_DischargeComplete
        '
        Me.CB_DischargeComplete.Location = New System.Drawing.Point(16, 88)
        Me.CB_DischargeComplete.Name = "CB_DischargeComplete"
        Me.CB_DischargeComplete.Size = New System.Drawing.Size(240, 20)
        Me.CB_DischargeComplete.TabIndex = 10
        Me.CB_DischargeComplete.Text = "discharge complete"
        '
        'CB_AccLearningInProgress
        '
        Me.CB_AccLearningInProgress.Location = New System.Drawing.Point(16, 105)
        Me.CB_AccLearningInProgress.Name = "CB_AccLearningInProgress"
        Me.CB_AccLearningInProgress.Size = New System.Drawing.Size(240, 20)
        Me.CB_AccLearningInProgress.TabIndex = 11
        Me.CB_AccLearningInProgress.Text = "acc learning in progress"
        '
        'CB_AccLearningComplete
        '
        Me.CB_AccLearningComplete.Location = New System.Drawing.Point(16, 121)
        Me.CB_AccLearningComplete.Name = "CB_AccLearningComplete"
        Me.CB_AccLearningComplete.Size = New System.Drawing.Size(240, 20)
        Me.CB_AccLearningComplete.TabIndex = 12
        Me.CB_AccLearningComplete.Text = "acc learning complete"
        '
        'BT_StartAccLearning
        '
        Me.BT_StartAccLearning.Location = New System.Drawing.Point(120, 168)
        Me.BT_StartAccLearning.Name = "BT_StartAccLearning"
        Me.BT_StartAccLearning.Size = New System.Drawing.Size(124, 20)
        Me.BT_StartAccLearning.TabIndex = 13
        Me.BT_StartAccLearning.Text = "start accu-learning"
        '
        'BT_StopOrClearCalibration
        '
        Me.BT_StopOrClearCalibration.Location = New System.Drawing.Point(16, 195)
        Me.BT_StopOrClearCalibration.Name = "BT_StopOrClearCalibration"
        Me.BT_StopOrClearCalibration.Size = New System.Drawing.Size(104, 20)
        Me.BT_StopOrClearCalibration.TabIndex = 15
        Me.BT_StopOrClearCalibration.Text = "stop or clear calibration"
        '
        'BT_StopOrClearLearning
        '
        Me.BT_StopOrClearLearning.Location = New System.Drawing.Point(120, 195)
        Me.BT_StopOrClearLearning.Name = "BT_StopOrClearLearning"
        Me.BT_StopOrClearLearning.Size = New System.Drawing.Size(124, 20)
        Me.BT_StopOrClearLearning.TabIndex = 16
        Me.BT_StopOrClearLearning.Text = "stop or clear learning"
        '
        'CalibrateBattery
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 221)
        Me.Controls.Add(Me.BT_StopOrClearLearning)
        Me.Controls.Add(Me.BT_StopOrClearCalibration)
        Me.Controls.Add(Me.BT_StartAccLearning)
        Me.Controls.Add(Me.CB_AccLearningComplete)
        Me.Controls.Add(Me.CB_AccLearningInProgress)
        Me.Controls.Add(Me.CB_DischargeComplete)
        Me.Controls.Add(Me.CB_DischargeInProgress)
        Me.Controls.Add(Me.CB_BqCalibrated)
        Me.Controls.Add(Me.CB_AdcCalibrated)
        Me.Controls.Add(Me.CB_BQ_CalRunning)
        Me.Controls.Add(Me.CB_ChargeDone)
        Me.Controls.Add(Me.CB_ACPower)
        Me.Controls.Add(Me.BT_StartCal)
        Me.Controls.Add(Me.L_Info)
        Me.Controls.Add(Me.TB_Info)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "CalibrateBattery"
        Me.Text = "Calibrate Battery"
        Me.ResumeLayout(False)

    End Sub
End Class

' Shows the state of battery gauge calibration and of the battery learning process, which is a
' discharge step followed by a charge step, and lets the user start or stop each of them.
' UpdateStatus copies the PowerManagement flags into the checkboxes, picks one guidance message
' and decides which buttons are enabled. It runs from Show, after each start button, and on every
' Timer1 tick. Timer1 runs only between Activated and Deactivate, and it turns itself off once
' FormReader reports the form inactive. Config.EditLocalize makes the checkboxes editable and
' loosens the button rules.
Imports Pronto.ProntoLib2

Friend Class CalibrateBattery
    Inherits Form
    ''' <summary>
    ''' These English texts are the defaults; MyNew passes this instance to LocalizeStrings together
    ''' with MainMenu.xml.
    ''' </summary>
    Private Class CalibrateBattery_Strings
        Public AcPowerMissing As String = "AC-power is missing"
        Public ChargeNotCompleted As String = "charge completely before calibration!"
        Public ReadyForCalibration As String = "ready for calibration"
        Public CalibrationInProgress As String = "calibration is in progress"
        Public CalibrationFinished As String = "calibration finished"
        Public RemoveACPower As String = "please remove AC-power"
        Public ReadyForLearning As String = "ready for learning-process"
        Public LearningStep_1 As String = "learning step 1 (discharging)"
        Public LearningStep_2 As String = "learning step 2 (charging)"
        Public LearningFinished As String = "learning-process is finished"
    End Class
    Private str As CalibrateBattery_Strings
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' MyNew must run after InitializeComponent because it uses BT_OK and the localized
        ' controls.
        MyNew()
    End Sub
    Private WithEvents FormReader As FormReader
    Private Sub MyNew()
        str = New CalibrateBattery_Strings
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .LocalizeStrings(str, "MainMenu.xml", "")
            ' BT_OK is both the default and the cancel button, so Enter and Escape both hide the
            ' form.
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_OK)
        End With
    End Sub
    ''' <summary>
    ''' The status is refreshed as soon as the form appears instead of waiting for the first timer
    ''' tick.
    ''' </summary>
    Friend Shadows Sub Show()
        MyBase.Show()
        UpdateStatus()
        TB_Info.Focus()
    End Sub
    Private Sub CalibrateBattery_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Timer1.Enabled = True
    End Sub
    Private Sub CalibrateBattery_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Timer1.Enabled = False
    End Sub
    Private Sub BT_StartCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_StartCal.Click
        BatterySettings.write_log("Start BQ-calibration")
        PowerManagement.BQ_StartCalibration()
        UpdateStatus()
    End Sub

    Private Sub BT_StartAccLearning_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_StartAccLearning.Click
        BatterySettings.write_log("start Accu-Learning")
        PowerManagement.Accu_StartLearningProcess()
        UpdateStatus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Hiding keeps this instance alive, so it can be shown again with its state intact.
        Hide()
    End Sub

    Private Sub BT_StopOrClearCalibration_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_StopOrClearCalibration.Click
        ' The stop buttons do not call UpdateStatus, so the new state appears on the next timer
        ' tick.
        PowerManagement.BQ_StopCalibration()
    End Sub

    Private Sub BT_StopOrClearLearning_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_StopOrClearLearning.Click
        PowerManagement.Accu_StopLearningProcess()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' This keeps polling from continuing once the form is no longer active.
        If FormReader.Active Then
            UpdateStatus()
        Else
            Timer1.Enabled = False
        End If
    End Sub

    Private Sub UpdateStatus()
        ' Outside EditLocalize mode the checkboxes only display PowerManagement flags and cannot
        ' be changed by the user.
        CB_ACPower.Enabled = Config.EditLocalize
        CB_ChargeDone.Enabled = Config.EditLocalize
        CB_BQ_CalRunning.Enabled = Config.EditLocalize
        CB_AdcCalibrated.Enabled = Config.EditLocalize
        CB_BqCalibrated.Enabled = Config.EditLocalize
        CB_AccLearningComplete.Enabled = Config.EditLocalize
        CB_AccLearningInProgress.Enabled = Config.EditLocalize
        CB_DischargeComplete.Enabled = Config.EditLocalize
        CB_DischargeInProgress.Enabled = Config.EditLocalize
        ' newBp and newUb record that the message tree reached a ready state, and they feed the
        ' button enabling further down.
        Dim newBp As Boolean = False
        Dim newUb As Boolean = False
        Dim oldInfoText As String = TB_Info.Text
        CB_ACPower.Checked = PowerManagement.ACPower
        CB_ChargeDone.Checked = PowerManagement.ChargeDone
        CB_BQ_CalRunning.Checked = PowerManagement.BQ_OffsetCalibrationIsRunning
        CB_BqCalibrated.Checked = PowerManagement.BQ_IsCalibrated
        CB_AdcCalibrated.Checked = PowerManagement.ADC_IsCalibrated
        CB_AccLearningComplete.Checked = PowerManagement.Accu_LearningComplete
        CB_AccLearningInProgress.Checked = PowerManagement.Accu_LearningInProgress
        CB_DischargeComplete.Checked = PowerManagement.Accu_DischargingComplete
        CB_DischargeInProgress.Checked = PowerManagement.Accu_DischargingInProgress

        ' Uncalibrated hardware gets calibration messages and calibrated hardware gets learning
        ' messages. For example, if the gauge is calibrated, discharging is in progress and AC is
        ' still connected, the message is RemoveACPower.
        If Not CB_BqCalibrated.Checked Then
            If Not CB_ACPower.Checked Then
                TB_Info.Text = str.AcPowerMissing
            Else
                If PowerManagement.BQ_OffsetCalibrationIsRunning Then
                    TB_Info.Text = str.CalibrationInProgress
                Else
                    TB_Info.Text = str.ReadyForCalibration
                    newBp = True
                End If
            End If
        Else
            If CB_DischargeInProgress.Checked Then
                If CB_ACPower.Checked Then
                    TB_Info.Text = str.RemoveACPower
                Else
                    TB_Info.Text = str.LearningStep_1
                End If
            Else
                If CB_AccLearningInProgress.Checked Then
                    If Not CB_ACPower.Checked Then
                        TB_Info.Text = str.AcPowerMissing
                    Else
                        TB_Info.Text = str.LearningStep_2
                    End If
                Else
                    If CB_AccLearningComplete.Checked Then
                        TB_Info.Text = str.LearningFinished
                    Else
                        If PowerManagement.Accu_LearningInProgress Then
                            TB_Info.Text = str.LearningStep_1
                        Else
                            TB_Info.Text = str.ReadyForLearning
                            newUb = True
                        End If
                    End If
                End If
            End If

        End If

        ' In VB, And binds tighter than Or, so this reads as newBp Or (EditLocalize And AC And not
        ' running). In edit mode, calibration can be restarted even when the gauge is already
        ' calibrated.
        BT_StartCal.Enabled = newBp Or Config.EditLocalize And CB_ACPower.Checked And (Not PowerManagement.BQ_OffsetCalibrationIsRunning)


        If Not newUb Then
            ' This is a second way to enable learning: the gauge is calibrated, neither step is
            ' running, and the unit is on battery. For example, at ChargePercent 4 without AC the
            ' button is enabled even though the message is LearningFinished.
            If CB_BqCalibrated.Checked And Not CB_DischargeInProgress.Checked And Not CB_AccLearningInProgress.Checked And Not CB_ACPower.Checked Then
                If (PowerManagement.ChargePercent <= 5) Or Config.EditLocalize Then
                    newUb = True
                End If
            End If
        End If

        BT_StartAccLearning.Enabled = newUb

        ' Stopping calibration is offered only while the offset calibration flag is set.
        BT_StopOrClearCalibration.Enabled = CB_BQ_CalRunning.Checked

        ' Because And binds tighter than Or, the complete flags enable clearing only in
        ' EditLocalize mode.
        If CB_AccLearningInProgress.Checked Or CB_DischargeInProgress.Checked Or Config.EditLocalize And (CB_AccLearningComplete.Checked Or CB_DischargeComplete.Checked) Then
            BT_StopOrClearLearning.Enabled = True
        Else
            BT_StopOrClearLearning.Enabled = False
        End If

        ' workaround for redraw bug
        If TB_Info.Text <> oldInfoText Then
            Focus()
            TB_Info.Focus()
        End If
    End Sub

End Class

' Runs an interactive compass calibration dialog. Start resets calibration and begins a polling
' loop: each compass reading enables Timer1, and while calibration runs the tick beeps and
' requests the next reading. Stop only clears CalibrationIsRunning, so the next tick ends the
' loop, recalibrates, announces the result and re-enables the buttons. Speech for the Stop button
' is muted once, right after Start.
Imports Pronto.Controls
Friend Class CalibrateCompass : Inherits System.Windows.Forms.Form

    Private WithEvents FormReader As FormReader

    Private Class CalibrateCompass_Strings
        Public Shared CompassAdjusted As String = "Compass adjusted"
    End Class

    Private str As CalibrateCompass_Strings
    Private CalibrationIsRunning As Boolean
    ''' <summary>
    ''' Set by Start so that the speech output caused by focus moving to BT_Stop is blanked once;
    ''' the speech handler clears it again.
    ''' </summary>
    Private SuppressSpeech As Boolean = False

    Sub New()
        InitializeComponent()
        MyNew()
    End Sub

#Region " FormReader "


    Private Sub MyNew()
        str = New CalibrateCompass_Strings
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml")
            .LocalizeStrings(str, "MainMenu.xml")
            ' BT_OK is registered as both default and cancel button, so Enter and Escape both
            ' reach its click handler.
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_OK)
        End With
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Shadows Form.Show to reset the dialog each time it opens: no calibration running, and only
    ''' Start enabled.
    ''' </summary>
    Friend Shadows Sub Show()
        MyBase.Show()
        CalibrationIsRunning = False
        BT_Start.Enabled = True
        BT_Stop.Enabled = False
        SuppressSpeech = False
        FormReader.SetInitialFocus(BT_Start)
    End Sub

    Private Sub BT_Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Start.Click
        Ambient.Compass_ResetCalibration()
        BT_Stop.Enabled = True
        BT_Stop.Focus()
        BT_Start.Enabled = False
        BT_OK.Enabled = False
        ' Focus was moved to BT_Stop above, which would be read out; this flag suppresses that one
        ' announcement while the busy beeps run.
        SuppressSpeech = True
        CalibrationIsRunning = True
        ' Starts the loop; each reading arrives in Callback, and each further request is issued
        ' from Timer1_Tick.
        Ambient.RequCompass(AddressOf Callback)
    End Sub

    Private Sub BT_Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Stop.Click
        ' Does not stop at once: the pending reading still enables the timer, and its tick then
        ' takes the finishing branch.
        CalibrationIsRunning = False
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Keeps the dialog open during calibration, since BT_OK is disabled then but is still
        ' reachable as default and cancel button.
        If BT_OK.Enabled Then
            Me.Hide()
        End If
    End Sub

    Private Sub Callback(ByVal value As Double)
        ' Only enables the timer; the beep, the next request or the finishing steps all run in
        ' Timer1_Tick.
        Me.Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' One-shot: disabled at once, so each enabling by Callback yields a single tick.
        Timer1.Enabled = False
        If CalibrationIsRunning Then
            Audio.beep(Audio.enBeep.busy, False)
            Ambient.RequCompass(AddressOf Callback)
        Else
            Ambient.Compass_Recalibrate()
            Audio.SpeakerSystem.speak(CalibrateCompass_Strings.CompassAdjusted, Nothing, False)
            BT_Stop.Enabled = False
            BT_Start.Enabled = True
            BT_OK.Enabled = True
            BT_OK.Focus()
        End If
    End Sub

    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        If SuppressSpeech AndAlso C.C Is BT_Stop Then
            content = ""
            label = ""
            SuppressSpeech = False
        End If
    End Sub

#End Region

End Class

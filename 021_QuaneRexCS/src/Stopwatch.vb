' Implements a stopwatch form whose Start, Pause, Resume and Stop actions (from buttons or menu
' items) move a three-state status, while the elapsed time is kept as current time minus a shifted
' start time. Setting the status property runs UpdateStatus, which enables only the controls valid
' in the new state and switches Timer1 on only while running. Each timer tick redraws the elapsed
' time in TB_Time and, by the chosen signalling mode, speaks whole minutes or plays ten-second and
' second sounds. Speech output for TB_Time is limited to once after it gains focus.
Imports Pronto
Imports Pronto.Keyboard
Imports Pronto.DateTime

Partial Public Class Stopwatch
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the display texts; created in MyNew before localization, so it must not be used
    ''' earlier.
    ''' </summary>
    Dim str As Stopwatch_Strings

    ''' <summary>
    ''' Field values are defaults; MyNew passes this object to LocalizeStrings along with
    ''' Timers.xml.
    ''' </summary>
    Private Class Stopwatch_Strings
        Public interim As String = "" & "interim:"
        Public endtime As String = "" & "end:"
        Public pause As String = "" & "pause:"
        Public Sp_Stopwatch As String = "" & "stopwatch"
    End Class

    '-----------------------------------------------------
    Private Enum enStatus
        free
        running
        paused
    End Enum

    Private Enum enSignalling
        No
        Seconds
        TenSeconds
        Minutes
    End Enum

    '-----------------------------------------------------
    Private EquivalentStartTime As System.DateTime
    ''' <summary>
    ''' Set when a pause begins; DoPause, DoStop and DoShowStatus measure paused elapsed time as
    ''' this minus EquivalentStartTime.
    ''' </summary>
    Private PauseBeginTime As System.DateTime
    ''' <summary>
    ''' Result of the last Stop, shown by DoShowStatus while free; zero until the first Stop.
    ''' </summary>
    Private LastEndTime As TimeSpan
    Private WithEvents FormReader As Pronto.FormReader
    Private WithEvents AppManager As Pronto.AppManager

    Private _status As enStatus
    Private Signalling As enSignalling
    ''' <summary>
    ''' Set when TB_Time gains focus and cleared after one speech output, so the field is read once
    ''' per focus.
    ''' </summary>
    Private SpeakNext As Boolean = False
    ''' <summary>
    ''' Whole elapsed seconds at the previous tick; compared with the current count to detect
    ''' crossed boundaries.
    ''' </summary>
    Private LastTickSeconds As Long = 0

    ''' <summary>
    ''' The setter calls UpdateStatus only when the value changes, so assigning the current state
    ''' does not refresh the controls.
    ''' </summary>
    Private Property status() As enStatus
        Get
            Return _status
        End Get
        Set(ByVal Value As enStatus)
            If Value <> _status Then
                _status = Value
                UpdateStatus()
            End If
        End Set
    End Property

    '-----------------------------------------------------
    Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        str = New Stopwatch_Strings
        AppManager = New Pronto.AppManager(Me)
        FormReader = New Pronto.FormReader(Me, True)
        With FormReader
            .LocalizeControls("Timers.xml", Nothing)
            .LocalizeStrings(str, "Timers.xml", "")
        End With
        ' Called directly because _status starts as free, and assigning free through the property
        ' would not trigger a refresh.
        UpdateStatus()
    End Sub

    Friend Sub ShowMe()
        ' Show only when hidden, then bring forward and put focus on the time field, which sets
        ' SpeakNext.
        If Not Me.Visible Then Me.Show()
        Me.BringToFront()
        Me.Focus()
        TB_Time.Focus()
    End Sub

    '-----------------------------------------------------
    Private Sub MI_Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Start.Click
        DoStart()
    End Sub

    Private Sub MI_Pause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Pause.Click
        DoPause()
    End Sub

    Private Sub MI_Resume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Resume.Click
        DoResume()
    End Sub

    Private Sub MI_Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Stop.Click
        DoStop()
    End Sub

    Private Sub MI_ShowStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ShowStatus.Click
        DoShowStatus()
    End Sub

    Private Sub MI_NoSignal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NoSignal.Click
        Signalling = enSignalling.No
    End Sub

    Private Sub MI_Seconds_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Seconds.Click
        Signalling = enSignalling.Seconds
    End Sub

    Private Sub MI_TenSeconds_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_TenSeconds.Click
        Signalling = enSignalling.TenSeconds
    End Sub

    Private Sub MI_Minutes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Minutes.Click
        Signalling = enSignalling.Minutes
    End Sub

    Private Sub BT_Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Start.Click
        DoStart()
    End Sub

    Private Sub BT_Pause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Pause.Click
        DoPause()
    End Sub

    Private Sub BT_Resume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Resume.Click
        DoResume()
    End Sub

    Private Sub BT_Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Stop.Click
        DoStop()
    End Sub

    Private Sub BT_ShowStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_ShowStatus.Click
        DoShowStatus()
    End Sub

    ''' <summary>
    ''' Only hides the form, so a running stopwatch keeps its state and ShowMe can redisplay it.
    ''' </summary>
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    Private Sub TB_Time_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Time.GotFocus
        SpeakNext = True
    End Sub

    '-----------------------------------------------------
    Private Sub DoStart()
        ' Ignored unless free; LastTickSeconds is reset so the first tick compares against zero.
        If status = enStatus.free Then
            EquivalentStartTime = Pronto.DateTime.GetLocalTime
            LastTickSeconds = 0
            status = enStatus.running
        End If
    End Sub

    Private Sub DoPause()
        If status = enStatus.running Then
            PauseBeginTime = Pronto.DateTime.GetLocalTime
            status = enStatus.paused
            ' The frozen time is shown once here, because Timer1 is disabled while paused.
            DoShowTime(PauseBeginTime.Subtract(EquivalentStartTime))
        End If
    End Sub

    Private Sub DoResume()
        If status = enStatus.paused Then
            Dim CurTime As System.DateTime = Pronto.DateTime.GetLocalTime
            ' The pause length is added to the start time so paused time is not counted. Example:
            ' start 10:00:00, pause 10:00:30, resume 10:00:50 moves the start to 10:00:20, so at
            ' 10:01:00 the display shows 40 s.
            EquivalentStartTime = EquivalentStartTime.Add(CurTime.Subtract(PauseBeginTime))
            status = enStatus.running
        End If
    End Sub

    Private Sub DoStop()
        ' In the free state no case matches, and LastEndTime from the previous Stop is shown
        ' again.
        Select Case status
            Case enStatus.paused
                LastEndTime = PauseBeginTime.Subtract(EquivalentStartTime)
                status = enStatus.free
            Case enStatus.running
                Dim curTime As System.DateTime = Pronto.DateTime.GetLocalTime
                LastEndTime = curTime.Subtract(EquivalentStartTime)
                status = enStatus.free
        End Select
        DoShowTime(LastEndTime)
    End Sub

    Private Sub DoShowStatus()
        Dim InfoString As String = ""
        Dim InfoTimeSpan As TimeSpan
        ' Each state picks its own time source: the stored end time, the frozen pause time, or the
        ' live elapsed time.
        Select Case status
            Case enStatus.free
                InfoTimeSpan = LastEndTime
                InfoString = str.endtime
            Case enStatus.paused
                InfoTimeSpan = PauseBeginTime.Subtract(EquivalentStartTime)
                InfoString = str.pause
            Case enStatus.running
                InfoTimeSpan = Pronto.DateTime.GetLocalTime.Subtract(EquivalentStartTime)
                InfoString = str.interim
        End Select
        ' Shows a hint message with the state label and the formatted time, without changing any
        ' state.
        Pronto.StandardDialogs.MsgBox.ShowMessage(InfoString & " " & TimeSpanFn.ts2DHMSstr(InfoTimeSpan, False, True), Pronto.StandardDialogs.MsgBox.enMessageType.hint)
    End Sub

    Private Sub DoShowTime(ByVal ts As TimeSpan)
        TB_Time.Text = TimeSpanFn.ts2DHMSstr(ts, False, True)
    End Sub

    ''' <summary>
    ''' In each state, focus moves only if the focused button is about to be disabled, and goes to
    ''' the next likely action: Start, Resume or Pause.
    ''' </summary>
    Private Sub UpdateStatus()
        Dim EnsureFocus As Boolean = False

        Select Case status
            Case enStatus.free
                ' Checked before the buttons are disabled, since Focused is read from their
                ' current state.
                If BT_Pause.Focused OrElse BT_Resume.Focused Then
                    EnsureFocus = True
                End If

                BT_Start.Enabled = True
                BT_Pause.Enabled = False
                BT_Resume.Enabled = False
                BT_Stop.Enabled = False

                MI_Start.Enabled = True
                MI_Pause.Enabled = False
                MI_Resume.Enabled = False
                MI_Stop.Enabled = False

                ' The timer runs only in the running state, so ticks never compute time while free
                ' or paused.
                Timer1.Enabled = False

                If EnsureFocus Then BT_Start.Focus()

            Case enStatus.paused
                If BT_Start.Focused OrElse BT_Pause.Focused Then
                    EnsureFocus = True
                End If

                BT_Start.Enabled = False
                BT_Pause.Enabled = False
                BT_Resume.Enabled = True
                BT_Stop.Enabled = True

                MI_Start.Enabled = False
                MI_Pause.Enabled = False
                MI_Resume.Enabled = True
                MI_Stop.Enabled = True

                Timer1.Enabled = False

                If EnsureFocus Then BT_Resume.Focus()

            Case enStatus.running
                If BT_Start.Focused OrElse BT_Resume.Focused Then
                    EnsureFocus = True
                End If

                BT_Start.Enabled = False
                BT_Pause.Enabled = True
                BT_Resume.Enabled = False
                BT_Stop.Enabled = True

                MI_Start.Enabled = False
                MI_Pause.Enabled = True
                MI_Resume.Enabled = False
                MI_Stop.Enabled = True

                Timer1.Enabled = True

                If EnsureFocus Then BT_Pause.Focus()

        End Select

    End Sub

    Private Sub AppManager_On_GlobalKeys(ByVal ie As clsDeviceKeys, ByRef consumed As Boolean) Handles AppManager.On_GlobalKeys
        ' When the device key string is S2 with a count of 2, the form is shown and consumed is
        ' set to True.
        If ie.DeviceKeyString = "S2" AndAlso ie.count = 2 Then
            ShowMe()
            consumed = True
        End If
    End Sub

    Private Sub FormReader_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef Content As String, ByRef Label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles FormReader.ON_SpeechOut
        ' A focused-element message gets the stopwatch label as a prefix and uses up the SpeakNext
        ' flag.
        If Pronto.FormReader.IsFocusedElementMessage Then
            Content = str.Sp_Stopwatch & ": " & Content
            SpeakNext = False
        Else
            ' For TB_Time, other outputs are silenced by emptying Content and Label, unless
            ' SpeakNext is set, which allows exactly one.
            If C.C Is Me.TB_Time Then
                If SpeakNext Then
                    SpeakNext = False
                Else
                    Content = ""
                    Label = ""
                End If
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim TimeInfo2 As TimeSpan
        Dim TimeInfo2Minutes As String

        ' The power-off counter is reset on each tick only while FormReader reports Active.
        If FormReader.Active Then
            AppManager.AutoPowerOff_ResetCounter()
        End If

        TimeInfo2 = Pronto.DateTime.GetLocalTime.Subtract(EquivalentStartTime)
        DoShowTime(TimeInfo2)
        ' Floor gives whole seconds, so 59.9 s counts as 59 and the boundary tests below fire only
        ' after a second has passed.
        Dim CurSeconds As Long = CLng(Math.Floor(TimeInfo2.TotalSeconds))
        Dim PrevSeconds As Long = LastTickSeconds
        ' Saved before the checks so the next tick compares with this one. Example: previous 58,
        ' current 61 gives 61\60=1 > 58\60=0, so the minute branch runs.
        LastTickSeconds = CurSeconds

        ' A minute boundary was crossed since the previous tick, even if no tick fell on second zero.
        ' Any signal mode other than No speaks the minute count here, and it gets no beep.
        If CurSeconds \ 60 > PrevSeconds \ 60 Then
            If Signalling <> enSignalling.No Then
                ' Convert.ToInt32 rounds TotalMinutes to the nearest whole number, so just past a
                ' boundary it gives that minute, e.g. 60.4 s gives 1.
                TimeInfo2Minutes = Convert.ToInt32(TimeInfo2.TotalMinutes).ToString
                Pronto.Audio.SpeakerSystem.speak(TimeInfo2Minutes, Nothing, False)
            End If
        Else
            ' A ten-second boundary within the minute was crossed since the previous tick.
            If CurSeconds \ 10 > PrevSeconds \ 10 Then
                If Signalling = enSignalling.TenSeconds OrElse _
                    Signalling = enSignalling.Seconds Then
                    ' Example: previous 47, current 50 gives 5 > 4, so the ten-second sound plays
                    ' in the TenSeconds and Seconds modes.
                    Pronto.Audio.pause(100, Nothing, Nothing)

                    Pronto.Audio.play_wav_or_mp3(Pronto.Strings.Pathes.Beep & "\TenSeconds.wav", False)
                End If
            Else
                If Signalling = enSignalling.Seconds Then
                    Pronto.Audio.pause(100, Nothing, Nothing)
                    Pronto.Audio.play_wav_or_mp3(Pronto.Strings.Pathes.Beep & "\Seconds.wav", False)
                End If
            End If
        End If
    End Sub
End Class

' A countdown timer form with localized speech. Start records the local time, reads the duration
' and sets one alarm at start plus duration. The status property drives button enabling and the
' tick timer that refreshes the three textboxes. When the alarm fires while running, the form
' beeps, shows itself, freezes the final values and returns to free. UpdateTextboxes prepares
' speech texts that the speech-out handler hands out once per focus event, using the SpeakNext
' flag.
Imports Pronto
Imports Pronto.dateTime

Public Class ProntoTimer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' MyNew must follow InitializeComponent, because it reads TB_Duration and, through
        ' UpdateStatus, sets the buttons and Timer1.
        MyNew()
    End Sub

    Friend MI_TimerFolder As MenuItem
    Friend MI_Timer As MenuItem
    Friend MI_Stopwatch As MenuItem
    Friend MI_Alarms As MenuItem

    ''' <summary>
    ''' Builds the Timers menu with three child items. Common_On_MenuItemClick compares the clicked
    ''' item by identity against these same instances.
    ''' </summary>
    Private Sub CommonNew()
        MI_TimerFolder = New MenuItem
        MI_Timer = New MenuItem
        MI_Stopwatch = New MenuItem
        MI_Alarms = New MenuItem

        MI_TimerFolder.Text = "Timers"

        MI_Timer.Text = "Timer"
        MI_Stopwatch.Text = "Stopwatch"
        MI_Alarms.Text = "Alarms"

        MI_TimerFolder.MenuItems.Add(MI_Timer)
        MI_TimerFolder.MenuItems.Add(MI_Stopwatch)
        MI_TimerFolder.MenuItems.Add(MI_Alarms)
    End Sub

    Private Sub MyNew()
        ' str and sett must exist before the FormReader fills them from Timers.xml. ReadDuration
        ' later falls back to sett.duration, so the settings are read before it runs.
        str = New ProntoTimer_Strings
        sett = New ProntoTimer_Settings
        AppManager = New AppManager(Me)
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("Timers.xml", Nothing)
            .LocalizeStrings(str, "Timers.xml", "")
            .ReadUserData(sett, "Timers.xml", "")
        End With
        CommonNew()
        AppManager.AddMenuItem(MI_TimerFolder)
        ' Status is still free here, so UpdateStatus disables Stop and Timer1, and the boxes show
        ' zero elapsed with the full duration remaining.
        ReadDuration()
        UpdateStatus()
        UpdateTextboxes()
    End Sub

    Private Sub ReadDuration()
        ' The typed duration; under one second (an empty box too) the saved one, as in BtOK_Click.
        Duration = TimeSpanFn.DHMSstr2ts(TB_Duration.Text)
        If Duration.TotalSeconds < 1 Then Duration = TimeSpan.FromSeconds(sett.duration)
    End Sub

    ''' <summary>
    ''' The stopwatch and alarms forms are reached through the shared Timers fields, so Timers.Load
    ''' must have created them before any click arrives.
    ''' </summary>
    Private Sub Common_On_MenuItemClick(ByVal mi As MenuItem)
        If mi Is MI_Timer Then
            ShowMe()
        ElseIf mi Is MI_Stopwatch Then
            Timers.TheStopwatch.ShowMe()
        ElseIf mi Is MI_Alarms Then
            Timers.TheAlarms.ShowMe()
        End If
    End Sub

    '*******************************************************************************
    '*********************** common code for all apps ******************************
    '*******************************************************************************
#Region " common to all apps "

    Private WithEvents AppManager As AppManager
    Private WithEvents FormReader As FormReader

    ' *** Call this function whenever you are showing the form 
    '     (in the MySub that handles menu-item responses)
    Friend Sub ShowMe()
        ' Show runs only when hidden, but BringToFront and Focus run every time, so an already
        ' visible form is raised too.
        If Not Me.Visible Then
            Me.Show()
        End If
        Me.BringToFront()
        Me.Focus()
        FormReader.SetInitialFocus(Me.TB_TimeElapsed)
    End Sub

    ' write these user settings to XML file 
    Private Sub SaveUserSettings()
        FormReader.WriteUserData(sett, "Timers.xml", "")
    End Sub


#End Region

    '*************************************************************************************************
    '*  code specific to timer
    '********************************************************************************************
#Region " Timer "

    Private StartTime As System.DateTime
    Private Duration As TimeSpan
    Private SpeakNext As Boolean = False
    Private TB_TimeElapsed_Speech As String = ""
    Private TB_TimeRemaining_Speech As String = ""
    Private TB_Duration_Speech As String = ""

    Private Enum enStatus
        free
        running
    End Enum
    Private _status As enStatus = enStatus.free

    '*** Timer status (can be running or 'free'
    Private Property status() As enStatus
        Get
            Return _status
        End Get
        Set(ByVal Value As enStatus)
            ' UpdateStatus runs only when the value changes, so assigning the current status does
            ' nothing; writing _status directly would skip this refresh.
            If Not Value = _status Then
                _status = Value
                UpdateStatus()
            End If
        End Set
    End Property

    Private Class ProntoTimer_Settings
        ''' <summary>
        ''' The duration is stored in seconds; the default 10 * 60 gives 600.
        ''' </summary>
        Public duration As Integer = 10 * 60 ' 10 minutes
    End Class
    Private Class ProntoTimer_Strings
        Public Sp_Timer As String = "timer"
    End Class
    Private str As ProntoTimer_Strings
    Private sett As ProntoTimer_Settings

    Private Sub BT_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Start.Click
        ' The alarm time is StartTime plus Duration; a start at 10:00:00 with 600 s gives
        ' 10:10:00.
        StartTime = GetLocalTime()
        ReadDuration()
        UpdateTextboxes()

        ' Any earlier alarm for this callback is cleared first, so pressing Start again leaves
        ' only one pending alarm.
        AlarmManager.ClearAlarms(AddressOf On_Alarm)
        AlarmManager.SetAlarm(StartTime.Add(Duration), AddressOf On_Alarm, Nothing)
        ' Status is set last, so the UpdateTextboxes call above still ran in the free state,
        ' showing zero elapsed and the full time remaining; the running setter then enables
        ' Timer1.
        status = enStatus.running
    End Sub

    Private Sub BT_Stop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Stop.Click
        ' The pending alarm is not cleared here; On_Alarm checks status and does nothing once the
        ' timer is free.
        status = enStatus.free
        UpdateTextboxes()
    End Sub



    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim ts As TimeSpan = TimeSpanFn.DHMSstr2ts(TB_Duration.Text)
        ' Under one second nothing is stored, but the settings are still written and the form
        ' hidden. CInt rounds fractional seconds, so 90.6 s becomes 91.
        If ts.TotalSeconds >= 1 Then
            sett.duration = CInt(ts.TotalSeconds)
        End If
        SaveUserSettings()
        Me.Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    Private Sub UpdateStatus()
        ' In both cases the flag means the button about to be disabled had focus, so focus moves
        ' to the button being enabled.
        Dim StartHasFocus As Boolean = False
        Select Case status
            Case enStatus.free
                ' shift-focus from Stop-button to Start button 
                If BT_Stop.Focused Then StartHasFocus = True

                BT_Start.Enabled = True
                BT_Stop.Enabled = False
                TB_Duration.ReadOnly = False
                If StartHasFocus Then _
                BT_Start.Focus()
                ' Timer1 ticks only while running, so the boxes stay still when free.
                Timer1.Enabled = False

            Case enStatus.running
                ' shift-focus from Start button to stop button 
                If BT_Start.Focused Then StartHasFocus = True

                BT_Start.Enabled = False
                BT_Stop.Enabled = True
                TB_Duration.ReadOnly = True
                If StartHasFocus Then _
                BT_Stop.Focus()
                Timer1.Enabled = True

        End Select
    End Sub

    Private Sub TB_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles TB_TimeRemaining.GotFocus, TB_TimeElapsed.GotFocus, TB_Duration.GotFocus
        ' Focusing any of the three boxes arms SpeakNext. The typed duration is parsed and the
        ' values refreshed, so the next speech-out reads current figures.
        SpeakNext = True
        ReadDuration()
        UpdateTextboxes()
    End Sub


    '**************************************************************************
    '********************** update timer's 3 textboxes ************************
    ' *** update the textboxes and save speech text into memory to be 
    '     spoken when we next get a focus event on these textboxes.
    Private Sub UpdateTextboxes(Optional ByVal endtime As Boolean = False)
        Dim elapsed As TimeSpan
        Dim endtimereached As Boolean
        Dim remaining As TimeSpan

        Dim currenttime As System.DateTime = GetLocalTime()

        ' adjust displayed current time to timer status and end time
        Select Case status
            Case enStatus.free
                ' When free, elapsed is zero and remaining equals the whole duration.
                elapsed = New TimeSpan
                remaining = Duration

            Case enStatus.running
                elapsed = currenttime.Subtract(StartTime)
                endtimereached = endtime
                ' With a Duration of 600 s and 605 s elapsed, the end is reached, elapsed is
                ' capped at 600 and remaining is 0. Passing endtime True forces the same cap when
                ' the alarm fires slightly early.
                If elapsed.CompareTo(Duration) > 0 Then endtimereached = True

                If endtimereached Then
                    elapsed = Duration
                End If
                remaining = Duration.Subtract(elapsed)
        End Select

        ' display the timer values and store speech texts
        TB_TimeElapsed.Text = TimeSpanFn.ts2DHMSstr(elapsed, False, True)
        TB_TimeRemaining.Text = TimeSpanFn.ts2DHMSstr(remaining, False, True)
        ' The duration box is rewritten on every call, which turns typed text into the standard
        ' format; while running, the box is read-only.
        TB_Duration.Text = TimeSpanFn.ts2DHMSstr(Duration, False, True)

        TB_TimeElapsed_Speech = TimeSpanFn.ts2DHMS_speakstr(elapsed, True, True)
        TB_TimeRemaining_Speech = TimeSpanFn.ts2DHMS_speakstr(remaining, True, True)
        TB_Duration_Speech = TimeSpanFn.ts2DHMS_speakstr(Duration, True, True)
    End Sub

    Private Sub On_Alarm(ByVal alarm_items() As Pronto.alarmmanager.clsAlarmItem)
        ' Alarms arriving after Stop are ignored.
        If status = enStatus.running Then
            Audio.beep(Audio.enBeep.timalarm, True)
            AlarmManager.ClearAlarms(AddressOf On_Alarm)
            Me.ShowMe()
            TB_TimeElapsed.Focus()

            ' This runs before the status changes, because the free state would show zero elapsed;
            ' the capped values stay on screen since Timer1 stops with the free status.
            UpdateTextboxes(True)
            status = enStatus.free

        End If
    End Sub
    Private Sub AppManager_On_MenuItemClick(ByVal mi As MenuItem) Handles AppManager.On_MenuItemClick
        Common_On_MenuItemClick(mi)
    End Sub
    Private Sub AppManager_On_GlobalKeys(ByVal ie As Pronto.Keyboard.clsDeviceKeys, _
    ByRef consumed As Boolean) Handles AppManager.On_GlobalKeys

        ' Key S2 with a count of 3 brings up the form and marks the key consumed so others don't
        ' handle it.
        If ie.DeviceKeyString = "S2" AndAlso ie.count = 3 Then
            Me.ShowMe()
            consumed = True
        End If
    End Sub


    Private Sub FormReader_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, _
    ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) _
    Handles FormReader.ON_SpeechOut

        ' Each focus message arms one reading. Later speech-out for the elapsed or remaining box
        ' without focus returns empty content and label.
        If FormReader.IsFocusedElementMessage Then SpeakNext = True

        If C.C Is TB_TimeElapsed Then
            If SpeakNext Then
                content = TB_TimeElapsed_Speech
                SpeakNext = False
            Else
                content = ""
                label = ""
            End If

        ElseIf C.C Is TB_TimeRemaining Then
            If SpeakNext Then
                content = TB_TimeRemaining_Speech
                SpeakNext = False
            Else
                content = ""
                label = ""
            End If

        ElseIf C.C Is TB_Duration And status = enStatus.running Then
            ' to make life simple, we use 'description' within this resx
            ' as the main speech prompt.
            label = "" 'don't want to speak label prior - will read it as part of prompt.
            ' The duration box gets this spoken text only while running, when it is read-only;
            ' when free, the FormReader content is left as is.
            content = TB_Duration_Speech
            ' now user data is appended to the end of this
            Dim localisationdata As FormReader.clsLocData = _
                FormReader.LocalisationData(TB_Duration)
            ' The localized speech for the box is appended only when localisation data exists.
            If Not localisationdata Is Nothing Then
                content &= " " & localisationdata.Speech
            End If

        End If

        If FormReader.IsFocusedElementMessage Then
            ' Only focus messages get the localized timer word as a prefix.
            content = str.Sp_Timer & ": " & content
        End If

    End Sub
#End Region

#Region " Timer specific (rest of) windows form designer stuff"
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Each tick recomputes elapsed and remaining from the clock.
        UpdateTextboxes()

    End Sub
#End Region

End Class ' ProntoTimer

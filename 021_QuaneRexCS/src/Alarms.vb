' Manages four alarms: builds them with default names and sounds, loads their stored settings and
' registers each next due time with AlarmManager through set_alarmtimes. AlarmManager calls back
' On_Alarm, which updates the pending counts. ShowAlarmMessages plays sounds and shows one
' message, and OnMsgBox_done clears the counts on OK and schedules again. An OK from AlarmEdit
' saves all four alarms and reschedules. GetButtonString fills the alarm buttons' speech and
' braille labels from the alarm data.
#Const ALARM = True

Imports Pronto
Public Class Alarms

    Dim WithEvents FormReader As FormReader
    Dim WithEvents AppManager As AppManager
    Dim WithEvents frmAlarmEdit As AlarmEdit

    ''' <summary>
    ''' Index N-1 belongs to button BT_AlarmN and to the settings key AlarmData_N.
    ''' </summary>
    Dim AlarmData(3) As clsAlarmData


    Private Class Alarms_Strings
        Public Active_ON As String = "ON"
        Public Active_OFF As String = "OFF"
        Public DefaultName As String = "Alarm"

        Public DefaultSoundFile1 As String = "timalarm.wav"
        Public DefaultSoundFile2 As String = "bell.wav"
        Public DefaultSoundFile3 As String = "rooster.wav"
        Public DefaultSoundFile4 As String = "timalarm.wav"

        Public Sp_Alarms As String = "alarms"

    End Class
    Dim str As Alarms_Strings


    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Sub MyNew()

        str = New Alarms_Strings
        AppManager = New AppManager(Me)
        ' Add any initialization after the InitializeComponent() call.

        FormReader = New FormReader(Me, True)
        With Me.FormReader
            .LocalizeControls("Timers.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_OK)
            .LocalizeStrings(str, "Timers.xml", "")
        End With

        ' Defaults come first because LoadUserSettings reads into these existing objects; each
        ' sound file lies in the Strings.Pathes.Beep folder.
        AlarmData(0) = New clsAlarmData(str.DefaultName & " 1", Strings.Pathes.Beep & "\" & str.DefaultSoundFile1)
        AlarmData(1) = New clsAlarmData(str.DefaultName & " 2", Strings.Pathes.Beep & "\" & str.DefaultSoundFile2)
        AlarmData(2) = New clsAlarmData(str.DefaultName & " 3", Strings.Pathes.Beep & "\" & str.DefaultSoundFile3)
        AlarmData(3) = New clsAlarmData(str.DefaultName & " 4", Strings.Pathes.Beep & "\" & str.DefaultSoundFile4)

        LoadUserSettings()

        ' Scheduled after loading so the first alarm times use the stored settings.
        Me.set_alarmtimes(DateTime.GetLocalTime)
        Me.frmAlarmEdit = New AlarmEdit
    End Sub


#If ALARM Then
    Friend Sub ShowMe()
        If Not Me.Visible Then Me.Show()
        Me.BringToFront()
        Me.Focus()
        FormReader.SetInitialFocus(BT_Alarm1)
    End Sub

#End If


    ''' <summary>
    ''' ReadStrings must follow each read, since it turns the Time and ActiveOnWeekdays strings into
    ''' the mytime and daymask used for scheduling.
    ''' </summary>
    Public Sub LoadUserSettings()
        Dim i As Integer
        For i = 0 To 3
            FormReader.ReadUserData(AlarmData(i), "Timers.xml", "AlarmData_" & (i + 1).ToString)
            AlarmData(i).ReadStrings()
        Next

    End Sub

    ''' <summary>
    ''' WriteStrings runs first so the saved strings carry any edits to mytime or daymask.
    ''' </summary>
    Private Sub SaveUserSettings()
        Dim i As Integer
        For i = 0 To 3
            AlarmData(i).WriteStrings()
            FormReader.WriteUserData(AlarmData(i), "Timers.xml", "AlarmData_" & (i + 1).ToString)
        Next
    End Sub

#If ALARM Then
    ''' <summary>
    ''' Fills the placeholders _NAME_, _TIME_ and _ACTIVE_ in the form's label. A braille label is
    ''' already contracted, so each placeholder is contracted before the search and each value is
    ''' contracted before it is inserted.
    ''' </summary>
    Private Function GetButtonString(ByVal formatstring As String, ByVal index As Integer, ByVal brl As Boolean) As String
        Dim s As String = formatstring
        With AlarmData(index)
            Dim activestr As String
            If .Active Then
                activestr = str.Active_ON
            Else
                activestr = str.Active_OFF
            End If
            If brl Then
                s = s.Replace(Pronto.BrailleCoding.BrailleServices.Contract("_NAME_"), Pronto.BrailleCoding.BrailleServices.Contract(.Name))
                s = s.Replace(Pronto.BrailleCoding.BrailleServices.Contract("_TIME_"), Pronto.BrailleCoding.BrailleServices.Contract(DateTime.Time2HMStr(.mytime)))
                s = s.Replace(Pronto.BrailleCoding.BrailleServices.Contract("_ACTIVE_"), Pronto.BrailleCoding.BrailleServices.Contract(activestr))
            Else

                s = s.Replace("_NAME_", .Name)
                s = s.Replace("_TIME_", DateTime.Time2HMStr(.mytime))
                s = s.Replace("_ACTIVE_", activestr)
            End If
        End With
        Return s
    End Function

    Private Sub BtAlarm1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Alarm1.Click
        ShowEditWindow(0)
    End Sub

    Private Sub BtAlarm2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Alarm2.Click
        ShowEditWindow(1)
    End Sub

    Private Sub BtAlarm3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Alarm3.Click
        ShowEditWindow(2)
    End Sub

    Private Sub BtAlarm4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Alarm4.Click
        ShowEditWindow(3)
    End Sub

    Private Sub ShowEditWindow(ByVal index As Integer)
        frmAlarmEdit.Show(Me.AlarmData(index), New AlarmEdit.AlarmEditDone(AddressOf Me.On_edit_done))
    End Sub

    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_OK.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Only OK saves and reschedules from now; any other result leaves the settings and the
    ''' schedule as they were.
    ''' </summary>
    Private Sub On_edit_done(ByVal result As DialogResult)
        If result = DialogResult.OK Then
            Me.SaveUserSettings()
            set_alarmtimes(DateTime.GetLocalTime)
        End If
    End Sub
#End If
#If ALARM Then
    ''' <summary>
    ''' Each item's cookie is the clsAlarmData given in set_alarmtimes. With now at 09:00, nowtime
    ''' is 08:00: an item due at 07:30 resets its count, and one due at 08:45 adds one. If even the
    ''' latest item is before nowtime, scheduling restarts from nowtime. Otherwise a shown message
    ''' leaves rescheduling to OnMsgBox_done, and with no message scheduling restarts from the
    ''' latest item time.
    ''' </summary>
    Private Sub On_Alarm(ByVal alarm_items() As AlarmManager.clsAlarmItem)
        Dim lastalarmtime As Date = Date.MinValue
        Dim nowtime As Date = DateTime.GetLocalTime.AddHours(-1)
        For Each item As AlarmManager.clsAlarmItem In alarm_items
            Dim alarm As clsAlarmData = CType(item.cookie, clsAlarmData)

            If item.time.CompareTo(nowtime) < 0 Then
                alarm.ReminderPending = 0
            Else
                alarm.ReminderPending += 1
            End If
            If item.time.CompareTo(lastalarmtime) > 0 Then lastalarmtime = item.time
        Next
        If lastalarmtime.CompareTo(Date.MinValue) > 0 Then
            If lastalarmtime.CompareTo(nowtime) < 0 Then
                LastAlarmedTime = nowtime
                set_alarmtimes(nowtime)
            Else
                If ShowAlarmMessages() Then
                    LastAlarmedTime = lastalarmtime
                Else
                    set_alarmtimes(lastalarmtime)
                End If
            End If
        End If
    End Sub
#End If



#If ALARM Then
    ''' <summary>
    ''' Lists the name and time of each alarm with a pending count and plays its sound when enabled,
    ''' or the first default sound if its file is missing. True means a message was shown and
    ''' OnMsgBox_done will reschedule.
    ''' </summary>
    Private Function ShowAlarmMessages() As Boolean
        Dim s As String = ""
        For Each alarm As clsAlarmData In AlarmData
            If alarm.ReminderPending > 0 Then
                If s <> "" Then s &= ", "
                s &= alarm.Name & " " & DateTime.Time2HMStr(alarm.mytime)
                If alarm.SoundOn Then
                    If System.IO.File.Exists(alarm.SoundFile) Then
                        Audio.play_wav_or_mp3(alarm.SoundFile, True)
                    Else
                        Audio.play_wav_or_mp3(Strings.Pathes.Beep & "\" & str.DefaultSoundFile1, True)
                    End If
                End If
            End If
        Next

        If s <> "" Then
            StandardDialogs.MsgBox.ShowVolatile(s, s, 10000, New StandardDialogs.MsgBox.MsgBoxDone(AddressOf OnMsgBox_done))
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' OK clears every count, so next_alarmtime returns to the regular day and time; otherwise each
    ''' pending active alarm comes due again 30 seconds after LastAlarmedTime.
    ''' </summary>
    Private Sub OnMsgBox_done(ByVal result As DialogResult)
        If result = DialogResult.OK Then
            For Each alarm As clsAlarmData In AlarmData
                alarm.ReminderPending = 0
            Next
        End If
        set_alarmtimes(Me.LastAlarmedTime)
    End Sub

    Dim LastAlarmedTime As Date
    ''' <summary>
    ''' Replaces all registered alarms with each alarm's next time after ref_date, between
    ''' BeginUpdate and EndUpdate. A count above 10 is reset first, which ends that alarm's
    ''' 30-second repeats. Date.MaxValue, meaning inactive or no weekday, is not registered.
    ''' </summary>
    Private Sub set_alarmtimes(ByVal ref_date As Date)
        AlarmManager.BeginUpdate()
        AlarmManager.ClearAlarms(New AlarmManager.CallbackFn(AddressOf On_Alarm))
        For Each alarm As clsAlarmData In AlarmData
            If alarm.ReminderPending > 10 Then alarm.ReminderPending = 0
            Dim t As Date = alarm.next_alarmtime(ref_date)
            If t.CompareTo(Date.MaxValue) < 0 Then
                AlarmManager.SetAlarm(t, New AlarmManager.CallbackFn(AddressOf On_Alarm), alarm)
            End If
        Next
        AlarmManager.EndUpdate()
    End Sub


    Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
        ShowMe()
    End Sub

#End If




    Private Sub FormReader_ON_BrailleOut(ByVal C As FormReader.clsControl, ByRef txt As String, ByRef label As String) Handles FormReader.ON_BrailleOut
        If C.C Is BT_Alarm1 Then
            label = GetButtonString(label, 0, True)

        ElseIf C.C Is BT_Alarm2 Then
            label = GetButtonString(label, 1, True)

        ElseIf C.C Is BT_Alarm3 Then
            label = GetButtonString(label, 2, True)

        ElseIf C.C Is BT_Alarm4 Then
            label = GetButtonString(label, 3, True)
        End If
    End Sub


    ''' <summary>
    ''' The alarms heading prefixes the content only when IsFocusedElementMessage is True; alarm
    ''' button labels are filled in as plain text.
    ''' </summary>
    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        If FormReader.IsFocusedElementMessage Then
            content = str.Sp_Alarms & ": "
        Else
            content = ""
        End If

#If ALARM Then
        If C.C Is BT_Alarm1 Then
            label = GetButtonString(label, 0, False)

        ElseIf C.C Is BT_Alarm2 Then
            label = GetButtonString(label, 1, False)

        ElseIf C.C Is BT_Alarm3 Then
            label = GetButtonString(label, 2, False)

        ElseIf C.C Is BT_Alarm4 Then
            label = GetButtonString(label, 3, False)
        End If
#End If
    End Sub
End Class

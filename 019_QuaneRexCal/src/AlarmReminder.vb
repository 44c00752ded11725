' Pops up a reminder window for calendar appointments whose alarm time has come, and lets the user
' dismiss them, snooze them or open the appointment. Appointments arrive through add, which stores
' them in AllReminders. check_alarms moves each due item that is not already listed into
' ShownReminders, plays a sound and shows the form. UpdateListBox rebinds the list box and enables
' buttons for the current count. Snoozes are scheduled with Pronto.AlarmManager: OnAlarm re-checks
' due items. When the window loses focus with items still listed, OnAlarmShowAgain is scheduled to
' list them again.
Partial Public Class AlarmReminder
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' MyNew runs after InitializeComponent because it sets the text of TB_RemindAgainTime and
    ''' hooks the form's events, so the controls must already exist.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub

    Private WithEvents FormReader As Pronto.FormReader
    Private WithEvents AppManager As Pronto.AppManager

#Region "." 'this region holds public fields and prop

    Event RequestShowAppointment(ByVal AppID As String, ByVal OccurrenceStart As DateTime)

    ''' <summary>
    ''' Localized text; UpdateListBox also hands it to clsRemindItem before each rebind.
    ''' </summary>
    Private str As AlarmReminder_Strings
    ''' <summary>
    ''' User settings loaded from Calendar.xml; SaveSettings writes them back after each snooze.
    ''' </summary>
    Public sett As AlarmReminderSettings

#End Region
#Region "." 'this region contains all module level fields

    ''' <summary>
    ''' Every reminder not yet closed, whether it is listed or waiting for its NextAlarmTime.
    ''' </summary>
    Private AllReminders As System.Collections.ArrayList
    ''' <summary>
    ''' The reminders currently listed, always kept as a subset of AllReminders.
    ''' </summary>
    Private ShownReminders As System.Collections.ArrayList
    ''' <summary>
    ''' Makes AlarmReminder_Deactivate use the long AutoReminderTime delay instead of the 30 second
    ''' retry; HideMe, opening an appointment and a suspend request set it.
    ''' </summary>
    Private ManualHide As Boolean

    Event done()
#End Region
#Region "." 'this region contains all module level methods

    Private Sub MyNew()
        str = New AlarmReminder_Strings
        sett = New AlarmReminderSettings
        AppManager = New Pronto.AppManager(Me)
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetCancelButton(Me.BT_Cancel)
            .LocalizeStrings(Me.str, "Calendar.xml", "")
            ' The stored user settings fill sett before the remind-again box reads its saved
            ' default text.
            Call Pronto.FormReader.ReadUserData(Me.sett, "Calendar.xml", "")
        End With

        TB_RemindAgainTime.Text = sett.TB_RemindAgainTime_DefaultText

        AllReminders = New System.Collections.ArrayList
        ShownReminders = New ArrayList

        ' Deactivate is hooked here by hand rather than with a Handles clause.
        AddHandler Me.Deactivate, AddressOf AlarmReminder_Deactivate

        Me.Visible = False
    End Sub

    Private Sub AlarmReminder_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The window is back in front, so any pending show-again alarm is cancelled, and the
        ' timeout countdown starts from zero.
        Pronto.AlarmManager.ClearAlarms(AddressOf OnAlarmShowAgain)
        TimeoutCnt = 0
        Tmr_Timeout.Enabled = True
        ManualHide = False
    End Sub

    Private Sub AlarmReminder_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs)
        Tmr_Timeout.Enabled = False
        ' If focus is lost while the window is still shown and not deliberately hidden, the listed
        ' items come back after 30 seconds; otherwise they come back after sett.AutoReminderTime
        ' minutes.
        If Me.Visible And Not (ManualHide) Then
            If ShownReminders.Count > 0 Then
                AlarmAgain(30)
            End If
        Else
            If ShownReminders.Count > 0 Then
                AlarmAgain()
            End If
        End If
    End Sub

#Region "." 'this region holds methods to alter reminder lists

    Sub add(ByVal Appointments() As Cal.clsAlarmListItem, ByVal LastAlarmTime As DateTime)
        If Not (sett.RemindMe) Then Exit Sub
        For Each A As Cal.clsAlarmListItem In Appointments
            Dim RemindItem As New clsRemindItem(A.appointment.ID, A.StartDateTime, A.appointment.Subject)
            ' Setting NextAlarmTime to LastAlarmTime makes every new item count as due in the
            ' check_alarms call below, because CompareTo returns 0 and only greater values are
            ' skipped.
            RemindItem.NextAlarmTime = LastAlarmTime
            AllReminders.Add(RemindItem)
            RemindItem = Nothing
        Next
        check_alarms(LastAlarmTime)
    End Sub

    Sub cleanup_reminderlist()
        'remove reminders for deleted apps
        Dim A As Cal.App
        Dim X As Integer
        ' Both loops run backwards, so removing an item never shifts the items still to be
        ' visited.
        For X = AllReminders.Count - 1 To 0 Step -1
            Dim RI As clsRemindItem = AllReminders(X)
            A = Cal.C_getApp(RI.ID)
            If A Is Nothing Then AllReminders.Remove(RI)
        Next
        For X = ShownReminders.Count - 1 To 0 Step -1
            Dim RI As clsRemindItem = ShownReminders(X)
            A = Cal.C_getApp(RI.ID)
            If A Is Nothing Then ShownReminders.Remove(RI)
        Next
    End Sub

    Sub del(ByVal id As String)
        Dim X As Integer
        For X = AllReminders.Count - 1 To 0 Step -1
            Dim RI As clsRemindItem = AllReminders(X)
            If RI.ID = id Then AllReminders.Remove(RI)
        Next
        Dim Removed As Integer = 0
        For X = ShownReminders.Count - 1 To 0 Step -1
            Dim RI As clsRemindItem = ShownReminders(X)
            If RI.ID = id Then
                ShownReminders.Remove(RI)
                Removed += 1
            End If
        Next
        ' The list is redrawn only if a listed item was removed; changes to AllReminders alone do
        ' not affect the window.
        If Removed > 0 Then UpdateListBox(Pronto.DateTime.GetLocalTime)
    End Sub

#End Region
#Region "." 'this region holds methods to show and hide the reminder

#Region "." 'this region holds main methods

    Public Sub ShowWindow()
        If Me.Visible = False Then ShowMe()
        Me.BringToFront()
        Me.LB_Reminders.Focus()
        UpdateListBox(Pronto.DateTime.GetLocalTime)
        ' A window the user opened on purpose does not auto-hide.
        Tmr_Timeout.Enabled = False
    End Sub

    Private Sub Bt_closeThis_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_CloseThis.Click
        If Not (LB_Reminders.SelectedItem Is Nothing) Then
            Dim RemindItem As clsRemindItem = LB_Reminders.SelectedItem
            AllReminders.Remove(RemindItem)
            ShownReminders.Remove(RemindItem)
            If ShownReminders.Count > 0 Then
                UpdateListBox(Pronto.DateTime.GetLocalTime)
                Me.LB_Reminders.Focus()
            Else
                HideMe()
            End If
        End If
    End Sub

    Private Sub Bt_closeAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_CloseAll.Click
        AllReminders.Clear()
        ShownReminders.Clear()
        HideMe()
    End Sub

    Private Sub Bt_remindThisAgain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_RemindThisAgain.Click
        If Not (LB_Reminders.SelectedItem Is Nothing) Then
            Dim RemindItem As clsRemindItem = LB_Reminders.SelectedItem
            ' The item stays in AllReminders with a later NextAlarmTime, so the OnAlarm call at
            ' that time finds it due and lists it again.
            RemindItem.NextAlarmTime = GetRemindAgainTime()
            ShownReminders.Remove(RemindItem)
            Pronto.AlarmManager.SetAlarm(RemindItem.NextAlarmTime, AddressOf OnAlarm, Nothing)
            If ShownReminders.Count > 0 Then
                UpdateListBox(Pronto.DateTime.GetLocalTime)
                Me.LB_Reminders.Focus()
            Else
                HideMe()
            End If
        End If
    End Sub

    Private Sub Bt_remindAllAgain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_RemindAllAgain.Click
        Do_RemindAllAgain()
    End Sub

    Private Sub Bt_openThis_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OpenThis.Click
        If Not (LB_Reminders.SelectedItem Is Nothing) Then
            Dim RemindItem As clsRemindItem = LB_Reminders.SelectedItem
            Me.ManualHide = True
            ' ManualHide is set before the event is raised so that the loss of focus to the
            ' appointment view takes the long re-alarm path.
            RaiseEvent RequestShowAppointment(RemindItem.ID, RemindItem.starttime)
            HideMe()
        End If
    End Sub

    Private Sub Bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.HideMe()
    End Sub

#End Region
#Region "." 'this region holds support methods

    Private Sub check_alarms(ByVal t As DateTime)
        Dim NewFromPrevious As clsRemindItem = Nothing
        Dim NewReminders As New ArrayList

        For Each R As clsRemindItem In AllReminders
            ' Items with a future NextAlarmTime are skipped; an item counts as due when its time
            ' is at or before t.
            If R.NextAlarmTime.CompareTo(t) > 0 Then
            Else
                Dim I As Integer = Me.ShownReminders.IndexOf(R)
                If I < 0 Then
                    ' The sound plays once for each newly due item, not once per call.
                    PlayReminderSound()
                    NewReminders.Add(R)
                End If
            End If
        Next
        If NewReminders.Count > 0 Then
            NewReminders.Sort()
            ' The first new item in sorted order becomes the selection, so the user lands on a
            ' fresh reminder instead of an older one.
            NewFromPrevious = NewReminders(0)
            ShownReminders.AddRange(NewReminders)
            ShownReminders.Sort()
            If Me.Visible = False Then
                ShowMe()
            Else
                Me.BringToFront()
                Me.LB_Reminders.Focus()
            End If
        End If
        If Me.Visible Then
            UpdateListBox(t, NewFromPrevious)
        End If
    End Sub

    Private Sub UpdateListBox(ByVal t As DateTime, Optional ByVal sel_item As clsRemindItem = Nothing)

        ' The old selected index is kept unless the item to select is in the list; for example,
        ' index 2 of three items becomes 1 after one item is closed.
        Dim NewSelectedIndex As Integer = LB_Reminders.SelectedIndex

        If Not (sel_item Is Nothing) Then
            Dim I As Integer = ShownReminders.IndexOf(sel_item)
            If I >= 0 Then NewSelectedIndex = I
        End If

        clsRemindItem.str = Me.str

        ' Clearing DataSource first forces the list box to read the same ArrayList again, since an
        ' ArrayList gives no change notice.
        LB_Reminders.DataSource = Nothing
        LB_Reminders.Items.Clear()
        LB_Reminders.DataSource = Me.ShownReminders

        ' The index is clamped to the last item so that a removal at the end still leaves a
        ' selection.
        If NewSelectedIndex >= LB_Reminders.Items.Count Then NewSelectedIndex = LB_Reminders.Items.Count - 1
        If NewSelectedIndex >= 0 Then
            Try
                LB_Reminders.SelectedItem = LB_Reminders.Items(NewSelectedIndex)
            Catch ex As Exception
            End Try
        End If

        If LB_Reminders.Items.Count < 1 Then
            BT_CloseThis.Enabled = False
            BT_CloseAll.Enabled = False
            TB_RemindAgainTime.Enabled = False
            BT_RemindThisAgain.Enabled = False
            BT_RemindAllAgain.Enabled = False
            BT_OpenThis.Enabled = False
        Else
            ' With a single item, the close-all and remind-all buttons are disabled.
            If LB_Reminders.Items.Count = 1 Then
                BT_CloseThis.Enabled = True
                BT_CloseAll.Enabled = False
                TB_RemindAgainTime.Enabled = True
                BT_RemindThisAgain.Enabled = True
                BT_RemindAllAgain.Enabled = False
                BT_OpenThis.Enabled = True
            Else
                BT_CloseThis.Enabled = True
                BT_CloseAll.Enabled = True
                TB_RemindAgainTime.Enabled = True
                BT_RemindThisAgain.Enabled = True
                BT_RemindAllAgain.Enabled = True
                BT_OpenThis.Enabled = True
            End If
        End If
    End Sub

    Private Sub ShowMe()
        Me.Tmr_UpdListbox.Enabled = True
        ' With -1, the first timer tick only records the minute; later ticks redraw the list when
        ' the minute changes.
        UpdListbox_lastUpdateMinute = -1

        Me.Focus()
        Me.Visible = True
        Me.Show()
        Me.LB_Reminders.Focus()

    End Sub

    Private Sub HideMe()
        Tmr_UpdListbox.Enabled = False
        ' done is raised before ManualHide is set and before the form hides.
        RaiseEvent done()
        ManualHide = True
        Me.Visible = False
        Me.Hide()

    End Sub

    Private Sub PlayReminderSound()
        If Not (sett.RemindWithSound) Then Exit Sub
        Dim wavf As String = Pronto.Strings.Pathes.Beep + "\notify.wav"
        Pronto.Audio.play_wav_or_mp3(wavf, True)
    End Sub

    Private Sub PlayTimeoutSound()
        If Not (sett.RemindWithSound) Then Exit Sub
        Dim wavf As String = Pronto.Strings.Pathes.Beep + "\calalarm.wav"
        Pronto.Audio.play_wav_or_mp3(wavf, True)
    End Sub

    Private Function GetRemindAgainTime() As DateTime
        Dim T As DateTime = Pronto.DateTime.GetLocalTime
        Pronto.DateTime.TimeRoundToMinutes(T)
        Dim ts As TimeSpan = Pronto.DateTime.TimeSpanFn.DHMstr2ts(TB_RemindAgainTime.Text)
        Dim M1 As New TimeSpan(0, 1, 0)
        ' Intervals under one minute, including a zero from an empty or unparsable text, are
        ' raised to one minute.
        If ts.CompareTo(M1) < 0 Then ts = New TimeSpan(0, 1, 0)
        ' The interval is written back in its normalized text form and saved, so it becomes the
        ' default next time.
        sett.TB_RemindAgainTime_DefaultText = Pronto.DateTime.TimeSpanFn.ts2DHMstr(ts)
        SaveSettings()
        T = T.Add(ts)
        Return T
    End Function

    Private Sub Do_RemindAllAgain()
        Dim NextAlarmTime As DateTime = GetRemindAgainTime()
        ' Every listed item gets the same time and one shared alarm; AllReminders keeps them so
        ' that OnAlarm lists them again.
        For Each R As clsRemindItem In ShownReminders
            R.NextAlarmTime = NextAlarmTime
        Next
        If Me.ShownReminders.Count > 0 Then
            ShownReminders.Clear()
            Pronto.AlarmManager.SetAlarm(NextAlarmTime, AddressOf OnAlarm, Nothing)
        End If
        HideMe()
    End Sub

#End Region
#End Region
    Sub SaveSettings()
        Pronto.FormReader.WriteUserData(sett, "Calendar.xml", "")
    End Sub
#End Region
#Region "." 'this region holds event handlers of this form and its controls

#Region "." 'this region holds Reminder events

    Private TimeoutCnt As Integer = 0
    Private UpdListbox_lastUpdateMinute As Integer

#Region "." 'this region holds FormReader events

    Private Sub FormReader_ON_DeviceKey(ByVal c As Pronto.FormReader.clsControl, ByVal ie As Pronto.Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
        Dim key As String = ie.DeviceKeyString
        ' Device keys whose string contains D, W or S, or the text B9, count as user activity and
        ' stop the auto-hide countdown.
        If key.IndexOfAny("DWS".ToCharArray) >= 0 OrElse key.IndexOf("B9") >= 0 Then
            Me.Tmr_Timeout.Enabled = False
        End If
    End Sub

    Private Sub FormReader_ON_Key(ByVal C As Pronto.FormReader.clsControl, ByVal e As Pronto.Keyboard.clsPS2Keys) Handles FormReader.ON_Key
        ' Any keyboard key stops the auto-hide countdown.
        Me.Tmr_Timeout.Enabled = False
        If e.Handled Then
        End If
    End Sub

#End Region
#Region "." 'this region holds AppManager events

    Private Sub AppManager_On_RequestSuspend(ByRef deny As Boolean) Handles AppManager.On_RequestSuspend
        ' A visible window that is about to be suspended is treated as hidden on purpose, so
        ' losing focus schedules the long re-alarm.
        If Me.Visible Then Me.ManualHide = True
    End Sub

#End Region
#Region "." 'this region holds Timer events

    Private Sub Tmr_Timeout_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tmr_Timeout.Tick
        ' Ticks 0 and 1 are silent, ticks 2 to 6 play the timeout sound, and tick 7 hides the
        ' window if nothing stopped the timer.
        If Me.TimeoutCnt < 7 Then
            If Me.TimeoutCnt >= 2 Then PlayTimeoutSound()
        Else
            Tmr_Timeout.Enabled = False
            HideMe()
        End If
        TimeoutCnt += 1
    End Sub

    Private Sub Tmr_UpdListbox_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tmr_UpdListbox.Tick
        Dim NowTime As DateTime = Pronto.DateTime.GetLocalTime
        If UpdListbox_lastUpdateMinute = -1 Then
            UpdListbox_lastUpdateMinute = NowTime.Minute
        Else
            If NowTime.Minute <> UpdListbox_lastUpdateMinute Then
                UpdateListBox(NowTime)
                UpdListbox_lastUpdateMinute = NowTime.Minute
            End If
        End If
    End Sub

#End Region

#End Region
#End Region
#Region "." ' callback functions
    ' call backs


    Private Sub OnAlarm(ByVal AlarmItems() As Pronto.AlarmManager.clsAlarmItem)
        If sett.RemindMe Then
            ' After sorting, the last item carries the latest time, so one check covers every
            ' reminder due up to it; an empty array is skipped.
            Array.Sort(AlarmItems)
            Dim X As Integer = AlarmItems.GetUpperBound(0)
            If X >= 0 Then Me.check_alarms(AlarmItems(X).time)
        Else
            ' When reminders are turned off, pending and shown items are dropped instead of being
            ' shown.
            Me.ShownReminders.Clear()
            Me.AllReminders.Clear()
        End If
    End Sub

    Private Sub OnAlarmShowAgain(ByVal AlarmItems() As Pronto.AlarmManager.clsAlarmItem)
        If sett.RemindMe Then
            If AlarmItems.GetUpperBound(0) >= 0 Then
                ' Clearing the shown list makes check_alarms treat every due item as new, so the
                ' sound plays and the window reopens.
                Me.ShownReminders.Clear()
                Me.check_alarms(AlarmItems(0).time)
            End If
        Else
            Me.ShownReminders.Clear()
            Me.AllReminders.Clear()
        End If

    End Sub

    Private Sub AlarmAgain(Optional ByVal InSeconds As Integer = -1)
        Dim NextAlarmTime As DateTime
        ' A value of zero or less means the default delay of sett.AutoReminderTime minutes; for
        ' example, 30 means 30 seconds from now.
        If InSeconds <= 0 Then
            NextAlarmTime = Pronto.DateTime.GetLocalTime.AddMinutes(sett.AutoReminderTime)
        Else
            NextAlarmTime = Pronto.DateTime.GetLocalTime.AddSeconds(InSeconds)
        End If
        If ShownReminders.Count > 0 Then
            Pronto.AlarmManager.SetAlarm(NextAlarmTime, AddressOf OnAlarmShowAgain, Nothing)
        End If
    End Sub

#End Region

End Class

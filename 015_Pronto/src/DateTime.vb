''' <summary>
''' Converts dates, times and time spans to and from text using the culture's patterns, loads and
''' saves the user's date/time patterns and time zone, and shares the single ProntoLib.Clock alarm
''' among many timed callbacks. DateTime.init builds defaults from the patterns captured earlier by
''' initDefaultValues, overlays the saved values, copies them into Strings.MyCultureInfo, switches
''' the clock to the saved zone and then starts AlarmManager. AlarmManager keeps a shared list of
''' callbacks and, after each change, sorts it and hands the earliest time to the private MyAlarm
''' class. MyAlarm either arms the clock's alarm or, in polling mode, waits for PollAlarms calls.
''' When it fires, notify_alarms takes every entry due within the next 20 seconds, calls each
''' callback once with all of its due entries, then re-arms for whatever remains.
''' </summary>
Public Class DateTime
    Public Class DateTimeSettings
        ''' <summary>
        ''' Holds the ToString text of a ProntoLib time zone; init compares it against each zone's
        ''' ToString, and SaveTimeZone writes it back.
        ''' </summary>
        Public TimeZone As String = ""

        Public LongDatePattern As String
        Public ShortDatePattern As String
        Public TinyDatePattern As String

        Public LongTimePattern As String
        Public ShortTimePattern As String

        Public S4_UseLongDatePattern As Boolean
        Public S4_UseLongTimePattern As Boolean

        ''' <summary>
        ''' Captured once by initDefaultValues and Nothing until then, so DefaultValues must not run
        ''' before it (def_ShortDate.Replace would throw).
        ''' </summary>
        Private Shared def_LongDate As String
        Private Shared def_ShortDate As String

        Private Shared def_LongTime As String
        Private Shared def_ShortTime As String

        Friend Shared Sub initDefaultValues(ByVal ci As Globalization.CultureInfo)
            def_LongDate = ci.DateTimeFormat.LongDatePattern
            def_ShortDate = ci.DateTimeFormat.ShortDatePattern
            def_LongTime = ci.DateTimeFormat.LongTimePattern
            def_ShortTime = ci.DateTimeFormat.ShortTimePattern
        End Sub

        Public Shared Function DefaultValues() As DateTimeSettings
            Dim RetVal As New DateTimeSettings

            With Strings.MyCultureInfo.DateTimeFormat
                RetVal.LongDatePattern = def_LongDate
                RetVal.ShortDatePattern = def_ShortDate
                ' String.Replace removes every "yy", so "yyyy" disappears and Trim then strips the
                ' separators left at either end: "dd.MM.yyyy" becomes "dd.MM." and then "dd.MM",
                ' and "M/d/yyyy" becomes "M/d".
                RetVal.TinyDatePattern = def_ShortDate.Replace("yy", "").Replace("yy", "").Trim(".,:-;/ ".ToCharArray)
                RetVal.LongTimePattern = def_LongTime
                RetVal.ShortTimePattern = def_ShortTime
                RetVal.S4_UseLongDatePattern = True
                RetVal.S4_UseLongTimePattern = False
            End With

            Return RetVal
        End Function
    End Class

    ''' <summary>
    ''' Nothing until init runs; Date2DMStr and the save methods read it directly.
    ''' </summary>
    Public Shared Settings As DateTimeSettings

    Public Class TimeSpanFn
        ''' <summary>
        ''' Rounds to the nearest whole minute, with 30 seconds going up: 1:29:45 gains 15 s to
        ''' 1:30:00 and 1:29:20 loses 20 s. Only the Seconds component is looked at, so any
        ''' milliseconds stay in the result.
        ''' </summary>
        Public Shared Sub RoundToMinutes(ByRef ts As TimeSpan)
            If ts.Seconds >= 30 Then
                ts = ts.Add(New TimeSpan(0, 0, 60 - ts.Seconds))
            Else
                ts = ts.Subtract(New TimeSpan(0, 0, ts.Seconds))
            End If
        End Sub

        ''' <summary>
        ''' Produces "D:HH:MM", the layout DHMstr2ts reads back. For example, 1 day 2:05:40 rounds
        ''' to 1.02:06:00 and gives "1:02:06"; without the day part it gives "02:06".
        ''' </summary>
        Public Shared Function ts2DHMstr(ByVal ts As TimeSpan, Optional ByVal RoundToMin As Boolean = True, Optional ByVal CutoffDaysIfZero As Boolean = True) As String
            Dim RetVal As String = ""

            If RoundToMin Then RoundToMinutes(ts)

            If ts.Days > 0 Or Not CutoffDaysIfZero Then RetVal &= ts.Days.ToString & ":"
            ' In the custom format "00:", the colon is literal, so 2 hours becomes "02:". Hours
            ' only run from 0 to 23 here, because whole days go into the day field.
            RetVal &= ts.Hours.ToString("00" & ":")
            RetVal &= ts.Minutes.ToString("00")

            Return RetVal
        End Function

        ''' <summary>
        ''' No rounding is done here. With CutoffHoursIfZero set, 0:05:07 gives "05:07", and by
        ''' default it gives "00:05:07". The hour field is tested with TotalHours, so 1 day 0:05:07
        ''' still shows "00:".
        ''' </summary>
        Public Shared Function ts2DHMSstr(ByVal ts As TimeSpan, Optional ByVal CutoffHoursIfZero As Boolean = False, Optional ByVal CutoffDaysIfZero As Boolean = True) As String
            Dim RetVal As String = ""

            If ts.Days > 0 Or Not CutoffDaysIfZero Then RetVal &= ts.Days.ToString & ":"
            If ts.TotalHours >= 1 Or Not CutoffHoursIfZero Then RetVal &= ts.Hours.ToString("00" & ":")
            RetVal &= ts.Minutes.ToString("00" & ":")
            RetVal &= ts.Seconds.ToString("00")

            Return RetVal
        End Function

        Public Shared Function ts2DHMS_speakstr(ByVal ts As TimeSpan, Optional ByVal CutoffHoursIfZero As Boolean = False, Optional ByVal CutoffDaysIfZero As Boolean = True) As String
            Dim RetVal As String = ""

            ' Picks the spoken template that contains the largest unit still shown; the templates
            ' in Strings.DateTime hold the markers _D_, _H_, _M_ and _S_.
            If ts.Days > 0 Or Not CutoffDaysIfZero Then
                RetVal = Strings.DateTime.timespan_D_H_M_S_sp
            Else
                If ts.Hours > 0 Or Not CutoffHoursIfZero Then
                    RetVal = Strings.DateTime.timespan_H_M_S_sp
                Else
                    RetVal = Strings.DateTime.timespan_M_S_sp
                End If
            End If

            ' Markers are replaced with unpadded numbers, and markers that are missing from the
            ' chosen template are left alone.
            RetVal = RetVal.Replace("_D_", ts.Days.ToString).Replace("_H_", ts.Hours.ToString).Replace("_M_", ts.Minutes.ToString).Replace("_S_", ts.Seconds.ToString)

            Return RetVal
        End Function

        ''' <summary>
        ''' Fields are read from the right, but the four-argument TimeSpan constructor is (days,
        ''' hours, minutes, seconds). The last field therefore becomes minutes, the one before it
        ''' hours, and the first days: "1:02:06" gives 1 day 2 h 6 min, and "02:30" gives 2 h 30
        ''' min. Extra leading fields are ignored.
        ''' </summary>
        Public Shared Function DHMstr2ts(ByVal str As String) As TimeSpan
            Dim RetVal As TimeSpan
            Dim hh, mm, ss As Integer

            Dim elements() As String = str.Split(":")
            Dim ub As Integer = elements.GetUpperBound(0)

            If ub >= 0 Then ss = str2int32(elements(ub)) Else ss = 0
            If ub >= 1 Then mm = str2int32(elements(ub - 1)) Else mm = 0
            If ub >= 2 Then hh = str2int32(elements(ub - 2)) Else hh = 0

            RetVal = New TimeSpan(hh, mm, ss, 0)

            Return RetVal
        End Function

        ''' <summary>
        ''' Right to left, the fields are seconds, minutes, hours and days: "1:02:03:04" gives 1 day
        ''' 2 h 3 min 4 s, and "05:07" gives 5 min 7 s. The constructor carries values over, so
        ''' "90:00" becomes 1 h 30 min.
        ''' </summary>
        Public Shared Function DHMSstr2ts(ByVal str As String) As TimeSpan
            Dim RetVal As TimeSpan
            Dim dd, hh, mm, ss As Integer

            Dim elements() As String = str.Split(":")
            Dim ub As Integer = elements.GetUpperBound(0)

            If ub >= 0 Then ss = str2int32(elements(ub)) Else ss = 0
            If ub >= 1 Then mm = str2int32(elements(ub - 1)) Else mm = 0
            If ub >= 2 Then hh = str2int32(elements(ub - 2)) Else hh = 0
            If ub >= 3 Then dd = str2int32(elements(ub - 3)) Else dd = 0

            RetVal = New TimeSpan(dd, hh, mm, ss)

            Return RetVal
        End Function

        ''' <summary>
        ''' Any conversion failure, such as non-digits or a number too large for Int32, yields 0, so
        ''' a bad field counts as zero instead of raising an error.
        ''' </summary>
        Private Shared Function str2int32(ByVal str As String) As Int32
            Dim RetVal As Int32

            Try
                RetVal = Convert.ToInt32(str)
            Catch ex As Exception
                RetVal = 0
            End Try

            Return RetVal
        End Function
    End Class

    Private Declare Sub SetDaylightTime Lib "coredll" (ByVal dst As Int32)

    ''' <summary>
    ''' Defaults are loaded before ReadUserData so that any field missing from Pronto.xml keeps its
    ''' default. The culture is only updated after both steps.
    ''' </summary>
    Friend Shared Sub init()
        Settings = DateTimeSettings.DefaultValues
        FormReader.ReadUserData(Settings, "Pronto.xml", "")
        SaveSettingsToMyCultureinfo()
        ' Writes 0 to the clock's AutoDST registry value and passes 0 to SetDaylightTime before
        ' any zone is applied.
        Pronto.Tools.Registry.SetValue("SOFTWARE\Microsoft\Clock", "AutoDST", 0, Microsoft.Win32.RegistryValueKind.DWord)
        SetDaylightTime(0)

        Dim TimeZoneJustSet As System.DateTime

        ' The first zone whose ToString matches the saved name ends the search. The zone is only
        ' assigned if its StandardName differs from the current one, and if nothing matches the
        ' zone is left unchanged.
        For Each tz As ProntoLib.TimeZoneInformation In ProntoLib.Clock.TimeZones
            Try
                If tz.ToString = Settings.TimeZone Then
                    If Not ProntoLib.Clock.TimeZone.StandardName = tz.StandardName Then
                        ' Local time is saved before the zone changes and written back afterwards,
                        ' so the wall-clock time is the same after the switch as before it.
                        TimeZoneJustSet = ProntoLib.Clock.LocalTime
                        ProntoLib.Clock.TimeZone = tz
                        ProntoLib.Clock.LocalTime = TimeZoneJustSet
                    End If
                    Exit For
                End If
            Catch ex As Exception
            End Try
        Next

        ' Runs last; it attaches MyAlarm to ProntoLib.Clock.OnAlarm.
        AlarmManager.init()
    End Sub

    ''' <summary>
    ''' Returns True only when the clock's zone differed from the stored one and the settings were
    ''' rewritten to Pronto.xml.
    ''' </summary>
    Friend Shared Function SaveTimeZone() As Boolean
        Dim RetVal As Boolean
        If Not Settings.TimeZone = ProntoLib.Clock.TimeZone.ToString Then
            Settings.TimeZone = ProntoLib.Clock.TimeZone.ToString
            FormReader.WriteUserData(Settings, "Pronto.xml", "")
            RetVal = True
        Else
            RetVal = False
        End If
        Return RetVal
    End Function

    Friend Shared Sub SaveSettingsToXML_and_MyCultureInfo()
        FormReader.WriteUserData(Settings, "Pronto.xml", "")
        SaveSettingsToMyCultureinfo()
    End Sub

    ''' <summary>
    ''' After this, Date2Str, Date2LStr, the Time2 formatters and both parsers use the user's
    ''' patterns. TinyDatePattern is not part of the culture; Date2DMStr reads it from Settings.
    ''' </summary>
    Friend Shared Sub SaveSettingsToMyCultureinfo()
        With Strings.MyCultureInfo.DateTimeFormat
            .ShortDatePattern = Settings.ShortDatePattern
            .LongDatePattern = Settings.LongDatePattern
            .ShortTimePattern = Settings.ShortTimePattern
            .LongTimePattern = Settings.LongTimePattern
        End With
    End Sub

    Public Shared Function GetLocalTime() As System.DateTime
        Dim RetVal As System.DateTime
        RetVal = ProntoLib.Clock.LocalTime
        Return RetVal
    End Function

    Public Shared Function GetNextAlarmTime() As System.DateTime
        Dim RetVal As System.DateTime
        RetVal = ProntoLib.Clock.AlarmTime
        Return RetVal
    End Function

    ''' <summary>
    ''' Throws away the success flag, so a failed parse silently returns today's date.
    ''' </summary>
    Public Shared Function Str2Date(ByVal S As String) As Date
        Dim OK As Boolean
        Str2Date = Str2Date(S, OK)
    End Function
    Public Shared Function Str2Date(ByVal S As String, ByRef success As Boolean) As Date
        success = True
        Try
            ' With NoCurrentDateDefault, a time-only string gets the date 0001-01-01 instead of
            ' today.
            Return Date.Parse(S, Strings.MyCultureInfo, Globalization.DateTimeStyles.NoCurrentDateDefault)
        Catch ex As Exception
        End Try
        success = False
        Return Date.Today
    End Function

    Public Shared Function Str2Time(ByVal S As String) As Date
        Dim OK As Boolean
        Str2Time = Str2Time(S, OK)
    End Function
    Public Shared Function Str2Time(ByVal S As String, ByRef success As Boolean) As Date
        success = True
        Try
            ' With DateTimeStyles.None, a time-only string such as "14:30" is given the current
            ' date. If parsing fails, the clock's local time is returned and success is set to
            ' False.
            Return Date.Parse(S, Strings.MyCultureInfo, Globalization.DateTimeStyles.None)
        Catch ex As Exception
        End Try
        success = False
        Return ProntoLib.Clock.LocalTime
    End Function

    Public Shared Function Date2Str(ByVal D As Date) As String
        Dim ci As System.Globalization.CultureInfo = Strings.MyCultureInfo
        Try
            ' If the culture's pattern is invalid, the fixed "dd.MM.yyyy" layout is used instead.
            Return D.ToString(Strings.MyCultureInfo.DateTimeFormat.ShortDatePattern, ci.DateTimeFormat)
        Catch ex As Exception
            Return D.ToString("dd.MM.yyyy", ci.DateTimeFormat)
        End Try
    End Function

    Public Shared Function Date2LStr(ByVal D As Date) As String
        Dim ci As System.Globalization.CultureInfo = Strings.MyCultureInfo
        Try
            Return D.ToString(Strings.MyCultureInfo.DateTimeFormat.LongDatePattern, ci.DateTimeFormat)
        Catch ex As Exception
            Return D.ToString("dddd, d.MMMM yyyy", ci.DateTimeFormat)
        End Try
    End Function

    Public Shared Function Date2DMStr(ByVal d As System.DateTime) As String
        Try
            ' Uses the day-and-month pattern derived in DefaultValues (or loaded from XML), with
            ' "dd.MM" as the fallback.
            Return d.ToString(Settings.TinyDatePattern, Strings.MyCultureInfo.DateTimeFormat)
        Catch ex As Exception
            Return d.ToString("dd.MM", Strings.MyCultureInfo.DateTimeFormat)
        End Try
    End Function

    Public Shared Function Time2HMSStr(ByVal T As System.DateTime) As String
        Try
            Return Format(T, Strings.MyCultureInfo.DateTimeFormat.LongTimePattern)
        Catch ex As Exception
            Return Format(T, "HH:mm:ss")
        End Try
    End Function

    Public Shared Function Time2HMStr(ByVal T As System.DateTime) As String
        Try
            Return Format(T, Strings.MyCultureInfo.DateTimeFormat.ShortTimePattern)
        Catch ex As Exception
            Return Format(T, "HH:mm")
        End Try
    End Function

    ''' <summary>
    ''' Same rounding as TimeSpanFn.RoundToMinutes: 10:15:45 becomes 10:16:00 and 10:15:20 becomes
    ''' 10:15:00, with milliseconds kept.
    ''' </summary>
    Public Shared Sub TimeRoundToMinutes(ByRef t As System.DateTime)
        If t.Second >= 30 Then
            t = t.AddSeconds(60 - t.Second)
        Else
            t = t.Subtract(New TimeSpan(0, 0, t.Second))
        End If
    End Sub
End Class

Public Class AlarmManager
    Public Delegate Sub CallbackFn(ByVal AlarmItems() As clsAlarmItem)
    ''' <summary>
    ''' Holds clsAlarmItem entries. It is sorted by time whenever update_my_alarms runs
    ''' unsuppressed, so the list can be unsorted during BeginUpdate.
    ''' </summary>
    Private Shared Alarms As New ArrayList
    ''' <summary>
    ''' Set while callbacks run, so that SetAlarm or ClearAlarms called from inside a callback does
    ''' not re-arm in the middle of dispatch; notify_alarms re-arms once at the end.
    ''' </summary>
    Private Shared DuringNotification As Boolean = False
    Private Shared DuringUserChanges As Boolean = False

    Friend Sub New()
    End Sub

    Public Class clsAlarmItem
        Implements IComparable
        Public time As System.DateTime
        Public callb As CallbackFn
        Public cookie As Object

        Public Sub New(ByVal time As System.DateTime, ByVal callb As CallbackFn, ByVal cookie As Object)
            With Me
                .time = time
                .callb = callb
                .cookie = cookie
            End With
        End Sub

        ''' <summary>
        ''' Orders entries by time for Alarms.Sort; compared with anything else, the entry reports
        ''' itself as greater.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf (obj) Is clsAlarmItem Then
                Dim ai As clsAlarmItem = obj
                Return Me.time.CompareTo(ai.time)
            Else
                Return 1
            End If
        End Function
    End Class

    Friend Shared Sub init()
        MyAlarm.init()
    End Sub

    ''' <summary>
    ''' Each call adds a separate entry, even for a repeated time and callback. A time already in
    ''' the past is armed no earlier than 20 seconds from now by SetProntoLibAlarm.
    ''' </summary>
    Public Shared Sub SetAlarm(ByVal time As System.DateTime, ByVal callback As CallbackFn, Optional ByVal cookie As Object = Nothing)
        Alarms.Add(New clsAlarmItem(time, callback, cookie))
        update_my_alarms()
    End Sub

    Public Shared Sub ClearAlarms(ByVal callback As CallbackFn)
        Dim x As clsAlarmItem
        ' Walks backwards so that RemoveAt does not shift entries still to be checked. Delegate
        ' equality matches both the target object and the method.
        For i As Integer = Alarms.Count - 1 To 0 Step -1
            x = Alarms(i)
            If x.callb.Equals(callback) Then Alarms.RemoveAt(i)
        Next
        update_my_alarms()
    End Sub

    ''' <summary>
    ''' Not nested: one EndUpdate ends the batch, however many BeginUpdate calls came before it.
    ''' </summary>
    Public Shared Sub BeginUpdate()
        DuringUserChanges = True
    End Sub

    Public Shared Sub EndUpdate()
        DuringUserChanges = False
        update_my_alarms()
    End Sub

    Friend Shared Function DebugAlarmList() As ArrayList
        Dim RetVal As New ArrayList
        For Each ai As clsAlarmItem In Alarms
            RetVal.Add("at " & ai.time.ToString)
        Next
        Return RetVal
    End Function

    ''' <summary>
    ''' These three only forward to MyAlarm. In polling mode the clock's alarm stays cancelled, and
    ''' the caller must call PollAlarms.
    ''' </summary>
    Friend Shared Sub EnterPollingMode()
        MyAlarm.EnterPollingMode()
    End Sub

    Friend Shared Sub ExitPollingMode()
        MyAlarm.ExitPollingMode()
    End Sub

    Friend Shared Function PollAlarms(ByVal activate As Boolean) As Boolean
        Return MyAlarm.PollAlarms(activate)
    End Function

    Private Shared Sub update_my_alarms()
        ' The handler is attached only once, the first time any alarm exists, and is never
        ' removed.
        Static alarm_activated As Boolean = False

        If DuringNotification Then Exit Sub
        If DuringUserChanges Then Exit Sub

        If Alarms.Count > 0 Then
            Alarms.Sort()
            If Not alarm_activated Then
                AddHandler MyAlarm.OnAlarm, AddressOf notify_alarms
                alarm_activated = True
            End If
            ' The AlarmTime setter ignores an unchanged value, so re-sorting with the same
            ' earliest entry does not touch the clock.
            MyAlarm.AlarmTime = CType(Alarms(0), clsAlarmItem).time
        Else
            MyAlarm.Clear()
        End If
    End Sub

    Private Shared Sub notify_alarms(ByVal AlrmTm As System.DateTime)
        Dim x, y As clsAlarmItem

        ' Everything due before now plus 20 seconds is taken. This is the same margin
        ' SetProntoLibAlarm uses as the earliest time it will arm, so an entry that close is
        ' delivered now instead.
        Dim time2 As System.DateTime = ProntoLib.Clock.LocalTime.AddSeconds(20)
        Dim LookUpList As New ArrayList

        For i As Integer = Alarms.Count - 1 To 0 Step -1
            y = Alarms(i)
            If y.time.CompareTo(time2) < 0 Then
                LookUpList.Add(y)
                Alarms.RemoveAt(i)
            End If
        Next

        DuringNotification = True
        ' Groups the due entries by callback. LookUpList was filled from the end of Alarms, so
        ' when Alarms is sorted its last item is the earliest. For due entries A 10:00, B 10:01
        ' and A 10:02, A is called with [10:00, 10:02] and then B with [10:01]. Dim list(i) holds
        ' i+1 items: y plus its i matches.
        While LookUpList.Count > 0
            Dim i As Integer = LookUpList.Count - 1
            y = LookUpList(i)
            LookUpList.RemoveAt(i)
            i = 0
            For Each x In LookUpList
                If x.callb.Equals(y.callb) Then i += 1
            Next
            Dim list(i) As clsAlarmItem
            list(0) = y
            Dim nextitem As Integer = 1
            For i = LookUpList.Count - 1 To 0 Step -1
                x = LookUpList(i)
                If x.callb.Equals(y.callb) Then
                    list(nextitem) = x
                    nextitem += 1
                    LookUpList.RemoveAt(i)
                End If
            Next

            y.callb.Invoke(list)
        End While
        DuringNotification = False

        ' Re-arms for the remaining entries and for any that callbacks added during dispatch.
        update_my_alarms()
    End Sub

    Private Class MyAlarm
        Private Shared PollingMode As Boolean = False
        ''' <summary>
        ''' MinValue means nothing is pending.
        ''' </summary>
        Private Shared _AlarmTime As System.DateTime = System.DateTime.MinValue

        Public Shared Property AlarmTime() As System.DateTime
            Get
                Return _AlarmTime
            End Get
            Set(ByVal value As System.DateTime)
                If Not value.Equals(_AlarmTime) Then
                    _AlarmTime = value
                    ' In polling mode only the stored time changes; the clock's alarm stays
                    ' cancelled until ExitPollingMode.
                    If value.Equals(System.DateTime.MinValue) Or PollingMode Then
                        CancelProntoLibAlarm()
                    Else
                        SetProntoLibAlarm(value)
                    End If
                End If
            End Set
        End Property

        Public Shared Sub Clear()
            AlarmTime = System.DateTime.MinValue
        End Sub

        Public Shared Event OnAlarm(ByVal AlarmTime As System.DateTime)

        Friend Shared Sub init()
            AddHandler ProntoLib.Clock.OnAlarm, AddressOf OnProntoLibAlarm
        End Sub

        Friend Shared Sub EnterPollingMode()
            If Not PollingMode Then
                PollingMode = True
                CancelProntoLibAlarm()
            End If
        End Sub

        Friend Shared Sub ExitPollingMode()
            PollingMode = False
            If _AlarmTime.Equals(System.DateTime.MinValue) Then Exit Sub
            SetProntoLibAlarm(_AlarmTime)
        End Sub

        ''' <summary>
        ''' Reports due only once the clock is at least one second past the stored time: for
        ''' 12:00:00, a poll at 12:00:00.5 returns False and one at 12:00:01 returns True. With
        ''' activate set to False the caller can check without consuming the alarm.
        ''' </summary>
        Friend Shared Function PollAlarms(ByVal activate As Boolean) As Boolean
            If Not PollingMode Then Return False
            If _AlarmTime.Equals(System.DateTime.MinValue) Then Return False
            Dim Now As System.DateTime = ProntoLib.Clock.LocalTime
            If Now.CompareTo(_AlarmTime.AddSeconds(+1)) < 0 Then Return False
            If activate Then
                Dim AlarmTime As System.DateTime = _AlarmTime
                ' Cleared before raising, so that when update_my_alarms sets the next time, the
                ' setter sees a change and re-arms even if that time equals the old one.
                _AlarmTime = System.DateTime.MinValue
                RaiseEvent OnAlarm(AlarmTime)
            End If
            Return True
        End Function

        Private Shared Sub SetProntoLibAlarm(ByVal value As System.DateTime)
            ' Never arms sooner than 20 seconds ahead: at 12:00:00, a request for 11:59:50 is
            ' armed for 12:00:20.
            Dim MinNextAlarm As System.DateTime = ProntoLib.Clock.LocalTime.AddSeconds(20)
            If value.CompareTo(MinNextAlarm) < 0 Then value = MinNextAlarm
            debugsci.write("set AlarmTime to " & value.ToString)
            ProntoLib.Clock.AlarmTime = value
        End Sub

        Private Shared Sub CancelProntoLibAlarm()
            debugsci.write("cancel alarm")
            ProntoLib.Clock.CancelAlarm()
        End Sub

        Private Shared Sub OnProntoLibAlarm(ByVal AlarmTime As System.DateTime)
            Dim dt As System.DateTime = ProntoLib.Clock.LocalTime
            If _AlarmTime.Equals(System.DateTime.MinValue) Then
                CancelProntoLibAlarm()
                Exit Sub
            End If
            ' A firing more than 10 seconds early is re-armed instead of delivered. For a stored
            ' time of 12:05:00, a firing at 12:04:30 re-arms, while one at 12:04:55 raises
            ' OnAlarm.
            If dt.CompareTo(_AlarmTime.AddSeconds(-10)) < 0 Then
                SetProntoLibAlarm(_AlarmTime)
                Exit Sub
            End If
            Dim ThisAlarmTime As System.DateTime = _AlarmTime
            _AlarmTime = System.DateTime.MinValue
            RaiseEvent OnAlarm(ThisAlarmTime)
        End Sub
    End Class
End Class

' Holds one alarm's settings and computes its next due time. Time and ActiveOnWeekdays are the
' stored string forms, while mytime and daymask are the working values. ReadStrings and
' WriteStrings convert between them and must be called after reading and before writing.
' next_alarmtime combines Active, ReminderPending and the day mask to find the next time.
Imports Pronto
Public Class clsAlarmData
    Public Name As String
    Public Time As String
    Public SoundFile As String
    Public ActiveOnWeekdays As String
    Public Active As Boolean
    Public SoundOn As Boolean
    Public SoundVolume As Integer

    Friend mytime As Date
    ''' <summary>
    ''' Weekday bit set; enDaysOfWeek.none means the alarm never comes due.
    ''' </summary>
    Friend daymask As enDaysOfWeek
    ''' <summary>
    ''' Count of alarm callbacks in a row not yet acknowledged; while above zero, next_alarmtime
    ''' repeats the alarm every 30 seconds.
    ''' </summary>
    Friend ReminderPending As Integer

    Friend Enum enDaysOfWeek
        none = 0
        Su = 1
        Mo = 2
        Tu = 4
        We = 8
        Th = 16
        Fr = 32
        Sa = 64

        workdays = Mo Or Tu Or We Or Th Or Fr
        all = Su Or Mo Or Tu Or We Or Th Or Fr Or Sa
    End Enum

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A new alarm: off, sound on at full volume, every day at 00:00 until the stored values are read.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal SoundFile As String)
        Me.Name = Name
        Me.SoundFile = SoundFile
        SoundOn = True
        SoundVolume = 100
        daymask = enDaysOfWeek.all
        ' Keeps the stored strings in step with these defaults; for example, daymask all becomes
        ' SuMoTuWeThFrSa.
        WriteStrings()
    End Sub

    ''' <summary>
    ''' The reverse of WriteStrings: sets mytime and daymask from Time and ActiveOnWeekdays after
    ''' LoadUserSettings has read them.
    ''' </summary>
    Friend Sub ReadStrings()
        mytime = DateTime.Str2Time(Time)
        daymask = GetDayMask(ActiveOnWeekdays)
    End Sub

    Friend Sub WriteStrings()
        Time = DateTime.Time2HMStr(mytime)
        ActiveOnWeekdays = GetDayMask(daymask)
    End Sub

    Private Function AlarmOnDay(ByVal day As Date) As Boolean
        Select Case day.DayOfWeek
            Case DayOfWeek.Sunday
                Return (daymask And enDaysOfWeek.Su) <> 0
            Case DayOfWeek.Monday
                Return (daymask And enDaysOfWeek.Mo) <> 0
            Case DayOfWeek.Tuesday
                Return (daymask And enDaysOfWeek.Tu) <> 0
            Case DayOfWeek.Wednesday
                Return (daymask And enDaysOfWeek.We) <> 0
            Case DayOfWeek.Thursday
                Return (daymask And enDaysOfWeek.Th) <> 0
            Case DayOfWeek.Friday
                Return (daymask And enDaysOfWeek.Fr) <> 0
            Case DayOfWeek.Saturday
                Return (daymask And enDaysOfWeek.Sa) <> 0
        End Select
    End Function

    ''' <summary>
    ''' Inactive gives Date.MaxValue, and a pending reminder gives ref plus 30 seconds. Otherwise it
    ''' returns the first day at mytime strictly after ref whose weekday is in daymask. Example: ref
    ''' Friday 08:00, mytime 07:30, workdays; Friday 07:30 is not after ref, so Saturday, Sunday and
    ''' then Monday are tried, and Monday 07:30 is returned.
    ''' </summary>
    Friend Function next_alarmtime(ByVal ref As Date) As Date
        If Not Active Then
            Return Date.MaxValue
        ElseIf ReminderPending > 0 Then
            Return ref.AddSeconds(30)
        Else
            Dim d As Date = ref.Date.Add(mytime.TimeOfDay)
            If ref.CompareTo(d) >= 0 Then d = d.AddDays(1)
            Dim i As Integer
            ' Seven tries cover each weekday once, so an empty mask ends in Date.MaxValue.
            For i = 1 To 7
                If AlarmOnDay(d) Then
                    Return d
                End If
                d = d.AddDays(1)
            Next
            Return Date.MaxValue
        End If
    End Function

    ''' <summary>
    ''' Sets a bit for each two-letter day code found anywhere in the string, so order does not
    ''' matter: MoWeFr gives 2+8+32 = 42.
    ''' </summary>
    Private Function GetDayMask(ByVal ActiveWeekDays As String) As enDaysOfWeek
        Dim mask As enDaysOfWeek = enDaysOfWeek.none
        With ActiveWeekDays
            If .IndexOf("Su") >= 0 Then
                mask = mask Or enDaysOfWeek.Su
            End If
            If .IndexOf("Mo") >= 0 Then
                mask = mask Or enDaysOfWeek.Mo
            End If
            If .IndexOf("Tu") >= 0 Then
                mask = mask Or enDaysOfWeek.Tu
            End If
            If .IndexOf("We") >= 0 Then
                mask = mask Or enDaysOfWeek.We
            End If
            If .IndexOf("Th") >= 0 Then
                mask = mask Or enDaysOfWeek.Th
            End If
            If .IndexOf("Fr") >= 0 Then
                mask = mask Or enDaysOfWeek.Fr
            End If
            If .IndexOf("Sa") >= 0 Then
                mask = mask Or enDaysOfWeek.Sa
            End If
        End With

        Return mask
    End Function

    ''' <summary>
    ''' Writes the codes in the fixed order Su to Sa, so workdays becomes MoTuWeThFr and none gives
    ''' an empty string.
    ''' </summary>
    Private Function GetDayMask(ByVal ActiveWeekDays As enDaysOfWeek) As String
        Dim p As String = ""

        If (ActiveWeekDays And enDaysOfWeek.Su) <> 0 Then
            p &= "Su"
        End If
        If (ActiveWeekDays And enDaysOfWeek.Mo) <> 0 Then
            p &= "Mo"
        End If
        If (ActiveWeekDays And enDaysOfWeek.Tu) <> 0 Then
            p &= "Tu"
        End If
        If (ActiveWeekDays And enDaysOfWeek.We) <> 0 Then
            p &= "We"
        End If
        If (ActiveWeekDays And enDaysOfWeek.Th) <> 0 Then
            p &= "Th"
        End If
        If (ActiveWeekDays And enDaysOfWeek.Fr) <> 0 Then
            p &= "Fr"
        End If
        If (ActiveWeekDays And enDaysOfWeek.Sa) <> 0 Then
            p &= "Sa"
        End If

        Return p
    End Function
End Class

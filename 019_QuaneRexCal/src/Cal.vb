Imports ProtoBuf
Imports ProntoLib

''' <summary>
''' The calendar's engine and store: the appointment types, the live list of appointments and
''' time zones, the shown position and its navigation, the expansion of recurring appointments
''' into occurrences (with their exceptions), the alarm list, and the backup that keeps the
''' calendar between runs (ImportExport's .bin format).
''' All times handed out (start_, end_, OccStart, C_ShownDateTime ...) are local times of the
''' device's clock zone.
''' </summary>
Public Module Cal

#Region "enums"
    ''' <summary>
    ''' The recurrence types keep the numbers of the .xml files' RecurrenceType (4 is unused).
    ''' </summary>
    Public Enum enAppType
        nonrecurring = -1
        Daily = 0
        Weekly = 1
        Monthly = 2
        MonthByNumber = 3
        Yearly = 5
        YearByNumber = 6
        RecurrenceException = 7
        UNSUPPORTED = 8
    End Enum

    <Flags()> Public Enum enDaysOfWeek
        none = 0
        Sunday = 1
        Monday = 2
        Tuesday = 4
        Wednesday = 8
        Thursday = 16
        Friday = 32
        Saturday = 64
    End Enum

    ''' <summary>
    ''' In the order of EditAppointment's busy-status list.
    ''' </summary>
    Public Enum enBusyStatus
        Free = 0
        Tentative = 1
        Busy = 2
        OutOfOffice = 3
    End Enum

    Public Enum enSensitivity
        Normal = 0
        Personal = 1
        [Private] = 2
        Confidential = 3
    End Enum
#End Region

#Region "store and shown position"
    ''' <summary>
    ''' Every appointment and series of the calendar; exceptions live in their series' Rec.
    ''' </summary>
    Public Apps As New List(Of App)
    Public MyTimezones As New List(Of myTimeZone)
    Public MyFilter As New clsFilterParam()

    ''' <summary>
    ''' The shown occurrence (Nothing when only a date is shown) and its place in the calendar:
    ''' its start, or the day for the continuation of a multi-day appointment.
    ''' </summary>
    Public C_ShownOcc As Occ
    Public C_ShownDateTime As DateTime

    ''' <summary>
    ''' The range the dialogs accept; navigation and expansion stay inside it.
    ''' </summary>
    Private ReadOnly MinNavDate As New DateTime(1900, 1, 1)
    Private ReadOnly MaxNavDate As New DateTime(2200, 1, 1)

    Private devZone As myTimeZone
#End Region

#Region "types"
    <ProtoContract()> Public Class myTimeZone
        <ProtoMember(1)> Public id As String = ""
        <ProtoMember(2)> Public StandardName As String = ""
        ''' <summary>
        ''' Minutes as in the device's zone information: UTC = local + Bias + Standard/DaylightBias.
        ''' </summary>
        <ProtoMember(3, IsRequired:=True)> Public Bias As Integer
        <ProtoMember(4, IsRequired:=True)> Public StandardBias As Integer
        <ProtoMember(5, IsRequired:=True)> Public DaylightBias As Integer
        ''' <summary>
        ''' Transition rules {month, week of month 1..5 (5 = last), day of week, hour, minute};
        ''' month 0 or no rule means the zone has no daylight saving.
        ''' </summary>
        <ProtoMember(6)> Public StdRule As Integer()
        <ProtoMember(7)> Public DstRule As Integer()

        ''' <summary>
        ''' Zones made for a name (an imported VTIMEZONE) are found again by that name.
        ''' </summary>
        Friend Shared Known As New Dictionary(Of String, myTimeZone)

        Public Sub New()
        End Sub

        Public Sub New(ByVal id As String, ByVal tz As TimeZoneInformation)
            Me.id = If(id, "")
            If tz IsNot Nothing Then
                StandardName = tz.StandardName
                Bias = tz.Bias
                StandardBias = tz.StandardBias
                DaylightBias = tz.DaylightBias
                Dim tzi As Byte() = tz.ToByteArray()
                StdRule = RuleOf(tzi, 68)
                DstRule = RuleOf(tzi, 152)
            End If
            If Me.id <> "" Then Known(Me.id) = Me
        End Sub

        ''' <summary>
        ''' Reads a SYSTEMTIME of the zone's TIME_ZONE_INFORMATION bytes (StandardDate at 68,
        ''' DaylightDate at 152: year, month, day of week, week of the month, hour, minute ...).
        ''' </summary>
        Private Shared Function RuleOf(ByVal tzi As Byte(), ByVal offset As Integer) As Integer()
            Dim w As Func(Of Integer, Integer) = Function(i) BitConverter.ToInt16(tzi, offset + 2 * i)
            Return New Integer() {w(1), w(3), w(2), w(4), w(5)}
        End Function

        Public Shared Function FindTZfromName(ByVal name As String) As TimeZoneInformation
            If String.IsNullOrEmpty(name) Then Return Nothing
            If Clock.TimeZone IsNot Nothing AndAlso Clock.TimeZone.StandardName = name Then Return Clock.TimeZone
            If Clock.TimeZones IsNot Nothing Then
                For Each tzi As TimeZoneInformation In Clock.TimeZones
                    If tzi.StandardName = name Then Return tzi
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Finds a zone by its offsets from UTC in minutes (+60 for UTC+1); daylightBias 0 asks
        ''' for a zone without daylight saving. The clock's own zone is preferred.
        ''' </summary>
        Public Shared Function FindTZfromBias(ByVal standardBias As Integer, ByVal daylightBias As Integer) As TimeZoneInformation
            Dim candidates As New List(Of TimeZoneInformation)
            If Clock.TimeZone IsNot Nothing Then candidates.Add(Clock.TimeZone)
            If Clock.TimeZones IsNot Nothing Then
                For Each tzi As TimeZoneInformation In Clock.TimeZones
                    candidates.Add(tzi)
                Next
            End If
            For Each tzi As TimeZoneInformation In candidates
                Dim z As New myTimeZone(Nothing, tzi)
                If -(z.Bias + z.StandardBias) <> standardBias Then Continue For
                If z.HasDst() Then
                    If -(z.Bias + z.DaylightBias) = daylightBias Then Return tzi
                ElseIf daylightBias = 0 OrElse daylightBias = standardBias Then
                    Return tzi
                End If
            Next
            Return Nothing
        End Function

        Friend Function HasDst() As Boolean
            Return DstRule IsNot Nothing AndAlso DstRule.Length = 5 AndAlso DstRule(0) <> 0 AndAlso
                   StdRule IsNot Nothing AndAlso StdRule.Length = 5 AndAlso StdRule(0) <> 0
        End Function

        Private Shared Function Transition(ByVal year As Integer, ByVal r As Integer()) As DateTime
            Dim first As New DateTime(year, r(0), 1)
            Dim d As DateTime = first.AddDays((r(2) - CInt(first.DayOfWeek) + 7) Mod 7)
            d = d.AddDays(7 * (Math.Max(1, r(1)) - 1))
            Do While d.Month <> r(0)
                d = d.AddDays(-7)
            Loop
            Return d.AddHours(r(3)).AddMinutes(r(4))
        End Function

        Private Function IsDaylight(ByVal wall As DateTime) As Boolean
            If Not HasDst() OrElse wall.Year < 2 OrElse wall.Year > 9998 Then Return False
            Dim dstStart As DateTime = Transition(wall.Year, DstRule)
            Dim stdStart As DateTime = Transition(wall.Year, StdRule)
            If dstStart < stdStart Then
                Return wall >= dstStart AndAlso wall < stdStart
            Else
                Return wall >= dstStart OrElse wall < stdStart
            End If
        End Function

        ''' <summary>
        ''' Offset from UTC of a wall-clock time in this zone, e.g. +01:00 in a Central European winter.
        ''' </summary>
        Public Function UtcOffset(ByVal wall As DateTime) As TimeSpan
            If IsDaylight(wall) Then Return TimeSpan.FromMinutes(-(Bias + DaylightBias))
            Return TimeSpan.FromMinutes(-(Bias + StandardBias))
        End Function

        Public Function ToUtc(ByVal wall As DateTime) As DateTime
            Return Shift(wall, -UtcOffset(wall))
        End Function

        Public Function FromUtc(ByVal utc As DateTime) As DateTime
            Dim guess As DateTime = Shift(utc, TimeSpan.FromMinutes(-(Bias + StandardBias)))
            Return Shift(utc, UtcOffset(guess))
        End Function

        Friend Function SameAs(ByVal other As myTimeZone) As Boolean
            If other Is Me Then Return True
            If other Is Nothing Then Return False
            Return Bias = other.Bias AndAlso StandardBias = other.StandardBias AndAlso DaylightBias = other.DaylightBias AndAlso
                   HasDst() = other.HasDst() AndAlso (Not HasDst() OrElse (StdRule.SequenceEqual(other.StdRule) AndAlso DstRule.SequenceEqual(other.DstRule)))
        End Function

        ''' <summary>
        ''' Writes the zone as a VTIMEZONE under its id, the TZID that the dates in it use.
        ''' </summary>
        Public Sub ToICal(ByVal calStr As ImportExport.iCalendar.CalString)
            Dim std As String = OffsetStr(-(Bias + StandardBias))
            Dim dst As String = OffsetStr(-(Bias + DaylightBias))
            calStr.AppendLine("BEGIN:VTIMEZONE")
            calStr.AppendLine("TZID:" & id)
            calStr.AppendLine("BEGIN:STANDARD")
            If HasDst() Then
                calStr.AppendLine("DTSTART:" & RuleStart(StdRule))
                calStr.AppendLine(RuleRRule(StdRule))
                calStr.AppendLine("TZOFFSETFROM:" & dst)
            Else
                calStr.AppendLine("DTSTART:16010101T000000")
                calStr.AppendLine("TZOFFSETFROM:" & std)
            End If
            calStr.AppendLine("TZOFFSETTO:" & std)
            calStr.AppendLine("END:STANDARD")
            If HasDst() Then
                calStr.AppendLine("BEGIN:DAYLIGHT")
                calStr.AppendLine("DTSTART:" & RuleStart(DstRule))
                calStr.AppendLine(RuleRRule(DstRule))
                calStr.AppendLine("TZOFFSETFROM:" & std)
                calStr.AppendLine("TZOFFSETTO:" & dst)
                calStr.AppendLine("END:DAYLIGHT")
            End If
            calStr.AppendLine("END:VTIMEZONE")
        End Sub

        Private Shared Function OffsetStr(ByVal minutes As Integer) As String
            Dim sign As String = If(minutes < 0, "-", "+")
            minutes = Math.Abs(minutes)
            Return sign & (minutes \ 60).ToString("00") & (minutes Mod 60).ToString("00")
        End Function

        Private Shared Function RuleStart(ByVal r As Integer()) As String
            Return iDate.Date2CalStr(Transition(1601, r), iDate.enDatType.dateTime, iDate.enTzType.floating)
        End Function

        Private Shared Function RuleRRule(ByVal r As Integer()) As String
            Dim pos As String = If(r(1) >= 5, "-1", r(1).ToString)
            Return "RRULE:FREQ=YEARLY;BYMONTH=" & r(0).ToString & ";BYDAY=" & pos & DayCode(CType(r(2), DayOfWeek))
        End Function
    End Class

    ''' <summary>
    ''' A date as iCalendar knows it: date-only, or a time that is floating (local wherever it is
    ''' read), UTC, or the wall-clock time of a named zone. local() gives it in the device's zone.
    ''' </summary>
    <ProtoContract()> Public Class iDate
        Public Enum enDatType
            dateTime = 0
            dateOnly = 1
        End Enum
        Public Enum enTzType
            floating = 0
            utc = 1
            tz = 2
        End Enum

        <ProtoMember(1)> Public value As DateTime
        <ProtoMember(2)> Public datType As enDatType
        <ProtoMember(3)> Public tzType As enTzType
        <ProtoMember(4)> Public tzid As String = ""
        Private zone As myTimeZone

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A local time of the device, kept in the device's zone.
        ''' </summary>
        Public Sub New(ByVal d As DateTime)
            Me.New(d, enDatType.dateTime, enTzType.tz, DeviceTimeZone(), Nothing)
        End Sub

        Public Sub New(ByVal d As DateTime, ByVal datType As enDatType, ByVal tzType As enTzType, ByVal tz As myTimeZone, ByVal tzid As String)
            value = d
            Me.datType = datType
            Me.tzType = tzType
            zone = tz
            If tzid IsNot Nothing Then
                Me.tzid = tzid
            ElseIf tz IsNot Nothing Then
                Me.tzid = tz.id
            End If
            If Me.tzType = enTzType.tz AndAlso zone Is Nothing AndAlso Me.tzid = "" Then Me.tzType = enTzType.floating
        End Sub

        ''' <summary>
        ''' Reads an iCalendar value: yyyyMMdd (date only), yyyyMMddTHHmmss (floating, or in the
        ''' TZID parameter's zone) or yyyyMMddTHHmmssZ (UTC). Unreadable text throws.
        ''' </summary>
        Public Sub New(ByVal value As String, ByVal params As List(Of String), ByVal defType As enDatType)
            datType = defType
            tzType = enTzType.floating
            If params IsNot Nothing Then
                For Each p As String In params
                    Dim u As String = p.ToUpper
                    If u = "VALUE=DATE" Then datType = enDatType.dateOnly
                    If u = "VALUE=DATE-TIME" Then datType = enDatType.dateTime
                    If u.StartsWith("TZID=") Then
                        tzid = p.Substring(5).Trim(""""c)
                        tzType = enTzType.tz
                    End If
                Next
            End If
            Dim s As String = value.Trim
            If s.Length = 8 Then datType = enDatType.dateOnly
            If s.ToUpper.EndsWith("Z") Then
                tzType = enTzType.utc
                s = s.Substring(0, s.Length - 1)
            End If
            Me.value = System.DateTime.ParseExact(s, New String() {"yyyyMMdd", "yyyyMMdd'T'HHmmss", "yyyyMMdd'T'HHmm"},
                                                  Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
            If datType = enDatType.dateOnly Then
                Me.value = Me.value.Date
                tzType = enTzType.floating
            End If
        End Sub

        Public Shared Function readList(ByVal value As String, ByVal params As List(Of String)) As iDate()
            Dim l As New List(Of iDate)
            For Each s As String In value.Split(","c)
                If s.Trim <> "" Then l.Add(New iDate(s, params, enDatType.dateTime))
            Next
            Return l.ToArray
        End Function

        Public Shared Function Date2CalStr(ByVal d As DateTime, ByVal datType As enDatType, ByVal tzType As enTzType) As String
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            If datType = enDatType.dateOnly Then Return d.ToString("yyyyMMdd", inv)
            Dim s As String = d.ToString("yyyyMMdd'T'HHmmss", inv)
            If tzType = enTzType.utc Then s &= "Z"
            Return s
        End Function

        Private Function GetZone() As myTimeZone
            If zone Is Nothing AndAlso tzid <> "" Then zone = FindZone(tzid)
            Return zone
        End Function

        Public Function local() As DateTime
            If datType = enDatType.dateOnly Then Return value
            Dim dev As myTimeZone = DeviceTimeZone()
            Select Case tzType
                Case enTzType.utc
                    If dev Is Nothing Then Return value
                    Return dev.FromUtc(value)
                Case enTzType.tz
                    Dim z As myTimeZone = GetZone()
                    If z Is Nothing OrElse dev Is Nothing OrElse z.SameAs(dev) Then Return value
                    Return dev.FromUtc(z.ToUtc(value))
                Case Else
                    Return value
            End Select
        End Function

        Public ReadOnly Property UTC() As DateTime
            Get
                Dim z As myTimeZone = DeviceTimeZone()
                If tzType = enTzType.utc AndAlso datType = enDatType.dateTime Then Return value
                If tzType = enTzType.tz AndAlso datType = enDatType.dateTime AndAlso GetZone() IsNot Nothing Then z = GetZone()
                If z Is Nothing Then Return value
                Return z.ToUtc(value)
            End Get
        End Property

        ''' <summary>
        ''' Sets the date so that local() gives d.
        ''' </summary>
        Public Sub correctDate(ByVal d As DateTime)
            Dim dev As myTimeZone = DeviceTimeZone()
            If datType = enDatType.dateOnly OrElse dev Is Nothing Then
                value = d
                Return
            End If
            Select Case tzType
                Case enTzType.utc
                    value = dev.ToUtc(d)
                Case enTzType.tz
                    Dim z As myTimeZone = GetZone()
                    If z Is Nothing OrElse z.SameAs(dev) Then value = d Else value = z.FromUtc(dev.ToUtc(d))
                Case Else
                    value = d
            End Select
        End Sub

        Public Sub Add(ByVal ts As TimeSpan)
            value = Shift(value, ts)
        End Sub
        Public Sub AddDays(ByVal n As Double)
            value = value.AddDays(n)
        End Sub
        Public Sub AddMinutes(ByVal n As Double)
            value = value.AddMinutes(n)
        End Sub

        Public Function clone() As iDate
            Return CType(MemberwiseClone(), iDate)
        End Function

        ''' <summary>
        ''' One content line, e.g. DTSTART;TZID=xyz:20240101T100000. extraParams (may be Nothing)
        ''' go after the name.
        ''' </summary>
        Public Function ToICal(ByVal name As String, ByVal extraParams As String) As String
            Dim p As String = name
            If Not String.IsNullOrEmpty(extraParams) Then p &= ";" & extraParams
            If datType = enDatType.dateOnly Then Return p & ";VALUE=DATE:" & Date2CalStr(value, datType, enTzType.floating)
            If tzType = enTzType.utc Then Return p & ":" & Date2CalStr(value, datType, enTzType.utc)
            If tzType = enTzType.tz AndAlso tzid <> "" Then
                Dim id As String = tzid
                If id.IndexOfAny(":;,".ToCharArray) >= 0 Then id = """" & id & """"
                Return p & ";TZID=" & id & ":" & Date2CalStr(value, datType, enTzType.tz)
            End If
            Return p & ":" & Date2CalStr(value, datType, enTzType.floating)
        End Function
    End Class

    <ProtoContract()> Public Class Recipient
        <ProtoMember(1)> Public Name As String = ""
        <ProtoMember(2)> Public Address As String = ""
        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String, ByVal address As String)
            Me.Name = name
            Me.Address = address
        End Sub
    End Class

    ''' <summary>
    ''' The recurrence pattern of a series. PatternEnd is the start of the last possible
    ''' occurrence (its date counts), DateTime.MaxValue for no end. Instance 5 means "last".
    ''' </summary>
    <ProtoContract()> Public Class Rec
        <ProtoMember(1, IsRequired:=True)> Public Interval As Integer = 1
        <ProtoMember(2, IsRequired:=True)> Public Instance As Integer = 1
        <ProtoMember(3, IsRequired:=True)> Public DaysOfWeek As enDaysOfWeek = enDaysOfWeek.none
        <ProtoMember(4, IsRequired:=True)> Public DayOfMonth As Integer = 1
        <ProtoMember(5, IsRequired:=True)> Public MonthOfYear As Integer = 1
        <ProtoMember(6, IsRequired:=True)> Public PatternEnd As DateTime = DateTime.MaxValue
        <ProtoMember(7, IsRequired:=True)> Public WeekStartsWith As DayOfWeek = DayOfWeek.Monday
        ''' <summary>
        ''' Changed or deleted occurrences (AppType RecurrenceException), matched to the pattern
        ''' by the day of Exc_refstart.
        ''' </summary>
        <ProtoMember(8)> Public exceptions As New List(Of App)

        ''' <summary>
        ''' The copy starts with no exceptions; callers copy those they keep.
        ''' </summary>
        Public Function clone() As Rec
            Dim r As Rec = CType(MemberwiseClone(), Rec)
            r.exceptions = New List(Of App)
            Return r
        End Function
    End Class

    <ProtoContract()> Public Class App
        Implements IComparable(Of App)

        <ProtoMember(1)> Public ID As String
        <ProtoMember(2, IsRequired:=True)> Public AppType As enAppType
        <ProtoMember(3)> Public Subject As String
        <ProtoMember(4)> Public Location As String
        <ProtoMember(5)> Public Body As String
        <ProtoMember(6)> Public Categories As String
        <ProtoMember(7, IsRequired:=True)> Public Sensitivity As enSensitivity
        <ProtoMember(8, IsRequired:=True)> Public BusyStatus As enBusyStatus
        <ProtoMember(9)> Public AllDayEvent As Boolean
        <ProtoMember(10)> Public ReminderSet As Boolean
        <ProtoMember(11)> Public ReminderMinutesBeforeStart As Integer
        <ProtoMember(12)> Public ReminderSound As Boolean
        <ProtoMember(13)> Public ReminderSoundFile As String
        <ProtoMember(14)> Public ReminderDescription As String
        <ProtoMember(15)> Public iStart As iDate
        <ProtoMember(16)> Public iEnd As iDate
        <ProtoMember(17)> Public Rec As Rec
        <ProtoMember(18)> Public Recipients As List(Of Recipient)
        <ProtoMember(19)> Public lastModified As DateTime
        <ProtoMember(20)> Public Exc_refstart As DateTime
        <ProtoMember(21)> Public Exc_delete As Boolean
        ''' <summary>
        ''' The iCalendar source the appointment was imported from.
        ''' </summary>
        Public iCalStr As String
        ''' <summary>
        ''' The series of an exception; set again whenever the series is expanded.
        ''' </summary>
        Public Exc_parent As App

        Public Sub New()
            Recipients = New List(Of Recipient)
        End Sub

        ''' <summary>
        ''' init gives an empty nonrecurring appointment: empty texts, busy, normal, no start yet.
        ''' </summary>
        Public Sub New(ByVal init As Boolean)
            Me.New()
            If Not init Then Return
            ID = ""
            Subject = ""
            Location = ""
            Body = ""
            Categories = ""
            ReminderSoundFile = ""
            ReminderDescription = ""
            ReminderMinutesBeforeStart = 15
            AppType = enAppType.nonrecurring
            Sensitivity = enSensitivity.Normal
            BusyStatus = enBusyStatus.Busy
            Rec = New Rec
        End Sub

        <ProtoAfterDeserialization()> Private Sub AfterLoad()
            If ID Is Nothing Then ID = ""
            If Subject Is Nothing Then Subject = ""
            If Location Is Nothing Then Location = ""
            If Body Is Nothing Then Body = ""
            If Categories Is Nothing Then Categories = ""
            If ReminderSoundFile Is Nothing Then ReminderSoundFile = ""
            If Recipients Is Nothing Then Recipients = New List(Of Recipient)
            If Rec IsNot Nothing Then
                For Each e As App In Rec.exceptions
                    e.Exc_parent = Me
                Next
            End If
        End Sub

        Public ReadOnly Property start_() As DateTime
            Get
                If iStart Is Nothing Then Return DateTime.MinValue
                Return iStart.local()
            End Get
        End Property
        Public ReadOnly Property end_() As DateTime
            Get
                If iEnd Is Nothing Then Return start_
                Return iEnd.local()
            End Get
        End Property
        Public ReadOnly Property duration() As TimeSpan
            Get
                Return end_ - start_
            End Get
        End Property
        Public ReadOnly Property IsRecurring() As Boolean
            Get
                Return AppType >= enAppType.Daily AndAlso AppType <= enAppType.YearByNumber AndAlso Rec IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property IsException() As Boolean
            Get
                Return AppType = enAppType.RecurrenceException
            End Get
        End Property

        Public Sub createID()
            ID = Guid.NewGuid().ToString()
        End Sub

        ''' <summary>
        ''' A copy with its own dates and pattern; the pattern's exceptions are not copied.
        ''' </summary>
        Public Function clone() As App
            Dim a As App = CType(MemberwiseClone(), App)
            If iStart IsNot Nothing Then a.iStart = iStart.clone
            If iEnd IsNot Nothing Then a.iEnd = iEnd.clone
            If Rec IsNot Nothing Then a.Rec = Rec.clone
            If Recipients IsNot Nothing Then a.Recipients = New List(Of Recipient)(Recipients)
            Return a
        End Function

        Public Function CompareTo(ByVal other As App) As Integer Implements IComparable(Of App).CompareTo
            Dim r As Integer = start_.CompareTo(other.start_)
            If r = 0 Then r = String.CompareOrdinal(Subject, other.Subject)
            Return r
        End Function

        ''' <summary>
        ''' The occurrence starting at d (sameDay: else the first one on d's day), passing the
        ''' filter when one is given; Nothing when there is none.
        ''' </summary>
        Public Function GetOcc(ByVal d As DateTime, ByVal filter As clsFilterParam, ByVal sameDay As Boolean) As Occ
            If filter IsNot Nothing AndAlso Not filter.ShowThisApp(Me) Then Return Nothing
            Dim l As List(Of Occ) = Occurrences(Me, d.Date, d.Date.AddDays(1))
            l.RemoveAll(Function(o) o.OccStart.Date <> d.Date OrElse (filter IsNot Nothing AndAlso Not filter.ShowThisApp(o.app)))
            l.Sort(AddressOf ComparePos)
            For Each o As Occ In l
                If o.OccStart = d Then Return o
            Next
            If sameDay AndAlso l.Count > 0 Then Return l(0)
            Return Nothing
        End Function

        Public Sub ConvertToRecurring()
            AppType = enAppType.Weekly
            If Rec Is Nothing Then Rec = New Rec
        End Sub

        Public Sub ConvertToNotRecurring()
            AppType = enAppType.nonrecurring
            Rec = New Rec
        End Sub

        ''' <summary>
        ''' Pattern values taken from start: interval 1, its weekday, day, month and week of the
        ''' month. keepEnd keeps the pattern's end, otherwise the series has none.
        ''' </summary>
        Public Sub SetDefaultRecValues(ByVal start As DateTime, Optional ByVal keepEnd As Boolean = False)
            If Rec Is Nothing Then Rec = New Rec
            With Rec
                .Interval = 1
                .DaysOfWeek = GetDayOfWeekMask(start)
                .DayOfMonth = start.Day
                .MonthOfYear = start.Month
                .Instance = Math.Min((start.Day - 1) \ 7 + 1, 5)
                .WeekStartsWith = DayOfWeek.Monday
                If Not keepEnd Then .PatternEnd = DateTime.MaxValue
            End With
        End Sub

        ''' <summary>
        ''' The series ends on day d, at the start's time of day.
        ''' </summary>
        Public Sub SetEndDate(ByVal d As DateTime)
            Rec.PatternEnd = d.Date.Add(start_.TimeOfDay)
        End Sub

        ''' <summary>
        ''' The series ends after count occurrences of the pattern.
        ''' </summary>
        Public Sub SetEndDate(ByVal count As Integer)
            Dim n As Integer = 0
            Dim last As DateTime = start_
            For Each ps As DateTime In PatternStarts(Me, False)
                n += 1
                last = ps
                If n >= count Then Exit For
            Next
            Rec.PatternEnd = last
        End Sub

        Public Function GetNumOfOccurrences() As Integer
            Dim n As Integer = 0
            For Each ps As DateTime In PatternStarts(Me, True)
                n += 1
            Next
            Return n
        End Function

        ''' <summary>
        ''' True when the start is an occurrence of the pattern. With correct, a start that is
        ''' not is moved (with the end) to the pattern's first occurrence after it.
        ''' </summary>
        Public Function TestPatternStartDate(ByVal correct As Boolean) As Boolean
            If Not IsRecurring Then Return True
            Dim first As DateTime = DateTime.MinValue
            For Each ps As DateTime In PatternStarts(Me, False)
                first = ps
                Exit For
            Next
            If first = start_ Then Return True
            If Not correct OrElse first = DateTime.MinValue Then Return False
            Dim dur As TimeSpan = duration
            iStart.correctDate(first)
            iEnd.correctDate(first.Add(dur))
            Return True
        End Function

        ''' <summary>
        ''' Writes the appointment as one VEVENT: a series with RRULE and its deleted occurrences
        ''' as EXDATE, an exception with RECURRENCE-ID; a reminder as VALARM.
        ''' </summary>
        Public Sub ToICal(ByVal calStr As ImportExport.iCalendar.CalString, ByVal stamp As String)
            calStr.AppendLine("BEGIN:VEVENT")
            calStr.AppendLine("UID:" & ID)
            calStr.AppendLine(stamp)
            If IsException Then
                Dim refDate As New iDate(Exc_refstart)
                If Exc_parent IsNot Nothing Then
                    refDate = New iDate(Exc_refstart.Date.Add(Exc_parent.start_.TimeOfDay))
                    If Exc_parent.AllDayEvent Then refDate.datType = iDate.enDatType.dateOnly
                End If
                calStr.AppendLine(refDate.ToICal("RECURRENCE-ID", Nothing))
            End If
            calStr.AppendLine(iStart.ToICal("DTSTART", Nothing))
            calStr.AppendLine(iEnd.ToICal("DTEND", Nothing))
            calStr.AppendLine("SUMMARY:" & Text(Subject))
            If Location <> "" Then calStr.AppendLine("LOCATION:" & Text(Location))
            If Body <> "" Then calStr.AppendLine("DESCRIPTION:" & Text(Body))
            If Categories <> "" Then calStr.AppendLine("CATEGORIES:" & Text(Categories))
            Select Case Sensitivity
                Case enSensitivity.Normal : calStr.AppendLine("CLASS:PUBLIC")
                Case enSensitivity.Confidential : calStr.AppendLine("CLASS:CONFIDENTIAL")
                Case Else : calStr.AppendLine("CLASS:PRIVATE")
            End Select
            Select Case BusyStatus
                Case enBusyStatus.Free : calStr.AppendLine("X-MICROSOFT-CDO-BUSYSTATUS:FREE")
                Case enBusyStatus.Tentative : calStr.AppendLine("X-MICROSOFT-CDO-BUSYSTATUS:TENTATIVE")
                Case enBusyStatus.OutOfOffice : calStr.AppendLine("X-MICROSOFT-CDO-BUSYSTATUS:OOF")
                Case Else : calStr.AppendLine("X-MICROSOFT-CDO-BUSYSTATUS:BUSY")
            End Select
            If IsRecurring Then
                calStr.AppendLine(RRule())
                For Each e As App In Rec.exceptions
                    If e.Exc_delete Then
                        Dim ex As New iDate(e.Exc_refstart.Date.Add(start_.TimeOfDay))
                        If AllDayEvent Then ex.datType = iDate.enDatType.dateOnly
                        calStr.AppendLine(ex.ToICal("EXDATE", Nothing))
                    End If
                Next
            End If
            If ReminderSet Then
                calStr.AppendLine("BEGIN:VALARM")
                calStr.AppendLine("ACTION:" & If(ReminderSound, "AUDIO", "DISPLAY"))
                calStr.AppendLine("TRIGGER:-PT" & ReminderMinutesBeforeStart.ToString & "M")
                If ReminderSound AndAlso ReminderSoundFile <> "" Then calStr.AppendLine("ATTACH:" & ReminderSoundFile)
                calStr.AppendLine("DESCRIPTION:" & Text(If(String.IsNullOrEmpty(ReminderDescription), Subject, ReminderDescription)))
                calStr.AppendLine("END:VALARM")
            End If
            calStr.AppendLine("END:VEVENT")
        End Sub

        Private Shared Function Text(ByVal s As String) As String
            If s Is Nothing Then Return ""
            Return s.Replace("\", "\\").Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n")
        End Function

        Private Function RRule() As String
            Dim r As Rec = Me.Rec
            Dim iv As String = ";INTERVAL=" & Math.Max(1, r.Interval).ToString
            Dim pos As String = ";BYSETPOS=" & If(r.Instance >= 5, "-1", r.Instance.ToString)
            Dim s As String = "RRULE:FREQ="
            Select Case AppType
                Case enAppType.Daily : s &= "DAILY" & iv
                Case enAppType.Weekly : s &= "WEEKLY" & iv & ";BYDAY=" & DayCodes(r.DaysOfWeek) & ";WKST=" & DayCode(r.WeekStartsWith)
                Case enAppType.Monthly : s &= "MONTHLY" & iv & ";BYMONTHDAY=" & r.DayOfMonth.ToString
                Case enAppType.MonthByNumber : s &= "MONTHLY" & iv & ";BYDAY=" & DayCodes(r.DaysOfWeek) & pos
                Case enAppType.Yearly : s &= "YEARLY" & iv & ";BYMONTH=" & r.MonthOfYear.ToString & ";BYMONTHDAY=" & r.DayOfMonth.ToString
                Case enAppType.YearByNumber : s &= "YEARLY" & iv & ";BYMONTH=" & r.MonthOfYear.ToString & ";BYDAY=" & DayCodes(r.DaysOfWeek) & pos
            End Select
            If r.PatternEnd <> DateTime.MaxValue Then
                If AllDayEvent Then
                    s &= ";UNTIL=" & iDate.Date2CalStr(r.PatternEnd, iDate.enDatType.dateOnly, iDate.enTzType.floating)
                Else
                    s &= ";UNTIL=" & iDate.Date2CalStr(New iDate(r.PatternEnd).UTC, iDate.enDatType.dateTime, iDate.enTzType.utc)
                End If
            End If
            Return s
        End Function
    End Class

    ''' <summary>
    ''' One occurrence of an appointment: app is the appointment, the series, or for a changed
    ''' occurrence the exception. A continuation stands for a following day of a multi-day
    ''' occurrence.
    ''' </summary>
    Public Class Occ
        Public app As App
        Public OccStart As DateTime
        Public OccEnd As DateTime
        Public IsContinuation As Boolean
        Public IsException As Boolean
        ''' <summary>
        ''' Where it stands in the calendar: OccStart, or the day of a continuation.
        ''' </summary>
        Friend Pos As DateTime

        Public Sub New(ByVal app As App, ByVal OccStart As DateTime, ByVal OccEnd As DateTime, ByVal IsException As Boolean)
            Me.app = app
            Me.OccStart = OccStart
            Me.OccEnd = OccEnd
            Me.IsException = IsException
            Me.Pos = OccStart
        End Sub

        Friend Function At(ByVal pos As DateTime, Optional ByVal continuation As Boolean = False) As Occ
            Dim o As Occ = CType(MemberwiseClone(), Occ)
            o.Pos = pos
            If continuation Then o.IsContinuation = True
            Return o
        End Function
    End Class

    Public Class clsAlarmListItem
        Public AlarmDateTime As DateTime
        Public StartDateTime As DateTime
        Public appointment As App
        Public Sub New(ByVal AlarmDateTime As DateTime, ByVal o As Occ)
            Me.AlarmDateTime = AlarmDateTime
            Me.StartDateTime = o.OccStart
            Me.appointment = o.app
        End Sub
    End Class

    ''' <summary>
    ''' The calendar's own file, \Pronto\User\Calendar.bin, rewritten after every change and read
    ''' by prepare.
    ''' </summary>
    Public Class backup
        Friend Shared ReadOnly Property FileName() As String
            Get
                Return Pronto.Strings.Pathes.User & "\Calendar.bin"
            End Get
        End Property

        Public Shared Function save() As Boolean
            Return ImportExport.bin.write(FileName, Apps, New List(Of App))
        End Function
    End Class
#End Region

#Region "start"
    ''' <summary>
    ''' Loads the calendar from the backup and shows today's first appointment.
    ''' </summary>
    Public Sub prepare()
        Apps = New List(Of App)
        MyTimezones = New List(Of myTimeZone)
        If IO.File.Exists(backup.FileName) Then ImportExport.bin.read(backup.FileName, MyTimezones, Apps, Nothing)
        DeviceTimeZone(True)
        C_ShownOcc = Nothing
        C_ShownDateTime = Pronto.DateTime.GetLocalTime().Date
        C_firstAppOfDay()
    End Sub

    ''' <summary>
    ''' The entry of MyTimezones for the clock's zone, added when missing. refresh also drops
    ''' entries that repeat an id (after an import).
    ''' </summary>
    Public Function DeviceTimeZone(Optional ByVal refresh As Boolean = False) As myTimeZone
        Dim tzi As TimeZoneInformation = Clock.TimeZone
        If refresh Then
            Dim ids As New List(Of String)
            For i As Integer = MyTimezones.Count - 1 To 0 Step -1
                If ids.Contains(MyTimezones(i).id) Then MyTimezones.RemoveAt(i) Else ids.Add(MyTimezones(i).id)
            Next
        End If
        If tzi Is Nothing Then Return devZone
        If devZone Is Nothing OrElse refresh OrElse devZone.StandardName <> tzi.StandardName Then
            devZone = MyTimezones.Find(Function(z) z.id = tzi.StandardName)
            If devZone Is Nothing Then
                devZone = New myTimeZone(tzi.StandardName, tzi)
                MyTimezones.Add(devZone)
            End If
        End If
        Return devZone
    End Function

    Private Function FindZone(ByVal id As String) As myTimeZone
        Dim z As myTimeZone = MyTimezones.Find(Function(x) x.id = id)
        If z Is Nothing AndAlso myTimeZone.Known.ContainsKey(id) Then z = myTimeZone.Known(id)
        If z Is Nothing Then
            Dim tzi As TimeZoneInformation = myTimeZone.FindTZfromName(id)
            If tzi IsNot Nothing Then z = New myTimeZone(id, tzi)
        End If
        Return z
    End Function
#End Region

#Region "expansion"
    Private Function Shift(ByVal d As DateTime, ByVal ts As TimeSpan) As DateTime
        If ts > TimeSpan.Zero AndAlso d > DateTime.MaxValue - ts Then Return DateTime.MaxValue
        If ts < TimeSpan.Zero AndAlso d < DateTime.MinValue - ts Then Return DateTime.MinValue
        Return d.Add(ts)
    End Function

    Public Function GetDayOfWeekMask(ByVal d As DateTime) As enDaysOfWeek
        Return CType(1 << CInt(d.DayOfWeek), enDaysOfWeek)
    End Function

    ''' <summary>
    ''' The first day set in the mask (Sunday first); Monday for an empty mask.
    ''' </summary>
    Public Function GetSystemDayOfWeek(ByVal mask As enDaysOfWeek) As DayOfWeek
        For i As Integer = 0 To 6
            If (CInt(mask) And (1 << i)) <> 0 Then Return CType(i, DayOfWeek)
        Next
        Return DayOfWeek.Monday
    End Function

    Private Function DayCode(ByVal d As DayOfWeek) As String
        Return New String() {"SU", "MO", "TU", "WE", "TH", "FR", "SA"}(CInt(d))
    End Function

    Private Function DayCodes(ByVal mask As enDaysOfWeek) As String
        Dim l As New List(Of String)
        For i As Integer = 0 To 6
            If (CInt(mask) And (1 << i)) <> 0 Then l.Add(DayCode(CType(i, DayOfWeek)))
        Next
        Return String.Join(",", l.ToArray)
    End Function

    ''' <summary>
    ''' Week number: rule 0 is ISO 8601 (weeks from Monday, week 1 holds the first Thursday);
    ''' other values use the current culture's calendar rules.
    ''' </summary>
    Public Function GetWeekOfYear(ByVal d As DateTime, ByVal rule As Integer) As Integer
        If rule <> 0 Then
            Dim f As Globalization.DateTimeFormatInfo = Globalization.CultureInfo.CurrentCulture.DateTimeFormat
            Return Globalization.CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(d, f.CalendarWeekRule, f.FirstDayOfWeek)
        End If
        Dim day As DateTime = d.Date
        Dim thursday As DateTime = day.AddDays(3 - ((CInt(day.DayOfWeek) + 6) Mod 7))
        Return (thursday.DayOfYear - 1) \ 7 + 1
    End Function

    ''' <summary>
    ''' The n-th day of month m whose weekday is in mask; n 5 (or more than there are) gives the last.
    ''' </summary>
    Private Function NthDayOfMonth(ByVal m As DateTime, ByVal mask As enDaysOfWeek, ByVal n As Integer) As DateTime
        Dim days As New List(Of DateTime)
        For i As Integer = 0 To DateTime.DaysInMonth(m.Year, m.Month) - 1
            If (mask And GetDayOfWeekMask(m.AddDays(i))) <> enDaysOfWeek.none Then days.Add(m.AddDays(i))
        Next
        If days.Count = 0 Then Return m
        If n >= 5 OrElse n > days.Count Then Return days(days.Count - 1)
        Return days(Math.Max(1, n) - 1)
    End Function

    ''' <summary>
    ''' The start times the pattern gives, in order from the series' start, without exceptions;
    ''' toEnd stops at the pattern's end (its day counts), otherwise at the end of the date range.
    ''' A nonrecurring appointment gives its start.
    ''' </summary>
    Private Iterator Function PatternStarts(ByVal a As App, ByVal toEnd As Boolean) As IEnumerable(Of DateTime)
        Dim s As DateTime = a.start_
        If Not a.IsRecurring Then
            Yield s
            Return
        End If
        Dim r As Rec = a.Rec
        Dim t As TimeSpan = s.TimeOfDay
        Dim lastDay As DateTime = MaxNavDate
        If toEnd AndAlso r.PatternEnd < MaxNavDate Then lastDay = r.PatternEnd.Date
        Dim iv As Integer = Math.Max(1, r.Interval)
        Dim mask As enDaysOfWeek = r.DaysOfWeek
        If mask = enDaysOfWeek.none Then mask = GetDayOfWeekMask(s)
        Dim d As DateTime
        Select Case a.AppType
            Case enAppType.Daily
                d = s.Date
                Do While d <= lastDay
                    Yield d.Add(t)
                    d = d.AddDays(iv)
                Loop
            Case enAppType.Weekly
                Dim wk As DateTime = s.Date.AddDays(-((CInt(s.DayOfWeek) - CInt(r.WeekStartsWith) + 7) Mod 7))
                Do While wk <= lastDay
                    For i As Integer = 0 To 6
                        d = wk.AddDays(i)
                        If d > lastDay Then Exit For
                        If d >= s.Date AndAlso (mask And GetDayOfWeekMask(d)) <> enDaysOfWeek.none Then Yield d.Add(t)
                    Next
                    wk = wk.AddDays(7 * iv)
                Loop
            Case Else
                Dim yearly As Boolean = (a.AppType = enAppType.Yearly OrElse a.AppType = enAppType.YearByNumber)
                Dim m As DateTime
                If yearly Then
                    m = New DateTime(s.Year, Math.Min(Math.Max(r.MonthOfYear, 1), 12), 1)
                Else
                    m = New DateTime(s.Year, s.Month, 1)
                End If
                Do While m <= lastDay
                    If a.AppType = enAppType.Monthly OrElse a.AppType = enAppType.Yearly Then
                        d = m.AddDays(Math.Min(Math.Max(r.DayOfMonth, 1), DateTime.DaysInMonth(m.Year, m.Month)) - 1)
                    Else
                        d = NthDayOfMonth(m, mask, r.Instance)
                    End If
                    If d >= s.Date AndAlso d <= lastDay Then Yield d.Add(t)
                    m = m.AddMonths(If(yearly, 12 * iv, iv))
                Loop
        End Select
    End Function

    Private Function Overlaps(ByVal o As Occ, ByVal from As DateTime, ByVal until As DateTime) As Boolean
        Return o.OccStart < until AndAlso (o.OccEnd > from OrElse o.OccStart >= from)
    End Function

    ''' <summary>
    ''' The occurrences of an appointment that touch [from, until): for a series the pattern's
    ''' occurrences, minus those its exceptions delete or replace, plus the changed ones.
    ''' </summary>
    Friend Function Occurrences(ByVal a As App, ByVal from As DateTime, ByVal until As DateTime) As List(Of Occ)
        Dim l As New List(Of Occ)
        If Not a.IsRecurring Then
            Dim o As New Occ(a, a.start_, a.end_, a.IsException)
            If Overlaps(o, from, until) Then l.Add(o)
            Return l
        End If
        Dim dur As TimeSpan = a.duration
        Dim excDays As New List(Of DateTime)
        For Each e As App In a.Rec.exceptions
            e.Exc_parent = a
            excDays.Add(e.Exc_refstart.Date)
        Next
        For Each ps As DateTime In PatternStarts(a, True)
            If ps >= until Then Exit For
            Dim o As New Occ(a, ps, Shift(ps, dur), False)
            If Overlaps(o, from, until) AndAlso Not excDays.Contains(ps.Date) Then l.Add(o)
        Next
        For Each e As App In a.Rec.exceptions
            If Not e.Exc_delete Then
                Dim o As New Occ(e, e.start_, e.end_, True)
                If Overlaps(o, from, until) Then l.Add(o)
            End If
        Next
        Return l
    End Function

    ''' <summary>
    ''' The series' first occurrence, for the "first recurring only" filter.
    ''' </summary>
    Private Function FirstOcc(ByVal a As App) As Occ
        For Each ps As DateTime In PatternStarts(a, True)
            Dim l As List(Of Occ) = Occurrences(a, ps.Date, ps.Date.AddDays(1))
            l.Sort(AddressOf ComparePos)
            If l.Count > 0 Then Return l(0)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Calendar order: place, continuations first, start, subject, ID, the series before its
    ''' exception.
    ''' </summary>
    Friend Function ComparePos(ByVal x As Occ, ByVal y As Occ) As Integer
        Dim r As Integer = x.Pos.CompareTo(y.Pos)
        If r = 0 Then r = -x.IsContinuation.CompareTo(y.IsContinuation)
        If r = 0 Then r = x.OccStart.CompareTo(y.OccStart)
        If r = 0 Then r = String.CompareOrdinal(x.app.Subject, y.app.Subject)
        If r = 0 Then r = String.CompareOrdinal(x.app.ID, y.app.ID)
        If r = 0 Then r = x.IsException.CompareTo(y.IsException)
        Return r
    End Function

    ''' <summary>
    ''' Everything the filter lets through that stands in [from, until), in calendar order:
    ''' occurrences at their start and, where continuations are shown, the following days of
    ''' multi-day occurrences.
    ''' </summary>
    Private Function Positions(ByVal from As DateTime, ByVal until As DateTime, ByVal filter As clsFilterParam) As List(Of Occ)
        Dim l As New List(Of Occ)
        Dim showCont As Boolean = filter Is Nothing OrElse filter.ShowAll OrElse filter.ShowContinuations
        For Each a As App In Apps
            If filter IsNot Nothing AndAlso Not filter.ShowThisApp(a) Then Continue For
            Dim occs As List(Of Occ)
            If filter IsNot Nothing AndAlso Not filter.ShowAll AndAlso filter.ShowFirstRecurringOnly AndAlso a.IsRecurring Then
                occs = New List(Of Occ)
                Dim f As Occ = FirstOcc(a)
                If f IsNot Nothing AndAlso Overlaps(f, from, until) Then occs.Add(f)
            Else
                occs = Occurrences(a, from, until)
            End If
            For Each o As Occ In occs
                If o.IsException AndAlso filter IsNot Nothing AndAlso Not filter.ShowThisApp(o.app) Then Continue For
                If o.OccStart >= from AndAlso o.OccStart < until Then l.Add(o)
                If showCont Then
                    Dim d As DateTime = o.OccStart.Date.AddDays(1)
                    Do While d < o.OccEnd AndAlso d < until
                        If d >= from Then l.Add(o.At(d, True))
                        d = d.AddDays(1)
                    Loop
                End If
            Next
        Next
        l.Sort(AddressOf ComparePos)
        Return l
    End Function
#End Region

#Region "navigation"
    Private Function Matches(ByVal o As Occ, ByVal find As clsFindParam) As Boolean
        If find Is Nothing Then Return True
        If o.IsContinuation Then Return False
        Dim s As String = find.SearchFor.ToLower
        If find.InSubject AndAlso o.app.Subject IsNot Nothing AndAlso o.app.Subject.ToLower.Contains(s) Then Return True
        If find.InLocation AndAlso o.app.Location IsNot Nothing AndAlso o.app.Location.ToLower.Contains(s) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Moves to the next (backward: previous) item the filter shows and, with find, that
    ''' contains the search text. False, with the position unchanged, when there is none.
    ''' </summary>
    Public Function C_nextApp(ByVal backward As Boolean, ByVal find As clsFindParam, ByVal filter As clsFilterParam) As Boolean
        Dim cur As Occ = Nothing
        If C_ShownOcc IsNot Nothing Then cur = C_ShownOcc.At(C_ShownDateTime)
        Dim t As DateTime = C_ShownDateTime
        Dim span As Integer = 7
        Do
            Dim found As Occ = Nothing
            If backward Then
                Dim lo As DateTime = If(t.AddDays(-span) < MinNavDate, MinNavDate, t.AddDays(-span))
                For Each p As Occ In Positions(lo, t.AddMinutes(1), filter)
                    Dim before As Boolean = If(cur Is Nothing, p.Pos < t, ComparePos(p, cur) < 0)
                    If before AndAlso Matches(p, find) Then found = p
                Next
                If found Is Nothing AndAlso lo <= MinNavDate Then Return False
            Else
                Dim hi As DateTime = If(t.AddDays(span) > MaxNavDate, MaxNavDate, t.AddDays(span))
                For Each p As Occ In Positions(t, hi, filter)
                    Dim after As Boolean = If(cur Is Nothing, p.Pos >= t, ComparePos(p, cur) > 0)
                    If after AndAlso Matches(p, find) Then
                        found = p
                        Exit For
                    End If
                Next
                If found Is Nothing AndAlso hi >= MaxNavDate Then Return False
            End If
            If found IsNot Nothing Then
                C_ShownOcc = found
                C_ShownDateTime = found.Pos
                Return True
            End If
            span *= 4
        Loop
    End Function

    ''' <summary>
    ''' Shows the first item of C_ShownDateTime's day, or only the day when it has none.
    ''' </summary>
    Public Sub C_firstAppOfDay()
        Dim day As DateTime = C_ShownDateTime.Date
        Dim l As List(Of Occ) = Positions(day, day.AddDays(1), MyFilter)
        If l.Count > 0 Then
            C_ShownOcc = l(0)
            C_ShownDateTime = l(0).Pos
        Else
            C_ShownOcc = Nothing
            C_ShownDateTime = day
        End If
    End Sub

    Private Function ClampNav(ByVal d As DateTime) As DateTime
        If d < MinNavDate Then Return MinNavDate
        If d >= MaxNavDate Then Return MaxNavDate.AddDays(-1)
        Return d
    End Function

    Public Sub C_JumpDays(ByVal n As Integer)
        C_ShownDateTime = ClampNav(C_ShownDateTime.Date.AddDays(n))
        C_firstAppOfDay()
    End Sub

    Public Sub C_JumpMonth(ByVal n As Integer)
        C_ShownDateTime = ClampNav(C_ShownDateTime.Date.AddMonths(n))
        C_firstAppOfDay()
    End Sub

    Public Sub C_JumpTo(ByVal d As DateTime)
        C_ShownDateTime = ClampNav(d.Date)
        C_firstAppOfDay()
    End Sub

    ''' <summary>
    ''' Shows the first item at or after d; when there is none, d itself.
    ''' </summary>
    Public Sub C_JumpToTime(ByVal d As DateTime)
        C_ShownOcc = Nothing
        C_ShownDateTime = ClampNav(d)
        C_nextApp(False, Nothing, MyFilter)
    End Sub

    ''' <summary>
    ''' After a deletion: the next item of the shown day at or after the shown time, else the
    ''' day's last one before it, else the day alone.
    ''' </summary>
    Public Sub JumpAfterDelete()
        Dim t As DateTime = C_ShownDateTime
        Dim l As List(Of Occ) = Positions(t.Date, t.Date.AddDays(1), MyFilter)
        C_ShownOcc = Nothing
        C_ShownDateTime = t.Date
        For Each p As Occ In l
            If p.Pos >= t Then
                C_ShownOcc = p
                C_ShownDateTime = p.Pos
                Return
            End If
        Next
        If l.Count > 0 Then
            C_ShownOcc = l(l.Count - 1)
            C_ShownDateTime = C_ShownOcc.Pos
        End If
    End Sub

    ''' <summary>
    ''' The appointment or series with this ID (an exception's ID is its series').
    ''' </summary>
    Public Function C_getApp(ByVal ID As String) As App
        Return Apps.Find(Function(a) a.ID = ID)
    End Function

    ''' <summary>
    ''' Removes an appointment or series from the calendar; for an exception, its series.
    ''' </summary>
    Public Function DeleteApp(ByVal a As App) As Boolean
        If a.IsException AndAlso a.Exc_parent IsNot Nothing Then a = a.Exc_parent
        Return Apps.Remove(a)
    End Function

    Public Function DeleteApps(ByVal l As List(Of App)) As Integer
        Dim n As Integer = 0
        For Each a As App In l
            If DeleteApp(a) Then n += 1
        Next
        Return n
    End Function
#End Region

#Region "alarms, export, clean up"
    ''' <summary>
    ''' Reminders falling after 'after', in time order: those of the next two days, or, when
    ''' there are none, of the first longer period that has some.
    ''' </summary>
    Public Function GetNextAlarmAppointments(ByVal after As DateTime) As List(Of clsAlarmListItem)
        Dim filter As clsFilterParam = clsFilterParam.AlarmFilter()
        Dim result As New List(Of clsAlarmListItem)
        Dim span As Integer = 2
        Do
            Dim hi As DateTime = If(after.AddDays(span) > MaxNavDate, MaxNavDate, after.AddDays(span))
            result.Clear()
            For Each a As App In Apps
                If Not filter.ShowThisApp(a) Then Continue For
                ' A reminder comes at most 45 days before its start.
                For Each o As Occ In Occurrences(a, after, hi.AddDays(46))
                    If Not o.app.ReminderSet Then Continue For
                    Dim t As DateTime = o.OccStart.AddMinutes(-o.app.ReminderMinutesBeforeStart)
                    If t > after AndAlso t <= hi Then result.Add(New clsAlarmListItem(t, o))
                Next
            Next
            If result.Count > 0 OrElse hi >= MaxNavDate Then Exit Do
            span *= 8
        Loop
        result.Sort(Function(x, y) x.AlarmDateTime.CompareTo(y.AlarmDateTime))
        Return result
    End Function

    ''' <summary>
    ''' Nonrecurring appointments the filter shows that touch the days from .. until.
    ''' </summary>
    Public Function GetExpApps(ByVal from As DateTime, ByVal until As DateTime, ByVal filter As clsFilterParam) As List(Of App)
        Return Apps.FindAll(Function(a) Not a.IsRecurring AndAlso filter.ShowThisApp(a) AndAlso
                                        a.start_.Date <= until.Date AndAlso a.end_ >= from.Date)
    End Function

    ''' <summary>
    ''' Series the filter shows whose pattern runs into the days from .. until.
    ''' </summary>
    Public Function GetExpRApps(ByVal from As DateTime, ByVal until As DateTime, ByVal filter As clsFilterParam) As List(Of App)
        Return Apps.FindAll(Function(a) a.IsRecurring AndAlso filter.ShowThisApp(a) AndAlso
                                        a.start_.Date <= until.Date AndAlso a.Rec.PatternEnd >= from.Date)
    End Function

    ''' <summary>
    ''' Nonrecurring appointments the filter shows that ended by olderThan.
    ''' </summary>
    Public Function GetOldApps(ByVal olderThan As DateTime, ByVal filter As clsFilterParam) As List(Of App)
        Return Apps.FindAll(Function(a) Not a.IsRecurring AndAlso filter.ShowThisApp(a) AndAlso
                                        a.start_ < olderThan AndAlso a.end_ <= olderThan)
    End Function

    ''' <summary>
    ''' Series the filter shows whose last occurrence lies before olderThan's day.
    ''' </summary>
    Public Function GetOldRApps(ByVal olderThan As DateTime, ByVal filter As clsFilterParam) As List(Of App)
        Return Apps.FindAll(Function(a) a.IsRecurring AndAlso filter.ShowThisApp(a) AndAlso
                                        a.Rec.PatternEnd <> DateTime.MaxValue AndAlso a.Rec.PatternEnd.Date < olderThan.Date)
    End Function
#End Region

#Region "tests (menu items kept disabled)"
    ''' <summary>
    ''' Walk through the calendar from the shown item and write each item to the log file
    ''' (at most 1000 steps).
    ''' </summary>
    Public Sub Test_fw()
        TestWalk(False)
    End Sub
    Public Sub Test_bw()
        TestWalk(True)
    End Sub
    Public Sub Test_first()
        C_firstAppOfDay()
        TestLog()
    End Sub

    Private Sub TestWalk(ByVal backward As Boolean)
        Dim n As Integer = 0
        Do While n < 1000 AndAlso C_nextApp(backward, Nothing, MyFilter)
            TestLog()
            n += 1
        Loop
    End Sub

    Private Sub TestLog()
        Dim s As String = "Calendar test: " & C_ShownDateTime.ToString
        If C_ShownOcc IsNot Nothing Then s &= " " & C_ShownOcc.app.Subject
        Pronto.Tools.Logfile.write(s)
    End Sub
#End Region

End Module

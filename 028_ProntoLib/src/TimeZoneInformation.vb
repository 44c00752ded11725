Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' A time zone as Windows CE keeps it: a TIME_ZONE_INFORMATION (172 bytes: Bias, StandardName,
''' StandardDate, StandardBias, DaylightName, DaylightDate, DaylightBias) and its display name.
''' </summary>
Public Class TimeZoneInformation

    Private ReadOnly data(171) As Byte
    Private ReadOnly _displayName As String

    Public Sub New(ByVal tzi() As Byte)
        Array.Copy(tzi, data, Math.Min(tzi.Length, data.Length))
        _displayName = StandardName
    End Sub

    ''' <summary>
    ''' The zone of a .NET time zone: its base offset, names and daylight-saving rule of this year.
    ''' </summary>
    Friend Sub New(ByVal zone As System.TimeZoneInfo)
        WriteInt(0, -CInt(zone.BaseUtcOffset.TotalMinutes))
        WriteName(4, zone.StandardName)
        WriteName(88, zone.DaylightName)
        Dim year As Integer = System.DateTime.UtcNow.Year
        For Each rule As System.TimeZoneInfo.AdjustmentRule In zone.GetAdjustmentRules()
            If rule.DateStart.Year <= year AndAlso rule.DateEnd.Year >= year AndAlso rule.DaylightDelta <> TimeSpan.Zero Then
                WriteTransition(68, rule.DaylightTransitionEnd)
                WriteTransition(152, rule.DaylightTransitionStart)
                WriteInt(168, -CInt(rule.DaylightDelta.TotalMinutes))
                Exit For
            End If
        Next
        _displayName = zone.DisplayName
    End Sub

    Private Sub WriteInt(ByVal offset As Integer, ByVal value As Integer)
        BitConverter.GetBytes(value).CopyTo(data, offset)
    End Sub

    Private Sub WriteName(ByVal offset As Integer, ByVal name As String)
        If name Is Nothing Then Exit Sub
        If name.Length > 31 Then name = name.Substring(0, 31)
        Encoding.Unicode.GetBytes(name).CopyTo(data, offset)
    End Sub

    ''' <summary>
    ''' A recurring transition as SYSTEMTIME: year 0, month, day of week, week of the month (5 = last), time.
    ''' </summary>
    Private Sub WriteTransition(ByVal offset As Integer, ByVal t As System.TimeZoneInfo.TransitionTime)
        Dim v() As Short
        If t.IsFixedDateRule Then
            ' This year's date (the rule is this year's) by its day of the week and week of the month.
            Dim d As New System.DateTime(System.DateTime.UtcNow.Year, t.Month, t.Day)
            v = New Short() {0, CShort(t.Month), CShort(d.DayOfWeek), CShort(If(d.AddDays(7).Month <> d.Month, 5, (d.Day + 6) \ 7)), CShort(t.TimeOfDay.Hour), CShort(t.TimeOfDay.Minute), 0, 0}
        Else
            v = New Short() {0, CShort(t.Month), CShort(t.DayOfWeek), CShort(t.Week), CShort(t.TimeOfDay.Hour), CShort(t.TimeOfDay.Minute), 0, 0}
        End If
        For i As Integer = 0 To 7
            BitConverter.GetBytes(v(i)).CopyTo(data, offset + i * 2)
        Next
    End Sub

    Private Function ReadName(ByVal offset As Integer) As String
        Return Encoding.Unicode.GetString(data, offset, 64).Split(ChrW(0))(0)
    End Function

    ''' <summary>Minutes to add to local standard time to get UTC.</summary>
    Public ReadOnly Property Bias() As Integer
        Get
            Return BitConverter.ToInt32(data, 0)
        End Get
    End Property

    Public ReadOnly Property StandardName() As String
        Get
            Return ReadName(4)
        End Get
    End Property

    Public ReadOnly Property StandardBias() As Integer
        Get
            Return BitConverter.ToInt32(data, 84)
        End Get
    End Property

    Public ReadOnly Property DaylightName() As String
        Get
            Return ReadName(88)
        End Get
    End Property

    Public ReadOnly Property DaylightBias() As Integer
        Get
            Return BitConverter.ToInt32(data, 168)
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

    Public Function ToByteArray() As Byte()
        Return CType(data.Clone(), Byte())
    End Function

    Public Overrides Function ToString() As String
        Return DisplayName
    End Function

End Class

''' <summary>
''' The time zones the system knows.
''' </summary>
Public Class TimeZoneCollection
    Inherits List(Of TimeZoneInformation)

    Public Sub New()
        For Each zone As System.TimeZoneInfo In System.TimeZoneInfo.GetSystemTimeZones()
            Add(New TimeZoneInformation(zone))
        Next
    End Sub
End Class

''' <summary>
''' Represents one appointment to remind about, holding its id, start time and subject, plus a next
''' alarm time that callers can set. ToString picks one of the shared templates by comparing the
''' start time with the current local time, then fills in the subject and the distance in time.
''' CompareTo orders items by start time.
''' </summary>
Public Class clsRemindItem
    Implements IComparable

    ''' <summary>
    ''' Shared by all items and must be assigned before ToString is called.
    ''' </summary>
    Public Shared str As AlarmReminder_Strings
    Public ReadOnly ID As String
    Private _starttime As DateTime
    Private _subject As String
    Public NextAlarmTime As DateTime
    ' '''''''''''''''''''''''''''''''''''''''''''''''
    Public ReadOnly Property starttime() As DateTime
        Get
            starttime = _starttime
        End Get
    End Property
    Public ReadOnly Property subject() As String
        Get
            subject = _subject
        End Get
    End Property
    ' '''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New(ByVal AppID As String, ByVal starttime As DateTime, ByVal subject As String)
        ID = AppID
        _starttime = starttime
        _subject = subject
    End Sub 'New
    ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Public Overrides Function ToString() As String
        Dim ret As String = ""
        Dim nowtime As DateTime = Pronto.DateTime.GetLocalTime
        Dim delta As TimeSpan = starttime.Subtract(nowtime)
        Pronto.DateTime.TimeSpanFn.RoundToMinutes(delta)
        Dim reldelta As Integer = delta.CompareTo(TimeSpan.Zero)
        ' Example: a start of 10:30 at 10:20 gives +10 minutes, so the "in" template is used,
        ' while a start of 10:20 at 10:30 gives -10 minutes and the expired template.
        If reldelta = 0 Then
            ' now
            ret = str.str_APPOINTMENT_now
            ret = ret.Replace("_APPOINTMENT_", subject)
        ElseIf reldelta < 0 Then
            ' expired
            ret = str.str_APPOINTMENT_expired_since_TIMESPAN_
            ret = ret.Replace("_APPOINTMENT_", subject)
            ' Negated so the expired span is shown as a positive duration.
            ret = ret.Replace("_TIMESPAN_", Pronto.DateTime.TimeSpanFn.ts2DHMstr(delta.Negate, True, True))
        ElseIf reldelta > 0 Then
            ' future
            ret = str.str_APPOINTMENT_in_TIMESPAN_
            ret = ret.Replace("_APPOINTMENT_", subject)
            ret = ret.Replace("_TIMESPAN_", Pronto.DateTime.TimeSpanFn.ts2DHMstr(delta, True, True))
        End If
        ToString = ret
    End Function 'ToString
    ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If (TypeOf obj Is clsRemindItem) Then
            Dim other As clsRemindItem = CType(obj, clsRemindItem)
            CompareTo = starttime.CompareTo(other.starttime)
        Else
            ' Anything that is not a clsRemindItem is ranked before this item.
            CompareTo = 1
        End If
    End Function 'CompareTo
End Class

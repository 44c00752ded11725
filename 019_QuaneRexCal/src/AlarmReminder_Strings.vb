' Holds the reminder text templates whose _APPOINTMENT_ and _TIMESPAN_ markers
' clsRemindItem.ToString replaces.
Imports Pronto

Public Class AlarmReminder_Strings
    ' reminder texts
    Public str_APPOINTMENT_now As String = "_APPOINTMENT_ now"
    Public str_APPOINTMENT_expired_since_TIMESPAN_ As String = "_APPOINTMENT_ expired since _TIMESPAN_"
    Public str_APPOINTMENT_in_TIMESPAN_ As String = "_APPOINTMENT_ in _TIMESPAN_"
End Class

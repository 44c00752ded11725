' Default reminder options: reminders and sound on, plus two timing defaults.
Imports Pronto

Public Class AlarmReminderSettings
    ' variables
    Public RemindMe As Boolean = True
    Public RemindWithSound As Boolean = True
    Public AutoReminderTime As Integer = 10
    Public TB_RemindAgainTime_DefaultText As String = "00:05"
End Class

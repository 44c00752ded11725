''' <summary>
''' The rest of Clock: its start-up (time zones, the alarm window, the saved zone), the SYSTIME
''' conversion and the alarm thread.
''' </summary>
Partial Public Class Clock

    Private Declare Function CreateEvent Lib "coredll" Alias "CreateEventA" (ByVal attributes As IntPtr, ByVal manualReset As Boolean, ByVal initialState As Boolean, ByVal name As String) As IntPtr
    Private Declare Function WaitForSingleObject Lib "coredll" (ByVal handle As IntPtr, ByVal milliseconds As Integer) As Integer
    Private Const INFINITE As Integer = -1
    ''' <summary>The named event CeRunAppAtTime signals ("\\.\Notifications\NamedEvents\ProntoAlarm").</summary>
    Private Const ALARM_EVENT As String = "ProntoAlarm"

    Shared Sub New()
        time_zones = New TimeZoneCollection()
        alr_ntfy = New AlarmNotifier()
        RestoreTimeZone()
    End Sub

    Private Shared Sub DateToSYSTIME(ByVal d As Date, ByRef st As NativeStructures.SYSTIME)
        st.wYear = CShort(d.Year)
        st.wMonth = CShort(d.Month)
        st.wDayOfWeek = CShort(d.DayOfWeek)
        st.wDay = CShort(d.Day)
        st.wHour = CShort(d.Hour)
        st.wMinute = CShort(d.Minute)
        st.wSecond = CShort(d.Second)
        st.wMilliseconds = CShort(d.Millisecond)
    End Sub

    ''' <summary>
    ''' Waits for the alarm event and has the notifier window raise OnAlarm, until CancelAlarm clears
    ''' alr_th_running and signals the event.
    ''' </summary>
    Private Shared Sub AlarmThread()
        alr_th_running = True
        If alrev = IntPtr.Zero Then alrev = CreateEvent(IntPtr.Zero, False, False, ALARM_EVENT)
        Do While alr_th_running
            WaitForSingleObject(alrev, INFINITE)
            If alr_th_running Then alr_ntfy.Notify()
        Loop
    End Sub

End Class

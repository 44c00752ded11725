''' <summary>
''' Implements the Clock device for Pronto
''' </summary>
Partial Public Class Clock

    ''' <summary>
    ''' User-defined message posted to the notification window
    ''' when the alarm time comes
    ''' </summary>
    Private Const WM_USER_KERNEL_ALARM As Integer = 1024

    ''' <summary>
    ''' Implements a MessageWindow that gets notified of kernel
    ''' alarms
    ''' </summary>
    Private Class AlarmNotifier : Inherits Microsoft.WindowsCE.Forms.MessageWindow
        ''' <summary>
        ''' Fired whenever an alarm occurs
        ''' </summary>
        ''' <param name="AlarmTime">Time at which the alert occurred</param>
        Public Event OnAlarm(ByVal AlarmTime As Date)

        ''' <summary>
        ''' Only the alarm message is handled. The time passed on is when the message is
        ''' processed, not the scheduled time.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
            Select Case CType(m.Msg, Integer)
                Case WM_USER_KERNEL_ALARM
                    RaiseEvent OnAlarm(Now)
            End Select
        End Sub

        ''' <summary>
        ''' Sends a notification to the window
        ''' </summary>
        Public Sub Notify()
            ' Posting instead of raising the event directly makes OnAlarm run from the
            ' window's message loop. The caller returns without waiting.
            Dim m As New Microsoft.WindowsCE.Forms.Message
            m.HWnd = Me.Hwnd
            m.Msg = WM_USER_KERNEL_ALARM
            m.LParam = New IntPtr(0)
            m.WParam = New IntPtr(0)
            Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(m)
        End Sub

    End Class 'AlarmNotifier

    Private Declare Function EventModify Lib "coredll" (ByVal hEvent As IntPtr, ByVal func As Integer) As Integer
    Private Const EVENT_PULSE As Integer = 1
    Private Const EVENT_RESET As Integer = 2
    Private Const EVENT_SET As Integer = 3

    Private Declare Function SetTimeZoneInformation Lib "coredll" (ByVal tzice As Byte()) As Boolean

    Private Shared at As NativeStructures.SYSTIME
    Private Shared alr_th As Threading.Thread
    Private Shared alr_th_running As Boolean
    Private Shared alrev As IntPtr
    Private Shared time_zones As TimeZoneCollection
    Private Shared curr_tzi As TimeZoneInformation
    Private Shared disposed As Boolean

    Public Delegate Sub OnAlarmEventHandler(ByVal AlarmTime As System.DateTime)
    Public Shared Event OnAlarm As OnAlarmEventHandler

    Private Shared WithEvents alr_ntfy As AlarmNotifier

    ''' <summary>
    ''' Forwards the private window's event to the shared OnAlarm, so callers never see
    ''' AlarmNotifier.
    ''' </summary>
    Private Shared Sub alr_ntfy_OnAlarm(ByVal AlarmTime As Date) Handles alr_ntfy.OnAlarm
        RaiseEvent OnAlarm(AlarmTime)
    End Sub

    Public Shared Property AlarmTime() As Date
        Get
            If at.wYear = 0 Then Return New DateTime(0)
            Return New Date(at.wYear, at.wMonth, at.wDay, at.wHour, _
                            at.wMinute, at.wSecond, at.wMilliseconds)
        End Get
        Set(ByVal Value As Date)
            ' at keeps the last scheduled time; the getter rebuilds a Date from it.
            DateToSYSTIME(Value, at)
            Dim appName As String = "\\.\Notifications\NamedEvents\ProntoAlarm"
            ' The target is a named-event path, so the kernel signals an event at that time
            ' instead of starting a program.
            NativeMethods.CeRunAppAtTime(appName, at)

            ' A thread is started only when the flag says none is running; otherwise only the
            ' time is rescheduled.
            If Not alr_th_running Then
                alr_th = New Threading.Thread(AddressOf AlarmThread)
                alr_th.Start()
                ' The 100 ms pause lets the new thread begin before the setter returns.
                Threading.Thread.Sleep(100)
            End If
        End Set
    End Property

    Public Shared Sub CancelAlarm()
        ' Going through the setter reschedules the named event, replacing the pending time.
        AlarmTime = New DateTime(0)
        ' The flag is cleared before signalling, so the woken thread already sees it false.
        alr_th_running = False
        ' The event is signalled only when alrev holds a nonzero handle.
        If alrev.ToInt32 Then
            EventModify(alrev, EVENT_SET)
        End If
        Threading.Thread.Sleep(100)
    End Sub

    ''' <summary>
    ''' Uses GetLocalTime and SetLocalTime, so values are local time, not UTC.
    ''' </summary>
    Public Shared Property SystemTime() As Date
        Get
            Dim st As NativeStructures.SYSTIME
            NativeMethods.GetLocalTime(st)
            Return New Date(st.wYear, st.wMonth, st.wDay, st.wHour, _
                            st.wMinute, st.wSecond, st.wMilliseconds)
        End Get
        Set(ByVal Value As Date)
            Dim st As NativeStructures.SYSTIME
            DateToSYSTIME(Value, st)
            NativeMethods.SetLocalTime(st)
        End Set
    End Property

    Public Shared Property LocalTime() As Date
        Get
            Dim st As NativeStructures.SYSTIME
            NativeMethods.GetLocalTime(st)
            Return New Date(st.wYear, st.wMonth, st.wDay, st.wHour, _
                            st.wMinute, st.wSecond, st.wMilliseconds)
        End Get
        Set(ByVal Value As Date)
            Dim st As NativeStructures.SYSTIME
            DateToSYSTIME(Value, st)
            NativeMethods.SetLocalTime(st)
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the time zone information for the system.
    ''' </summary>
    ''' <value>To test if the time zone support is available on the
    ''' clock device, check the TimeZones property before setting
    ''' TimeZone is set</value>
    Public Shared Property TimeZone() As TimeZoneInformation
        Get
            Return curr_tzi
        End Get
        Set(ByVal Value As TimeZoneInformation)
            ' UTC is read before the zone changes and written back after. This keeps the
            ' instant fixed and shifts only the local clock.
            Dim sv As NativeStructures.SYSTIME
            Call NativeMethods.GetSystemTime(sv)
            curr_tzi = Value
            Dim tzice() As Byte = curr_tzi.ToByteArray()
            SetTimeZoneInformation(tzice)
            ' Saved so RestoreTimeZone can reapply this zone; FileMode.Create overwrites any
            ' earlier file.
            Dim g As New System.IO.FileStream(Utilities.UserDirectory & _
                                              "\TimeZone.bin", IO.FileMode.Create)
            g.Write(tzice, 0, tzice.Length)
            g.Close()
            NativeMethods.SetSystemTime(sv)
        End Set
    End Property

    ''' <summary>
    ''' Contains a list of Time Zones supported
    ''' by the system
    ''' </summary>
    Public Shared ReadOnly Property TimeZones() As TimeZoneCollection
        Get
            Return time_zones
        End Get
    End Property

    ''' <summary>
    ''' Converts a String containing a valid datetime value to a DateTime.
    ''' </summary>
    ''' <param name="Culture">Language and culture name used to convert the string. (e.g. "it-IT", "en-US")</param>
    ''' <param name="DateTimeString">Datetime value formatted as a string</param>
    Public Shared Function StringToDate(ByVal Culture As String, ByVal DateTimeString As String) As Date
        ' True lets the user's overrides of the culture settings apply.
        Dim ci As New Globalization.CultureInfo(Culture, True)
        ' A time-only string gets the date 1/1/0001 instead of today. Text that cannot be
        ' parsed throws.
        Return Date.Parse(DateTimeString, ci, Globalization.DateTimeStyles.NoCurrentDateDefault)
    End Function

    Public Shared Function DateToString(ByVal Culture As String, ByVal D As Date) As String
        Dim ci As New Globalization.CultureInfo(Culture, True)
        Dim dtf As Globalization.DateTimeFormatInfo = ci.DateTimeFormat
        ' The short date and short time patterns are joined by one space.
        Return D.ToString(dtf.ShortDatePattern & " " & dtf.ShortTimePattern, ci)
    End Function

    ''' <summary>
    ''' Restores the Time Zone by reading the info from a file
    ''' if it exists, or from the registry otherwise
    ''' </summary>
    Public Shared Sub RestoreTimeZone()
        Dim st As NativeStructures.SYSTIME
        ' 172 bytes, indexes 0 to 171, the size of a TIME_ZONE_INFORMATION structure.
        Dim tzif(171) As Byte
        If System.IO.File.Exists(Utilities.UserDirectory & "\TimeZone.bin") Then
            Dim g As New System.IO.FileStream(Utilities.UserDirectory & _
                                              "\TimeZone.bin", IO.FileMode.Open)
            ' A shorter file leaves the remaining bytes at zero.
            g.Read(tzif, 0, 172)
            g.Close()
        Else
            NativeMethods.GetTimeZoneInformation(tzif)
        End If
        curr_tzi = New TimeZoneInformation(tzif)
        ' As in the TimeZone setter, UTC is kept across the zone change.
        Call NativeMethods.GetSystemTime(st)
        Dim x() As Byte = curr_tzi.ToByteArray()
        SetTimeZoneInformation(x)
        Call NativeMethods.SetSystemTime(st)
    End Sub

    ''' <summary>
    ''' Disposes the Clock devices
    ''' </summary>
    Public Shared Sub Dispose()
        ' Calls after the first do nothing.
        If disposed Then Exit Sub
        CancelAlarm()
        disposed = True
    End Sub

End Class

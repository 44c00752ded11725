''' <summary>
''' Shared holders for the three forms; Load creates them, and menu dispatch reads them afterward.
''' </summary>
Friend Class Timers
    Friend Shared TheTimer As ProntoTimer
    Friend Shared TheAlarms As Alarms
    Friend Shared TheStopwatch As Stopwatch

    Friend Shared Sub Load()
        TheTimer = New ProntoTimer
        TheAlarms = New Alarms
        TheStopwatch = New Stopwatch

    End Sub
End Class

''' <summary>
''' Called by Pronto's plug-in loader: creates the file manager (it adds its own "Files" menu item
''' and listens for Pronto.Applications.FileManager.Show) and the timers (timer, stopwatch, alarms).
''' </summary>
Public Class Loader
    Public Shared Sub load()
        Dim frm As New FileManager
        Timers.Load()
    End Sub
End Class

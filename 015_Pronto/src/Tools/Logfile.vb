Imports System

Namespace Tools
Public Class Logfile
    Public Shared Sub write(ByVal text As String)
        ' unbedingt sicherstellen, daß String auch wirklich gefüllt ist:
        If String.IsNullOrEmpty(text) Then Exit Sub

        ' Null or empty text never reaches syslog_file.
        Globals.syslog_file.write(text)
    End Sub
End Class
End Namespace

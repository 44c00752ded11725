''' <summary>
''' Called by Pronto's plug-in loader: creates the voice recorder, which adds its own main-menu item
''' "Voicerecorder" and listens for the global key R.
''' </summary>
Public Class Loader
    Public Shared Sub load()
        Dim frm As New VoiceRecorder.Voice
    End Sub
End Class

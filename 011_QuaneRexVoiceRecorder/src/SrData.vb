' Holds per-recording state as public fields. The constructor takes the file name and number,
' clears both flags, sets max time and both rates to 0, encoding to WAV and stereo to 0.
Imports System.Media
Public Class SrData
    Public num As Integer
    Public fname As String
    Public paused As Boolean
    Public rec As Boolean
    Public rec_maxtime As Integer
    Public nSampleRate As Integer
    Public nBitRate As Integer
    Public sEncoding As String
    Public stereo As Short

    Public Sub New(ByVal fname As String, ByVal num As Integer)
        Me.fname = fname
        Me.num = num
        Me.paused = False
        Me.rec = False

        'voicerecorder
        Me.rec_maxtime = 0
        Me.nSampleRate = 0
        Me.nBitRate = 0
        Me.sEncoding = "WAV"
        Me.stereo = 0
    End Sub
End Class

''' <summary>
''' Holds recording defaults as public fields: encoding and quality, three bit-rate and sample-rate
''' pairs, a record time of 600000, a stereo value, and a separate stereo encoding and quality.
''' </summary>
Public Class Voice_Settings
    Public Encoding As String = "MP3"
    Public Quality As Integer = 0

    Public NormalBitRate As Integer = 96
    Public NormalSampleRate As Integer = 44100

    Public GoodBitRate As Integer = 128
    Public GoodSampleRate As Integer = 44100

    Public VeryGoodBitRate As Integer = 192
    Public VeryGoodSampleRate As Integer = 44100

    Public RecordTime As Integer = 600000

    Public Stereo As Integer = 0

    Public stereoEncoding As String = "MP3"
    Public stereoQuality As Integer = 0

End Class

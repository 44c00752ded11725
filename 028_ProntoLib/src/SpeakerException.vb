''' <summary>
''' An exception that carries a Speaker.TTSError code with its message; the constructor sets the
''' code, and ErrorCode reads or replaces it.
''' </summary>
Public Class SpeakerException
    Inherits Exception

    Private errCode As Speaker.TTSError

    Public Sub New(ByVal message As String, ByVal errCode As Speaker.TTSError)
        MyBase.New(message)
        Me.errCode = errCode
    End Sub

    Public Property ErrorCode() As Speaker.TTSError
        Get
            Return errCode
        End Get
        Set(ByVal value As Speaker.TTSError)
            errCode = value
        End Set
    End Property
End Class

Namespace OSUI

    ''' <summary>
    ''' Wraps one Windows CE message queue handle, which Create opens for writing once and Send then
    ''' uses to post Unicode text messages.
    ''' </summary>
    Public Class CEMsgQueue

        ''' <summary>
        ''' Holds zero until Create succeeds, and both Create and Send test it against zero to tell
        ''' whether the queue is open.
        ''' </summary>
        Private Q As IntPtr

        ''' <summary>
        ''' This is a byte count, and since Send writes UTF-16 a message of this size holds at most
        ''' 2500 characters.
        ''' </summary>
        Public Const MAX_MSG_LEN As Integer = 5000

        Private Class Win32Api

            Public Const MSGQUEUE_MSGALERT = 1
            Public Const MSGQUEUE_NOPRECOMMIT = 1
            Public Const MSGQUEUE_ALLOW_BROKEN = 2

            ' Declare the structure type in VB.NET code.
            Structure MsgQueueOptions
                Public dwSize As Integer
                Public dwFlags As Integer
                Public dwMaxMessages As Integer
                Public cbMaxMessage As Integer
                Public bReadAccess As Integer ' BOOL
            End Structure

            Public Declare Function CloseMsgQueue Lib "coredll.dll" _
                             (ByVal hMsgQ As IntPtr) As Boolean

            ' Create or open a message queue.   
            Public Declare Function CreateMsgQueue Lib "coredll.dll" _
                             (ByVal lpszName As String, ByRef lpOptions As MsgQueueOptions) As IntPtr

            ' Send a message to a message queue.   
            Public Declare Function WriteMsgQueue Lib "coredll.dll" _
                             (ByVal hMsgQ As IntPtr, ByVal lpBuffer() As Byte, ByVal cbDataSize As Integer, ByVal dwTimeout As Integer, ByVal dwFlags As Integer) As Boolean

        End Class

        Public Function Create(ByVal name As String, ByVal maxMsgLen As Integer) As Boolean

            ' A second Create on the same instance fails rather than replacing an open handle.
            If Q.ToInt32 <> 0 Then Return False

            Dim q_Options As Win32Api.MsgQueueOptions

            q_Options.bReadAccess = 0         ' Write access only.
            q_Options.dwMaxMessages = 0          ' Infinite message queue.
            q_Options.cbMaxMessage = maxMsgLen      ' Maximum message size.
            ' This is the byte size of the structure: five 4-byte Integer fields give 20.
            q_Options.dwSize = 20
            ' 1 Or 2 gives 3, so no queue memory is reserved up front and writes are allowed while
            ' no reader has the queue open.
            q_Options.dwFlags = Win32Api.MSGQUEUE_NOPRECOMMIT Or Win32Api.MSGQUEUE_ALLOW_BROKEN

            Q = Win32Api.CreateMsgQueue(name, q_Options)

            Return (Q.ToInt32 <> 0)

        End Function

        Public Function Send(ByVal msg As String) As Boolean

            If Q.ToInt32 = 0 Then Return False

            Dim buf As Byte() = System.Text.Encoding.Unicode.GetBytes(msg.ToCharArray)
            ' The length is in bytes, so "ok" is 4, and the write waits up to 2000 ms on a full
            ' queue before returning False.
            Return Win32Api.WriteMsgQueue(Q, buf, buf.Length, 2000, 0)

        End Function


    End Class

End Namespace

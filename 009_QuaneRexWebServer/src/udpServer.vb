' Repeatedly broadcasts one text message on UDP port 9595 from a background thread, every 500 ms.
' SetMessage must precede StartSendIPAndDeviceName, because the message is encoded once when the
' thread begins. StopSendIPAndDeviceName only clears the shared flag the loop polls.
Imports System.Net.Sockets
Imports System.Net
Imports System.Threading
Imports System.Text

Public Class UdpServer

    Private port As Integer = 9595
    Private udpClient As UdpClient
    Private endPoint As IPEndPoint
    Private sendIPThread As Thread
    Private ipAndNameMessage As String
    Private isSending As Boolean

    Public Sub New()
        udpClient = New UdpClient(port)
        endPoint = New IPEndPoint(IPAddress.Broadcast, port)
        isSending = False
    End Sub

    Public Sub SetMessage(ByRef ipMessage As String)
        ipAndNameMessage = ipMessage
    End Sub

    Private Sub SendIPAndDeviceName()
        Dim txBuffer As Byte() = System.Text.Encoding.Default.GetBytes(ipAndNameMessage)

        While isSending
            udpClient.Send(txBuffer, txBuffer.Length, endPoint)
            Thread.Sleep(500)
        End While
    End Sub

    Public Sub StartSendIPAndDeviceName()
        sendIPThread = New Thread(AddressOf SendIPAndDeviceName)
        sendIPThread.IsBackground = True
        ' Set before Start so the new thread's first loop check sees True.
        isSending = True
        sendIPThread.Start()
    End Sub

    Public Sub StopSendIPAndDeviceName()
        isSending = False
    End Sub
End Class

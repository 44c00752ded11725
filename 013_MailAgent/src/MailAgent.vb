' Hosts a single mail operation, launched from the command line, inside a message-only window.
' Main validates the arguments, builds the client matching the mode, and sends this window's
' handle back to the calling window. It then starts the client's Work on a thread-pool thread and
' runs a message loop until that work posts UWM_MA_SHOULD_CLOSE. The calling window can post
' UWM_MA_OPERATION_STOP to set the shared stop flag. Nonzero return codes identify the step that
' failed.
Imports System.Windows.Forms
Imports System.Threading
Imports DirectMailClient

Public Class MailAgent
    Inherits Microsoft.WindowsCE.Forms.MessageWindow
    <CLSCompliant(False)> Public currentClient As Client = Nothing

    ''' <summary>
    ''' Runs on a pool thread, so the message loop stays responsive to stop requests. When Work
    ''' returns, the close message is posted to this window to end Application2.Run.
    ''' </summary>
    Private Shared Sub Work(ByVal oState As Object)
        Dim form As MailAgent = TryCast(oState, MailAgent)
        Thread.CurrentThread.Priority = ThreadPriority.BelowNormal
        form.currentClient.Work()
        Dim msg As Microsoft.WindowsCE.Forms.Message
        msg = Microsoft.WindowsCE.Forms.Message.Create(form.Hwnd, util.UWM_MA_SHOULD_CLOSE, IntPtr.Zero, IntPtr.Zero)
        Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(msg)
    End Sub
    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        Select Case m.Msg
            Case util.UWM_MA_SHOULD_CLOSE
                Try
                    OpenNETCF.Windows.Forms.Application2.Exit()
                Catch ex As Exception
                End Try
                Exit Sub
            Case util.UWM_MA_OPERATION_STOP
                Client.stopOperation = True
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub


    ''' <summary>
    ''' Expected arguments: window handle, mode 0–3, operation parameter, account, then three extra
    ''' parameters. A single argument is split on spaces into these fields.
    ''' </summary>
    Public Shared Function Main(ByVal args() As String) As Integer
        Dim currentDomain As AppDomain = AppDomain.CurrentDomain
        AddHandler currentDomain.UnhandledException, AddressOf MyHandler
        If args.Length = 1 Then
            args = Split(args(0), " ", -1, CompareMethod.Binary)
        End If
        If args.Length < 7 Then
            Return 50001
        End If
        Dim apWND As New IntPtr(CInt(args(0)))
        'try to parse the mode
        Dim crtMODE As Integer = CInt(args(1))
        If crtMODE < 0 OrElse crtMODE > 3 Then
            Return 50002
        End If
        util.RegisterCustomWindowsMessages()
        Dim crtMAILOPERATIONMODE As Client.MailOperationMode = CType(crtMODE, Client.MailOperationMode)
        Dim crtCLIENT As Client = Nothing
        Dim accName As String = args(3)
        ' The account value "0" stands for no account.
        If accName.Trim = "0" Then
            accName = ""
        End If

        Select Case crtMAILOPERATIONMODE
            Case Client.MailOperationMode.POP
                crtCLIENT = New ProntoPopClient(apWND)
            Case Client.MailOperationMode.IMAP
                crtCLIENT = New ProntoImapClient(apWND)
            Case Client.MailOperationMode.SMTP
                crtCLIENT = New ProntoSmtpClient(apWND)
            Case Client.MailOperationMode.LOCAL
                crtCLIENT = New LocalClient(apWND)
            Case Client.MailOperationMode.STATUS

        End Select
        ' A mode with no matching client, such as STATUS, leaves crtCLIENT as Nothing and ends
        ' with 50002.
        If crtCLIENT Is Nothing Then
            Return 50002
        End If
        If crtCLIENT.SetAccount(accName) = False Then
            Return 50003
        End If
        If crtCLIENT.SetAdditionalParameters(args(2), args(4), args(5), args(6)) = False Then
            Return 50001
        End If
        Dim thisFrm As MailAgent
        thisFrm = New MailAgent
        thisFrm.currentClient = crtCLIENT
        ' 128 * 2^10 evaluates to 131072.
        thisFrm.currentClient.omaP2PQueue = New OpenNETCF.WindowsCE.Messaging.P2PMessageQueue(False, "maP2PDQ", 128 * (2 ^ 10), 1)
        If thisFrm.currentClient.omaP2PQueue Is Nothing Then
            Return 50004
        End If
        Dim msg As Microsoft.WindowsCE.Forms.Message
        msg = Microsoft.WindowsCE.Forms.Message.Create(apWND, util.UWM_MA_SERVER_HWND, IntPtr.Zero, thisFrm.Hwnd)
        ' SendMessage delivers this window's handle synchronously, before any work starts, so the
        ' caller can target stop requests.
        Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(msg)
        Client.stopOperation = False
        ThreadPool.QueueUserWorkItem(AddressOf Work, thisFrm)
        Try
            OpenNETCF.Windows.Forms.Application2.Run(True)
        Catch ex As Exception
            Return 50002
        End Try
        ' After the loop ends, waits up to 50 × 100 ms = 5 s for queued messages to be read.
        ' Returns 50006 if the wait ran out.
        If thisFrm.currentClient.omaP2PQueue IsNot Nothing Then
            Dim n As Integer = 0
            While thisFrm.currentClient.omaP2PQueue.MessagesInQueueNow > 0 And n < 50
                n += 1
                Thread.Sleep(100)
            End While
            thisFrm.currentClient.omaP2PQueue.Close()
            If n = 50 Then
                Return 50006
            End If
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Any unhandled exception ends the message loop, so Main returns instead of hanging.
    ''' </summary>
    Public Shared Sub MyHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Try
            OpenNETCF.Windows.Forms.Application2.Exit()
        Catch ex As Exception
        End Try
    End Sub
End Class

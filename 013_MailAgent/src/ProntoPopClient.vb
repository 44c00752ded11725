' Downloads mail for one account over POP3 and hands each message to another process through a
' message queue, reporting progress and errors to a client window as Windows CE messages.
' SetAccount picks the account and loads its saved list of messages left on the server, and it
' must succeed before Work or ReceiveMessages runs. ReceiveMessages connects, calls ReceiveMessage
' for each server message number, saves the list again when the account leaves mail on the server,
' and then disconnects. ReceiveMessage writes the message to an .eml file, queues its serialized
' MailMessage, then either records it in the list or deletes it from the server.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports Evvelio.Net.Mail.POP
Imports OpenNETCF.WindowsCE.Messaging
Imports Microsoft.WindowsCE.Forms
Imports DirectMailClient

''' <summary>
''' POP3 flavour of Client; it keeps the connection and the per-account list between the calls of
''' one receive run.
''' </summary>
<CLSCompliant(False)> _
   Public Class ProntoPopClient
    Inherits Client
    ''' <summary>
    ''' Connect, Disconnect and ReceiveMessages use this single connection object in turn.
    ''' </summary>
    Private WithEvents oPop As Evvelio.Net.Mail.POP.POPClient
    ''' <summary>
    ''' Set only by SetAccount; ReceiveMessages and ReceiveMessage use it without a Nothing check,
    ''' so a run before SetAccount has succeeded fails on this field.
    ''' </summary>
    Private oListOfMessagesLeftOnServer As DirectMailClient.ListOfMessagesLeftOnServer
    ''' <summary>
    ''' Prefix of the list file name, which is built as root directory + this prefix + account UID +
    ''' ".xml"; for UID "abc" that is RootDirectoryPath followed by
    ''' "LstOfMsgsLeftOnSrvrFor_abc.xml", with no separator inserted.
    ''' </summary>
    Const sXMLFileStartName As String = "LstOfMsgsLeftOnSrvrFor_"

    ''' <summary>
    ''' clWnd is the window that receives every progress, error and completion message this class
    ''' creates.
    ''' </summary>
    Public Sub New(ByVal clWnd As IntPtr)
        MyBase.New(MailOperationMode.POP, clWnd)
        oPop = New Evvelio.Net.Mail.POP.POPClient()
    End Sub

    Public Overrides Sub Work()
        ReceiveMessages()
    End Sub

    Public Overrides Function SetAccount(ByVal sAccountEmalAddress As String) As Boolean

        ' Returns False when the account settings are not loaded or no account has this address;
        ' in both cases the list field is left as it was.
        If oAccountsAndSettings Is Nothing Then Return False


        oAcc = oAccountsAndSettings.Accounts.ReturnAccountBasedOnEmailAddress(sAccountEmalAddress)
        If oAcc Is Nothing Then Return False

        'Load the messages defined as "Leave messages left on the server" for this account
        Dim sXMLLstOfMsgsFileName As String
        ' This name must match the one rebuilt in ReceiveMessages, or the saved list is written to
        ' a different file than the one read here.
        sXMLLstOfMsgsFileName = EmailClientAppSettings.Instance.RootDirectoryPath + _
                                sXMLFileStartName + _
                                oAcc.sAccountUID + ".xml"
        oListOfMessagesLeftOnServer = ListOfMessagesLeftOnServer.ReturnMessagesListFromFile(sXMLLstOfMsgsFileName)
        If oListOfMessagesLeftOnServer Is Nothing Then
            'if we could not load a messages list create a new one but do not save it now, save it only after we recieve messages
            oListOfMessagesLeftOnServer = New ListOfMessagesLeftOnServer()
        End If
        Return True
    End Function


    ''' <summary>
    ''' All four parameters are ignored and the call always succeeds.
    ''' </summary>
    Public Overrides Function SetAdditionalParameters(ByVal param1 As String, ByVal param2 As String, ByVal param3 As String, ByVal param4 As String) As Boolean

        Return True
    End Function

    Private Function Connect( _
        ByVal oMailAccount As DirectMailClient.Email.Tools.Account _
        ) As Boolean
        Dim mess As Microsoft.WindowsCE.Forms.Message
        Try
            ' A connection still waiting for login is closed first, so each Connect starts a fresh
            ' session.
            If oPop.State = Evvelio.Net.Mail.POP.ConnectionState.Authorization Then
                oPop.Disconnect()
            End If
            Dim serverInfo As New Evvelio.Net.Mail.ServerInfo()
            serverInfo.Host = oMailAccount.oPOPSettings.sPOPAddr
            ' CInt throws on a non-numeric port string; the general handler below reports that as
            ' OPERATION_FAILED rather than CONNECT_FAILED.
            serverInfo.Port = CInt(oMailAccount.oPOPSettings.sPOPPort)
            If oMailAccount.oPOPSettings.bUseSSL Then
                serverInfo.Security = Evvelio.Net.Mail.ServerInfo.SecurityMode.SSL
            Else
                serverInfo.Security = Evvelio.Net.Mail.ServerInfo.SecurityMode.None
            End If
            oPop.Host = serverInfo

            oPop.Connect()
            LogEC.LogIt("Called POP3 connect", "Host:", serverInfo.Host, "Port:", serverInfo.Port, _
                        serverInfo.Security)
        Catch oPOPExc As Evvelio.Net.Mail.POP.POPException
            LogEC.LogIt(oPOPExc.ToString())
            ' Errors are posted, so they return at once; wParam carries the error code and lParam
            ' is unused.
            mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_ERROR, New IntPtr(CInt(util.eMailClientErrors.CONNECT_FAILED)), IntPtr.Zero)
            MessageWindow.PostMessage(mess)
            Return False
        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
            mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_ERROR, New IntPtr(CInt(util.eMailClientErrors.OPERATION_FAILED)), IntPtr.Zero)
            MessageWindow.PostMessage(mess)
            Return False
        End Try

        Try
            ' Login is attempted only when the server left the session in Authorization state; in
            ' any other state the method falls to the final Return False without posting a
            ' message.
            If oPop.State = Evvelio.Net.Mail.POP.ConnectionState.Authorization Then
                oPop.Login(oMailAccount.oPOPSettings.sPOPUser, _
                                        oMailAccount.oPOPSettings.sPOPPass)
                LogEC.LogIt("popuser", oMailAccount.oPOPSettings.sPOPUser)
                oPop.GetMaildropData()
                ' On success the window learns the message count (wParam) and the total size in
                ' bytes (lParam) before any download starts.
                mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_SERVER_CONNECTED, New IntPtr(oPop.MessageCount), New IntPtr(CLng(oPop.TotalSize)))
                MessageWindow.PostMessage(mess)
                Return True
            End If
        Catch oPOPExc As Evvelio.Net.Mail.POP.POPException
            LogEC.LogIt(oPOPExc.ToString())
            mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_ERROR, New IntPtr(CInt(util.eMailClientErrors.AUTHENTICATION_FAILED)), IntPtr.Zero)
            MessageWindow.PostMessage(mess)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
            mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_ERROR, New IntPtr(CInt(util.eMailClientErrors.OPERATION_FAILED)), IntPtr.Zero)
            MessageWindow.PostMessage(mess)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Logout and disconnect happen only when the client reports Authorization state; otherwise it
    ''' returns True without touching the connection.
    ''' </summary>
    Private Function Disconnect() As Boolean
        Dim mess As Microsoft.WindowsCE.Forms.Message

        Try
            If oPop.State = Evvelio.Net.Mail.POP.ConnectionState.Authorization Then
                oPop.Logout()
                oPop.Disconnect()
            End If
            Return True

        Catch oPOPExc As Evvelio.Net.Mail.POP.POPException
            LogEC.LogIt(oPOPExc.ToString())
            mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_ERROR, New IntPtr(CInt(util.eMailClientErrors.DISCONNECT_FAILED)), IntPtr.Zero)
            MessageWindow.PostMessage(mess)
            Return False

        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
            mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_ERROR, New IntPtr(CInt(util.eMailClientErrors.OPERATION_FAILED)), IntPtr.Zero)
            MessageWindow.PostMessage(mess)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' i counts messages that were actually downloaded this run; messages skipped as already
    ''' received are not counted.
    ''' </summary>
    Public Sub ReceiveMessages()
        Dim i As Integer = 0
        If Not Connect(oAcc) Then Return
        ' Zero means no error; a later failure overwrites it, so only the last error of the run is
        ' reported.
        Dim eError As util.eMailClientErrors = CType(0, util.eMailClientErrors)
        Dim mess As Microsoft.WindowsCE.Forms.Message
        If oPop.MessageCount > 0 Then
            Dim iMessageCount As Integer = oPop.MessageCount
            Dim bAlreadyReceived As Boolean = False
            Dim iRsltErr As util.eMailClientErrors = CType(0, util.eMailClientErrors)

            For pos As Integer = 1 To iMessageCount
                ' Sent synchronously, so the window handles progress "pos of total" before the
                ' next download; for the third of ten messages wParam is 3 and lParam is 10.
                mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_DOWNLOAD_PROGRESS, New IntPtr(pos), New IntPtr(oPop.MessageCount))
                MessageWindow.SendMessage(mess)

                bAlreadyReceived = False
                iRsltErr = ReceiveMessage(pos, bAlreadyReceived)
                If iRsltErr = 0 Then
                    If Not bAlreadyReceived Then i += 1
                Else
                    ' Only ERROR_RECEIVING_EMAILS ends the loop; other codes such as OUT_OF_MEMORY
                    ' or QUEUE_FAILED are recorded and the next message is tried.
                    If iRsltErr = util.eMailClientErrors.ERROR_RECEIVING_EMAILS Then
                        eError = iRsltErr
                        Exit For
                    End If
                    eError = iRsltErr
                End If
                'stop downloading the messages if the user wanted it: 
                If stopOperation Then Exit For
            Next pos
        Else
            'this will clear the list of Messages Left On Server as all mesages are now deleted from the server
            oListOfMessagesLeftOnServer.CurrentMessagesList.Clear()
        End If

        ' The list is saved only for accounts that keep mail on the server, including the case
        ' where an empty server cleared it above.
        If oAcc.oPOPSettings.bLeaveReceivedMessagesOnTheServer AndAlso Not oListOfMessagesLeftOnServer Is Nothing Then
            'now save oListOfMessagesLeftOnServer
            Dim sXMLLstOfMsgsFileName As String
            sXMLLstOfMsgsFileName = EmailClientAppSettings.Instance.RootDirectoryPath + sXMLFileStartName + oAcc.sAccountUID + ".xml"
            If Not oListOfMessagesLeftOnServer.SaveMessagesList(sXMLLstOfMsgsFileName) Then
                eError = CType(util.eMailClientErrors.OPERATION_FAILED, util.eMailClientErrors)
            End If

        End If

        If eError <> 0 Then
            ' lParam carries how many messages were downloaded before or despite the error.
            mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_ERROR, New IntPtr(CInt(eError)), New IntPtr(i))
            MessageWindow.SendMessage(mess)
        End If


        ' Its result is ignored; a failure there is posted to the window on its own.
        Disconnect()

        ' Sent even when errors occurred, with the downloaded count in wParam.
        mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_POP_DOWNLOAD_COMPLETE, New IntPtr(i), IntPtr.Zero)
        MessageWindow.SendMessage(mess)

        'Check if the user requested to stop the operation
        If Client.stopOperation Then
            ' The stop request is reset here so the next run is not cancelled at once, and the
            ' window is told the operation has exited.
            Client.stopOperation = False
            mess = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_EXITED, New IntPtr(0), IntPtr.Zero)
            MessageWindow.SendMessage(mess)
        End If

    End Sub

    ''' <summary>
    ''' This method is used to receive a message
    ''' </summary>
    ''' <param name="iMessageNumber"></param>
    ''' <param name="bAlreadyReceived">Sets this to true if the message was already received on the device</param>
    ''' <returns>Returns an eMailClientErros (0 = no error) </returns>
    ''' <remarks>It deletes the message from the server if needs to be deleted or 
    ''' adds it's id to the list of Messages left on the server (if it was already there). </remarks>
    Private Function ReceiveMessage(ByVal iMessageNumber As Integer, _
                                   ByRef bAlreadyReceived As Boolean) As DirectMailClient.util.eMailClientErrors

        ' Any return other than NO_ERROR makes ReceiveMessages record it as the run's error.
        Dim iRslt As DirectMailClient.util.eMailClientErrors 'this will contain the result of the operation
        Dim sFullMessageFileName As String = ""
        Dim bMessageWasTooLarge As Boolean = False
        Dim bMessageHasAttachments As Boolean = False


        iRslt = CType(0, DirectMailClient.util.eMailClientErrors)
        Try

            Dim popMsgInfo As Evvelio.Net.Mail.POP.POPMessageInfo = _
                                    oPop.GetMessageHeaders(iMessageNumber)

            ' A missing header block is treated as a failure without touching the server or any
            ' file.
            If popMsgInfo Is Nothing Then Return DirectMailClient.util.eMailClientErrors.OPERATION_FAILED

            oEmailMessage = PopMessageInfoToMessageInfo(popMsgInfo)
            ' Stored on the message info object; the size is read again from the server for the
            ' size check below.
            oEmailMessage.sizeInBytes = oPop.GetMessageSize(iMessageNumber)

            If oAcc.oPOPSettings.bLeaveReceivedMessagesOnTheServer Then
                ' The last argument is True when the header had no Message-ID, in which case
                ' oEmailMessage.messageID is a new GUID from PopMessageInfoToMessageInfo and
                ' cannot match anything saved earlier.
                If oListOfMessagesLeftOnServer.IsEmailAlreadyReceived(oEmailMessage.subject, _
                                                                      popMsgInfo.Date, _
                                                                      oEmailMessage.messageID, _
                                                                      String.IsNullOrEmpty(popMsgInfo.MessageID)) Then
                    bAlreadyReceived = True
                    Return DirectMailClient.util.eMailClientErrors.NO_ERROR
                End If
            Else
                ' With leave-on-server off, the saved list has no use, so it is emptied for every
                ' message.
                oListOfMessagesLeftOnServer.CurrentMessagesList.Clear()
            End If

            ' The file goes to the Inbox folder under the root, named after the Message-ID made
            ' safe for a file name; two messages with the same ID write to the same file.
            sFullMessageFileName = IO.Path.Combine( _
                                    IO.Path.Combine( _
                                         EmailClientAppSettings.Instance.RootDirectoryPath, _
                                             "Inbox"), _
                                            DirectMailClient.util.ConvertStringToValidFileName(oEmailMessage.messageID) + ".eml")

            ' The size check also gets the account and root directory, so the limit depends on
            ' more than the message size alone.
            bMessageWasTooLarge = Not DirectMailClient.util.IsMessageDownloadableOrSendable(oPop.GetMessageSize(iMessageNumber), _
                                                                                            oAcc, _
                                                                                            DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath)

            If bMessageWasTooLarge Then
                'Save only the headers
                Dim headersFileWriter As New IO.StreamWriter(sFullMessageFileName, False, System.Text.Encoding.Default)
                ' Only the header text is written, using the system default encoding, and
                ' bMessageHasAttachments stays False for such messages.
                headersFileWriter.Write(popMsgInfo.Message)
                headersFileWriter.Flush()
                headersFileWriter.Close()
                headersFileWriter.Dispose()
            Else
                'It will save the entire messeage (including attachments)

                oPop.DownloadMessage(iMessageNumber, _
                                  sFullMessageFileName, _
                                  bMessageHasAttachments)

            End If

            oEmailMessage.hasAttachments = bMessageHasAttachments
            ' headersOnly tells the receiver that only the headers were saved.
            oEmailMessage.headersOnly = bMessageWasTooLarge
            oEmailMessage.sCurrentAccountMailAddress = oAcc.sEmailAddress


            'Send the message Info Object to the DmailP2P app
            If Not SendMessageInfo(oEmailMessage) Then Return DirectMailClient.util.eMailClientErrors.QUEUE_FAILED
            ' Only a message that reached the device is listed as received.
            If oAcc.oPOPSettings.bLeaveReceivedMessagesOnTheServer AndAlso Not AddToListOfMessagesLeftOnServer(popMsgInfo) Then
                ' The message stays downloaded and queued even when this error is set, and
                ' ReceiveMessages stops after it.
                iRslt = CType(DirectMailClient.util.eMailClientErrors.ERROR_RECEIVING_EMAILS, DirectMailClient.util.eMailClientErrors)
            End If
            ' Messages saved as headers only are never deleted, so their full content stays on the
            ' server.
            If Not bMessageWasTooLarge AndAlso Not oAcc.oPOPSettings.bLeaveReceivedMessagesOnTheServer Then
                'Delete the message from the server
                oPop.DeleteMessage(iMessageNumber)
            End If


            ' Cleared so the shared field does not hold the last message after a successful
            ' receive.
            oEmailMessage = Nothing
            Return iRslt

        Catch ex As OutOfMemoryException
            LogEC.LogIt(ex.ToString())
            iRslt = CType(DirectMailClient.util.eMailClientErrors.OUT_OF_MEMORY, DirectMailClient.util.eMailClientErrors)

        Catch ex As Evvelio.Net.Mail.POP.POPException
            LogEC.LogIt(ex.ToString())
            ' ErrorCode 1 maps to DATA_UNAVAILABLE, which lets the loop go on; any other POP error
            ' stops the whole run.
            Select Case ex.ErrorCode
                Case 1
                    iRslt = CType(DirectMailClient.util.eMailClientErrors.DATA_UNAVAILABLE, DirectMailClient.util.eMailClientErrors)
                Case Else
                    iRslt = CType(DirectMailClient.util.eMailClientErrors.ERROR_RECEIVING_EMAILS, DirectMailClient.util.eMailClientErrors)
            End Select

        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
            iRslt = CType(DirectMailClient.util.eMailClientErrors.ERROR_RECEIVING_EMAILS, DirectMailClient.util.eMailClientErrors)
        End Try
        ' Reached only after an exception, since every successful path returns earlier; a failed
        ' delete is ignored so the original error code is still returned.
        Try
            ' If there was an error must delete the file that may have been created: 
            If System.IO.File.Exists(sFullMessageFileName) Then System.IO.File.Delete(sFullMessageFileName)
        Catch
        End Try
        Return iRslt

    End Function
    ''' <summary>
    ''' The raw Message-ID is stored, not a generated GUID, and the subject is decoded and trimmed
    ''' the same way as in PopMessageInfoToMessageInfo so later comparisons see the same text; it
    ''' always returns True.
    ''' </summary>
    Private Function AddToListOfMessagesLeftOnServer(ByVal msgInfo As Evvelio.Net.Mail.POP.POPMessageInfo) As Boolean
        Dim dataMessage As New DirectMailClient.DataForAMessageLeftOnServer()
        If Not String.IsNullOrEmpty(msgInfo.Subject) Then dataMessage.sMessageSubject = DecodingAndEncodingHelper.DecodeTextSafe(msgInfo.Subject).Trim()
        dataMessage.sMessageDate = msgInfo.Date
        dataMessage.sMessageUID = msgInfo.MessageID
        oListOfMessagesLeftOnServer.CurrentMessagesList.Add(dataMessage)
        Return True
    End Function

    Private Function SendMessageInfo(ByVal oMessageInfo As DirectMailClient.MailMessage) As Boolean

        Try
            ' The message info is serialized to XML text, then turned into UTF-8 bytes that form
            ' the queue message body.
            Dim oXmlSrlzr As New System.Xml.Serialization.XmlSerializer(GetType(DirectMailClient.MailMessage))
            Dim sw As New System.IO.StringWriter()
            oXmlSrlzr.Serialize(sw, oMessageInfo)

            Dim encoding As New System.Text.UTF8Encoding()
            Dim byteContents As Byte() = encoding.GetBytes(sw.ToString())
            sw.Close()

            'Create an OpenNETCF.Messaging.Message
            Dim oMaMessage As New OpenNETCF.WindowsCE.Messaging.Message(byteContents)
            ' Any result other than Success, or any exception, returns False, which ReceiveMessage
            ' turns into QUEUE_FAILED.
            If omaP2PQueue.Send(oMaMessage) <> ReadWriteResult.Success Then
                Return False
            End If
        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
            Return False

        End Try
        Return True
    End Function
    ''' <summary>
    ''' Any exception while reading the header is logged and the partly filled object is still
    ''' returned, so callers never get Nothing.
    ''' </summary>
    Public Function PopMessageInfoToMessageInfo(ByVal msgInfo As Evvelio.Net.Mail.POP.POPMessageInfo) As DirectMailClient.MailMessage
        Dim oRetMessageInfo As New DirectMailClient.MailMessage()
        Try
            With msgInfo
                If Not String.IsNullOrEmpty(.Subject) Then oRetMessageInfo.subject = DecodingAndEncodingHelper.DecodeTextSafe(.Subject).Trim()
                ' The date is trimmed before parsing; an empty date leaves dateMsg at its default.
                If Not String.IsNullOrEmpty(.Date) Then oRetMessageInfo.dateMsg = util.ParseEmailDateString(.Date.Trim())
                ' Each address list is joined into one string and then decoded; empty or missing
                ' lists leave their field unset.
                If Not .To Is Nothing AndAlso .To.Length > 0 Then oRetMessageInfo.toField = DecodingAndEncodingHelper.DecodeTextSafe(util.EmailsListToSingleString(.To))
                If Not .From Is Nothing AndAlso .From.Length > 0 Then oRetMessageInfo.from = DecodingAndEncodingHelper.DecodeTextSafe(util.EmailsListToSingleString(.From))
                If Not .CC Is Nothing AndAlso .CC.Length > 0 Then oRetMessageInfo.cc = DecodingAndEncodingHelper.DecodeTextSafe(util.EmailsListToSingleString(.CC))
                If Not .ReplyTo Is Nothing AndAlso .ReplyTo.Length > 0 Then oRetMessageInfo.replyTo = DecodingAndEncodingHelper.DecodeTextSafe(util.EmailsListToSingleString(.ReplyTo))
                If Not .Sender Is Nothing AndAlso .Sender.Length > 0 Then oRetMessageInfo.sender = DecodingAndEncodingHelper.DecodeTextSafe(util.EmailsListToSingleString(.Sender))
                If String.IsNullOrEmpty(.MessageID) Then
                    ' Without a Message-ID a random one is made: 32 hex digits with no hyphens
                    ' inside angle brackets, 34 characters in all, different on every call.
                    oRetMessageInfo.messageID = "<" + Guid.NewGuid().ToString("N") + ">"
                Else
                    oRetMessageInfo.messageID = .MessageID.Trim()
                End If
            End With

        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
        End Try

        Return oRetMessageInfo
    End Function

End Class

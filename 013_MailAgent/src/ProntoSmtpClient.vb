' Sends one queued .eml message from the local Outbox over SMTP and reports progress to a client
' window through posted Windows messages. Work builds the file name from the message UID given to
' SetAdditionalParameters. SendEmailMessage uses the account chosen by SetAccount, so both setters
' must run before Work. After a successful send, the message is uploaded to the account's IMAP
' Sent folder, after marked drafts are cleared, or else moved to the local Sent Items folder. Each
' IMAP helper opens its own short-lived connection through ConnectToIMAPServer and closes it
' through DisconnectFromIMAPServer. SendFolderInfo pushes folder counts back to the window with
' WM_COPYDATA.
Imports System.IO
Imports Evvelio.Net.Mail
Imports Microsoft.WindowsCE.Forms.Message
Imports Microsoft.WindowsCE.Forms.MessageWindow
Imports DirectMailClient.util
Imports DirectMailClient

<CLSCompliant(False)> Public Class ProntoSmtpClient
    Inherits Client

    ''' <summary>
    ''' Created once in the constructor; host, security and credentials are overwritten on every
    ''' send, so no settings carry over from an earlier account.
    ''' </summary>
    Private oSmtp As Evvelio.Net.Mail.Smtp.SmtpClient
    ''' <summary>
    ''' Stays empty until SetAdditionalParameters receives a param2 other than "0". It names the
    ''' Outbox file, and while it is empty DeleteFromIMAPFolder returns without connecting.
    ''' </summary>
    Private sMessageUID As String = ""
    ''' <summary>
    ''' Holds the enum's default value unless param1 is parsed. Any value other than
    ''' SEND_LOCAL_MESSAGE makes a sent message go to the IMAP Sent folder.
    ''' </summary>
    Private crtSMTPOperation As DirectMailClient.util.eSMTPOperations

    Public Sub New(ByVal clWnd As System.IntPtr)
        ' The base class keeps the window handle as clientWnd, which receives every status, error
        ' and completion message this class produces.
        MyBase.New(MailOperationMode.SMTP, clWnd)
        oSmtp = New Evvelio.Net.Mail.Smtp.SmtpClient
        ' With no account, SendEmailMessage cannot read server settings, so SetAccount must
        ' succeed first.
        oAcc = Nothing
    End Sub

    Public Overrides Function SetAdditionalParameters(param1 As String, param2 As String, param3 As String, param4 As String) As Boolean
        ' "0" means leave this setting unchanged; param3 and param4 are accepted but not used.
        If param1 <> "0" Then
            ' The parse ignores case, so "send_local_message" selects SEND_LOCAL_MESSAGE. An
            ' unknown name throws instead of making the function return False.
            crtSMTPOperation = [Enum].Parse(GetType(DirectMailClient.util.eSMTPOperations), param1, True)
        End If
        If param2 <> "0" Then
            sMessageUID = param2
        End If
        Return True
    End Function

    Public Overrides Function SetAccount(ByVal sAccountEmalAddress As String) As Boolean
        ' Fails without a lookup when the account settings have not been loaded.
        If oAccountsAndSettings Is Nothing Then Return False
        oAcc = oAccountsAndSettings.Accounts.ReturnAccountBasedOnEmailAddress(sAccountEmalAddress)
        If oAcc Is Nothing Then Return False
        Return True
    End Function

    Public Overrides Sub Work()
        ' The Boolean result is dropped; the window learns the outcome only from messages. For UID
        ' "abc" the file read is RootDirectoryPath & "Outbox\abc.eml", so RootDirectoryPath must
        ' already end with a separator.
        SendEmailMessage(DirectMailClient.util.ConvertStringToValidFileName(sMessageUID) & ".eml", EmailClientAppSettings.Instance.RootDirectoryPath & "Outbox\")
    End Sub

    Private Function SendEmailMessage(ByVal emlFileName As String, ByVal emlFilePath As String) As Boolean
        Dim strFullEmlFileName As String = emlFilePath & emlFileName
        ' Uploading to IMAP Sent happens only for non-local sends and only when the user has
        ' picked a Sent folder; otherwise the file is kept locally.
        Dim bMoveToIMAPSentFolder As Boolean = crtSMTPOperation <> util.eSMTPOperations.SEND_LOCAL_MESSAGE
        If bMoveToIMAPSentFolder Then If String.IsNullOrEmpty(oAcc.oIMAPSettings.sUserSelectedSentFolder) Then bMoveToIMAPSentFolder = False
        ' Posted asynchronously, so the window is told that sending has started without this
        ' thread waiting for it.
        Dim msgStatus As Microsoft.WindowsCE.Forms.Message = Create(clientWnd, util.UWM_MA_SMTP_SENDING_MESSAGE, IntPtr.Zero, IntPtr.Zero)
        PostMessage(msgStatus)
        Try
            Dim smtpSrvrInfo As New Evvelio.Net.Mail.ServerInfo()
            smtpSrvrInfo.Host = oAcc.oSMTPSettings.sSMTPAddr
            ' A non-numeric port string makes CInt throw; the general handler below reports it as
            ' SENDING_EMAIL_DATA_FAILED.
            smtpSrvrInfo.Port = CInt(oAcc.oSMTPSettings.sSMTPPort)
            If oAcc.oSMTPSettings.bUseSSL Then
                smtpSrvrInfo.Security = Evvelio.Net.Mail.ServerInfo.SecurityMode.Ssl 'use SSL
            Else
                ' Without SSL, SMTP still upgrades the connection with StartTls, whereas the IMAP
                ' connection in ConnectToIMAPServer uses no security at all.
                smtpSrvrInfo.Security = Evvelio.Net.Mail.ServerInfo.SecurityMode.StartTls
            End If
            oSmtp.Host = smtpSrvrInfo
            oSmtp.Username = oAcc.oSMTPSettings.sSMTPUser
            oSmtp.Password = oAcc.oSMTPSettings.sSMTPPass
            ' The password is deliberately left out of the log entry.
            LogEC.LogIt("Called: Send email message", "host", smtpSrvrInfo.Host, "port", smtpSrvrInfo.Port, smtpSrvrInfo.Security, "user", oSmtp.Username)

            Dim smtpFromAddress As New Address()
            Dim smtpToAddresses As New AddressCollection()
            ' Fills the two passed-in objects with the envelope sender and recipients taken from
            ' the file. The name says BCC lines are also removed from the file before it is
            ' transmitted.
            Dim retLoadEmailAddresses As eMailClientErrors = ReadAddressesAndRemoveBCCFromEmlFile(emlFileName, emlFilePath, smtpFromAddress, smtpToAddresses)
            If retLoadEmailAddresses <> eMailClientErrors.NO_ERROR Then
                Dim msg As Microsoft.WindowsCE.Forms.Message = Create(clientWnd, util.UWM_MA_SMTP_ERROR, IntPtr.Zero, IntPtr.Zero)
                ' WParam carries the address-loading error code, and LParam stays zero, unlike the
                ' SMTP exception case.
                msg.WParam = New IntPtr(CInt(retLoadEmailAddresses))
                PostMessage(msg)
                Return False
            End If
            LogEC.LogIt("from", "mailboxname:", smtpFromAddress.MailboxName, "host:", smtpFromAddress.Host)
            For Each toAddr As Evvelio.Net.Mail.Address In smtpToAddresses
                LogEC.LogIt("to", "mailboxname:", toAddr.MailboxName, "host:", toAddr.Host)
            Next
            'every email address has: mailboxname, host
            oSmtp.Send(smtpFromAddress, smtpToAddresses, strFullEmlFileName)
        Catch sex As Evvelio.Net.Mail.Smtp.SmtpException
            ' Server or protocol failures send a mapped client error in WParam and the raw SMTP
            ' response code in LParam, so the window can show both.
            Dim msg As Microsoft.WindowsCE.Forms.Message = Create(clientWnd, util.UWM_MA_SMTP_ERROR, IntPtr.Zero, IntPtr.Zero)
            msg.WParam = New IntPtr(CInt(ConvertSmtpErrorToMailClientError(sex.Error, sex.ResponseCode)))
            msg.LParam = New IntPtr(sex.ResponseCode)
            PostMessage(msg)
            Return False
        Catch ex As Exception
            ' Any other failure, such as a bad port or file access, is logged and reported as a
            ' generic sending error.
            LogEC.LogIt(ex.ToString())
            Dim msgm As Microsoft.WindowsCE.Forms.Message = Create(clientWnd, util.UWM_MA_SMTP_ERROR, IntPtr.Zero, IntPtr.Zero)
            msgm.WParam = New IntPtr(CInt(eMailClientErrors.SENDING_EMAIL_DATA_FAILED))
            PostMessage(msgm)
            Return False
        End Try
        LogEC.LogIt("Message was sent ", emlFilePath, emlFileName)

        ' Order matters. The drafts folder is cleared first and the file is uploaded to Sent next.
        ' Only then is the Outbox file deleted, because UploadToIMAPFolder reads it. The IMAP
        ' helpers only log their failures, so completion is still posted. If the upload failed,
        ' the file is moved to Sent Items before completion is posted, instead of being deleted.
        If bMoveToIMAPSentFolder Then
            'delete local file move on-line to IMAP Sent folder  - normal
            DeleteFromIMAPFolder(oAcc, oAcc.oIMAPSettings.sUserSelectedDraftsFolder)
            ' Refreshes the window's counts for the drafts folder after marked drafts were
            ' deleted.
            SendFolderInfo(oAcc.oIMAPSettings.sUserSelectedDraftsFolder) 'anyway it's the Outbox, the AccountsTreeView will not display this info - but the MailBox will
            ' The upload reads the Outbox file, so it must come before the delete below.
            If Not UploadToIMAPFolder(oAcc, strFullEmlFileName, oAcc.oIMAPSettings.sUserSelectedSentFolder) Then '(sEncodedEmailMessageFile uploaded as .eml)
                Try
                    ' A failed upload still leaves a local copy in Sent Items. The File.Delete
                    ' further down then finds no file, which File.Delete tolerates without
                    ' throwing.
                    File.Move(strFullEmlFileName, EmailClientAppSettings.Instance.RootDirectoryPath & "Sent Items\" & emlFileName)
                Catch exmove As Exception
                    LogEC.LogIt(exmove.ToString())
                End Try
            End If
            SendFolderInfo(oAcc.oIMAPSettings.sUserSelectedSentFolder)
            ' The message has already gone out; a stop request only changes the completion code
            ' from 1 to OPERATION_STOP, and the flag is cleared so the next message is unaffected.
            If stopOperation Then
                PostMessage(Create(clientWnd, util.UWM_MA_SMTP_SEND_COMPLETE, New IntPtr(eMailClientErrors.OPERATION_STOP), IntPtr.Zero))
                stopOperation = False 'reset stopOperation; continue with the others
            Else
                PostMessage(Create(clientWnd, util.UWM_MA_SMTP_SEND_COMPLETE, New IntPtr(1), IntPtr.Zero))
            End If
            File.Delete(strFullEmlFileName)
        Else
            'move local file to Sent Items - keep offline all emails sent - no download from IMAP then
            'available offline as they are in the device memory (local file in Sent Items folder) 
            Try
                ' File.Move throws if a file of that name already exists in Sent Items; that case
                ' is handled below.
                File.Move(strFullEmlFileName, EmailClientAppSettings.Instance.RootDirectoryPath & "Sent Items\" & emlFileName)
                If stopOperation Then
                    PostMessage(Create(clientWnd, util.UWM_MA_SMTP_SEND_COMPLETE, New IntPtr(eMailClientErrors.OPERATION_STOP), IntPtr.Zero))
                    stopOperation = False 'reset stopOperation; continue with the others
                Else
                    PostMessage(Create(clientWnd, util.UWM_MA_SMTP_SEND_COMPLETE, New IntPtr(1), IntPtr.Zero))
                End If
            Catch exfile As Exception
                LogEC.LogIt(exfile.ToString())
                If stopOperation Then
                    PostMessage(Create(clientWnd, util.UWM_MA_SMTP_SEND_COMPLETE, New IntPtr(eMailClientErrors.OPERATION_STOP), IntPtr.Zero))
                    stopOperation = False 'reset stopOperation; continue with the others
                Else
                    PostMessage(Create(clientWnd, util.UWM_MA_SMTP_SEND_COMPLETE, New IntPtr(1), IntPtr.Zero))
                End If
                ' Completion is still posted so the window does not wait, but the file stays in
                ' the Outbox and the function reports failure.
                Return False
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Any open connection is dropped before reconnecting. A failed connect returns False without
    ''' disconnecting, while a failed login disconnects first. False is also returned when Connect
    ''' leaves the client in a state other than Connected.
    ''' </summary>
    Private Function ConnectToIMAPServer(ByVal oMailAccount As DirectMailClient.Email.Tools.Account, ByRef oIMAP As Evvelio.Net.Mail.Imap.ImapClient) As Boolean
        Try
            If IsNothing(oIMAP) Then Return False
            If oIMAP.State = Evvelio.Net.Mail.Imap.ConnectionState.Connected Then oIMAP.Disconnect()
            Dim srvrInfo As New Evvelio.Net.Mail.ServerInfo()
            srvrInfo.Host = oMailAccount.oIMAPSettings.sIMAPAddr
            srvrInfo.Port = CInt(oMailAccount.oIMAPSettings.sIMAPPort)
            If oMailAccount.oIMAPSettings.bUseSSL Then
                srvrInfo.Security = Evvelio.Net.Mail.ServerInfo.SecurityMode.Ssl 'use SSL
            Else
                srvrInfo.Security = Evvelio.Net.Mail.ServerInfo.SecurityMode.None
            End If
            oIMAP.Host = srvrInfo
            oIMAP.Connect()
        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
            Return False
        End Try
        Try
            If oIMAP.State = Evvelio.Net.Mail.Imap.ConnectionState.Connected Then
                oIMAP.Login(oMailAccount.oIMAPSettings.sIMAPUser, oMailAccount.oIMAPSettings.sIMAPPass)
                Return True
            End If
        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
            DisconnectFromIMAPServer(oIMAP)
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True both after disconnecting and when no connection was open; False only for a null
    ''' client or a thrown exception.
    ''' </summary>
    Private Function DisconnectFromIMAPServer(ByRef oImap As Evvelio.Net.Mail.Imap.ImapClient) As Boolean
        Try
            If IsNothing(oImap) Then Return False
            If oImap.State = Evvelio.Net.Mail.Imap.ConnectionState.Connected Then
                oImap.Disconnect()
            End If
            Return True
        Catch ex As Exception
            LogEC.LogIt(ex.ToString())
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns False without connecting when the folder name or sMessageUID is empty. Otherwise it
    ''' deletes every message that ImapTools.ReturnAllFoundMarkedMessages finds in the selected
    ''' folder.
    ''' </summary>
    Private Function DeleteFromIMAPFolder(ByVal oAccount As DirectMailClient.Email.Tools.Account, ByVal sIMAPFolderName As String) As Boolean
        Dim oTmpIMAP As Evvelio.Net.Mail.Imap.ImapClient = Nothing
        Try
            If String.IsNullOrEmpty(sIMAPFolderName) Or String.IsNullOrEmpty(sMessageUID) Then Return False
            oTmpIMAP = New Evvelio.Net.Mail.Imap.ImapClient(True)
            If IsNothing(oTmpIMAP) Then Return False
            If Not ConnectToIMAPServer(oAcc, oTmpIMAP) Then Return False
            oTmpIMAP.Select(sIMAPFolderName)
            Dim foundMarkedMessages As List(Of Evvelio.Net.Mail.Imap.MessageInfo)
            foundMarkedMessages = ImapTools.ReturnAllFoundMarkedMessages(oTmpIMAP)
            ' DeleteMessages is called only for a non-empty list, so an empty search result costs
            ' no server command.
            If Not IsNothing(foundMarkedMessages) AndAlso foundMarkedMessages.Count > 0 Then oTmpIMAP.DeleteMessages(foundMarkedMessages.ToArray())
            ' The success path and the catch path both disconnect, so the temporary connection is
            ' closed in either case.
            DisconnectFromIMAPServer(oTmpIMAP)
            oTmpIMAP = Nothing
            Return True
        Catch ex2 As Exception
            LogEC.LogIt(ex2.ToString())
            DisconnectFromIMAPServer(oTmpIMAP)
        End Try
        Return False
    End Function

    Private Function UploadToIMAPFolder(ByVal oAccount As DirectMailClient.Email.Tools.Account, ByVal sEncodedEmailMessageFile As String, ByVal sIMAPFolderName As String) As Boolean
        Dim oTmpIMAP As Evvelio.Net.Mail.Imap.ImapClient = Nothing
        Try
            If String.IsNullOrEmpty(sIMAPFolderName) Then Return False
            ' A missing file returns False before any network work, which makes the caller try the
            ' local move instead.
            If Not File.Exists(sEncodedEmailMessageFile) Then Return False
            oTmpIMAP = New Evvelio.Net.Mail.Imap.ImapClient(True)
            If IsNothing(oTmpIMAP) Then Return False
            If Not ConnectToIMAPServer(oAcc, oTmpIMAP) Then Return False
            ' The folder is selected before the upload; a nonexistent folder throws, which is
            ' logged and reported as False.
            oTmpIMAP.Select(sIMAPFolderName)
            oTmpIMAP.UploadMessage(sIMAPFolderName, sEncodedEmailMessageFile)
            DisconnectFromIMAPServer(oTmpIMAP)
            oTmpIMAP = Nothing
            Return True
        Catch ex2 As Exception
            LogEC.LogIt(ex2.ToString())
            DisconnectFromIMAPServer(oTmpIMAP)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Opens a read-only view of the folder with Examine and copies its MessageCount and Unseen
    ''' values into an IMAPFolderInfoStruct. That struct is then marshalled into unmanaged memory
    ''' and handed to the window synchronously as WM_COPYDATA.
    ''' </summary>
    Private Function SendFolderInfo(ByVal sFolderName As String) As Boolean
        If String.IsNullOrEmpty(sFolderName) Then Return False
        Dim tmpIMAPClient As Evvelio.Net.Mail.Imap.ImapClient = Nothing
        Try
            Dim tmpIMAPFolder As New DirectMailClient.util.IMAPFolderInfoStruct
            tmpIMAPClient = New Evvelio.Net.Mail.Imap.ImapClient(True)
            If IsNothing(tmpIMAPClient) Then Return False
            If Not ConnectToIMAPServer(oAcc, tmpIMAPClient) Then Return False
            Dim currentSelectedMailboxInfo As Evvelio.Net.Mail.Imap.MailboxSelectionInfo = tmpIMAPClient.Examine(sFolderName)
            If Not IsNothing(currentSelectedMailboxInfo) Then
                tmpIMAPFolder.iMessagesCount = currentSelectedMailboxInfo.MessageCount
                tmpIMAPFolder.iRecentMessages = currentSelectedMailboxInfo.Unseen
                tmpIMAPFolder.sFolderName = sFolderName
                tmpIMAPFolder.sAccountUID = oAcc.sAccountUID
            End If
            ' dwData is 1, cbData is the unmanaged size of the folder struct, and lpData points at
            ' a copy of that struct in unmanaged memory.
            Dim struct As New DirectMailClient.util.COPYDATASTRUCT
            struct.dwData = 1
            struct.cbData = System.Runtime.InteropServices.Marshal.SizeOf(GetType(DirectMailClient.util.IMAPFolderInfoStruct))
            struct.lpData = System.Runtime.InteropServices.Marshal.AllocHGlobal(struct.cbData)
            System.Runtime.InteropServices.Marshal.StructureToPtr(tmpIMAPFolder, struct.lpData, False)
            Dim structPtr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(struct))
            System.Runtime.InteropServices.Marshal.StructureToPtr(struct, structPtr, False)
            ' WParam identifies the sender as the Pronto client, and LParam points to the
            ' COPYDATASTRUCT built above.
            Dim msg As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(clientWnd, _
                DirectMailClient.util.WM_COPYDATA, New IntPtr(CInt(DirectMailClient.util.eMyMailClient.Pronto)), structPtr)
            ' SendMessage blocks until the window has handled the data, which is why both
            ' unmanaged blocks can be freed right afterwards; freeing them earlier would let the
            ' receiver read released memory.
            Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(msg)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(struct.lpData)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(structPtr)
            DisconnectFromIMAPServer(tmpIMAPClient)
            tmpIMAPClient = Nothing
            Return True
        Catch ex2 As Exception
            LogEC.LogIt(ex2.ToString())
            DisconnectFromIMAPServer(tmpIMAPClient)
        End Try
        Return False
    End Function

    'NOTE: the error produced by the SMTP Client is a generic error 
    'that is provided by MailAgent that wraps the real errors from server or appeared during network transfer and of course
    'the logged generic error by MailAgent, maybe will not help a lot, but at least give an idea about what was wrong.
    Private Function ConvertSmtpErrorToMailClientError(ByVal smtpError As Evvelio.Net.Mail.Smtp.SmtpException.Errors, ByVal responseCode As Integer) As DirectMailClient.util.eMailClientErrors
        ' Every branch replaces NO_ERROR, because Case Else catches any remaining value. For
        ' example, HostUnreachable and ConnectionError both become CONNECT_FAILED, while SmtpError
        ' and unlisted errors become SENDING_EMAIL_DATA_FAILED.
        Dim ret As DirectMailClient.util.eMailClientErrors = DirectMailClient.util.eMailClientErrors.NO_ERROR
        Select Case smtpError
            Case Evvelio.Net.Mail.Smtp.SmtpException.Errors.NullFromAddress
                ret = DirectMailClient.util.eMailClientErrors.MAIL_FROM_INVALID
            Case Evvelio.Net.Mail.Smtp.SmtpException.Errors.NullOrEmptyBodyContent
                ret = DirectMailClient.util.eMailClientErrors.DATA_UNAVAILABLE
            Case Evvelio.Net.Mail.Smtp.SmtpException.Errors.ContentNotLoaded
                ret = DirectMailClient.util.eMailClientErrors.DATA_UNAVAILABLE
            Case Evvelio.Net.Mail.Smtp.SmtpException.Errors.HostUnreachable
                ret = DirectMailClient.util.eMailClientErrors.CONNECT_FAILED
            Case Evvelio.Net.Mail.Smtp.SmtpException.Errors.InvalidCredentials
                ret = DirectMailClient.util.eMailClientErrors.BAD_USERNAME_OR_PASSWORD
            Case Evvelio.Net.Mail.Smtp.SmtpException.Errors.ConnectionError
                ret = DirectMailClient.util.eMailClientErrors.CONNECT_FAILED
            Case Evvelio.Net.Mail.Smtp.SmtpException.Errors.TooManyRecipients
                ret = DirectMailClient.util.eMailClientErrors.RCPT_TO_INVALID
            Case Evvelio.Net.Mail.Smtp.SmtpException.Errors.SmtpError
                ret = DirectMailClient.util.eMailClientErrors.SENDING_EMAIL_DATA_FAILED
            Case Else 'SmtpException.Errors.OtherError
                ret = DirectMailClient.util.eMailClientErrors.SENDING_EMAIL_DATA_FAILED
        End Select
        Return ret
    End Function

End Class

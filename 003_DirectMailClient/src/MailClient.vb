' Runs mail work as a queue of jobs. Each job is handed to a separate MailAgent process through a
' space-separated argument line, and the agent's window messages and queued XML results are turned
' into folder updates and UI events. Public methods enqueue a MailOperation, and the queue's
' PerformOperation event sets currentOperation and starts the agent. The agent reports progress
' and errors to WndProc and writes results to a point-to-point queue, which DataOnQueueChanged
' buffers and ProcessMessage applies to folders. When the agent exits, its posted exit message
' drains that queue and then raises the ended or error events, which clear currentOperation.
' currentOperation, the send counters and the receive counters are shared by all of these paths,
' so currentOperation must be set before an agent is started.
Imports Microsoft.WindowsCE.Forms
Imports DirectMailClient.Email.Tools
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.IO
Imports System.Text
Imports OpenNETCF.WindowsCE.Messaging
Imports System.Xml.Serialization
Imports Evvelio.Net.Mail.Imap
Imports System.Xml

''' <summary>
''' Inheriting MessageWindow gives the client a window handle. Every agent command line passes that
''' handle as its first argument, and the agent reports back to it.
''' </summary>
<CLSCompliant(False)> _
Public Class MailClient
    Inherits MessageWindow

    Private Shared MessageIndex As Long
    ' A full path: the agent finds its assemblies in the folder it is started from.
    Private MAILAGENT_PATH As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(Pronto.Strings.Pathes.Local, "MailAgent.exe"))
    Public Enum SMTPErrors
        UNABLE_TO_CONNECT
        CONNECTION_LOST
        OPERATION_MANUALLY_CANCELED
        ERROR_SENDING_EMAILS
    End Enum
    ''' <summary>
    ''' Set from the constructor's root path. It is concatenated directly with "Temporary\", so it
    ''' must end with a path separator.
    ''' </summary>
    Public rootDirectory As String
    ''' <summary>
    ''' Window handle of the running agent, learned from UWM_MA_SERVER_HWND. It stays IntPtr.Zero
    ''' until the agent reports it, and it is the target of the stop request.
    ''' </summary>
    Private serverHwnd As IntPtr
    Public WithEvents folders As MailFolders
    Private convertThread As Thread
    ''' <summary>
    ''' IMAP data lifetime taken from the constructor and passed on to MailFolders.
    ''' </summary>
    Private iIMAPDataLifeInMinutes As Integer
    Public Event OnOutOfMemoryException()


#Region "IMAP Events"
    Public Event IMAPOperationStarted(ByVal imapOperation As util.eIMAPOperations, ByVal mailboxName As String)
    Public Event IMAPOperationEnded(ByVal imapOperation As util.eIMAPOperations, ByVal mailboxName As String, ByVal oMailMessage As MailMessage, ByVal accountEmail As String)
    Public Event LOCALOperationStarted(ByVal localOperation As util.eLOCALOperations)
    Public Event LOCALOperationEnded(ByVal localOperation As util.eLOCALOperations, ByVal mailboxName As String, ByVal oMailMessage As MailMessage, ByVal accountEmail As String)
    Public Event LOCALMessageSavedToLocalDraft()
    Public Event IMAPMailboxesReceived(ByVal oAccount As Account)
    Public Event LOCALError(ByVal localOperation As util.eLOCALOperations, ByVal ecError As util.eMailClientErrors)

    Public Event StartBrailleBusy()
    Public Event StopBrailleBusy()
    Public Event ShowBusyMessage()
#End Region

    ''' <summary>
    ''' Jobs enter here. Its PerformOperation event starts a job and its StopCurrentOperation event
    ''' asks the running agent to stop.
    ''' </summary>
    Public WithEvents emailOperationsQueue As New MailOperationsQueue
#Region "SMTP Events"
    Public Event SMTPOperationStarted()
    Public Event SMTPServerConnected(ByVal accountName As String, ByVal messageCount As Integer)
    Public Event SMTPSendingMessage(ByVal accountName As String, ByVal messageNo As Integer, ByVal messagecount As Integer)
    Public Event SMTPSendCompleted(ByVal oMailMessage As MailMessage, ByVal messagesSent As Integer, ByVal messagesCount As Integer)
    Public Event SMTPError(ByVal AccountName As String, ByVal eError As util.eMailClientErrors, ByVal iSentMessages As Integer, ByVal iTotalMessagesToSend As Integer)
#End Region

#Region "POP Events"
    Public Event POPServerConnected(ByVal AccountName As String, ByVal MessageCount As Integer, ByVal MessagesSize As Integer)
    Public Event POPServerEmailsSize(ByVal MessagesSize As Integer, ByVal MessageCount As Integer)
    Public Event POPErrorReceiving(ByVal AccountName As String, ByVal eError As util.eMailClientErrors)
    Public Event POPReceiveProgress(ByVal AccountName As String, ByVal MessageNo As Integer, ByVal MessageCount As Integer)
    Public Event POPReceiveComplete(ByVal iNrOfReceivedMessages As Integer, ByVal isSilentOperation As Boolean)
#End Region

#Region "Message Handler"

    ''' <summary>
    ''' Runs on the window thread. Posts from the agent, from this class and from the exit handler
    ''' all end up here, so folder and counter updates happen on a single thread. Messages not
    ''' listed fall through to the base window procedure.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        Select Case m.Msg
            'In case MailAgent.exe started successfully
            Case util.UWM_MA_STARTED
                ' Posted by StartMailAgent right after the process starts. It marks the current
                ' job as being handled by the agent until the exit message clears the flag.
                If (Me.currentOperation IsNot Nothing) Then
                    Me.currentOperation.bProcessingInMA = True
                End If

            Case util.UWM_MA_EXITED
                ' The process object is released here rather than in the Exited handler, so a
                ' non-Nothing oDirectMUA means an agent is still running as far as the error path
                ' is concerned.
                If (Me.oDirectMUA IsNot Nothing) Then
                    Me.oDirectMUA.Dispose()
                End If
                Me.oDirectMUA = Nothing
                ' All the agent queued is there once it has exited; it is taken in and processed
                ' while its operation is still current, which ProcessMessage reads.
                Me.oMAP2PMessageQueue_DataOnQueueChanged(Me, EventArgs.Empty)
                Me.ProcessMessagesQueue()
                If (Me.currentOperation IsNot Nothing) Then
                    Me.currentOperation.bProcessingInMA = False
                    ' WParam holds the exit code as mapped by oDirectMUA_Exited. Zero takes the
                    ' ended path; any other value is passed on as the error code.
                    If (CType(m.WParam, Int32) <> 0) Then
                        Me.MAHandleOperationError(currentOperation, CType(m.WParam, Int32), CType(m.LParam, Int32))
                    Else
                        Me.MAHandleOperationEnded(currentOperation, CType(m.WParam, Int32), CType(m.LParam, Int32))
                    End If
                End If
            Case util.UWM_MC_CONVERSION_STARTED
                ' Conversion messages cover the in-process conversion thread started by
                ' ConvertAllLocalMessagesFormXPMLToEML, not the agent.
                RaiseEvent LOCALConversionStarted()
            Case util.UWM_MC_CONVERSION_COMPLETED
                RaiseEvent LOCALConversionComplete(CType(m.WParam, Int32), CType(m.LParam, Int32))
                ' No agent exit follows a conversion, so the job is ended here by clearing
                ' currentOperation.
                Me.currentOperation = Nothing
            Case util.UWM_MC_CONVERSION_ERROR
                RaiseEvent LOCALConversionError()
            Case util.UWM_MC_CONVERSION_PROGRESS
                RaiseEvent LOCALConversionProgress(CType(m.WParam, Int32), CType(m.LParam, Int32))
            Case util.WM_COPYDATA
                ' For WM_COPYDATA, LParam points to a COPYDATASTRUCT whose lpData points to the
                ' payload. WParam says which payload it is; only the eMyMailClient.Pronto value is
                ' handled, as an IMAP folder-count record, and any other value is ignored.
                Dim oMessageInfo As Object = Marshal.PtrToStructure(m.LParam, GetType(util.COPYDATASTRUCT))
                Dim copyStruct As util.COPYDATASTRUCT = CType(oMessageInfo, util.COPYDATASTRUCT)
                Select Case CType(m.WParam, Int32)
                    Case util.eMyMailClient.Pronto
                        Dim infoStruct As Object = Marshal.PtrToStructure(copyStruct.lpData, GetType(util.IMAPFolderInfoStruct))
                        Dim ImapFolderInfo As util.IMAPFolderInfoStruct = CType(infoStruct, util.IMAPFolderInfoStruct)
                        Me.folders.UpdateIMAPFolderCount(ImapFolderInfo, Me)
                End Select

            Case util.UWM_MA_POP_SERVER_CONNECTED
                ' POP Server connected, receive info about recv emails
                If (Me.currentOperation IsNot Nothing) Then
                    If (Not Me.currentOperation.bSilentOperation) Then
                        ' Silent jobs get no connection or progress events. The counts are taken
                        ' from WParam and LParam as the agent sent them.
                        RaiseEvent POPServerConnected(Me.crtReceiveAccountName, CType(m.WParam, Int32), CType(m.LParam, Int32))
                    End If
                End If
            Case util.UWM_MA_POP_DOWNLOAD_PROGRESS
                If (Me.currentOperation IsNot Nothing) Then
                    If (Not Me.currentOperation.bSilentOperation) Then
                        RaiseEvent POPReceiveProgress(Me.crtReceiveAccountName, CType(m.WParam, Int32), CType(m.LParam, Int32))
                    End If
                End If

            Case util.UWM_MA_POP_DOWNLOAD_COMPLETE
                ' Adds each account's downloaded count to the run total, which ReceiveMessages
                ' resets. For example, 3 messages from one account and 2 from the next report 5 at
                ' completion.
                totalNrOfReceivedMessages += CType(m.WParam, Int32)

                'Message send progress. This is sent by MailAgent after each successful email from the outbox is sent via SMTP
            Case util.UWM_MA_SMTP_SEND_COMPLETE
                ' Counted before the null check, so a completion that arrives with no current job
                ' still raises the sent total reported in SMTPError and SMTPSendCompleted.
                Me.iSentMessages += 1
                If (Me.currentOperation Is Nothing) Then
                    Exit Sub
                Else
                    Dim sMsgID As String = ""
                    If (Me.currentOperation.oMailMessage IsNot Nothing) Then
                        sMsgID = Me.currentOperation.oMailMessage.messageID
                    End If
                    ' The sent message is found in the database by its message ID. A job without a
                    ' message looks up an empty ID.
                    Dim sentMail As MailMessage = PECDBHandler.Instance.GetLocalEmailMessageFromUID(sMsgID)
                    If (sentMail IsNot Nothing) Then
                        ' Removal from the outbox happens only while the outbox holds messages. A
                        ' copy is added to Sent only for SEND_IMAP_MESSAGE, which
                        ' PostSendMessageOperation chooses when the account's default IMAP folders
                        ' are valid.
                        If (Me.folders.Outbox.messages.Count > 0) Then
                            Me.folders.Outbox.DeleteMailMessage(sentMail, Me)
                            If (CType([Enum].Parse(GetType(util.eSMTPOperations), Me.currentOperation.subEmailOperation, True), util.eSMTPOperations) = util.eSMTPOperations.SEND_IMAP_MESSAGE) Then
                                If (Me.folders.Sent IsNot Nothing) Then
                                    Me.folders.Sent.AddMailMessage(sentMail, False, Me, True)
                                End If
                            End If
                        End If
                    End If
                    ' Completion is reported on the last expected message or on a stop. With three
                    ' outbox messages, iTotalMessagesToSend is 3 and each SENDING_MESSAGE raises
                    ' iCurrentMessageToSend to 1, 2 and then 3, so only the third completion fires
                    ' the event. A WParam equal to OPERATION_STOP ends the batch early.
                    If (Me.iCurrentMessageToSend >= Me.iTotalMessagesToSend Or CType(m.WParam, Integer) = util.eMailClientErrors.OPERATION_STOP) Then
                        RaiseEvent SMTPSendCompleted(sentMail, Me.iSentMessages, Me.iTotalMessagesToSend)
                    End If
                End If
            Case util.UWM_MA_SMTP_SENDING_MESSAGE
                If (Me.currentOperation IsNot Nothing) Then
                    ' The position counter advances only when the sending account is still known.
                    ' Otherwise the message is dropped without an event.
                    Dim SMTPAccount As Account = Me.accounts.ReturnAccountBasedOnEmailAddress(Me.currentOperation.sAccountMailAddress)
                    If (SMTPAccount IsNot Nothing) Then
                        Me.iCurrentMessageToSend += 1
                        RaiseEvent SMTPSendingMessage(SMTPAccount.sAccountName, Me.iCurrentMessageToSend, Me.iTotalMessagesToSend)
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If

            ' Errors reported while the agent is still running use the same handling as a nonzero
            ' exit code.
            Case util.UWM_MA_POP_ERROR, util.UWM_MA_IMAP_ERROR, util.UWM_MA_SMTP_ERROR, util.UWM_MA_LOCAL_ERROR
                If Me.currentOperation IsNot Nothing Then
                    Me.MAHandleOperationError(Me.currentOperation, CType(m.WParam, Int32), CType(m.LParam, Int32))
                End If
            Case util.UWM_MA_PROCESS_MESSAGES

                ' Posted by DataOnQueueChanged after it has buffered agent results, so they are
                ' applied on the window thread.
                Me.ProcessMessagesQueue()

            Case util.UWM_MA_SERVER_HWND
                Me.serverHwnd = m.LParam

            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' Routes an error by job mode. The busy indicator is stopped even when there is no job. For
    ''' IMAP, LOCAL and SMTP, currentOperation is cleared before the error handlers and events run,
    ''' so those handlers already see no current job.
    ''' </summary>
    Private Sub MAHandleOperationError(ByVal operation As MailOperation, ByVal wParam As Integer, ByVal lParam As Integer)
        RaiseEvent StopBrailleBusy()
        If (operation Is Nothing) Then Return
        Select Case operation.currentEmailOperationMode
            Case util.eMailOperationMode.IMAP
                Me.currentOperation = Nothing
                ' WParam is reinterpreted as the client error enum. Codes produced by
                ' StartMailAgent take the same path.
                Me.IMAPHandleError(operation, CType(wParam, util.eMailClientErrors))
            Case util.eMailOperationMode.LOCAL
                Me.currentOperation = Nothing
                ' The stored sub-operation is cast back to the local operation enum for the event.
                RaiseEvent LOCALError(CType(operation.subEmailOperation, util.eLOCALOperations), CType(wParam, util.eMailClientErrors))
            Case util.eMailOperationMode.POP
                ' A POP error is always reported, but while the agent still runs the account's job
                ' is finished only for the listed codes. Any other code leaves currentOperation set
                ' until the agent's exit message arrives.
                Me.POPHandleReceiveError(Me.crtReceiveAccountName, CType(wParam, util.eMailClientErrors), lParam)

                'POP operation complete thats why handled here.
                Select Case wParam
                    ' A range case plus a named code. Either one finishes this account's part of
                    ' the receive run and reports completion when this was the last active POP
                    ' account.
                    Case 50001 To 50006, util.eMailClientErrors.NO_INTERNET_CONNECTION
                        Me.currentOperation = Nothing
                        If Me.CheckIfReceiveIsComplete() Then
                            RaiseEvent POPReceiveComplete(Me.totalNrOfReceivedMessages, operation.bSilentOperation)
                        End If
                    Case Else
                        ' No agent is running, so no later exit message will end this job.
                        If (Me.oDirectMUA Is Nothing) Then
                            Me.currentOperation = Nothing
                            If Me.CheckIfReceiveIsComplete() Then
                                RaiseEvent POPReceiveComplete(Me.totalNrOfReceivedMessages, operation.bSilentOperation)
                            End If
                        End If
                End Select
            Case util.eMailOperationMode.SMTP
                Me.currentOperation = Nothing
                ' SMTPError carries the counters as they stood, so a partial batch shows how many
                ' messages went out before the failure.
                Me.SMTPHandleErrors(operation, CType(wParam, util.eMailClientErrors))
        End Select
    End Sub

    ''' <summary>
    ''' Ends a job that exited with code zero. currentOperation is cleared before any events. SMTP
    ''' has no branch because its per-message outcomes arrive through the send-complete messages.
    ''' </summary>
    Private Sub MAHandleOperationEnded(ByVal operation As MailOperation, ByVal wParam As Integer, ByVal lParam As Integer)
        RaiseEvent StopBrailleBusy()
        Me.currentOperation = Nothing
        If (operation Is Nothing) Then Return
        Select Case operation.currentEmailOperationMode

            Case util.eMailOperationMode.IMAP
                Me.IMAPOperationHasEnded(operation)
            Case util.eMailOperationMode.LOCAL
                RaiseEvent LOCALOperationEnded(CType(operation.subEmailOperation, util.eLOCALOperations), operation.sMailBoxName, operation.oMailMessage, operation.sAccountMailAddress)
            Case util.eMailOperationMode.POP
                ' A POP run spans one job per account, so completion is reported only after the
                ' last account's job has ended.
                If (Me.CheckIfReceiveIsComplete()) Then
                    RaiseEvent POPReceiveComplete(Me.totalNrOfReceivedMessages, operation.bSilentOperation)
                End If
        End Select

    End Sub
#End Region

#Region "IMAP"
    Public Event IMAPMessageBodyReceived(ByVal oAccount As Account, ByVal sFolderName As String, ByVal oMailMessage As MailMessage)
    Public Event IMAPMessagesInfoReceived(ByVal oAccount As Account, ByVal folderName As String)
    Public Event IMAPError(ByVal oAccount As Account, ByVal eError As util.eMailClientErrors)
    ''' <summary>
    ''' Besides reporting, two errors change state. A failure to create default folders switches the
    ''' account to local folders, which stops CreateDefaultMailboxes from queuing again. A partially
    ''' received folder list is still loaded into the folder tree.
    ''' </summary>
    Private Sub IMAPHandleError(ByVal operation As MailOperation, ByVal eError As util.eMailClientErrors)
        Dim Account As Account = accounts.ReturnAccountBasedOnEmailAddress(operation.sAccountMailAddress)
        If (Account Is Nothing) Then Exit Sub
        If (eError = util.eMailClientErrors.CREATING_DEFAULT_FOLDERS_FAILED) Then
            Account.oIMAPSettings.bUseLocalFolders = True
        End If
        If (eError = util.eMailClientErrors.FETCHING_FOLDERS_LIST_PARTIALY_RECEIVED) Then
            Me.folders.LoadImapFoldersForAccount(Account)
        End If
        RaiseEvent IMAPError(Account, eError)
    End Sub

    '  The method is called whenever an IMAP operation ends
    ' Its purpose is to update the UI. In charge of updating all the UI components if needed
    Private Sub IMAPOperationHasEnded(ByVal operation As MailOperation)
        Dim Account As Account = accounts.ReturnAccountBasedOnEmailAddress(operation.sAccountMailAddress)
        If (Account Is Nothing) Then
            Exit Sub
        Else
            ' The sub-operation is stored in a form that Enum.Parse reads back case-insensitively
            ' into the IMAP operation enum.
            Dim imapop As util.eIMAPOperations = CType([Enum].Parse(GetType(util.eIMAPOperations), operation.subEmailOperation, True), util.eIMAPOperations)
            Select Case imapop
                Case util.eIMAPOperations.RENAME_FOLDER
                    ' After a rename, sMailBoxName holds the old name and the second-name slot
                    ' holds the new one. The local folder takes the new raw name plus a Unicode
                    ' alias decoded from modified UTF-7 before the tree is reloaded.
                    Dim currentFolder As MailFolder = Me.folders.ReturnFolderBasedOnAccountAndFolderName(Account, operation.sMailBoxName)
                    If (currentFolder IsNot Nothing) Then
                        currentFolder.name = operation.sMessagePartID_or_sMailBoxName2
                        currentFolder.aliasName = util.ConvertModifiedUTF7ToUnicode(operation.sMessagePartID_or_sMailBoxName2)
                    End If
                    Me.folders.LoadImapFoldersForAccount(Account)
                ' Operations that change the set of folders reload the account's folder tree
                ' instead of patching it.
                Case util.eIMAPOperations.LIST_MAILBOXES, util.eIMAPOperations.CREATE_FOLDER, util.eIMAPOperations.DELETE_FOLDER, util.eIMAPOperations.CREATE_DEFAULT_MAILBOXES
                    Me.folders.LoadImapFoldersForAccount(Account)
                Case util.eIMAPOperations.DELETE_MESSAGE, util.eIMAPOperations.MOVE_MESSAGE
                    Dim currentFolder As MailFolder = Me.folders.ReturnFolderBasedOnAccountAndFolderName(Account, operation.sMailBoxName)
                    If (currentFolder IsNot Nothing) Then
                        ' Delete and move act on the marked messages when any are marked;
                        ' otherwise they act on the folder's current message, identified by
                        ' message ID and sequence number.
                        If (currentFolder.NumberOfSelectedMessages > 0) Then
                            currentFolder.RemoveMarkedMessages()
                        Else
                            If (currentFolder.CurrentMailMessage IsNot Nothing) Then
                                currentFolder.RemoveMessageWithUID(currentFolder.CurrentMailMessage.messageID, currentFolder.CurrentMailMessage.sequenceNumber)
                            End If
                        End If
                    End If
                Case util.eIMAPOperations.COPY_MESSAGE
                    Dim currentFolder As MailFolder = Me.folders.ReturnFolderBasedOnAccountAndFolderName(Account, operation.sMailBoxName)
                    If (currentFolder IsNot Nothing) Then
                        If (currentFolder.NumberOfSelectedMessages > 0) Then
                            currentFolder.UnmarkAllMessages()
                        End If
                    End If
                ' Fetching existing or further headers refreshes sequence numbers using the root
                ' directory and then re-sorts by date. A first fetch only re-sorts.
                Case util.eIMAPOperations.FETCH_MORE_MESSAGES_INFO, util.eIMAPOperations.FETCH_EXISTING_MESSAGES_INFO
                    Dim currentFolder As MailFolder = Me.folders.ReturnFolderBasedOnAccountAndFolderName(Account, operation.sMailBoxName)
                    If (currentFolder IsNot Nothing) Then
                        currentFolder.UpdateMessagesSequence(Me.rootDirectory)
                        currentFolder.SortAllEmailsByDate()
                    End If
                Case util.eIMAPOperations.FETCH_FIRST_MESSAGES_INFO
                    Dim currentFolder As MailFolder = Me.folders.ReturnFolderBasedOnAccountAndFolderName(Account, operation.sMailBoxName)
                    If (currentFolder IsNot Nothing) Then
                        currentFolder.SortAllEmailsByDate()
                    End If
                Case util.eIMAPOperations.FETCH_COMPLETE_ENCODED_MESSAGE
                    RaiseEvent IMAPMessageBodyReceived(Account, operation.sMailBoxName, operation.oMailMessage)
            End Select

            Dim sMailboxName As String = operation.sMailBoxName
            ' A renamed folder is reported under its new name so listeners can find it.
            If (imapop = util.eIMAPOperations.RENAME_FOLDER) Then
                sMailboxName = operation.sMessagePartID_or_sMailBoxName2
            End If
            RaiseEvent IMAPOperationEnded(CType(operation.subEmailOperation, util.eIMAPOperations), sMailboxName, operation.oMailMessage, operation.sAccountMailAddress)
        End If

    End Sub
    ' The method sends an operation to the MailAgent
    Public Sub PerformIMAPOperation(ByVal operation As MailOperation)
        ' Builds and launches the agent command for one IMAP job. It receives the copy prepared in
        ' emailOperationsQueue_PerformOperation, so empty fields are already "0" and mailbox names
        ' are already quoted.
        Dim imapop As util.eIMAPOperations = CType([Enum].Parse(GetType(util.eIMAPOperations), operation.subEmailOperation, True), util.eIMAPOperations)
        Dim Account As Account = accounts.ReturnAccountBasedOnEmailAddress(operation.sAccountMailAddress)
        Select Case imapop
            Case util.eIMAPOperations.FETCH_COMPLETE_ENCODED_MESSAGE, util.eIMAPOperations.FETCH_MESSAGE_ATTACHMENT, util.eIMAPOperations.FETCH_COMPLETE_ENCODED_MESSAGE, util.eIMAPOperations.APPEND_TO_FOLDER, util.eIMAPOperations.DELETE_MESSAGE, util.eIMAPOperations.COPY_MESSAGE, util.eIMAPOperations.MOVE_MESSAGE, util.eIMAPOperations.SET_MESSAGE_FLAGS
                ' For operations that target messages, the target is recorded before the agent
                ' starts: the single message when one is given, otherwise the marked-message list
                ' of the named folder.
                If Not operation.oMailMessage Is Nothing Then
                    util.CreateMarkedMessageInfoFile(operation.oMailMessage)
                Else
                    Dim currentFolder As MailFolder = Me.folders.ReturnFolderBasedOnAccountAndFolderName(Account, operation.sMailBoxName)
                    If (currentFolder IsNot Nothing) Then
                        currentFolder.CreateMarkedMessagesList()
                    End If
                End If
        End Select
        If Not operation.bSilentOperation Then
            RaiseEvent IMAPOperationStarted(imapop, operation.sMailBoxName)
        End If
        ' "0" stands in for a missing message so that all seven positional arguments stay present.
        Dim messageId As String = "0"
        If Not operation.oMailMessage Is Nothing Then
            messageId = operation.oMailMessage.messageID
        End If

        ' Argument order is window handle, mode number (2 here), operation number, account
        ' address, message ID, part ID or second mailbox, and mailbox. POP, SMTP and LOCAL
        ' commands use the same seven positions with 1, 0 and 3.
        Dim sProcessArguments As String = String.Format("{0} {1} {2} {3} {4} {5} {6}", CType(Me.Hwnd, Integer).ToString(), 2, CType(imapop, Integer), operation.sAccountMailAddress, messageId, operation.sMessagePartID_or_sMailBoxName2, operation.sMailBoxName)
        Me.StartMailAgent(sProcessArguments)
    End Sub

    ''' <summary>
    ''' The cookie parameter takes an Object so the method can serve as a callback.
    ''' Folders_RetrieveMailboxesList passes an Account.
    ''' </summary>
    Public Sub ListMailboxes(ByVal oCookie As Object)
        Dim Account As Account = TryCast(oCookie, Account)
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.LIST_MAILBOXES, Account.sEmailAddress, Nothing, Nothing, Nothing, False), Me)
    End Sub

    ''' <summary>
    ''' Accounts set to use local folders get no job. IMAPHandleError sets that flag when creating
    ''' the default folders fails.
    ''' </summary>
    Public Sub CreateDefaultMailboxes(ByVal oCookie As Object)
        Dim Account As Account = TryCast(oCookie, Account)
        ' It appears that although IMAP allows creating subfolders of the pre existing imap folders (INBOX -> Deleted folders -> Created folder,
        ' GMAIL does not allow folder nesting.
        If (Not Account.oIMAPSettings.bUseLocalFolders) Then
            Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.CREATE_DEFAULT_MAILBOXES, Account.sEmailAddress, Nothing, Nothing, Nothing, False), Me)
        End If
    End Sub

    ''' <summary>
    ''' The three header fetches differ only in sub-operation. Each resolves the folder's account by
    ''' its accountUID and targets the folder by name.
    ''' </summary>
    Public Sub FetchFirstMessagesinfo(ByVal oCookie As Object)
        Dim Mailfolder As MailFolder = TryCast(oCookie, MailFolder)
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.FETCH_FIRST_MESSAGES_INFO, accounts.ReturnAccountBasedOnAccountUID(Mailfolder.accountUID).sEmailAddress, Nothing, Nothing, Mailfolder.name, False), Me)
    End Sub

    Public Sub FetchExistingMessagesinfo(ByVal oCookie As Object)
        Dim Mailfolder As MailFolder = TryCast(oCookie, MailFolder)
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.FETCH_EXISTING_MESSAGES_INFO, accounts.ReturnAccountBasedOnAccountUID(Mailfolder.accountUID).sEmailAddress, Nothing, Nothing, Mailfolder.name, False), Me)
    End Sub

    Public Sub FetchMoreMessagesinfo(ByVal oCookie As Object)
        Dim Mailfolder As MailFolder = TryCast(oCookie, MailFolder)
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.FETCH_MORE_MESSAGES_INFO, accounts.ReturnAccountBasedOnAccountUID(Mailfolder.accountUID).sEmailAddress, Nothing, Nothing, Mailfolder.name, False), Me)
    End Sub

    ''' <summary>
    ''' The folder name goes in the mailbox slot. When the job ends, IMAPOperationHasEnded raises
    ''' IMAPMessageBodyReceived with this message.
    ''' </summary>
    Public Sub FetchMessageBody(ByVal oMailMessage As MailMessage, ByVal oFolder As MailFolder)
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.FETCH_COMPLETE_ENCODED_MESSAGE, oMailMessage.sCurrentAccountMailAddress, oMailMessage, Nothing, oFolder.name, False), Me)
    End Sub

    Public Sub SetFlagsForIMAPMessage(ByVal oMailMessage As MailMessage)
        ' Replied adds 1 and forwarded adds 64, so a message that is both gives 65. A message that
        ' is neither gives 0 and queues nothing.
        Dim flags As Byte = 0
        If (oMailMessage.replied) Then
            flags = flags Or 1
        End If
        If (oMailMessage.forwarded) Then
            flags = flags Or 64
        End If
        If (flags > 0) Then
            ' If the marker file for the message cannot be written, the flag job is not queued.
            If (Not util.CreateMarkedMessageInfoFile(oMailMessage)) Then
                Exit Sub
            End If
            ' The flag byte travels in the slot otherwise used for a part ID or second mailbox
            ' name.
            Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.SET_MESSAGE_FLAGS, oMailMessage.sCurrentAccountMailAddress, oMailMessage, flags, oMailMessage.parentFolder.name, False), Me)
        End If
    End Sub
#End Region

#Region "POP"

    ''' <summary>
    ''' True once the number of POP jobs started equals the number of active POP accounts. With two
    ''' accounts, the first job leaves the counter at 1 (false) and the second at 2 (true).
    ''' </summary>
    Private Function CheckIfReceiveIsComplete() As Boolean
        If (Me.accounts.ActivePOPAccountsForReceiving().Count = Me.crtReceiveAccountNr) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Total downloaded across all accounts of one receive run. It is added to on each POP
    ''' download-complete message.
    ''' </summary>
    Public totalNrOfReceivedMessages As Integer = 0
    Public Sub ReceiveMessages()
        ' Both counters are reset before any account job is queued, because each account job
        ' advances the account counter when it starts.
        Me.totalNrOfReceivedMessages = 0
        Me.crtReceiveAccountNr = 0
        For Each oAccount As Account In Me.oAccountsSettingsAndData.Accounts.ActivePOPAccountsForReceiving()
            ' Queues one POP job per active account. The account address is the only detail a POP
            ' job needs.
            Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.POP, Nothing, oAccount.sEmailAddress, Nothing, Nothing, Nothing, False), Me)
        Next
    End Sub

    ''' <summary>
    ''' All four default IMAP folders must be set, pairwise distinct and present in the account's
    ''' folder tree. For example, Drafts and Trash both set to the same name returns False at the
    ''' Trash check.
    ''' </summary>
    Public Function AreDefaultFoldersValid(ByVal oAccount As Account) As Boolean
        Dim imapSetting As IMAPSettings = oAccount.oIMAPSettings
        If (String.IsNullOrEmpty(imapSetting.sUserSelectedDraftsFolder) OrElse String.IsNullOrEmpty(imapSetting.sUserSelectedInboxFolder) OrElse String.IsNullOrEmpty(imapSetting.sUserSelectedSentFolder) OrElse String.IsNullOrEmpty(imapSetting.sUserSelectedTrashFolder)) Then
            Return False
        End If
        Dim fldList As List(Of String) = New List(Of String)
        fldList.Add(imapSetting.sUserSelectedDraftsFolder)
        ' The growing list checks each new name against every earlier one, so all six pairs are
        ' covered with three Contains calls.
        If fldList.Contains(imapSetting.sUserSelectedInboxFolder) Then
            Return False
        Else
            fldList.Add(imapSetting.sUserSelectedInboxFolder)
        End If
        If fldList.Contains(imapSetting.sUserSelectedSentFolder) Then
            Return False
        Else
            fldList.Add(imapSetting.sUserSelectedSentFolder)
        End If
        If fldList.Contains(imapSetting.sUserSelectedTrashFolder) Then
            Return False
        End If
        If Not Me.folders.FolderExists(imapSetting.sUserSelectedDraftsFolder, oAccount) OrElse Not Me.folders.FolderExists(imapSetting.sUserSelectedInboxFolder, oAccount) OrElse Not Me.folders.FolderExists(imapSetting.sUserSelectedSentFolder, oAccount) OrElse Not Me.folders.FolderExists(oAccount.oIMAPSettings.sUserSelectedTrashFolder, oAccount) Then
            Return False
        End If
        imapSetting = Nothing
        Return True
    End Function
    ' This method converts the Error given by the MailAgent to an error for the UI
    Private Sub POPHandleReceiveError(ByVal AccountName As String, ByVal eError As util.eMailClientErrors, ByVal iReceivedMessages As Integer)
        ' Reports against the account name saved when the current POP job started.
        RaiseEvent POPErrorReceiving(Me.crtReceiveAccountName, eError)
    End Sub
#End Region

#Region "Common"
    ''' <summary>
    ''' Shows the busy indicator around the connectivity check unless the job is silent. It reads
    ''' currentOperation, so a job must be current.
    ''' </summary>
    Private Function IsConnectedToInternet() As Boolean
        Dim isConnected As Boolean = False
        If Not Me.currentOperation.bSilentOperation Then
            RaiseEvent StartBrailleBusy()
        End If
        isConnected = util.HasInternetConnection()
        If Not Me.currentOperation.bSilentOperation Then
            RaiseEvent StopBrailleBusy()
        End If
        Return isConnected
    End Function

    ''' <summary>
    ''' Launches the agent for the current job. Any failure, whether no connection, a refused start
    ''' or an exception, disposes the process, clears oDirectMUA and goes through
    ''' MAHandleOperationError. A job that cannot start therefore ends the same way as one the agent
    ''' reports as failed.
    ''' </summary>
    Private Sub StartMailAgent(ByVal arguments As String)
        Dim error_ As util.eMailClientErrors = util.eMailClientErrors.NO_ERROR
        Try
            oDirectMUA = New Process

            oDirectMUA.StartInfo.FileName = MAILAGENT_PATH
            ' Mono parses a command line as a shell does: there a backslash escapes the next
            ' character, so the backslashes of a folder path are doubled.
            If System.IO.Path.DirectorySeparatorChar = "/"c Then arguments = arguments.Replace("\", "\\")
            oDirectMUA.StartInfo.Arguments = arguments
            oDirectMUA.EnableRaisingEvents = True
            ' Local jobs skip the connectivity check because they do no network work.
            If Me.currentOperation.currentEmailOperationMode <> util.eMailOperationMode.LOCAL Then
                If Not IsConnectedToInternet() Then
                    error_ = util.eMailClientErrors.NO_INTERNET_CONNECTION
                    GoTo exitsub
                End If
            End If

            If Not oDirectMUA.Start Then
                error_ = util.eMailClientErrors.UNABLE_TO_START_MAILAGENT
                GoTo exitsub
            Else
                ' The started notice is posted rather than applied directly, so WndProc sets the
                ' in-agent flag in order with the agent's own messages.
                Dim m As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(Me.Hwnd, util.UWM_MA_STARTED, System.IntPtr.Zero, System.IntPtr.Zero)
                MessageWindow.PostMessage(m)
            End If
        Catch exc As System.Exception
            Dim t(0) As Object
            t(0) = exc
            LogEC.LogIt(t)
            error_ = util.eMailClientErrors.UNABLE_TO_START_MAILAGENT
        End Try
exitsub:
        If (error_ <> util.eMailClientErrors.NO_ERROR) Then
            If (Me.oDirectMUA IsNot Nothing) Then
                Me.oDirectMUA.Dispose()
            End If
            Me.oDirectMUA = Nothing
            Me.MAHandleOperationError(Me.currentOperation, CType(error_, Integer), 0)
        End If
    End Sub

    ''' <summary>
    ''' Runs once per started agent; the exit code is carried to WndProc.
    ''' </summary>
    Private Sub oDirectMUA_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles oDirectMUA.Exited
        ' Exited is raised off the window thread, so the exit code is posted to this window and
        ' all end-of-operation handling runs on the window thread.
        ' Linux keeps only the low byte of an exit code; the agent's codes are 0 and 50001 to
        ' 50006, whose high bits are &HC300.
        Dim m As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(Me.Hwnd, util.UWM_MA_EXITED, New IntPtr(If(oDirectMUA.ExitCode > 0 AndAlso oDirectMUA.ExitCode < 256, oDirectMUA.ExitCode Or &HC300, oDirectMUA.ExitCode)), System.IntPtr.Zero)
        ' For example, an exit code of 81 becomes 81 Or &HC300, which is 50001, while 0 and codes
        ' of 256 or more pass through unchanged.
        MessageWindow.PostMessage(m)
    End Sub
#End Region

#Region "POP"
    ''' <summary>
    ''' Name of the account whose POP job runs now. It labels the POP connection, progress and error
    ''' events.
    ''' </summary>
    Private crtReceiveAccountName As String
    ''' <summary>
    ''' Counts POP jobs started in the current run and is compared against the number of active
    ''' accounts by CheckIfReceiveIsComplete.
    ''' </summary>
    Private crtReceiveAccountNr As Integer
    Private isManuallyCanceledReceive As Boolean = False
    Private Sub ReceiveMessagesFromAccount(ByVal sAccountEmailAddress As String)
        Me.crtReceiveAccountNr += 1 ' variable that returns the no of Pop3 accounts that recived messages.If all accounts have recived messages, it returns the complete receive message
        ' The account must still exist, because its name is read without a null check.
        Me.crtReceiveAccountName = accounts.ReturnAccountBasedOnEmailAddress(sAccountEmailAddress).sAccountName
        ' POP uses mode 1 with every other field "0"; the agent needs only the account address.
        Dim sProcessArguments As String = String.Format("{0} {1} {2} {3} {4} {5} {6}", CType(Me.Hwnd, Integer).ToString(), 1, "0", sAccountEmailAddress, "0", "0", "0")
        Me.StartMailAgent(sProcessArguments)
    End Sub
#End Region

#Region "SMTP"
    Private Sub SMTPHandleErrors(ByVal operation As MailOperation, ByVal eError As util.eMailClientErrors)
        Dim Account As Account = accounts.ReturnAccountBasedOnEmailAddress(operation.sAccountMailAddress)
        If (Account Is Nothing) Then
            Exit Sub
        Else
            RaiseEvent SMTPError(Account.sAccountName, eError, Me.iSentMessages, Me.iTotalMessagesToSend)
        End If


    End Sub
    ''' <summary>
    ''' IMAP accounts with valid default folders get SEND_IMAP_MESSAGE, which later copies the sent
    ''' message into Sent. Any other message is sent as SEND_LOCAL_MESSAGE. The function returns
    ''' True once the job is queued.
    ''' </summary>
    Private Function PostSendMessageOperation(ByVal oMailMessage As MailMessage) As Boolean
        Dim Account As Account = accounts.ReturnAccountBasedOnEmailAddress(oMailMessage.sCurrentAccountMailAddress)
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.SMTP, CType(IIf(oMailMessage.imapMessage AndAlso Me.AreDefaultFoldersValid(Account), util.eSMTPOperations.SEND_IMAP_MESSAGE, util.eSMTPOperations.SEND_LOCAL_MESSAGE), util.eSMTPOperations), Account.sEmailAddress, oMailMessage, Nothing, Nothing, False), Me)
        Return True
    End Function
    ''' <summary>
    ''' A single send counts as a batch of one, so the first send-complete message reports
    ''' completion.
    ''' </summary>
    Public Function SendEmailMessage(ByVal oMailMessage As MailMessage) As Boolean
        Me.iTotalMessagesToSend = 1
        Me.iCurrentMessageToSend = 0
        Me.iSentMessages = 0
        Return Me.PostSendMessageOperation(oMailMessage)
    End Function

    ' The method sends all mail from the outbox one by one.It posts multiple operations on the queue.At the end of each operation for sending one mail, the windowproc mailclient recieves UWM_MA_SMTP_SEND_COMPLETE and performs further actions.
    Public Function SendAllEmailMessages() As Boolean
        ' Works from a snapshot of the outbox, so sent messages that WndProc later removes from
        ' the outbox do not change this loop.
        Dim oSelectListofMessages As List(Of MailMessage) = New List(Of MailMessage)()
        Me.iTotalMessagesToSend = 0
        Me.iCurrentMessageToSend = 0
        Me.iSentMessages = 0

        If Not Me.folders.Outbox Is Nothing AndAlso Me.folders.Outbox.messages.Count > 0 Then
            oSelectListofMessages.AddRange(Me.folders.Outbox.messages)
        End If

        For Each mail As MailMessage In oSelectListofMessages
            For Each account As Account In accounts.Items
                ' Only messages whose account has SMTP active are queued and counted. Others stay
                ' in the outbox and do not raise the expected total.
                If mail.sCurrentAccountMailAddress = account.sEmailAddress AndAlso account.oSMTPSettings.bActive Then
                    Me.iTotalMessagesToSend += 1
                    Me.PostSendMessageOperation(mail)
                End If
            Next
        Next
        Return True
    End Function

#End Region

#Region "Local Operations"
    ' The method performes the current selected local operation
    Public Sub PerformLOCALOperation(ByVal operation As MailOperation)
        ' Builds and launches the agent command for a local job, which uses mode 3 with the
        ' account field "0".
        Dim localOperation As util.eLOCALOperations = CType([Enum].Parse(GetType(util.eLOCALOperations), operation.subEmailOperation, True), util.eLOCALOperations)
        Select Case localOperation
            Case util.eLOCALOperations.CONVERT_MESSAGES
                ' Conversion runs on a thread in this process and never starts the agent. It ends
                ' through the conversion messages in WndProc.
                Me.ConvertAllLocalMessagesFormXPMLToEML()
                Exit Sub
            Case util.eLOCALOperations.ENCODE_MESSAGE, util.eLOCALOperations.DECODE_MESSAGE, util.eLOCALOperations.SAVE_ATTACHMENT, util.eLOCALOperations.SAVE_ALL_ATTACHMENTS

                ' Only these four local operations raise a started event. Other local operations
                ' go to the agent without one.
                RaiseEvent LOCALOperationStarted(localOperation)

        End Select
        Dim currentMessageId As String = "0"
        If Not operation.oMailMessage Is Nothing Then
            currentMessageId = operation.oMailMessage.messageID
        End If
        Dim sProcessArguments As String = String.Format("{0} {1} {2} {3} {4} {5} {6}", CType(Me.Hwnd, Integer).ToString(), 3, CType(localOperation, Integer), "0", currentMessageId, operation.sMessagePartID_or_sMailBoxName2, operation.sMailBoxName)

        Me.StartMailAgent(sProcessArguments)
    End Sub

#End Region
#Region "SMTP"
    ' The Send operation method sends a SMTP operation to the MailAgent.The background thread reads the message from the queue and sets the current account to the sending account
    Public Sub SendEmailMessage(ByVal accountEmailAddress As String, ByVal mail As MailMessage, ByVal SMTPOperation As util.eSMTPOperations)
        ' Called with the original, unquoted job fields. Mode 0 is used with the part and mailbox
        ' fields "0", since only the account and message ID matter for sending.
        Dim Account As Account = accounts.ReturnAccountBasedOnEmailAddress(accountEmailAddress)
        Dim currentMessageId As String = "0"
        If (Not mail Is Nothing) Then
            currentMessageId = mail.messageID
        End If


        Dim sProcessArguments As String = String.Format("{0} {1} {2} {3} {4} {5} {6}", CType(Me.Hwnd, Integer).ToString(), 0, CType((SMTPOperation), Integer), accountEmailAddress, currentMessageId, "0", "0")
        Me.StartMailAgent(sProcessArguments)
    End Sub
#End Region

#Region "Error Generated Events"
    ''' <summary>
    ''' Agent results arrive on this queue, and DataOnQueueChanged drains it.
    ''' </summary>
    Private WithEvents oMAP2PMessageQueue As P2PMessageQueue
    Public Sub HandleOutOfMemoryError()
        RaiseEvent OnOutOfMemoryException()
    End Sub
#End Region


    ''' <summary>
    ''' The job now in progress. It is set before the agent starts and cleared by the ended and
    ''' error paths. WndProc, ProcessMessage and MessageInfoToMessage all read it.
    ''' </summary>
    Public currentOperation As MailOperation

    Private sOriginalDeviceName As String = ""
    Private iSentMessages As Integer = 0
    Private iCurrentMessageToSend As Integer = 0
    ''' <summary>
    ''' Expected number of messages in the current send batch, compared with iCurrentMessageToSend
    ''' to decide when SMTPSendCompleted fires.
    ''' </summary>
    Public iTotalMessagesToSend As Integer = 0

    Public Sub ShowClientBusy()
        RaiseEvent ShowBusyMessage()
    End Sub


#Region "Properties"

    Public Sub New(ByVal sAccountsSettingsAndDataPath As String, ByVal sEmailNameCounterFile As String, ByVal PopFoldersAliasNames() As String, ByVal sLocalizedDefaultWord As String, ByVal sLocalizedPOPWord As String, ByVal sLocalizedIMAPWord As String, ByVal iImapDataLife As Integer, ByVal sRootDir As String)
        ' The constructor loads account settings, stamps the localized words onto each account and
        ' prepares the root folder and database. It then builds the folder tree with this window's
        ' handle, opens the agent result queue and creates the local buffer.
        Me.iIMAPDataLifeInMinutes = iImapDataLife


        ' Window messages are registered after settings load and before the folder tree is built.
        Me.oAccountsSettingsAndData = DirectMailClient.Email.Tools.Settings.FromFile(sAccountsSettingsAndDataPath)
        ' Register window message
        util.RegisterCustomWindowsMessages()

        ' Load  settings
        If (Not Me.oAccountsSettingsAndData Is Nothing) Then
            Me.oAccountsSettingsAndData.SetXMLFile(sAccountsSettingsAndDataPath)
            If ((Not Me.oAccountsSettingsAndData.Accounts Is Nothing)) Then
                If (Me.oAccountsSettingsAndData.Accounts.Items.Count > 0) Then
                    For Each oAccount As Account In Me.oAccountsSettingsAndData.Accounts.Items
                        oAccount.sDefaultWord = sLocalizedDefaultWord
                        oAccount.sIMAPWord = sLocalizedIMAPWord
                        oAccount.sPOPWord = sLocalizedPOPWord
                    Next
                End If

            End If

        End If

        Me.rootDirectory = sRootDir
        ' If the root folder cannot be created, the constructor returns before the database,
        ' folders and queues are set up.
        If (Not Directory.Exists(sRootDir)) Then
            Try
                Directory.CreateDirectory(sRootDir)
            Catch ex As Exception
                Exit Sub
            End Try

        End If

        ' The database handler is pointed at the same root before LoadDatabase runs.
        PECDBHandler.Instance.RootDirectory = Me.rootDirectory

        Me.LoadDatabase()

        Me.folders = New MailFolders(Me.rootDirectory, Me.iIMAPDataLifeInMinutes, PopFoldersAliasNames, Me.Hwnd)

        ' Opens the named point-to-point queue that carries the agent's results, sized with 1024 *
        ' 128 = 131072 as its message length.
        Me.oMAP2PMessageQueue = New P2PMessageQueue(True, "maP2PDQ", 1024 * 128, 1)

        Me.messagesQueue = New Queue(Of OpenNETCF.WindowsCE.Messaging.Message)
    End Sub
    Private oAccountsSettingsAndData As Settings

    'This method checks for Database. If Database is not present creates a new Databse and DataTable.
    Public Function LoadDatabase() As Boolean
        ' A missing database is created and an existing one is verified and repaired if needed.
        ' After a repair, loading proceeds regardless. Returns False only when creating or loading
        ' fails, and duplicate rows are removed once the data is loaded.
        If (Not PECDBHandler.Instance.DatabaseExists) Then
            If (Not PECDBHandler.Instance.CreateDatabase) Then
                ' create database failed
                Return False
            End If
        Else
            If (Not PECDBHandler.Instance.VerifyDatabase) Then
                PECDBHandler.Instance.RepairDatabase()
            End If
        End If

        If (Not PECDBHandler.Instance.PopulateDataSetFromDatabase(False)) Then
            ' populate dataset from database failed
            Return False
        End If
        PECDBHandler.Instance.RemoveDuplicateEntriesFromTable()
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when the settings file failed to load. Every account lookup in this class
    ''' goes through this property.
    ''' </summary>
    Public ReadOnly Property accounts() As Accounts
        Get
            If (Not Me.oAccountsSettingsAndData Is Nothing) Then
                Return Me.oAccountsSettingsAndData.Accounts
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property Settings() As Settings
        Get
            Return Me.oAccountsSettingsAndData
        End Get
    End Property
#End Region

#Region "New Email"

    ''' <summary>
    ''' False when there is no outbox; otherwise it returns whatever the outbox add reports.
    ''' </summary>
    Public Function SaveNewMail(ByVal oMailMessage As MailMessage) As Boolean
        Dim bSuccess As Boolean = False
        If (Me.folders.Outbox Is Nothing) Then
            Return bSuccess
        End If
        bSuccess = Me.folders.Outbox.AddMailMessage(oMailMessage, True, Me, True)
        Return bSuccess
    End Function

    Public Function NewDraftMail(ByVal oMailMessage As MailMessage) As Boolean
        Dim bSuccess As Boolean = False
        ' An unknown sender address falls back to the default account for the IMAP copy.
        Dim Account As Account = Me.accounts.ReturnAccountBasedOnEmailAddress(oMailMessage.sCurrentAccountMailAddress)
        If (Account Is Nothing) Then
            Account = Me.accounts.DefaultAccount
        End If
        Dim isOldImapFlag As Boolean = oMailMessage.imapMessage 'Retaining the old flag value
        ' Clearing the flag makes the first save land in the local Drafts folder. The original
        ' value decides afterwards whether an IMAP copy is attempted.
        oMailMessage.imapMessage = False 'Exlicitly setting imap flag to false to save draft to local first

        'Saving to local folder
        bSuccess = Me.folders.Drafts.AddMailMessage(oMailMessage, True, Me, True)

        'Saving to IMAP folder if imap message and if internet is available at the time and when the folders are initialized.
        If (isOldImapFlag) Then
            ' The IMAP copy is made only when online and when the account's Drafts folder exists.
            ' When offline, listeners are told the draft was kept locally only. The return value
            ' reflects only the local save.
            If (util.HasInternetConnection) Then
                If Me.folders.Drafts(Account) IsNot Nothing Then
                    Me.folders.Drafts(Account).AddMailMessage(oMailMessage, True, Me, True)
                End If
            Else
                RaiseEvent LOCALMessageSavedToLocalDraft()
            End If
        End If
        Return bSuccess
    End Function

#End Region

#Region "Sort Mailbox Events"

    ''' <summary>
    ''' Relays the folder tree's loaded event to clients of this class.
    ''' </summary>
    Private Sub folders_IMAPFoldersLoaded(ByVal oAccount As Account) Handles folders.IMAPFoldersLoaded
        RaiseEvent IMAPMailboxesReceived(oAccount)
    End Sub
    ''' <summary>
    ''' The folder tree asks for a folder list, and a list-mailboxes job is queued for that account.
    ''' </summary>
    Private Sub Folders_RetrieveMailboxesList(ByVal oAccount As Account) Handles folders.RetrieveMailboxesList
        Me.ListMailboxes(oAccount)
    End Sub


#End Region
    ''' <summary>
    ''' Buffer between the queue's change event and the window thread, guarded by SyncLock on
    ''' itself.
    ''' </summary>
    Private messagesQueue As Queue(Of OpenNETCF.WindowsCE.Messaging.Message)

    ''' <summary>
    ''' Drains every available result, waiting up to 10 ms per receive, until a receive does not
    ''' succeed. Results are buffered only while a job is current; results read with no job are
    ''' discarded. WndProc also calls this directly on agent exit so nothing queued is left behind.
    ''' </summary>
    Private Sub oMAP2PMessageQueue_DataOnQueueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles oMAP2PMessageQueue.DataOnQueueChanged
        Dim syncedMail As Boolean = False
        Try
            Dim result As ReadWriteResult = ReadWriteResult.Success
            Do While (result = ReadWriteResult.Success)

                Dim mesg As New OpenNETCF.WindowsCE.Messaging.Message
                result = Me.oMAP2PMessageQueue.Receive(mesg, 10)
                If Me.currentOperation IsNot Nothing AndAlso mesg IsNot Nothing AndAlso result = ReadWriteResult.Success Then
                    SyncLock Me.messagesQueue

                        syncedMail = True

                        Me.messagesQueue.Enqueue(mesg)
                    End SyncLock
                End If
            Loop


        Catch ex As Exception
            ' An exception ends the draining. Results already buffered are still processed through
            ' the post below.
            Console.Write(ex.Message)
        End Try
        If (syncedMail = True) Then
            ' Processing is handed to the window thread instead of being done here.
            Dim m As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(Me.Hwnd, util.UWM_MA_PROCESS_MESSAGES, System.IntPtr.Zero, System.IntPtr.Zero)
            MessageWindow.PostMessage(m)
        End If

    End Sub
    ''' <summary>
    ''' Each message is dequeued under the lock and processed outside it, so ProcessMessage runs
    ''' without holding the buffer.
    ''' </summary>
    Public Sub ProcessMessagesQueue()
        While (Me.messagesQueue.Count > 0)
            Dim msg As OpenNETCF.WindowsCE.Messaging.Message
            SyncLock Me.messagesQueue
                msg = Me.messagesQueue.Dequeue()
            End SyncLock
            Me.ProcessMessage(msg)
        End While
    End Sub

    ''' <summary>
    ''' Each result is UTF-8 XML. POP jobs send whole MailMessage objects, and other jobs send IMAP
    ''' MessageInfo headers. Any exception ends processing of that one message and is discarded.
    ''' </summary>
    Public Sub ProcessMessage(ByVal msg As OpenNETCF.WindowsCE.Messaging.Message)
        If (msg Is Nothing) Then
            Exit Sub
        End If
        Try


            Dim xmlMessage As String = Encoding.UTF8.GetString(msg.MessageBytes, 0, msg.MessageBytes.Length)

            Dim stringReader As StringReader = New StringReader(xmlMessage)
            Dim xmlReader As XmlTextReader = New XmlTextReader(stringReader)
            ' With no resolver, the reader does not fetch external resources named in the XML.
            xmlReader.XmlResolver = Nothing
            If (Me.currentOperation.currentEmailOperationMode = util.eMailOperationMode.POP) Then
                Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(MailMessage))
                Dim mailObject As Object = xmlSerializer.Deserialize(xmlReader)
                Dim oMailMessage As MailMessage = TryCast(mailObject, MailMessage)
                If (oMailMessage Is Nothing) Then
                    Exit Sub
                Else
                    'Receieving into the Inbox first.
                    If Not folders.Inbox Is Nothing AndAlso Not folders.Inbox.MessageAlreadyAdded(oMailMessage.messageID, 0) Then
                        folders.Inbox.AddMailMessage(oMailMessage, False, Me, False)
                    End If

                End If
            Else
                Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(MessageInfo))
                Dim messageInfoObject As Object = xmlSerializer.Deserialize(xmlReader)
                Dim oMessageInfo As MessageInfo = TryCast(messageInfoObject, MessageInfo)
                If (oMessageInfo Is Nothing) Then
                    Exit Sub
                End If


                ' The job's account and mailbox pick the target folder. currentOperation keeps the
                ' unquoted mailbox name, so the lookup matches the folder's own name.
                Dim Account As Account = Me.accounts.ReturnAccountBasedOnEmailAddress(Me.currentOperation.sAccountMailAddress)
                If (Account Is Nothing) Then Exit Sub
                Dim currentFolder As MailFolder = Me.folders.ReturnFolderBasedOnAccountAndFolderName(Account, Me.currentOperation.sMailBoxName)
                If (currentFolder Is Nothing) Then Exit Sub


                ' A header not yet in the folder is converted and added; a known one updates the
                ' existing entry in place.
                If Not currentFolder.MessageAlreadyAdded(oMessageInfo.Envelope.MessageID, oMessageInfo.SequenceNumber) Then
                    Dim oMailMessage As MailMessage = Me.MessageInfoToMessage(oMessageInfo)
                    If (oMailMessage Is Nothing) Then
                        Exit Sub
                    End If
                    oMailMessage.parentFolder = currentFolder
                    currentFolder.allMessages.Add(oMailMessage)
                Else
                    currentFolder.UpdateMessage(oMessageInfo)
                End If
                ' For the unseen-messages fetch, the stored message is also added to the folder's
                ' filtered list, so the filtered view holds the unseen messages.
                If (CType([Enum].Parse(GetType(util.eIMAPOperations), Me.currentOperation.subEmailOperation, True), util.eIMAPOperations) = util.eIMAPOperations.FETCH_UNSEEN_MESSAGES_INFO) Then
                    Dim Message As MailMessage = currentFolder.ReturnMessageByUID(oMessageInfo.Envelope.MessageID, oMessageInfo.SequenceNumber)
                    If (Message IsNot Nothing) Then
                        currentFolder.filteredMessages.Add(Message)
                    End If
                End If

            End If
            xmlReader.Close()
            stringReader.Close()

        Catch MsgProcessException As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds a MailMessage from an IMAP header for the current job's folder. Returns Nothing when
    ''' the account or folder cannot be found.
    ''' </summary>
    Public Function MessageInfoToMessage(ByVal oMessageInfo As MessageInfo) As MailMessage
        If (oMessageInfo Is Nothing) Then
            Return Nothing
        End If
        Dim oImapMessageInfo As MessageInfo = oMessageInfo

        Dim Account As Account = Me.accounts.ReturnAccountBasedOnEmailAddress(Me.currentOperation.sAccountMailAddress)
        If (Account Is Nothing) Then
            Exit Function
        End If
        Dim currentFolder As MailFolder = Me.folders.ReturnFolderBasedOnAccountAndFolderName(Account, Me.currentOperation.sMailBoxName)
        If (currentFolder Is Nothing) Then
            Exit Function
        End If
        Dim mailMsg As New MailMessage

        ' Any attachment list, even an empty one, marks the message as having attachments.
        If (Not oImapMessageInfo.Attachements Is Nothing) Then
            mailMsg.hasAttachments = True
        End If
        ' Address fields are copied as text only when present; absent ones keep the MailMessage
        ' defaults.
        If (Not oImapMessageInfo.Envelope.ReplyTo Is Nothing) Then
            mailMsg.replyTo = oImapMessageInfo.Envelope.ReplyTo.ToString()
        End If
        If (Not oImapMessageInfo.Envelope.Sender Is Nothing) Then
            mailMsg.sender = oImapMessageInfo.Envelope.Sender.ToString()
        End If
        If (Not oImapMessageInfo.Envelope.From Is Nothing) Then
            mailMsg.from = oImapMessageInfo.Envelope.From.ToString()
        End If
        If (Not oImapMessageInfo.Envelope.BCC Is Nothing) Then
            mailMsg.bcc = oImapMessageInfo.Envelope.BCC.ToString()
        End If
        If (Not oImapMessageInfo.Envelope.CC Is Nothing) Then
            mailMsg.cc = oImapMessageInfo.Envelope.CC.ToString()
        End If
        If (Not oImapMessageInfo.Envelope.To Is Nothing) Then
            mailMsg.toField = oImapMessageInfo.Envelope.To.ToString()
        End If

        mailMsg.dateMsg = util.ParseEmailDateString(oImapMessageInfo.Envelope.Date)
        mailMsg.folderID = currentFolder.folderID
        mailMsg.sCurrentAccountMailAddress = currentOperation.sAccountMailAddress
        ' The IMAP flags are applied to the message through util.ProcessMessageFlags.
        util.ProcessMessageFlags(oImapMessageInfo.Flags, mailMsg)

        mailMsg.imapMessage = True

        ' Sequence number and message ID together identify the message, as in MessageAlreadyAdded
        ' and ReturnMessageByUID.
        mailMsg.sequenceNumber = oImapMessageInfo.SequenceNumber

        mailMsg.messageID = oImapMessageInfo.Envelope.MessageID
        mailMsg.sizeInBytes = oImapMessageInfo.Size
        mailMsg.subject = oImapMessageInfo.Envelope.Subject
        oImapMessageInfo = Nothing
        Return mailMsg

    End Function

#Region "local"

    Public Event LOCALConversionStarted()
    Public Event LOCALConversionError()
    Public Event LOCALConversionProgress(ByVal messageNo As Integer, ByVal messageCount As Integer)
    Public Event LOCALConversionComplete(ByVal totalConvertedMessages As Integer, ByVal numberOfInvalidMessages As Integer)

    Public Sub ConvertAllLocalMessagesFormXPMLToEML()
        ' The in-agent flag is set here although no agent runs, so the job counts as busy until
        ' the conversion messages arrive.
        If (Me.currentOperation IsNot Nothing) Then
            Me.currentOperation.bProcessingInMA = True
        End If
        Dim fold = folders
        ' The folder tree's conversion runs on a background thread, which does not keep the
        ' process alive on exit.
        convertThread = New Thread(AddressOf fold.ConvertLocalMessages)
        convertThread.IsBackground = True
        convertThread.Start()

    End Sub

    ''' <summary>
    ''' Starts a dequeued job. The agent receives a prepared copy with placeholders and quotes,
    ''' while currentOperation keeps the original, whose plain names ProcessMessage and the ended
    ''' handlers use to find folders.
    ''' </summary>
    Private Sub emailOperationsQueue_PerformOperation(ByVal emailOperation As MailOperation) Handles emailOperationsQueue.PerformOperation
        If Not emailOperation.bSilentOperation Then
            RaiseEvent StartBrailleBusy()
        End If
        Dim operationToBePerformed As New MailOperation(emailOperation.currentEmailOperationMode, emailOperation.subEmailOperation, emailOperation.sAccountMailAddress, emailOperation.oMailMessage, emailOperation.sMessagePartID_or_sMailBoxName2, emailOperation.sMailBoxName, emailOperation.bSilentOperation)

        With operationToBePerformed

            ' Empty fields become "0" so the seven space-separated arguments keep their positions.
            If (String.IsNullOrEmpty(.sAccountMailAddress)) Then
                .sAccountMailAddress = "0"
            End If
            If (String.IsNullOrEmpty(.sMailBoxName)) Then
                .sMailBoxName = "0"
            Else
                ' Quoting keeps names with spaces together. For example, Sent Items becomes "Sent
                ' Items" as a single argument, while an empty name becomes 0.
                .sMailBoxName = """" + .sMailBoxName + """"
            End If
            If (String.IsNullOrEmpty(.sMessagePartID_or_sMailBoxName2)) Then
                .sMessagePartID_or_sMailBoxName2 = "0"
            Else
                .sMessagePartID_or_sMailBoxName2 = """" + .sMessagePartID_or_sMailBoxName2 + """"
            End If

        End With


        ' Set before dispatch because StartMailAgent and every later message handler read the
        ' current job.
        Me.currentOperation = emailOperation


        With emailOperation
            Select Case .currentEmailOperationMode
                Case util.eMailOperationMode.IMAP
                    Me.PerformIMAPOperation(operationToBePerformed)
                Case util.eMailOperationMode.POP

                    ' POP and SMTP take their fields from the original job, not the quoted copy.
                    Me.ReceiveMessagesFromAccount(.sAccountMailAddress)
                Case util.eMailOperationMode.SMTP
                    Dim SMTPOperation As util.eSMTPOperations = CType([Enum].Parse(GetType(util.eSMTPOperations), .subEmailOperation, True), util.eSMTPOperations)
                    Me.SendEmailMessage(.sAccountMailAddress, .oMailMessage, SMTPOperation)
                Case util.eMailOperationMode.LOCAL
                    Me.PerformLOCALOperation(operationToBePerformed)
            End Select
        End With
    End Sub

    Private Sub emailOperationsQueue_StopOperation() Handles emailOperationsQueue.StopCurrentOperation
        ' Send posted message to MailAgent that operation must be stopped
        If (Not Me.oDirectMUA Is Nothing) Then
            ' Only sent while an agent process exists. The request goes to the agent's own window
            ' and SendMessage waits until it has been handled.
            Dim m As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(Me.serverHwnd, util.UWM_MA_OPERATION_STOP, System.IntPtr.Zero, System.IntPtr.Zero)
            MessageWindow.SendMessage(m)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Non-Nothing from StartMailAgent until the exit message or a start failure clears it. The POP
    ''' error path checks it to see whether an exit message is still to come.
    ''' </summary>
    Public WithEvents oDirectMUA As Process

#Region "Attachments"
    Public Function SaveAttachment(ByVal message As MailMessage, ByVal attachmentNumber As Integer, ByVal folderName As String) As Boolean
        ' The attachment number travels in the part slot and the target folder in the mailbox
        ' slot. With no account, the agent gets "0" in the account field.
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.LOCAL, util.eLOCALOperations.SAVE_ATTACHMENT, Nothing, message, attachmentNumber.ToString(), folderName, False), Me)

        ' True means queued, not saved. The outcome arrives later as LOCALOperationEnded or
        ' LOCALError.
        Return True 'Returning True after  queuing the operation
    End Function
    Public Function SaveAllAttachments(ByVal message As MailMessage, ByVal folderName As String) As Boolean
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.LOCAL, util.eLOCALOperations.SAVE_ALL_ATTACHMENTS, Nothing, message, Nothing, folderName, False), Me)

        Return True 'Returning True after  queuing the operation
    End Function
#End Region

    Public Function EncodeMessage(ByVal oMailMessage As MailMessage, ByVal folderName As String) As Boolean
        ' The message is written to the temporary folder before queuing. If that write fails,
        ' nothing is queued and False is returned.
        If (Not oMailMessage.SaveToTempXML(Me.rootDirectory + "Temporary\")) Then
            Return False
        End If

        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.LOCAL, util.eLOCALOperations.ENCODE_MESSAGE, oMailMessage.sCurrentAccountMailAddress, oMailMessage, Nothing, folderName, False), Me)

        Return True
    End Function

    Public Function DecodeMessage(ByVal oMailMessage As MailMessage, ByVal folder As MailFolder) As Boolean
        If (Not oMailMessage.SaveToTempXML(Me.rootDirectory + "Temporary\")) Then
            Return False
        End If
        Dim currentAccount As String = oMailMessage.sCurrentAccountMailAddress
        ' Messages in local folders are decoded without an account, which reaches the agent as
        ' "0".
        If (folder.type = util.FolderType.LOCAL) Then
            currentAccount = Nothing
        End If
        Me.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.LOCAL, util.eLOCALOperations.DECODE_MESSAGE, currentAccount, oMailMessage, Nothing, folder.name, False), Me)

        Return True
    End Function
End Class

' Connects the main mail form to the mail client's events for IMAP operations, local conversion,
' busy indication and attachments, and handles the menu commands for folder reloads, search and
' replies. When an IMAP operation starts, the form shows a localized wait message. When one ends,
' the form selects a folder, advances to the next message or focuses the message list, then
' refreshes the current message display. A timer polls focus to track whether the app is active.
' Only while it is active does the timer periodically enqueue new-mail checks and run the next
' queued operation when none is in progress. Search filters the selected folder in place and
' switches it to filter mode only when matches exist.
Imports DirectMailClient
Imports DirectMailClient.MailClient
Imports DirectMailClient.Email.Tools.Account
Imports DirectMailClient.PecEmail
Imports DirectMailClient.util
Imports Pronto.StandardDialogs
Imports Pronto.StandardDialogs.MsgBox
Imports Pronto.Controls
Imports Pronto.Tools.ProntoFeedback

Imports System.Text

Partial Public Class frmDirectEmailClient
    Inherits System.Windows.Forms.Form

    Public Enum CurrentOperation
        None
        ReceivePOP
        SendSMTP
    End Enum
    Private Enum FocusedContext
        None
        FoldersList
        EmailMessage
    End Enum
    'EC Business vars

    'Other app variables


    'Private events
    Private Sub formViewEmail_OnSaveAttachment(ByVal oAttachment As MailAttachment, ByVal sFileWithPath As String) Handles formViewEmail.OnSaveAttachment
        ' bIsFolder becomes True only when the path does not end with a backslash; then the path
        ' is kept as given, otherwise the attachment's own file name is appended below.
        Dim bIsFolder As Boolean = False
        Dim sDestinationFolder As String = ""

        If sFileWithPath.EndsWith("\") Then
            sDestinationFolder = sFileWithPath
        Else
            bIsFolder = True
            ' Example: "C:\Docs\a.txt" keeps everything through the last backslash, giving the
            ' folder "C:\Docs\".
            sDestinationFolder = sFileWithPath.Substring(0, sFileWithPath.LastIndexOf("\") + 1)
        End If

        ' Example: a path of "C:\Docs\" with an attachment named report.pdf becomes
        ' "C:\Docs\report.pdf".
        If Not bIsFolder Then sFileWithPath = sDestinationFolder & oAttachment.FileName

        ' Free space on the destination must be strictly greater than the attachment size; equal
        ' or less goes straight to the error message. SizeInBytes is widened to Long for the
        ' comparison.
        If Pronto.Tools.Memory.GetFreeDiskSpace(sDestinationFolder) > CType(oAttachment.SizeInBytes, Long) Then
            ' Any exception raised in this block is reported with the same error text used when
            ' there is too little disk space.
            Try
                StartBrailleBusy()
                StopBrailleBusy()
                MsgBox.ShowMessage(localization.msg_FileSaved, localization.msg_FileSaved, MsgBox.enMessageType.hint)
            Catch ex As Exception
                MsgBox.ShowMessage(localization.msg_ErrorIn & " " & localization.msg_SaveAttachment, localization.msg_ErrorIn & " " & localization.msg_SaveAttachment, MsgBox.enMessageType.[error])
            End Try
        Else
            MsgBox.ShowMessage(localization.msg_ErrorIn & " " & localization.msg_SaveAttachment, localization.msg_ErrorIn & " " & localization.msg_SaveAttachment, MsgBox.enMessageType.[error])
        End If
    End Sub
    Private Sub oMailClient_IMAPMailboxesReceived(ByVal oAccount As Email.Tools.Account) Handles oMailClient.IMAPMailboxesReceived
        bShowStatusBox = False

        Dim oFolder As MailFolder = Nothing

        UpdateListOfIMAPFoldersForAccount(oAccount)

        ' When the account's default folders are not valid, the folder-assignment flow runs with
        ' bFirstTimeConfigured True, which also shows the prompt asking the user to set the sent,
        ' draft and deleted folders.
        If Not oMailClient.AreDefaultFoldersValid(oAccount) Then SetFoldersFoldersForDraftsSentDeleletedMessages(oAccount, True)

    End Sub
    Private Sub oMailClient_IMAPOperationEnded(ByVal imapOperation As eIMAPOperations, ByVal mailboxName As String, ByVal oMailMessage As MailMessage, ByVal accountEmail As String) Handles oMailClient.IMAPOperationEnded
        bShowStatusBox = False

        ' Each branch moves the UI on to suit the finished operation; every operation, including
        ' those not listed, ends with DisplayCurrentMessageInfo.
        Select Case imapOperation
            Case eIMAPOperations.CREATE_FOLDER, eIMAPOperations.RENAME_FOLDER
                ' The folder is looked up from the account's email address and the mailbox name,
                ' so the created or renamed folder becomes the selection.
                Dim oFolder As MailFolder = oMailClient.folders.ReturnFolderBasedOnAccountAndFolderName(oMailClient.accounts.ReturnAccountBasedOnEmailAddress(accountEmail), mailboxName)
                SelectFolderFromList(oFolder)

            Case eIMAPOperations.DELETE_MESSAGE, eIMAPOperations.MOVE_MESSAGE
                ' After a delete or move, the next-message menu handler is invoked directly, with
                ' Nothing for sender and arguments, to advance the selection.
                miNextEmail_Click(Nothing, Nothing)

            Case eIMAPOperations.FETCH_EXISTING_MESSAGES_INFO, eIMAPOperations.FETCH_MORE_MESSAGES_INFO, eIMAPOperations.FETCH_FIRST_MESSAGES_INFO
                txtEmailMessages.Focus()

            Case eIMAPOperations.APPEND_TO_FOLDER
                Dim Account As Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnEmailAddress(accountEmail)

                If Not Account Is Nothing Then
                    ' Only an append to the mailbox the user chose as drafts folder triggers the
                    ' cleanup; other appends change nothing here.
                    If Account.oIMAPSettings.sUserSelectedDraftsFolder = mailboxName Then
                        'If the current mailbox is probably the drafts mailbox, remove the message from both the local and the local from the server.
                        Dim oDraftMessage As MailMessage = Nothing
                        ' Matching is by messageID and stops at the first hit; without an appended
                        ' message nothing is searched or removed.
                        If Not oMailMessage Is Nothing Then
                            For Each message As MailMessage In oMailClient.folders.Drafts.messages
                                If message.messageID = oMailMessage.messageID Then
                                    oDraftMessage = message
                                    Exit For
                                End If
                            Next
                        End If


                        ' The shared Drafts folder removes its match through DeleteMailMessage,
                        ' which is given the mail client, while the account's own Drafts list
                        ' below only has the entry taken out of its collection.
                        If Not oDraftMessage Is Nothing Then oMailClient.folders.Drafts.DeleteMailMessage(oDraftMessage, oMailClient)

                        ' Reset so that a match from the shared Drafts folder is removed from the
                        ' account's list only if it is found there too.
                        oDraftMessage = Nothing
                        If Not oMailMessage Is Nothing Then

                            For Each message As MailMessage In oMailClient.folders.Drafts(Account).messages
                                If message.messageID = oMailMessage.messageID Then
                                    oDraftMessage = message
                                    Exit For
                                End If
                            Next
                        End If


                        If Not oDraftMessage Is Nothing Then oMailClient.folders.Drafts(Account).messages.Remove(oDraftMessage)
                    End If
                End If

        End Select

        DisplayCurrentMessageInfo()
    End Sub
    Private Sub oMailClient_OnIMAPOperationStarted(ByVal imapOperation As eIMAPOperations, ByVal mailboxName As String) Handles oMailClient.IMAPOperationStarted
        ' IMAP mailbox names arrive in modified UTF-7; decoding makes names with non-ASCII
        ' characters readable in the wait messages.
        Dim sFolderName = DirectMailClient.util.ConvertModifiedUTF7ToUnicode(mailboxName)
        Dim sWaitMessage As String = localization.msg_PleaseWait

        ' Every message starts with the please-wait text and passes True as the third argument,
        ' while completion and error messages elsewhere in this class pass False.
        Select Case imapOperation
            Case eIMAPOperations.APPEND_TO_FOLDER
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_UploadingMessageInTheDraftsFolder, "", True)
            Case eIMAPOperations.FETCH_MORE_MESSAGES_INFO
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_LoadingMoreMessages & " " & sFolderName, "", True)
            Case eIMAPOperations.FETCH_EXISTING_MESSAGES_INFO, eIMAPOperations.FETCH_FIRST_MESSAGES_INFO
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_DownloadingMessagesListForTheFolder & " " & sFolderName, "", True)
            Case eIMAPOperations.FETCH_COMPLETE_ENCODED_MESSAGE
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_DownloadingMessage, "", True)
            Case eIMAPOperations.LIST_MAILBOXES
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_DownloadingTheImapFoldersList, "", True)
            Case eIMAPOperations.CREATE_FOLDER
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_CreatingIMAPFolder & " " & sFolderName, "", True)
            Case eIMAPOperations.RENAME_FOLDER
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_RenamingIMAPFolder & " " & sFolderName, "", True)
            Case eIMAPOperations.DELETE_FOLDER
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_DeletingIMAPFolder & " " & sFolderName, "", True)
            Case eIMAPOperations.COPY_MESSAGE
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_CopyMessages, "", True)
            Case eIMAPOperations.MOVE_MESSAGE
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_MoveMessages, "", True)
            Case eIMAPOperations.DELETE_MESSAGE
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_DeleteMessages, "", True)
            Case eIMAPOperations.CREATE_DEFAULT_MAILBOXES
                ShowMessageIfAppIsActive(sWaitMessage & " " & localization.msg_CreatingDefaultMailboxes, "", True)
            Case eIMAPOperations.LIST_MAILBOXES
                ShowMessageIfAppIsActive(sWaitMessage, "", True)
        End Select
    End Sub
    Private Sub miReloadFoldersListForCurrentAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miReloadFoldersListForCurrentAccount.Click
        ' Works from the selected folder entry, reading the owning account from its AccountUID;
        ' with no selection or no matching account nothing happens.
        Dim oFolderNameInfo As FolderNameInfo = SelectedMailFolderNameInfo()
        If oFolderNameInfo Is Nothing Then Exit Sub

        Dim oAccount As Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(oFolderNameInfo.AccountUID)
        If oAccount Is Nothing Then Exit Sub
        ' Reloading applies only to IMAP folder entries of accounts whose IMAP settings are
        ' active; other folder types and inactive accounts are ignored.
        If (oFolderNameInfo.Type = DirectMailClient.util.FolderType.imap) AndAlso oAccount.oIMAPSettings.bActive Then
            oMailClient.ListMailboxes(oAccount)
        End If
    End Sub
    Private Sub miReloadMessagesInfoForSelectedFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miReloadMessagesInfoForSelectedFolder.Click
        Dim folder As MailFolder = SelectedMailFolder()
        ' Local folders are skipped, as they have no server to reload from.
        If folder Is Nothing OrElse folder.type = DirectMailClient.util.FolderType.LOCAL Then Exit Sub
        ' A folder with at least one local message goes through FetchExistingMessagesinfo; with
        ' zero it goes through FetchFirstMessagesinfo.
        If folder.LocalMessagesCount > 0 Then
            oMailClient.FetchExistingMessagesinfo(folder)
        Else
            oMailClient.FetchFirstMessagesinfo(folder)
        End If
    End Sub
    ''' <summary>
    ''' Opens the folder-assignment form for an active IMAP account, or creates default mailboxes
    ''' when the account has too few folders; bFirstTimeConfigured adds the prompt asking the user
    ''' to choose folders.
    ''' </summary>
    Private Sub SetFoldersFoldersForDraftsSentDeleletedMessages(ByVal oAccount As Email.Tools.Account, ByVal bFirstTimeConfigured As Boolean)
        If oAccount Is Nothing Then Exit Sub

        If Not oAccount.oIMAPSettings.bActive Then Exit Sub

        Dim IMAPfolders As List(Of MailFolder) = Nothing

        ' TryGetValue leaves IMAPfolders as Nothing when the account UID is not in the dictionary,
        ' which the next check treats like an empty list.
        oMailClient.folders.ImapFoldersDictionary.TryGetValue(oAccount.sAccountUID, IMAPfolders)

        If IMAPfolders Is Nothing OrElse IMAPfolders.Count = 0 Then
            Dim sErrorMessage As String = String.Format("{0} {1}: {2} {3}", oAccount.sAccountName, localization.msg_Account.Trim, localization.msg_OperationNotPermitted.Trim, localization.msg_NoIMAPFoldersAvailableForThisAccount.Trim)
            MsgBox.Show(sErrorMessage, sErrorMessage)
        Else
            ' An account with fewer than four server folders gets CreateDefaultMailboxes instead
            ' of the form; with 3 folders the defaults are created, with 4 or more the form is
            ' filled.
            If IMAPfolders.Count < 4 Then
                oMailClient.CreateDefaultMailboxes(oAccount)
            Else
                ' The form receives both the account's IMAP folders and the local folder list from
                ' PECDBHandler.
                formAdvIMAPSettings.FillFoldersList(IMAPfolders, PECDBHandler.Instance.GetLocalFoldersList, oAccount, bFirstTimeConfigured)
                ' While the app is inactive the form is not shown; its name is added to the
                ' open-forms list instead.
                If IsApplicationActive() Then
                    formAdvIMAPSettings.lstFoldersForInbox.Focus()
                    formAdvIMAPSettings.ShowMe()
                Else
                    AddFormToTheOpenFormsList(formAdvIMAPSettings.Name)
                End If
                If bFirstTimeConfigured Then ShowMessageIfAppIsActive(oAccount.sAccountName & " " & localization.msg_Account & ": " & localization.msg_PleaseSetTheIMAPFoldersWhereToSaveTheSentDraftAndDeletedMessages, oAccount.sAccountName & " " & localization.msg_Account & ": " & localization.msg_PleaseSetTheIMAPFoldersWhereToSaveTheSentDraftAndDeletedMessages, False)
            End If
        End If
    End Sub
    Private Sub formAdvIMAPSettings_FoldersSet(ByVal oAccount As DirectMailClient.Email.Tools.Account, ByVal bDiscard As Boolean) Handles formAdvIMAPSettings.FoldersSet
        With oMailClient
            ' Settings are written to the accounts file only when the choices were not discarded;
            ' in both cases the default account's inbox becomes the current folder.
            If Not bDiscard Then .Settings.Save(DirectMailClient.util.EC_ACCOUNTS_DATA_AND_SETTINGS_FILE_WITH_PATH)

            SwitchToFolder(oMailClient.folders.Inbox(oMailClient.accounts.DefaultAccount))
        End With
    End Sub
    Private Sub formAccounts_ShowAdvancedIMAPSettings(ByVal oAccount As Email.Tools.Account) Handles formAccounts.ShowAdvancedIMAPSettings
        SetFoldersFoldersForDraftsSentDeleletedMessages(oAccount, False)
    End Sub
    Private Sub VerifyAccountsForAutomaticUpdate()

        ' Each call adds one tick per eligible account; an account is due when its tick count
        ' reaches iCheckForNewMessagesMinutesInterval, and the count then restarts. Example: an
        ' interval of 3 enqueues on the 3rd, 6th and 9th call.
        For Each oAccount As Email.Tools.Account In oMailClient.accounts.Items
            If (oAccount.oIMAPSettings.bActive Or oAccount.oPOPSettings.bActive) Then
                ' Accounts with checking disabled, or with an interval of zero or less, never
                ' accumulate ticks.
                If oAccount.bCheckForNewMessages AndAlso oAccount.iCheckForNewMessagesMinutesInterval > 0 Then
                    oAccount.iTickCount += 1
                    If oAccount.iCheckForNewMessagesMinutesInterval <= oAccount.iTickCount Then
                        oAccount.iTickCount = 0
                        ' When both IMAP and POP are active, IMAP takes precedence and a mailbox
                        ' listing is queued; otherwise a POP operation is queued.
                        If oAccount.oIMAPSettings.bActive Then
                            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(DirectMailClient.util.eMailOperationMode.IMAP, DirectMailClient.util.eIMAPOperations.LIST_MAILBOXES, oAccount.sEmailAddress, Nothing, Nothing, Nothing, True), oMailClient)
                        Else
                            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(DirectMailClient.util.eMailOperationMode.POP, Nothing, oAccount.sEmailAddress, Nothing, Nothing, Nothing, True), oMailClient)
                        End If
                    End If
                End If
            End If
        Next
    End Sub
    Private Sub oMailClient_LOCALConversionError() Handles oMailClient.LOCALConversionError
        ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
    End Sub
    Private Sub oMailClient_LOCALConversionProgress(ByVal messageNo As Integer, ByVal messageCount As Integer) Handles oMailClient.LOCALConversionProgress
        ' Example: message 3 of 10 reads as 3, msg_Of, 10, msg_Converting, joined by spaces.
        Dim sMessage As String = String.Format("{0} {1} {2} {3}", messageNo, localization.msg_Of, messageCount, localization.msg_Converting)
        ShowMessageIfAppIsActive(sMessage, "", True)
    End Sub
    Private Sub oMailClient_LOCALConversionStarted() Handles oMailClient.LOCALConversionStarted
        ShowMessageIfAppIsActive(localization.msg_Converting, "", True)
    End Sub
    Private Sub oMailClient_LOCALConversionComplete(ByVal totalConvertedMessages As Integer, ByVal numberOfInvalidMessages As Integer) Handles oMailClient.LOCALConversionComplete
        Dim sMessage As String = String.Format("{0} {1} {2}", localization.msg_OperationCompleted, totalConvertedMessages, localization.msg_Converted)
        ' The invalid-message note is added only when at least one was found; example: 10
        ' converted and 2 invalid appends ", 2" and the deleted notice.
        If numberOfInvalidMessages > 0 Then sMessage &= ", " & numberOfInvalidMessages & " " & localization.msg_NCorruptedMessagesWereFoundAndWereDeleted

        ' Local folders are reloaded and relisted before the completion message, so the list
        ' already reflects the conversion when the user hears it.
        oMailClient.folders.LoadLocalFolders()
        ListLocalEmailFolders()
        ShowMessageIfAppIsActive(sMessage, sMessage, False)
    End Sub
    Private Sub ShowOutOfMemoryError()
        Dim myStringBuilder As New StringBuilder
        myStringBuilder.Append(localization.msg_OperationFailed)
        myStringBuilder.Append(" ")
        myStringBuilder.Append(localization.msg_NotEnoughAvailableMemory)

        ' The same text is passed for both outputs.
        ShowMessageIfAppIsActive(myStringBuilder.ToString, myStringBuilder.ToString, False)

    End Sub
    Private Sub oMailClient_OutOfMemoryException() Handles oMailClient.OnOutOfMemoryException
        ShowOutOfMemoryError()
    End Sub
    'Private Methods
    Private Function IsFocused(ByVal lookAtMe As Control) As Boolean
        ' Only the control itself and its direct children are checked; a focused control nested
        ' deeper does not count.
        If lookAtMe.Focused Then Return True
        For Each thisControl As Control In lookAtMe.Controls
            If thisControl.Focused Then Return True
        Next
        Return False
    End Function
    Private Sub StartBrailleBusy()
        ' The indicator is skipped only when the status box is visible and the indicator is
        ' already running; otherwise speech is silenced and the indicator started with the
        ' please-wait text.
        If Not bStatusBoxIsVisible Or Not Pronto.Braille.Busy.Running Then
            Pronto.Audio.ShutUp()
            Pronto.Braille.Busy.Start(localization.msg_PleaseWait)
        End If
    End Sub
    Private Sub StopBrailleBusy()
        ' Guarded by Running, so calling this with no indicator running does nothing.
        If Pronto.Braille.Busy.Running Then Pronto.Braille.Busy.Stop()
    End Sub

    Private Sub tOperation_Tick(sender As Object, e As EventArgs) Handles tOperation.Tick
        If oMailClient Is Nothing Then Exit Sub

        ' Focus is polled on every tick, but SetApplicationActiveStatus is called only when the
        ' state changes.
        If IsFocused(Me) Then
            If Not bMainFormIsActive Then
                SetApplicationActiveStatus(True)
            End If
        Else
            If bMainFormIsActive Then
                SetApplicationActiveStatus(False)

            End If
        End If

        ' While the app is inactive nothing below runs, so no automatic checks or queued
        ' operations start.
        If IsApplicationActive() Then

            iMinCnt += 1
            ' Every 200th active tick the accounts are checked for automatic updates; inactive
            ' ticks are not counted.
            If iMinCnt = 200 Then

                VerifyAccountsForAutomaticUpdate()

                iMinCnt = 0
            End If


            ' Queued operations run one at a time: the next starts only when there is no current
            ' operation and oDirectMUA is Nothing.
            If oMailClient.currentOperation Is Nothing AndAlso oMailClient.oDirectMUA Is Nothing Then

                oMailClient.emailOperationsQueue.RunNextOperation(oMailClient)
            End If
        End If

    End Sub

    Private Sub miInbox_Click(sender As Object, e As EventArgs) Handles miInbox.Click
        ' Does nothing until the mail client and its folders exist.
        If Not oMailClient Is Nothing Then
            If Not oMailClient.folders Is Nothing Then
                SwitchToFolder(oMailClient.folders.Inbox)
            End If
        End If


    End Sub

    Private Sub miOutbox_Click(sender As Object, e As EventArgs) Handles miOutbox.Click
        If Not oMailClient Is Nothing Then
            If Not oMailClient.folders Is Nothing Then
                SwitchToFolder(oMailClient.folders.Outbox)
            End If
        End If

    End Sub
    Private Sub oMailClient_MessageSavedToLocalDraft() Handles oMailClient.LOCALMessageSavedToLocalDraft
        ' The busy indicator is stopped before the notice that the message was kept in the local
        ' drafts folder.
        StopBrailleBusy()
        Dim sMessage As String = localization.msg_OperationFailed.TrimEnd() & " " & localization.msg_NoInternetConnectionAvailable & " " & localization.msg_MessageWasSavedInTheLocalDraftsFolder
        ShowMessageIfAppIsActive(sMessage, sMessage, False)
    End Sub

    Private Sub oMailClient_StartBrailleBusy() Handles oMailClient.StartBrailleBusy
        StartBrailleBusy()
    End Sub

    Private Sub oMailClient_StopBrailleBusy() Handles oMailClient.StopBrailleBusy
        StopBrailleBusy()
    End Sub

    Private Sub oMailClient_LOCALOperationStarted(ByVal localOperation As DirectMailClient.util.eLOCALOperations) Handles oMailClient.LOCALOperationStarted
        ShowMessageIfAppIsActive(localization.msg_PleaseWait, "", True)
    End Sub


    Private Sub formAttachments_SaveAllAttachments(ByVal msg As MailMessage, ByVal destinationPath As String) Handles formAttachments.SaveAllAttachments
        ' A save the user asks for resumes no open or forward when it ends.
        currentUserOperation = eUSEROperations.NONE
        oMailClient.SaveAllAttachments(msg, destinationPath)
    End Sub

    Private Sub formAttachments_SaveAttachment(ByVal msg As MailMessage, ByVal attachmentNumber As Integer, ByVal destinationFileNameAndPath As String) Handles formAttachments.SaveAttachment
        ' Unlike the save-all handler, this leaves currentUserOperation unchanged.
        oMailClient.SaveAttachment(msg, attachmentNumber, destinationFileNameAndPath)
    End Sub
    Private Sub formNewEmail_OnShowMessageBox(ByVal sMessageForBraille As String, ByVal sMessageForSpeech As String) Handles formNewEmail.OnShowMessageBox

        ShowMessageIfAppIsActive(sMessageForBraille, sMessageForSpeech, False)
    End Sub
    Private Sub oMailClient_ShowBusyMessage() Handles oMailClient.ShowBusyMessage
        Dim sString As String = localization.msg_PleaseWait.Trim() & " " & localization.msg_OperationInProgress
        ShowMessageIfAppIsActive(sString, sString, False)
    End Sub

#Region "Private Methods"
    '---------------------------------------------------------------------------
    ' Private Methods
    '---------------------------------------------------------------------------
    Private Sub miSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSearch.Click
        ' Search opens only for a selected folder whose allMessages is not empty; an empty folder
        ' gets a notice naming it instead.
        If SelectedMailFolder() Is Nothing Then Exit Sub
        If SelectedMailFolder().allMessages.Count > 0 Then
            formSearch.ShowMe(SelectedMailFolder, oMailClient)
        Else

            Dim sNoMessagesInFolder As String = localization.msg_NoMessagesIn & SelectedMailFolder.ToString & " " & localization.msg_Folder
            ShowMessageIfAppIsActive(sNoMessagesInFolder, sNoMessagesInFolder, False)
        End If
    End Sub
    Private Sub formSearch_Search(ByVal scc As DirectMailClient.SearchCriteriaList) Handles formSearch.Search
        If SelectedMailFolder() Is Nothing Then Exit Sub
        StartBrailleBusy()
        ' The folder is read again after LocalSearch, and the busy indicator is stopped even if no
        ' folder is selected by then.
        SelectedMailFolder.LocalSearch(scc, oMailClient)

        If SelectedMailFolder() Is Nothing Then
            StopBrailleBusy()
            Exit Sub
        End If

        ' Both the full and the filtered lists are re-sorted by date after the search.
        SelectedMailFolder.SortAllEmailsByDate()
        SelectedMailFolder.SortFilteredEmailsByDate()

        StopBrailleBusy()

        Dim iMessageNumber As Integer = 0

        iMessageNumber = SelectedMailFolder.filteredMessages.Count
        ' Filter mode is turned on only when there is at least one match; with zero matches the
        ' folder's mode and current message stay as they were and the notice reports 0.
        If iMessageNumber > 0 Then
            SelectedMailFolder.filterMode = True
            SelectedMailFolder.CurrentMailMessage = SelectedMailFolder.GetFirstMessage
        End If

        ' Filled from the match count and the folder name through the localized format string.
        Dim sUserInfo As String = String.Format(localization.msg_NMessagesFound, iMessageNumber, SelectedMailFolder().name)
        DisplayCurrentMessageInfo()
        txtEmailMessages.Focus()
        ShowMessageIfAppIsActive(sUserInfo, sUserInfo, False)
    End Sub
    Private Sub formSearch_ShowAllMessages() Handles formSearch.ShowAllMessages
        If Not SelectedMailFolder() Is Nothing Then
            ' Leaving search turns filter mode off and clears the filtered list; the display is
            ' refreshed even when no folder is selected.
            SelectedMailFolder.filterMode = False
            SelectedMailFolder.filteredMessages.Clear()
        End If
        DisplayCurrentMessageInfo()
    End Sub
#End Region

#Region "User Initiated Actions"
    '---------------------------------------------------------------------------
    '   Methods Invoked by the MainMenuControl, MailClientMenu control
    '---------------------------------------------------------------------------

    Private Sub miReply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReply.Click
        ' Each reply and forward command stores its kind in currentUserOperation just before
        ' StartUserOperation, which is given only the current message and folder.
        If SelectedMailFolder() Is Nothing Then Exit Sub
        currentUserOperation = eUSEROperations.Reply
        StartUserOperation(SelectedMailFolder.CurrentMailMessage, SelectedMailFolder())
    End Sub
    Private Sub miReplyToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReplyToAll.Click
        If SelectedMailFolder() Is Nothing Then Exit Sub
        currentUserOperation = eUSEROperations.REPLY_TO_ALL
        StartUserOperation(SelectedMailFolder.CurrentMailMessage, SelectedMailFolder())
    End Sub
    Private Sub miReplyOnlyToSender_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReplyOnlyToSender.Click
        If SelectedMailFolder() Is Nothing Then Exit Sub
        currentUserOperation = eUSEROperations.REPLY_ONLY_TO_SENDER
        StartUserOperation(SelectedMailFolder.CurrentMailMessage, SelectedMailFolder())
    End Sub
    Private Sub miForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miForward.Click
        If SelectedMailFolder() Is Nothing Then Exit Sub
        currentUserOperation = eUSEROperations.FORWARD
        StartUserOperation(SelectedMailFolder.CurrentMailMessage, SelectedMailFolder())
    End Sub
#End Region
End Class

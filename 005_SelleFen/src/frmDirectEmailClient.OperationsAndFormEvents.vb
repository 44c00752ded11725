' Reacts to user actions, editor events and mail-client callbacks for the mail form, moving
' messages between the folder list, the open-editor list and disk. StartUserOperation either
' decodes a message file or fetches its body. HandleMessageDecodeDone then loads the decoded
' temporary copy and finishes the operation held in currentUserOperation. Saving or sending from
' the editor encodes the message into Drafts or Outbox. HandleMessageEncodeDone then stores,
' closes or sends it. Shared state is openEmailsList, currentUserOperation, currentlyEditedEmail,
' crtFocusedContext and oMailClient. The code also handles folder and account changes and gates
' suspension while a client operation runs.
Imports System.IO
Imports ProntoMobile
Imports Pronto
Imports Pronto.Controls
Imports Pronto.StandardDialogs
Imports Pronto.UI
Imports Pronto.Audio
Imports Pronto.Editor.API
Imports ProntoLib

Partial Public Class frmDirectEmailClient
    Inherits System.Windows.Forms.Form


#Region "Operations in separate threads HandlersForNewMessagesDecodeEncodeOperations"
    ''' <summary>
    ''' Finishes an encoded message. It matches the incoming message to an open email by messageID
    ''' only, so the first list entry with that ID wins. A Nothing message, or one with no open
    ''' entry, shows the failure message and stops. It then refreshes the stored size, persists the
    ''' message if it came from an editor, and updates reply and forward flags on the original.
    ''' Finally it sends the message or refreshes the display.
    ''' </summary>
    Private Sub HandleMessageEncodeDone(ByVal sAccountMailAddress As String, ByVal sFolderName As String, ByVal mail As DirectMailClient.MailMessage)
        Dim bFound As Boolean = False
        Dim currentOpenEmail As util.OpenEmailInfo = Nothing
        If mail IsNot Nothing Then
            For Each omail As util.OpenEmailInfo In openEmailsList
                If omail.openEmailMessage.messageID = mail.messageID Then
                    currentOpenEmail = omail
                    bFound = True
                    Exit For
                End If
            Next
        End If
        If bFound = False Then
            Me.ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
            Exit Sub
        End If

        Dim newFileInfo As FileInfo = Nothing
        Try
            ' The path joins the root path, the folder name and the eml file name without adding a
            ' separator after the root. With folder "Outbox" and file "a.eml" it is the root
            ' followed by "Outbox\a.eml". Any exception here is swallowed, so sizeInBytes keeps
            ' its previous value.
            If File.Exists(DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath & sFolderName & "\" & currentOpenEmail.openEmailMessage.emlFileName) = True Then
                newFileInfo = New System.IO.FileInfo(DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath & sFolderName & "\" & currentOpenEmail.openEmailMessage.emlFileName)
                If newFileInfo IsNot Nothing Then
                    currentOpenEmail.openEmailMessage.sizeInBytes = newFileInfo.Length
                End If
            End If
        Catch ex As Exception

        End Try

        ' Only emails opened in an editor have Editor_OpenMailParams. The folderID test matches
        ' the Drafts folderID that SaveMessageOnCloseDialogResult assigns before encoding, so
        ' those become new drafts and everything else is saved as new mail.
        If currentOpenEmail.Editor_OpenMailParams IsNot Nothing Then
            If currentOpenEmail.openEmailMessage.folderID = oMailClient.folders.Drafts.folderID Then
                oMailClient.NewDraftMail(currentOpenEmail.openEmailMessage)
            Else
                oMailClient.SaveNewMail(currentOpenEmail.openEmailMessage)
            End If
            ' The entry is closed before it leaves openEmailsList. The local currentOpenEmail
            ' reference is still used below after removal.
            CloseMessage(currentOpenEmail, True)
            openEmailsList.Remove(currentOpenEmail)

        End If

        ' Reply and forward markers are copied onto the message that was answered. IMAP originals
        ' get their flags set through the client; local ones are written through PECDBHandler.
        If currentOpenEmail.originalEmailMessage IsNot Nothing Then
            If currentOpenEmail.bReplied Then
                currentOpenEmail.originalEmailMessage.replied = True
            End If
            If currentOpenEmail.bForwarded Then
                currentOpenEmail.originalEmailMessage.forwarded = True
            End If
            If currentOpenEmail.originalEmailMessage.imapMessage Then
                oMailClient.SetFlagsForIMAPMessage(currentOpenEmail.originalEmailMessage)
            Else
                DirectMailClient.PECDBHandler.Instance.UpdateMessageData(currentOpenEmail.originalEmailMessage)
            End If
        End If

        ' bSendMessage is set in formNewEmail_OnNewEmailToSend as the inverse of bSendLater. So
        ' "send now" goes straight to SendEmailMessage here, and "send later" only refreshes the
        ' view.
        If currentOpenEmail.openEmailMessage.bSendMessage Then
            oMailClient.SendEmailMessage(currentOpenEmail.openEmailMessage)
        Else
            DisplayCurrentMessageInfo()
            If openEmailsList.Count > 0 Then
                ShowHeaderForCurrentOpenMessage(True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Completes the operation started in StartUserOperation once a message has been decoded. It
    ''' resolves the account and folder from the address and folder name, and stops silently if
    ''' either the folder or the message is missing. The body and attachments are taken from the
    ''' decoded temporary file rather than from the list entry.
    ''' </summary>
    Private Sub HandleMessageDecodeDone(ByVal sAccountMailAddress As String, ByVal sFolderName As String, ByVal mail As DirectMailClient.MailMessage)
        Dim bFolderSentOrDraft As Boolean
        Dim account As DirectMailClient.Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnEmailAddress(sAccountMailAddress)
        Dim folder As DirectMailClient.MailFolder = oMailClient.folders.ReturnFolderBasedOnAccountAndFolderName(account, sFolderName)
        If folder Is Nothing Then
            Exit Sub
        End If
        If mail Is Nothing Then
            Exit Sub
        End If
        ' Opening marks the message read. Only non-IMAP messages are persisted to the database
        ' here.
        mail.read = True

        If mail.imapMessage = False Then
            DirectMailClient.PECDBHandler.Instance.UpdateMessageData(mail)
        End If

        DisplayEmailInfoLine(mail, folder)

        ' The decoded copy is read from the Temporary folder with ".tmp" appended, e.g. "m1.eml"
        ' becomes rootDirectory & "Temporary\m1.eml.tmp". If it cannot be loaded, the operation
        ' fails with a message.
        Dim newMail As DirectMailClient.MailMessage = DirectMailClient.MailMessage.FromFile(oMailClient.rootDirectory & "Temporary\" & mail.emlFileName & ".tmp")
        If newMail Is Nothing Then
            Me.ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
            Exit Sub
        End If

        'set available attributes and properties to original display message
        mail.MessageBody = newMail.MessageBody
        mail.attachmentsList = newMail.attachmentsList
        mail.hasAttachments = newMail.hasAttachments
        ' Outbox and the account's Drafts folder hold the user's own messages, so OPEN makes them
        ' editable there and read-only everywhere else.
        bFolderSentOrDraft = (folder Is oMailClient.folders.Outbox) OrElse (folder Is oMailClient.folders.Drafts(account))

        ' currentUserOperation must still hold the value it had when StartUserOperation ran,
        ' because the action is chosen here. NONE matches no case, but the menu entries below are
        ' still enabled.
        Select Case currentUserOperation
            Case DirectMailClient.util.eUSEROperations.OPEN
                If bFolderSentOrDraft Then
                    OpenEmailAsEditable(mail, True)
                Else
                    OpenEmailAsReadOnly(mail)
                End If
            Case DirectMailClient.util.eUSEROperations.Forward
                ForwardMessage(mail, True)
            Case DirectMailClient.util.eUSEROperations.REPLY
                ReplyMessage(mail, util.eReply.OnlyTo_ReplyTo)
            Case DirectMailClient.util.eUSEROperations.REPLY_ONLY_TO_SENDER
                ReplyMessage(mail, util.eReply.OnlyToSender)
            Case DirectMailClient.util.eUSEROperations.Reply_To_All
                ReplyMessage(mail, util.eReply.ToAll)
        End Select

        Editor_SetEmailSpecificMenuEntries(True)

    End Sub
    ''' <summary>
    ''' Entry point for open, reply, reply-to-sender, reply-all and forward on a message. Complete
    ''' messages are decoded from disk, or fetched first for IMAP, and finished later in
    ''' HandleMessageDecodeDone. Header-only messages are handled at once with what the header
    ''' holds. A Nothing message is ignored.
    ''' </summary>
    Private Sub StartUserOperation(ByVal oMailMessage As DirectMailClient.MailMessage, ByVal folder As DirectMailClient.MailFolder)
        Dim sMessagePath As String

        If oMailMessage Is Nothing Then
            Exit Sub
        End If

        ' IMAP message files live in the shared Temporary directory; local ones in a subdirectory
        ' named after the folder. For a local folder "Inbox" the path becomes rootDirectory &
        ' "Inbox\".
        sMessagePath = oMailClient.rootDirectory
        If folder.type = DirectMailClient.util.FolderType.IMAP Then
            sMessagePath &= "Temporary\"
        Else
            sMessagePath &= folder.name & "\"
        End If
        If oMailMessage.headersOnly = False Then
            Dim bFolderSentOrDraft As Boolean
            bFolderSentOrDraft = (folder Is oMailClient.folders.Outbox) OrElse (folder Is oMailClient.folders.Drafts(oMailClient.accounts.ReturnAccountBasedOnAccountUID(folder.accountUID)))
            ' Reply and forward are refused for messages in Outbox or the owning account's Drafts.
            ' The operation is then reset to NONE so that a later decode callback does not act on
            ' it.
            If currentUserOperation <> DirectMailClient.util.eUSEROperations.OPEN AndAlso currentUserOperation <> DirectMailClient.util.eUSEROperations.NONE Then
                If bFolderSentOrDraft Then
                    ShowOperationNotPermittedMessage()
                    currentUserOperation = DirectMailClient.util.eUSEROperations.NONE
                    Exit Sub
                End If
            End If
            ' A missing IMAP file is requested from the server after a marker info file is
            ' written. A missing local file is an error, since there is nowhere to fetch it from.
            If File.Exists(sMessagePath & oMailMessage.emlFileName) = False Then
                If oMailMessage.imapMessage Then
                    DirectMailClient.util.CreateMarkedMessageInfoFile(oMailMessage)
                    oMailClient.FetchMessageBody(oMailMessage, folder)
                Else
                    Me.ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
                End If
            Else
                'decode message
                If oMailClient.DecodeMessage(oMailMessage, folder) = False Then
                    Me.ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
                End If
            End If
        Else
            'message incomplete; show only header
            Select Case currentUserOperation
                ' Without a body only the header can be shown. Forward is refused because it would
                ' need the full message, while replies can be built from header data.
                Case DirectMailClient.util.eUSEROperations.OPEN
                    'mark email as read
                    oMailMessage.read = True
                    If oMailMessage.imapMessage = False Then
                        DirectMailClient.PECDBHandler.Instance.UpdateMessageData(oMailMessage)
                    End If
                    DisplayEmailInfoLine(oMailMessage, folder)
                    OpenEmailAsReadOnly(oMailMessage)

                Case DirectMailClient.util.eUSEROperations.REPLY
                    ReplyMessage(oMailMessage, util.eReply.OnlyTo_ReplyTo)
                Case DirectMailClient.util.eUSEROperations.REPLY_ONLY_TO_SENDER
                    ReplyMessage(oMailMessage, util.eReply.OnlyToSender)
                Case DirectMailClient.util.eUSEROperations.Reply_To_All
                    ReplyMessage(oMailMessage, util.eReply.ToAll)
                Case DirectMailClient.util.eUSEROperations.Forward
                    Me.ShowMessageIfAppIsActive(localization.msg_OperationNotPermittedForIncompleteEmailMessages, localization.msg_OperationNotPermittedForIncompleteEmailMessages, False)
            End Select
        End If
    End Sub


#End Region

    ''' <summary>
    ''' crtFocusedContext records which control owns the keyboard so other handlers can tell the
    ''' folder list from the message line.
    ''' </summary>
    Private Sub lstFolders_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFolders.GotFocus
        crtFocusedContext = FocusedContext.FoldersList
    End Sub

    Private Sub lstFolders_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFolders.LostFocus
        crtFocusedContext = FocusedContext.None
    End Sub

    ''' <summary>
    ''' An IMAP folder with no local messages triggers a fetch of the first message headers, and
    ''' focus stays where it is. Otherwise focus moves to the message line.
    ''' </summary>
    Private Sub FetchMessagesInfo()
        Dim oMailFolder As DirectMailClient.MailFolder = SelectedMailFolder()
        If oMailFolder IsNot Nothing Then
            If oMailFolder.type = DirectMailClient.util.FolderType.IMAP Then
                If oMailFolder.LocalMessagesCount() <= 0 Then
                    oMailClient.FetchFirstMessagesinfo(oMailFolder)
                    Exit Sub
                End If
            End If
        End If
        txtEmailMessages.Focus()
    End Sub

    ''' <summary>
    ''' Changing folders drops any filter left on the newly selected folder before its current
    ''' message is shown.
    ''' </summary>
    Private Sub lstFolders_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstFolders.SelectedIndexChanged
        If SelectedMailFolder() IsNot Nothing Then
            SelectedMailFolder().filterMode = False
            SelectedMailFolder().filteredMessages.Clear()
        End If
        DisplayCurrentMessageInfo()
    End Sub

    ''' <summary>
    ''' Announces the count of marked messages, e.g. "3 " followed by the localized "marked" text.
    ''' It does this only when the folder has local messages and the message line has focus.
    ''' </summary>
    Private Sub InfoSpeakNumberOfSelectedItems()
        Dim sMessage As String = ""
        Dim oMailFolder As DirectMailClient.MailFolder = SelectedMailFolder()
        If oMailFolder IsNot Nothing Then
            If oMailFolder.LocalMessagesCount() > 0 Then
                sMessage = oMailFolder.NumberOfSelectedMessages & " " & localization.msg_Marked
                If txtEmailMessages.Focused Then
                    oFR.SpeechOut(sMessage, True, Nothing, False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the folder's current message. If there is none, it tries the next message, then the
    ''' previous, then the first, so a deleted current message falls back to a neighbour. An empty
    ''' folder shows either the server count for IMAP or a "no messages" line.
    ''' </summary>
    Private Sub DisplayCurrentMessageInfo()
        Dim oMailFolder As DirectMailClient.MailFolder
        oMailFolder = SelectedMailFolder()
        If oMailFolder Is Nothing Then
            Exit Sub
        End If
        If oMailFolder.LocalMessagesCount() > 0 Then
            If oMailFolder.CurrentMailMessage IsNot Nothing Then
                DisplayEmailInfoLine(oMailFolder.CurrentMailMessage, oMailFolder)
            Else
                oMailFolder.GetNextMessage()
                If oMailFolder.CurrentMailMessage Is Nothing Then
                    oMailFolder.GetPreviousMessage()
                End If
                If oMailFolder.CurrentMailMessage Is Nothing Then
                    oMailFolder.GetFirstMessage()
                End If
                DisplayEmailInfoLine(oMailFolder.CurrentMailMessage, oMailFolder)
            End If
        Else
            If oMailFolder.type = DirectMailClient.util.FolderType.IMAP AndAlso oMailFolder.numberOfMessagesOnServer > 0 Then
                ' E.g. 25 messages on the server and 0 loaded gives "25 <Messages>, 0 <Loaded
                ' messages>, <folder> <Folder>", with the localized words in angle brackets.
                Me.txtEmailMessages.Text = String.Format("{0} {1}, {2} {3}, {4} {5}", oMailFolder.numberOfMessagesOnServer, localization.msg_Messages, oMailFolder.LocalMessagesCount(), localization.msg_LoadedMessages, oMailFolder.ToString, localization.msg_Folder)
            Else
                Me.txtEmailMessages.Text = localization.msg_NoMessagesIn & oMailFolder.ToString & " " & localization.msg_Folder
            End If
        End If
        ' Moving focus away and back re-raises the focus events of the message line.
        ' crtFocusedContext ends on EmailMessage again.
        If txtEmailMessages.Focused Then
            lstFolders.Focus()
            txtEmailMessages.Focus()
        End If
    End Sub

    Private Sub formNewEmail_OnEmailClose(ByVal oOpenedEmailData As util.OpenEmailInfo) Handles formNewEmail.OnEmailClose
        CloseMessage(oOpenedEmailData, False)
    End Sub

    ''' <summary>
    ''' Returns True when the open email has no message, or when the editor text differs from the
    ''' stored body. In that case the text is also written into MessageBody, so the check updates
    ''' the message as a side effect. Header or attachment modification flags also count as a
    ''' change. Without editor parameters, or when Show is False, the result stays the default
    ''' False.
    ''' </summary>
    Private Function CheckIfEmailMessageDataHasChanged(ByVal oOpenedEmailData As util.OpenEmailInfo) As Boolean
        If oOpenedEmailData.openEmailMessage Is Nothing Then
            CheckIfEmailMessageDataHasChanged = True
        Else
            With oOpenedEmailData
                Dim sText As String
                If oOpenedEmailData.Editor_OpenMailParams Is Nothing Then
                    Exit Function
                End If

                If oOpenedEmailData.Editor_OpenMailParams.Show Then
                    ' The editor text is read in the same format as the message, plain text or
                    ' RTF, so the comparison with MessageBody is like for like.
                    If oOpenedEmailData.openEmailMessage.messageFormat = DirectMailClient.util.eMessageFormats.TXT Then
                        sText = oOpenedEmailData.Editor_OpenMailParams.GetText(FileFormat.TXT)
                    Else
                        sText = oOpenedEmailData.Editor_OpenMailParams.GetText(FileFormat.Rtf)
                    End If
                    If String.Compare(oOpenedEmailData.openEmailMessage.MessageBody, sText) <> 0 Then
                        oOpenedEmailData.openEmailMessage.MessageBody = sText
                        CheckIfEmailMessageDataHasChanged = True
                    ElseIf oOpenedEmailData.bHeaderDataModified Then
                        CheckIfEmailMessageDataHasChanged = True
                    ElseIf oOpenedEmailData.bAttachmentsModified Then
                        CheckIfEmailMessageDataHasChanged = True
                    Else
                        CheckIfEmailMessageDataHasChanged = False
                    End If
                End If
            End With
        End If
    End Function

    ''' <summary>
    ''' Relies on currentlyEditedEmail having been set before the dialog was shown. Only Yes closes
    ''' the message; any other answer leaves it open.
    ''' </summary>
    Private Sub IgnoreChangesOnCloseMessageDialogResult(ByVal dlgRes As System.Windows.Forms.DialogResult)
        If dlgRes = Windows.Forms.DialogResult.Yes Then
            CloseMessage(currentlyEditedEmail, True)
        End If
    End Sub

    ''' <summary>
    ''' Stores the email in currentlyEditedEmail before the dialog opens, because the dialog result
    ''' callback receives only the button pressed.
    ''' </summary>
    Private Sub AskForSaveOnClosingMessage(ByVal oOpenedEmailData As util.OpenEmailInfo)
        currentlyEditedEmail = oOpenedEmailData
        MsgBox.Show(localization.msg_DoYouWantToSaveTheChanges, localization.msg_DoYouWantToSaveTheChanges, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtYes, AddressOf Me.SaveMessageOnCloseDialogResult)
    End Sub

    ''' <summary>
    ''' Yes saves the edited message as a draft. Any other answer closes it without saving. The
    ''' modification flags are cleared first in both cases.
    ''' </summary>
    Private Sub SaveMessageOnCloseDialogResult(ByVal dlgRes As System.Windows.Forms.DialogResult)
        If currentlyEditedEmail.openEmailMessage Is Nothing Then
            Exit Sub
        End If
        currentlyEditedEmail.bAttachmentsModified = False
        currentlyEditedEmail.bHeaderDataModified = False
        If dlgRes = Windows.Forms.DialogResult.Yes Then
            'save message as draft
            'check if the edited message is in outbox (user canceled sending it) or other folder (created a new email)
            Dim messageWasInOutbox As DirectMailClient.MailMessage = Nothing
            ' A message being edited from Outbox is found by both messageID and eml file name. If
            ' several entries match, the last one is kept. It is deleted only after the draft
            ' encodes successfully, so a failed save leaves the Outbox copy in place.
            If oMailClient.folders.Outbox IsNot Nothing Then
                For Each msg As DirectMailClient.MailMessage In oMailClient.folders.Outbox.messages
                    If msg.messageID = currentlyEditedEmail.openEmailMessage.messageID AndAlso msg.emlFileName = currentlyEditedEmail.openEmailMessage.emlFileName Then
                        messageWasInOutbox = msg
                    End If
                Next
            End If
            If currentlyEditedEmail.originalEmailMessage IsNot Nothing Then
                If currentlyEditedEmail.bReplied Then
                    currentlyEditedEmail.originalEmailMessage.replied = True
                End If
                If currentlyEditedEmail.bForwarded Then
                    currentlyEditedEmail.originalEmailMessage.forwarded = True
                End If
                If currentlyEditedEmail.originalEmailMessage.imapMessage Then

                Else
                    DirectMailClient.PECDBHandler.Instance.UpdateMessageData(currentlyEditedEmail.originalEmailMessage)
                End If
            End If

            Me.BringToFront()

            ' Setting folderID to Drafts is what makes HandleMessageEncodeDone choose
            ' NewDraftMail. The date is reset to the current local time.
            currentlyEditedEmail.openEmailMessage.folderID = oMailClient.folders.Drafts.folderID
            currentlyEditedEmail.openEmailMessage.dateMsg = Clock.LocalTime
            If oMailClient.EncodeMessage(currentlyEditedEmail.openEmailMessage, oMailClient.folders.Drafts.name) = False Then
                Me.ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
            ElseIf messageWasInOutbox IsNot Nothing Then
                oMailClient.folders.Outbox.DeleteMailMessage(messageWasInOutbox, oMailClient)
            End If
        Else
            CloseMessage(currentlyEditedEmail, True)
        End If
    End Sub

    ''' <summary>
    ''' Removes any existing entry sharing the same editor parameters object, compared by reference,
    ''' and appends this one. A re-shown email is therefore never listed twice and ends up last in
    ''' openEmailsList. Exit For right after Remove keeps the loop from continuing over a changed
    ''' collection.
    ''' </summary>
    Private Sub formNewEmail_OnEmailShowBody(ByVal oOpenedEmailData As util.OpenEmailInfo) Handles formNewEmail.OnEmailShowBody
        For Each oItem As util.OpenEmailInfo In openEmailsList
            If oItem.Editor_OpenMailParams Is oOpenedEmailData.Editor_OpenMailParams Then
                openEmailsList.Remove(oItem)
                Exit For
            End If
        Next

        openEmailsList.Add(oOpenedEmailData)
        oOpenedEmailData.Editor_OpenMailParams.Show()
    End Sub

    Private Sub formNewEmail_OnNewEmailToEdit(ByVal oOpenEmailData As util.OpenEmailInfo) Handles formNewEmail.OnNewEmailToEdit
        openEmailsList.Add(oOpenEmailData)
        Editor_SetEmailSpecificMenuEntries(True)
    End Sub

    ''' <summary>
    ''' Moves a finished message to Outbox. The sending account is found from the message's address;
    ''' if none matches, nothing happens. A stored draft with the same messageID and eml file name
    ''' is deleted first so the message does not remain in Drafts. Encoding into Outbox then leads
    ''' to sending or storing in HandleMessageEncodeDone.
    ''' </summary>
    Private Sub formNewEmail_OnNewEmailToSend(ByVal oOpenEmailData As util.OpenEmailInfo, ByVal bSendLater As Boolean) Handles formNewEmail.OnNewEmailToSend
        Me.BringToFront()
        Dim account As DirectMailClient.Email.Tools.Account
        Dim oldDraft As DirectMailClient.MailMessage = Nothing
        account = oMailClient.accounts.ReturnAccountBasedOnEmailAddress(oOpenEmailData.openEmailMessage.sCurrentAccountMailAddress)
        If account Is Nothing Then
            Exit Sub
        End If
        If oMailClient.folders.Drafts(account) IsNot Nothing Then
            For Each msg As DirectMailClient.MailMessage In oMailClient.folders.Drafts(account).messages
                If msg.messageID = oOpenEmailData.openEmailMessage.messageID AndAlso msg.emlFileName = oOpenEmailData.openEmailMessage.emlFileName Then
                    oldDraft = msg
                End If
            Next
            If oldDraft IsNot Nothing Then
                oMailClient.folders.Drafts(account).DeleteMailMessage(oldDraft, oMailClient)
            End If

        End If

        ' bSendLater False gives bSendMessage True, meaning send immediately after encoding.
        oOpenEmailData.openEmailMessage.bSendMessage = (bSendLater = False)
        oOpenEmailData.openEmailMessage.folderID = oMailClient.folders.Outbox.folderID

        oOpenEmailData.openEmailMessage.dateMsg = Clock.LocalTime
        If oMailClient.EncodeMessage(oOpenEmailData.openEmailMessage, oMailClient.folders.Outbox.name) = False Then
            Me.ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
        End If
    End Sub
    ''' <summary>
    ''' Selects the folder, focuses the list, and moves on to the message line only when the folder
    ''' has local messages. A Nothing folder is ignored.
    ''' </summary>
    Private Sub SwitchToFolder(ByVal oFolder As DirectMailClient.MailFolder)
        If oFolder Is Nothing Then
            Exit Sub
        End If
        SelectFolderFromList(oFolder)

        lstFolders.Focus()
        If oFolder.LocalMessagesCount > 0 Then
            txtEmailMessages.Focus()
        End If
        DisplayCurrentMessageInfo()
    End Sub


    ''' <summary>
    ''' Applies account edits when the accounts form closes, and only if account data changed. It
    ''' then saves the settings and rebuilds the folder list for the remaining accounts.
    ''' </summary>
    Private Sub formAccounts_OnAccountsFormHide() Handles formAccounts.OnAccountsFormHide
        'verify if any relevant changes on accounts data
        If oMailClient.accounts.IsAccountsDataChanged() = False Then
            Exit Sub
        End If

        If oMailClient.accounts.Items.Count > 0 Then
            ' IMAP folders of touched or deleted accounts are dropped from the dictionary.
            ' RemoveImapFoldersFromList runs for every account. Deleting marked accounts waits
            ' until after the loop, so the collection is not changed while it is enumerated.
            For Each account As DirectMailClient.Email.Tools.Account In oMailClient.accounts.Items
                If account.bTouched OrElse account.bMarkedForDeletion Then
                    'remove folders
                    If oMailClient.folders.ImapFoldersDictionary.ContainsKey(account.sAccountUID) Then
                        oMailClient.folders.ImapFoldersDictionary.Remove(account.sAccountUID)
                    End If
                End If
                RemoveImapFoldersFromList(account)
            Next
            oMailClient.accounts.DeleteMarkedAccounts()
        End If

        ' Ensures a default account whenever at least one account exists, falling back to the
        ' first one.
        If oMailClient.accounts.Items.Count > 0 AndAlso oMailClient.accounts.DefaultAccount Is Nothing Then
            oMailClient.accounts.DefaultAccount = oMailClient.accounts(0)
        End If

        If oMailClient.accounts.Items.Count > 0 Then
            oMailClient.accounts.RemoveTouchedFlag()
        End If

        'save values
        oMailClient.Settings.Save(DirectMailClient.util.EC_ACCOUNTS_DATA_AND_SETTINGS_FILE_WITH_PATH)

        ' With no accounts left, the user is sent back to configure one. Otherwise folders are
        ' loaded on first use or refreshed, local only or with IMAP.
        If oMailClient.accounts.Items.Count = 0 Then
            ShowConfigureAccountsMessageAndForm()
        Else
            bFirstStart = True
            If lstFolders.Items.Count = 0 Then
                'create local folders
                LoadAllFolders()
            Else
                If oMailClient.accounts.IsThereAtLeastOneActiveIMAPAccount() = False Then
                    ListLocalEmailFolders()
                Else
                    UpdateListOfImapEmailFolders()
                End If
            End If
            ' bFirstStart is cleared only once the default account's Inbox exists and has been
            ' selected.
            If bFirstStart Then
                If oMailClient.accounts IsNot Nothing AndAlso oMailClient.accounts.DefaultAccount IsNot Nothing AndAlso oMailClient.folders.Inbox(oMailClient.accounts.DefaultAccount) IsNot Nothing Then
                    bFirstStart = False
                    SelectFolderFromList(oMailClient.folders.Inbox(oMailClient.accounts.DefaultAccount))
                End If
            End If
        End If

    End Sub

    Private Sub ShowFeatureNotImplementedYetMessage()
        Pronto.StandardDialogs.MsgBox.Show(localization.msg_FeatureNotImplementedYet, localization.msg_FeatureNotImplementedYet, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
    End Sub

    Private Sub txtEmailMessages_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmailMessages.GotFocus
        crtFocusedContext = FocusedContext.EmailMessage
    End Sub

    Private Sub txtEmailMessages_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmailMessages.LostFocus
        crtFocusedContext = FocusedContext.None
    End Sub

    ''' <summary>
    ''' Creates or renames a folder from the folder dialog. An empty name is ignored. For IMAP the
    ''' account is resolved from the reference folder; for local folders it is forced to Nothing, so
    ''' the existence check looks at local names.
    ''' </summary>
    Private Sub formEmailFolder_PerformAFolderOperation(ByVal folderOperation As frmFolder.eFolderOperationType, ByVal folderName As String, ByVal originalOrReferenceFolderInfo As DirectMailClient.FolderNameInfo) Handles formEmailFolder.PerformAFolderOperation
        If String.IsNullOrEmpty(folderName) Then
            Exit Sub
        End If

        If originalOrReferenceFolderInfo IsNot Nothing Then
            Dim account As DirectMailClient.Email.Tools.Account = Nothing
            If originalOrReferenceFolderInfo.Type = DirectMailClient.util.FolderType.IMAP Then
                account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(originalOrReferenceFolderInfo.AccountUID)
            End If
            Dim oFolder As DirectMailClient.MailFolder = oMailClient.folders.ReturnFolderBasedOnFolderNameInfo(originalOrReferenceFolderInfo, oMailClient.accounts)
            If oFolder IsNot Nothing Then
                If originalOrReferenceFolderInfo.Type = DirectMailClient.util.FolderType.LOCAL Then
                    account = Nothing
                End If
                Select Case folderOperation
                    Case frmFolder.eFolderOperationType.NewFolder
                        If oMailClient.folders.FolderExists(folderName, account) = False Then
                            If oMailClient.folders.CreateNewFolder(folderName, originalOrReferenceFolderInfo.AccountUID, originalOrReferenceFolderInfo.Type, originalOrReferenceFolderInfo.HierarchySeparator, oMailClient) = False Then
                                MsgBox.Show(localization.msg_UnableToCreateFolder, localization.msg_UnableToCreateFolder, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
                            Else
                                ' Only local folders refresh and select the new entry here. IMAP
                                ' folders are not listed again by this handler.
                                If originalOrReferenceFolderInfo.Type = DirectMailClient.util.FolderType.LOCAL Then
                                    ListLocalEmailFolders()
                                    SelectFolderFromList(oMailClient.folders.ReturnFolderBasedOnAccountAndFolderName(Nothing, folderName))
                                End If
                            End If
                        Else
                            Pronto.StandardDialogs.MsgBox.Show(localization.msg_FolderAlreadyExists, localization.msg_FolderAlreadyExists, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
                        End If
                    Case frmFolder.eFolderOperationType.RenameFolder
                        ' Open emails from the folder are closed before renaming, whatever the
                        ' checks below decide.
                        CloseMarkedOrCurrentEmailsFromFolder(oFolder)
                        If oMailClient.folders.IsFolderValidForDeleteRename(oFolder.name) = False Then
                            MsgBox.Show(localization.msg_YouAreNotAllowedToRenameOrDeleteThisFolder, localization.msg_YouAreNotAllowedToRenameOrDeleteThisFolder, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
                        ElseIf oMailClient.folders.FolderExists(folderName, account) Or String.Compare(oFolder.name.ToLower, folderName.ToLower) = 0 Then
                            Pronto.StandardDialogs.MsgBox.Show(localization.msg_FolderAlreadyExists, localization.msg_FolderAlreadyExists, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
                        ElseIf oMailClient.folders.RenameFolder(oFolder, folderName, oMailClient) = False Then
                            MsgBox.Show(localization.msg_UnableToRenameFodler, localization.msg_UnableToRenameFodler, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
                        Else
                            If oFolder.type = DirectMailClient.util.FolderType.LOCAL Then
                                ListLocalEmailFolders()
                                Dim newFolder As DirectMailClient.MailFolder = oMailClient.folders.ReturnFolderBasedOnAccountAndFolderName(Nothing, folderName)
                                SelectFolderFromList(newFolder)
                            End If
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies or moves the marked messages, or the current one when none are marked, from the
    ''' source folder to the destination. Either folder info or folder being Nothing ends the
    ''' operation with no message.
    ''' </summary>
    Private Sub formEmailFolders_PerformAFolderOperation(ByVal folderOperation As frmFolders.eEmailOperationType, ByVal destinationFolderInfo As DirectMailClient.FolderNameInfo, ByVal sourceFolderInfo As DirectMailClient.FolderNameInfo) Handles formEmailFolders.PerformAFolderOperation
        If sourceFolderInfo Is Nothing Or destinationFolderInfo Is Nothing Then
            Exit Sub
        End If

        Dim destinationFolder As DirectMailClient.MailFolder
        Dim sourceFolder As DirectMailClient.MailFolder
        sourceFolder = oMailClient.folders.ReturnFolderBasedOnFolderNameInfo(sourceFolderInfo, oMailClient.accounts)
        destinationFolder = oMailClient.folders.ReturnFolderBasedOnFolderNameInfo(destinationFolderInfo, oMailClient.accounts)
        If sourceFolder Is Nothing Or destinationFolder Is Nothing Then
            Exit Sub
        End If

        CloseMarkedOrCurrentEmailsFromFolder(sourceFolder)
        'check move/copy permissions
        If sourceFolder.type = DirectMailClient.util.FolderType.LOCAL AndAlso destinationFolder.type = DirectMailClient.util.FolderType.IMAP Then
            ShowMessageIfAppIsActive(localization.msg_OperationNotPermitted, localization.msg_OperationNotPermitted, False)
            Exit Sub
        End If
        'check number of messages
        If destinationFolder.type = DirectMailClient.util.FolderType.LOCAL Then
            ' A local destination holds at most 1000 messages. E.g. 990 present plus 15 marked
            ' gives 1005, so the operation is refused before anything changes.
            If destinationFolder.allMessages.Count > 1000 OrElse sourceFolder.NumberOfSelectedMessages + destinationFolder.allMessages.Count > 1000 Then
                ShowNumberOfLocalMessagesExceededMessage(destinationFolder.ToString())
                Exit Sub
            End If
        End If

        ' The busy indicator is started and stopped under the same local-source test, so the two
        ' calls stay paired.
        If sourceFolder.type = DirectMailClient.util.FolderType.LOCAL Then
            StartBrailleBusy()
        End If

        Select Case folderOperation
            Case frmFolders.eEmailOperationType.Copy
                If sourceFolder.NumberOfSelectedMessages > 0 Then
                    If sourceFolder.CopyMailMessages(destinationFolder, oMailClient) = False Then
                        ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
                    End If
                Else
                    If sourceFolder.CopyMailMessage(sourceFolder.CurrentMailMessage, destinationFolder, oMailClient) = False Then
                        ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
                    End If
                End If

            Case frmFolders.eEmailOperationType.Move
                If sourceFolder.NumberOfSelectedMessages > 0 Then
                    If sourceFolder.MoveMailMessages(destinationFolder, oMailClient) = False Then
                        ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
                    End If
                Else
                    If sourceFolder.MoveMailMessage(sourceFolder.CurrentMailMessage, destinationFolder, oMailClient) = False Then
                        ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
                    End If
                End If
        End Select

        If sourceFolder.type = DirectMailClient.util.FolderType.LOCAL Then
            StopBrailleBusy()
        End If

        DisplayCurrentMessageInfo()
    End Sub

    ''' <summary>
    ''' Announces how many messages the POP account holds. msg_In is appended directly after
    ''' msg_Messages, so any spacing between them comes from the localized strings.
    ''' </summary>
    Private Sub oMailClient_OnPOPServerConnected(ByVal AccountName As String, ByVal MessageCount As Integer, ByVal MessagesSize As Integer) Handles oMailClient.POPServerConnected
        With localization
            ShowMessageIfAppIsActive(MessageCount & " " & .msg_Messages & .msg_In & " " & .msg_Account & " " & AccountName, "", True)
        End With
    End Sub
    ''' <summary>
    ''' Suspension is refused while oMailClient has a current operation, so a running transfer is
    ''' not interrupted.
    ''' </summary>
    Private Sub oMng_On_RequestSuspend(ByRef deny As Boolean) Handles oMng.On_RequestSuspend
        If Not oMailClient Is Nothing AndAlso Not oMailClient.currentOperation Is Nothing Then
            deny = True
        Else
            deny = False
        End If
    End Sub

    ''' <summary>
    ''' No work is done here; suspension is controlled only through On_RequestSuspend.
    ''' </summary>
    Private Sub oMng_On_Suspending() Handles oMng.On_Suspending

    End Sub
End Class

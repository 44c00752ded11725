' Handles what the mail form does when messages close or are deleted, and when the mail engine
' raises events. Closing an open message also removes its temporary files. Deleting marked or
' current messages goes through a confirmation dialog, and that dialog's callback does the actual
' delete or the move to Trash. IMAP, POP3, SMTP and local-operation results become localized
' status text, and messages open in the editor either as views or as editable new emails. Open
' messages are tracked in openEmailsList as OpenEmailInfo records that tie a MailMessage to its
' editor file: opening adds a record and a successful close removes it. State passes between calls
' through fields: bDeleteCompletely is set in DeleteMessages and cleared after a permanent delete,
' currentUserOperation decides what a finished save-all-attachments leads to, and POP errors wait
' in listOfCachedTextMessages until the receive-complete event reports them.
Imports Pronto.Editor.API

Imports DirectMailClient
Imports System.IO

Partial Public Class frmDirectEmailClient
    Inherits Form

#Region " Private Declarations "

#End Region

#Region " Internal Declarations "

#End Region

#Region " Close/Save messages related functions "

#Region " Close Current Message - Closes and deletes all the open files belonging to the currently displayed email "

    ''' <summary>
    ''' Returns True only when the message was really closed: editor file closed, temporary .tmp,
    ''' .xml and .eml files removed, and body cleared. A new email with changes starts a
    ''' save-or-discard flow and returns False, so callers keep it in openEmailsList. Passing
    ''' ignoreChanges = True skips that check and forces the close.
    ''' </summary>
    Private Function CloseMessage(ByVal openEmailData As util.OpenEmailInfo, Optional ByVal ignoreChanges As Boolean = False) As Boolean
        ' A Nothing record counts as not closed, so callers leave their lists untouched.
        If openEmailData Is Nothing Then Return False

        ' In case formAttachments shows ListOfAttachments for the current open email, we need to hide the ListOfAttachments form 
        ' before closing the message (and after that, selecting the menu will display the ListOfAttachments for the current/saved email) 
        If Not (formAttachments.oOpenEmail Is Nothing) AndAlso (openEmailData Is formAttachments.oOpenEmail) Then formAttachments.HideMe()

        ' Only new (composed) emails are checked for unsaved changes. Viewed messages just hide
        ' any view form bound to them and go straight to the cleanup below.
        If openEmailData.isNewEmail Then
            ' In case formNewEmail shows the current open new email, we need to hide it for the user not to touch it 
            ' after it was closed, and before saving it
            If Not (formNewEmail.openEmailData Is Nothing) AndAlso (openEmailData Is formNewEmail.openEmailData) Then formNewEmail.HideMe()

            ' Every path through this block returns False. The close either continues later from a
            ' dialog callback or does not happen.
            If Not ignoreChanges AndAlso CheckIfEmailMessageDataHasChanged(openEmailData) Then
                ' if message properties have changed, remind user to Save the message

                ' first, check if there are any attachments in the email
                Dim attachmentsExceeds As Boolean

                Try
                    ' The attachment size is checked against the account that matches the
                    ' message's sender address. If the limit is exceeded, or the check throws, the
                    ' close is abandoned and the message stays open.
                    attachmentsExceeds = formNewEmail.IsAttachmentsSizeExceeded(oMailClient.accounts.ReturnAccountBasedOnEmailAddress(openEmailData.openEmailMessage.sCurrentAccountMailAddress))
                    If attachmentsExceeds Then Return False
                Catch ex As Exception
                    Return False
                End Try

                ' Without available storage media the changes cannot be saved, so the user is only
                ' offered to close without saving.
                If oStorageMediaHandling.CheckCard() <> clsStorageMediaHandling.StorageMediaState.AVAILABLE Then
                    Dim msgStr As String
                    msgStr = localization.msg_TheStorageMediaIsNotAvailable + " " + localization.msg_DoYouWantToCloseTheMessageWithoutSavingIt
                    ' Records which message the IgnoreChangesOnCloseMessageDialogResult callback
                    ' must act on, because the dialog reports its answer later through that
                    ' callback.
                    currentlyEditedEmail = openEmailData
                    Pronto.StandardDialogs.MsgBox.Show(msgStr, msgStr, Pronto.StandardDialogs.MsgBox.enButtons.YesNo, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtNo, AddressOf IgnoreChangesOnCloseMessageDialogResult)
                Else
                    ' With storage available, the save prompt is handed off, and its outcome is
                    ' handled outside this method.
                    AskForSaveOnClosingMessage(openEmailData)
                End If

                Return False
            End If
        Else
            ' In case formViewEmail shows a reply or forward message (these can only be views in this version), we need to hide 
            ' the formViewEmail before closing the original message opened in the editor 
            If Not (formViewEmail.openEmailData Is Nothing) AndAlso (openEmailData Is formViewEmail.openEmailData) Then formViewEmail.HideMe()
        End If

        ' close all editor files that belongs to the current email 
        If Not openEmailData.Editor_OpenMailParams Is Nothing Then Pronto.Editor.API.CloseFile(openEmailData.Editor_OpenMailParams)

        ' delete temporary file in the Attachments\Temporary directory
        Dim tempDirectoryPath As String = EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\"

        ' Each deletion has its own Try, so a failure on one temporary file does not stop the
        ' removal of the others.
        Try
            ' Delete message temporary file
            If File.Exists(tempDirectoryPath + openEmailData.openEmailMessage.emlFileName + ".tmp") Then File.Delete(tempDirectoryPath + openEmailData.openEmailMessage.emlFileName + ".tmp")

        Catch ex As Exception
        End Try

        Try
            ' The attachment list was saved under the message ID converted to a valid file name
            ' (see OpenEmailAsEditable), so the same conversion is needed to find that file again.
            If File.Exists(tempDirectoryPath + DirectMailClient.util.ConvertStringToValidFileName(openEmailData.openEmailMessage.messageID) + ".xml") Then File.Delete(tempDirectoryPath + DirectMailClient.util.ConvertStringToValidFileName(openEmailData.openEmailMessage.messageID) + ".xml")
        Catch ex As Exception
        End Try

        Try
            If File.Exists(tempDirectoryPath + openEmailData.openEmailMessage.emlFileName) Then File.Delete(tempDirectoryPath + openEmailData.openEmailMessage.emlFileName)
        Catch ex As Exception
        End Try

        ' Drops the body text from the in-memory message once the message is no longer open. The
        ' message object itself stays in its folder.
        If openEmailData.openEmailMessage IsNot Nothing Then openEmailData.openEmailMessage.MessageBody = ""
        Return True
    End Function
    ''' <summary>
    ''' Closes the first open email whose eml file name matches. It is removed from openEmailsList
    ''' only when CloseMessage succeeds, so an email with unsaved changes stays listed while its
    ''' save dialog is pending.
    ''' </summary>
    Private Sub CloseMessageByFileName(ByVal sMessageFileName As String)
        If openEmailsList.Count = 0 Then Exit Sub
        Dim openEmailInfo As util.OpenEmailInfo

        For Each openEmailInfo In openEmailsList
            If sMessageFileName = openEmailInfo.openEmailMessage.emlFileName Then
                ' close the current email only if all its open files were closed
                If CloseMessage(openEmailInfo) Then
                    ' Removing from the list being enumerated works only because Exit For follows
                    ' at once, before the enumerator advances.
                    openEmailsList.Remove(openEmailInfo)
                End If
                Exit For
            End If
        Next

    End Sub
#End Region

#Region " Delete Messages - deletes marked messages or, if no messages are marked, deletes the current message "

    ''' <summary>
    ''' Callback for the marked-messages delete dialog. It re-reads the selected folder because the
    ''' answer arrives after the dialog closes. Marked messages are deleted permanently when the
    ''' folder is Trash or bDeleteCompletely is set; otherwise they are moved to the account's
    ''' Trash. Without a Trash folder and without permanent deletion, nothing happens.
    ''' </summary>
    Private Sub DeleteMessagesDialogResult(ByVal dlgRes As System.Windows.Forms.DialogResult)
        If dlgRes <> System.Windows.Forms.DialogResult.Yes Then Exit Sub
        Dim SelectedFolder As MailFolder = SelectedMailFolder()

        If SelectedFolder Is Nothing Then Exit Sub
        If SelectedFolder.LocalMessagesCount() <= 0 Then Exit Sub
        Dim trashFolder As MailFolder = oMailClient.folders.Trash(oMailClient.accounts.ReturnAccountBasedOnAccountUID(SelectedFolder.accountUID))
        If bDeleteCompletely = False AndAlso trashFolder Is Nothing Then Return

        ' The busy indicator is used only for local folders, and the check at the end must stay
        ' paired with this one so the indicator is stopped.
        If SelectedFolder.type = DirectMailClient.util.FolderType.LOCAL Then StartBrailleBusy()
        ' The folder is matched to Trash by reference here, while the current-message callback
        ' compares folder names.
        If SelectedFolder Is trashFolder Or bDeleteCompletely Then
            SelectedFolder.DeleteMailMessages(oMailClient)
            ' Resetting the flag after a permanent delete means the next delete goes to Trash
            ' again unless DeleteMessages sets the flag once more.
            bDeleteCompletely = False
        Else
            SelectedFolder.MoveMailMessages(trashFolder, oMailClient)
        End If

        If SelectedFolder.type = DirectMailClient.util.FolderType.LOCAL Then StopBrailleBusy()

        DisplayCurrentMessageInfo()
    End Sub
    ''' <summary>
    ''' Same flow as DeleteMessagesDialogResult, applied only to the folder's current message.
    ''' </summary>
    Private Sub DeleteCurrentMessageDialogResult(ByVal dlgRes As System.Windows.Forms.DialogResult)

        If dlgRes <> System.Windows.Forms.DialogResult.Yes Then Exit Sub
        Dim SelectedFolder As MailFolder = SelectedMailFolder()

        If SelectedFolder Is Nothing Then Exit Sub
        If SelectedFolder.CurrentMailMessage Is Nothing Then Exit Sub
        Dim trashFolder As MailFolder = oMailClient.folders.Trash(oMailClient.accounts.ReturnAccountBasedOnAccountUID(SelectedFolder.accountUID))
        If bDeleteCompletely = False AndAlso trashFolder Is Nothing Then Return

        If SelectedFolder.type = DirectMailClient.util.FolderType.LOCAL Then StartBrailleBusy()
        ' Permanent deletion is chosen when the flag is set or when the selected folder has the
        ' same name as the account's Trash folder.
        If bDeleteCompletely OrElse ((Not trashFolder Is Nothing) AndAlso SelectedFolder.name = trashFolder.name) Then
            SelectedFolder.DeleteMailMessage(SelectedFolder.CurrentMailMessage, oMailClient)
            bDeleteCompletely = False
        Else
            ' The Trash folder is looked up again here with the same account UID, so it resolves
            ' to the same folder as trashFolder.
            SelectedFolder.MoveMailMessage(SelectedFolder.CurrentMailMessage, oMailClient.folders.Trash(oMailClient.accounts.ReturnAccountBasedOnAccountUID(SelectedFolder.accountUID)), oMailClient)

        End If
        If SelectedFolder.type = DirectMailClient.util.FolderType.LOCAL Then StopBrailleBusy()

        DisplayCurrentMessageInfo()
    End Sub
    ''' <summary>
    ''' Entry point for deleting. It first guards the local Trash size, then handles open emails of
    ''' the affected messages, then decides whether deletion is permanent, and finally asks for
    ''' confirmation. The callback does the work. Marked messages take priority; the current message
    ''' is used only when none are marked.
    ''' </summary>
    Private Sub DeleteMessages()

        Dim SelectedFolder As MailFolder = SelectedMailFolder()

        ' check if the local Trash folder is over loaded, and display a dialog for informing user and offering
        ' him the option to completely delete every message, not just move to Trash
        If SelectedFolder Is Nothing OrElse SelectedFolder.messages.Count <= 0 Then Exit Sub
        ' Example: deleting from a local folder other than Trash while local Trash holds 1001
        ' messages shows the exceeded-count notice instead, with nothing closed or asked. Trash
        ' itself, IMAP folders, and runs with bDeleteCompletely already set skip this guard.
        If SelectedFolder.type = DirectMailClient.util.FolderType.LOCAL AndAlso (Not SelectedFolder Is oMailClient.folders.Trash()) AndAlso _
            oMailClient.folders.Trash().allMessages.Count > 1000 AndAlso (Not bDeleteCompletely) Then

            ShowNumberOfLocalMessagesExceededMessage(oMailClient.folders.Trash().ToString())
        Else
            ' Runs before the confirmation, so it happens even if the user then answers No.
            CloseMarkedOrCurrentEmailsFromFolder(SelectedFolder)

            If SelectedFolder.type = DirectMailClient.util.FolderType.IMAP Then
                Dim account As Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(SelectedFolder.accountUID)
                If Not account Is Nothing Then
                    ' An IMAP account with no user-chosen Trash folder forces permanent deletion,
                    ' and the confirmation text below changes to say so.
                    If String.IsNullOrEmpty(account.oIMAPSettings.sUserSelectedTrashFolder) Then
                        bDeleteCompletely = True
                    End If
                End If
            End If

            If SelectedFolder.NumberOfSelectedMessages > 0 Then

                ' Close all the open files which belongs to emails marked to be deleted
                Dim mm As MailMessage
                For Each mm In SelectedFolder.messages
                    ' Every marked message that is open gets a close attempt. A new email with
                    ' unsaved changes stays open, because CloseMessage returns False for it.
                    If mm.marked Then CloseMessageByFileName(mm.emlFileName)
                Next

                Dim ConfirmMsg As String = ""
                If bDeleteCompletely Then
                    ' Example: with 3 marked messages the text starts with "3 ", followed by the
                    ' localized words for messages and marked, then the question.
                    ConfirmMsg = SelectedFolder.NumberOfSelectedMessages & " " & localization.msg_Messages & " " & localization.msg_Marked & ". " & localization.msg_YouWantToCompletelyDeleteThem
                Else
                    ConfirmMsg = SelectedFolder.NumberOfSelectedMessages & " " & localization.msg_Messages & " " & localization.msg_Marked & ". " & localization.msg_YouWantToDeleteThem
                End If

                ' The deletion runs only in the callback and only on Yes. No is the default
                ' button.
                Pronto.StandardDialogs.MsgBox.Show(ConfirmMsg, ConfirmMsg, Pronto.StandardDialogs.MsgBox.enButtons.YesNo, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtNo, AddressOf DeleteMessagesDialogResult)
            ElseIf Not SelectedFolder.CurrentMailMessage Is Nothing Then

                ' Close all the open files which belongs to the current email
                CloseMessageByFileName(SelectedFolder.CurrentMailMessage.emlFileName)

                Dim ConfirmMsg As String = ""
                If bDeleteCompletely = True Then
                    ConfirmMsg = localization.msg_YouWantToCompletelyDeleteTheCurrentMessage
                Else
                    ConfirmMsg = localization.msg_YouWantToDeleteTheCurrentMessage
                End If
                ' The current-message callback re-checks that a current message still exists
                ' before acting.
                Pronto.StandardDialogs.MsgBox.Show(ConfirmMsg, ConfirmMsg, Pronto.StandardDialogs.MsgBox.enButtons.YesNo, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtNo, AddressOf DeleteCurrentMessageDialogResult)

            End If
        End If
    End Sub

#End Region

#End Region

#Region " MailClient Event Handlers "
#Region " IMAP "

#Region " Handles oMailClient.IMAPMessageBodyReceived "
    ''' <summary>
    ''' Called when an IMAP message body has arrived. If the target folder already holds a message
    ''' with the same ID, that folder instance replaces the event's object, so the pending user
    ''' operation works on the folder's own message.
    ''' </summary>
    Private Sub oMailClient_IMAPMessageBodyReceived(ByVal oAccount As Email.Tools.Account, ByVal sFolderName As String, ByVal oMailMessage As MailMessage) Handles oMailClient.IMAPMessageBodyReceived
        ' The status box is switched off first, even when the event is then ignored for a missing
        ' account, folder or message.
        bShowStatusBox = False
        If oAccount Is Nothing Then Exit Sub
        ' The folder name is trimmed before lookup, so surrounding spaces in the event data do not
        ' cause a miss.
        Dim targetFolder As MailFolder = oMailClient.folders.ReturnFolderBasedOnAccountAndFolderName(oAccount, sFolderName.Trim())
        If targetFolder Is Nothing OrElse oMailMessage Is Nothing Then Return

        Dim existingMessage As MailMessage
        existingMessage = targetFolder.ReturnMessageByUID(oMailMessage.messageID, 0)
        If Not existingMessage Is Nothing Then
            oMailMessage = existingMessage
        End If

        StartUserOperation(oMailMessage, targetFolder)
    End Sub

#End Region

#Region " Handles oMailClient.IMAPError "
    ''' <summary>
    ''' Builds one localized line: a prefix naming the IMAP operation and the account, then a reason
    ''' chosen by error code. Codes without a case keep only the prefix. The current message info is
    ''' refreshed before the text is shown, and it is shown only while the app is active.
    ''' </summary>
    Private Sub oMailClient_IMAPError(ByVal oAccount As Email.Tools.Account, ByVal eError As DirectMailClient.util.eMailClientErrors) Handles oMailClient.IMAPError
        Dim errorMsg As String

        errorMsg = localization.msg_ErrorIn & localization.msg_IMAPOperation + " " + localization.msg_Account + " " + oAccount.sAccountName + ". "
        Dim localizationTmp As clsEmailClientStrings = localization
        Select Case eError
            Case DirectMailClient.util.eMailClientErrors.NO_INTERNET_CONNECTION
                errorMsg = errorMsg + localizationTmp.msg_NoInternetConnectionAvailable

            Case DirectMailClient.util.eMailClientErrors.CONNECT_FAILED
                errorMsg = errorMsg + localizationTmp.msg_UnknownHostCheckTheInternetConnectionAndTheIMAPServerAddress

            Case DirectMailClient.util.eMailClientErrors.AUTHENTICATION_FAILED
                errorMsg = errorMsg + localizationTmp.msg_AuthenticationFailedCheckTheIMAPAccountSettings
            Case 50011, 50012, DirectMailClient.util.eMailClientErrors.OPERATION_MANUALLY_CANCELED '50011, 50012, 50016
                errorMsg = errorMsg + localizationTmp.msg_OperationFailed

            Case DirectMailClient.util.eMailClientErrors.FETCHING_MESSAGE_INFO_FAILED '50027
                errorMsg = errorMsg + localizationTmp.msg_UnableToDownloadMessagesInfo

            Case DirectMailClient.util.eMailClientErrors.FETCHING_COMPLETE_MESSAGE_FAILED '50028
                errorMsg = errorMsg + localizationTmp.msg_UnableToDownloadTheMessage

            Case DirectMailClient.util.eMailClientErrors.APPENDING_MESSAGE_TO_FOLDER_FAILED  '50021
                errorMsg = errorMsg + localizationTmp.msg_UnableToAddMessages + ". " + localizationTmp.msg_MessageWasSavedInTheLocalDraftsFolder

            Case DirectMailClient.util.eMailClientErrors.COPYING_MESSAGES_FAILED  '50022
                errorMsg = errorMsg + localizationTmp.msg_UnableToCopyMessages

            Case DirectMailClient.util.eMailClientErrors.MOVING_MESSAGES_FAILED  '50023
                errorMsg = errorMsg + localizationTmp.msg_UnableToMoveMessages

            Case DirectMailClient.util.eMailClientErrors.DELETING_MESSAGES_FAILED '50024
                errorMsg = errorMsg + localizationTmp.msg_UnableToDeleteMessages

            Case DirectMailClient.util.eMailClientErrors.NOT_ENOUGH_LOCAL_STORAGE '50013
                errorMsg = errorMsg + localizationTmp.msg_UnableToDownloadTheMessage + ". " + localizationTmp.msg_NotEnoughAvailableMemory

            Case DirectMailClient.util.eMailClientErrors.MESSAGE_EXCEEDS_THE_LIMIT '50020
                errorMsg = errorMsg + localizationTmp.msg_UnableToDownloadTheMessage + ". " + String.Format(localizationTmp.msg_TheMessageSizeLimitSetForAccountXIsDependentOfTheAttachmentsSizeYMB, oAccount.sAccountName, oAccount.MaximumSizeOfAttachmentsInMB)

            Case DirectMailClient.util.eMailClientErrors.CREATING_FOLDER_FAILED ' 50029
                ' A failed folder creation brings the folder form back. If the application is
                ' active it is shown at once; otherwise its name is recorded in listofShownForms.
                If IsApplicationActive() Then
                    formEmailFolder.ShowMe()
                Else
                    AddFormToTheOpenFormsList(formEmailFolder.Name)
                End If
                errorMsg = errorMsg + localizationTmp.msg_UnableToCreateFolder

            Case DirectMailClient.util.eMailClientErrors.CREATING_DEFAULT_FOLDERS_FAILED '50030
                ' Both texts are trimmed at the join, so exactly one space separates them.
                errorMsg = errorMsg + localizationTmp.msg_CreatingDefaultMailboxes.TrimEnd + " " + localizationTmp.msg_LocalFoldersWillBeUsedForTheDraftsAndSentEmailMessages.TrimStart

            Case DirectMailClient.util.eMailClientErrors.RENAMING_FOLDER_FAILED ' 50031
                errorMsg = errorMsg + localizationTmp.msg_UnableToRenameFodler

            Case DirectMailClient.util.eMailClientErrors.DELETING_FOLDER_FAILED '50032
                errorMsg = errorMsg + localizationTmp.msg_UnableToDeleteFolder

            Case DirectMailClient.util.eMailClientErrors.FETCHING_FOLDERS_LIST_FAILED '50025
                errorMsg = errorMsg + localizationTmp.msg_UnableToFetchIMAPFoldersList

            Case DirectMailClient.util.eMailClientErrors.FETCHING_FOLDERS_LIST_PARTIALY_RECEIVED '50026
                errorMsg = errorMsg + localizationTmp.msg_SomeOfTheIMAPFoldersAreNotAvailable

            Case DirectMailClient.util.eMailClientErrors.SEARCHING_FOR_MESSAGES_FAILED '50033
                ' For search failures the message info is refreshed here and again after the
                ' Select.
                DisplayCurrentMessageInfo()
                errorMsg = errorMsg + localizationTmp.msg_SearchOperationFailed

            Case DirectMailClient.util.eMailClientErrors.SETTINGS_MESSAGE_FLAGS '50034
                ' Flag-setting errors are silent: no refresh and no message.
                Return
        End Select
        localizationTmp = Nothing
        DisplayCurrentMessageInfo()
        ShowMessageIfAppIsActive(errorMsg, errorMsg, False)
    End Sub

    ''' <summary>
    ''' Keeps each form name at most once, moved to the end of the list. For example, adding B to
    ''' [A, B, C] gives [A, C, B].
    ''' </summary>
    Private Sub AddFormToTheOpenFormsList(ByVal formName As String)
        If listofShownForms.Count > 0 Then
            listofShownForms.RemoveAll(Function(x) x = formName)
        End If
        listofShownForms.Add(formName)
    End Sub
#End Region

#End Region

#Region " POP3 "
#Region " Handles oMailClient.OnReceiveComplete "
    ''' <summary>
    ''' Runs when a POP3 receive finishes. It builds a summary from the received count, appends
    ''' every error cached by oMailClient_OnErrorReceiving during the run, and clears the cache so
    ''' each error is reported once. Example: 2 received plus one cached error gives "2 &lt;messages
    ''' received&gt;. &lt;error text&gt;".
    ''' </summary>
    Private Sub oMailClient_OnReceiveComplete(ByVal iNrOfReceivedMessages As Integer, ByVal isSilentOperation As Boolean) Handles oMailClient.POPReceiveComplete

        Dim sMsg As String = ""
        If iNrOfReceivedMessages > 0 Then
            sMsg = CStr(iNrOfReceivedMessages) & " " & localization.msg_MessagesReceived
        Else
            sMsg = localization.msg_NoNewMessagesReceived
        End If
        If listOfCachedTextMessages.Count > 0 Then
            Dim cachedTextMessage As String
            For Each cachedTextMessage In listOfCachedTextMessages
                sMsg = sMsg & ". " & cachedTextMessage
            Next
            listOfCachedTextMessages.Clear()
        End If

        ' The Inbox is always sorted, but switched to only when new messages arrived and the app
        ' is active. Silent runs still sort and clear the cache but show nothing.
        oMailClient.folders.Inbox.SortAllEmailsByDate()
        If IsApplicationActive() AndAlso iNrOfReceivedMessages > 0 Then SwitchToFolder(oMailClient.folders.Inbox)
        If Not isSilentOperation Then ShowMessageIfAppIsActive(sMsg, sMsg, False)
    End Sub

#End Region

#Region " Handles oMailClient.OnReceiveProgress "
    Private Sub oMailClient_OnReceiveProgress(ByVal AccountName As String, ByVal MessageNo As Integer, ByVal MessageCount As Integer) Handles oMailClient.POPReceiveProgress
        Dim localizationTmp As clsEmailClientStrings = localization
        ' Produces progress text such as "3 <of> 10 <in> AccountName" from the message number, the
        ' total and the account.
        ShowMessageIfAppIsActive(MessageNo.ToString + " " + localizationTmp.msg_Of + " " + MessageCount.ToString + " " + localizationTmp.msg_In + " " + AccountName, "", True)
        localizationTmp = Nothing
    End Sub

#End Region

#Region " Handles oMailClient.OnErrorReceiving "
    ''' <summary>
    ''' POP errors are not shown here. They are cached and reported with the summary when the
    ''' receive completes, and the Inbox is sorted at this point as well.
    ''' </summary>
    Private Sub oMailClient_OnErrorReceiving(ByVal AccountName As String, ByVal eError As DirectMailClient.util.eMailClientErrors) Handles oMailClient.POPErrorReceiving
        oMailClient.folders.Inbox.SortAllEmailsByDate()
        Dim sMsg As String
        Dim localizationTmp As clsEmailClientStrings = localization
        sMsg = String.Format("{0} {1} {2} {3} {4}. ", localizationTmp.msg_ErrorIn.Trim, localizationTmp.msg_Receiving.Trim, localizationTmp.msg_Messages.Trim, localizationTmp.msg_Account.Trim, AccountName)

        Select Case eError
            Case DirectMailClient.util.eMailClientErrors.NO_INTERNET_CONNECTION
                sMsg = sMsg + localizationTmp.msg_NoInternetConnectionAvailable

            Case DirectMailClient.util.eMailClientErrors.CONNECT_FAILED
                sMsg = sMsg + localizationTmp.msg_UnknownHostCheckTheInternetConnectionAndTheServerAddress

            Case DirectMailClient.util.eMailClientErrors.AUTHENTICATION_FAILED
                sMsg = sMsg + localizationTmp.msg_AuthenticationFailedCheckTheAccountSettings

            Case 50011, 50012, 50016
                sMsg = sMsg + localizationTmp.msg_OperationFailed

            ' Code 50008 adds nothing to the cache, so it never appears in the summary.
            Case 50008
                Return

            Case DirectMailClient.util.eMailClientErrors.NOT_ENOUGH_LOCAL_STORAGE '50013
                ' A storage shortage replaces the whole text, dropping the generic prefix built
                ' above.
                sMsg = String.Format("{0} {1}.", localizationTmp.msg_NotEnoughAvailableSpaceOnTheStorageMediaForSavingTheEmailsFromAccount.Trim, AccountName)

            Case DirectMailClient.util.eMailClientErrors.OUT_OF_MEMORY '50014
                ShowOutOfMemoryError()
        End Select

        ' Trims the text and makes it end with a period before it is cached.
        If Not String.IsNullOrEmpty(sMsg) Then
            sMsg = sMsg.Trim
            If Not sMsg.EndsWith(".") Then sMsg = sMsg & "."
        End If

        ' Every other code, including unlisted ones, adds one cached entry.
        listOfCachedTextMessages.Add(sMsg)
        localizationTmp = Nothing
    End Sub

#End Region

#End Region

#Region " SMTP "
#Region " Handles oMailClient.SMTPError "
    ''' <summary>
    ''' Shows an SMTP failure with the account and how many messages went out before it, e.g.
    ''' "&lt;error in&gt; &lt;sending&gt; &lt;messages&gt; &lt;account&gt; Work. 2 &lt;messages
    ''' sent&gt;" followed by the reason. Codes without a case keep only this prefix.
    ''' </summary>
    Private Sub oMailClient_SMTPError(ByVal accountName As String, ByVal eError As DirectMailClient.util.eMailClientErrors, ByVal iSentMessages As Integer, ByVal iTotalMessagesToSend As Integer) Handles oMailClient.SMTPError
        Dim sMsg As String

        Dim localizationTmp As clsEmailClientStrings = localization
        sMsg = String.Format("{0} {1} {2} {3} {4}. {5} {6}", localizationTmp.msg_ErrorIn.Trim, localizationTmp.msg_Sending.Trim, localizationTmp.msg_Messages.Trim, localizationTmp.msg_Account.Trim, accountName, iSentMessages, localizationTmp.msg_MessagesSent)

        Select Case eError
            Case DirectMailClient.util.eMailClientErrors.AUTHENTICATION_FAILED
                sMsg = sMsg + " " + localizationTmp.msg_AuthenticationFailedCheckTheAccountSettings

            Case DirectMailClient.util.eMailClientErrors.BAD_USERNAME_OR_PASSWORD
                sMsg = sMsg + " " + localizationTmp.msg_AuthenticationFailed_UsernameOrPasswordAreInvalid

            Case DirectMailClient.util.eMailClientErrors.CONNECT_FAILED, DirectMailClient.util.eMailClientErrors.CONNECT_FAILED
                sMsg = sMsg + " " + localizationTmp.msg_UnknownHostCheckTheInternetConnectionAndTheServerAddress

            Case DirectMailClient.util.eMailClientErrors.DATA_UNAVAILABLE
                sMsg = sMsg + " " + localizationTmp.msg_ErrorReadingEmailData_EmailMessageMightBeCorrupted

            Case DirectMailClient.util.eMailClientErrors.NO_INTERNET_CONNECTION
                sMsg = sMsg + " " + localizationTmp.msg_NoInternetConnectionAvailable

            Case DirectMailClient.util.eMailClientErrors.COMMUNICATION_FAILURE
                sMsg = sMsg + " " + localizationTmp.msg_CommuncationFailure

            Case DirectMailClient.util.eMailClientErrors.RCPT_TO_INVALID
                sMsg = sMsg + " " + localizationTmp.msg_AtLeastOneRecipientAddressIsNotVaild

            Case DirectMailClient.util.eMailClientErrors.MAIL_FROM_INVALID
                sMsg = sMsg + " " + localizationTmp.msg_SenderAddressIsNotVaild

            Case DirectMailClient.util.eMailClientErrors.SENDING_EMAIL_DATA_FAILED
                sMsg = sMsg + " " + localizationTmp.msg_ErrorSendingEmailData

        End Select

        DisplayCurrentMessageInfo()
        ShowMessageIfAppIsActive(sMsg, sMsg, False)
        localizationTmp = Nothing

    End Sub
#End Region

#Region " Handles oMailClient.SMTPSendCompleted "
    ''' <summary>
    ''' After sending, the message info is refreshed, and the header of the current open message is
    ''' redrawn only when at least one email is open, before the sent count is shown.
    ''' </summary>
    Private Sub oMailClient_SMTPSendCompleted(ByVal oMailMessage As MailMessage, ByVal messagesSent As Int32, ByVal messagesCount As Int32) Handles oMailClient.SMTPSendCompleted
        Dim sMsg As String

        sMsg = String.Format("{0} {1}", messagesSent, localization.msg_MessagesSent)

        DisplayCurrentMessageInfo()
        If openEmailsList.Count > 0 Then
            ShowHeaderForCurrentOpenMessage(True)
        End If
        ShowMessageIfAppIsActive(sMsg, sMsg, False)

    End Sub

#End Region

#Region " Handles oMailClient.OnSendingMessage "
    Private Sub oMailClient_OnSendingMessage(ByVal accountName As String, ByVal messageNo As Int32, ByVal messagecount As Int32) Handles oMailClient.SMTPSendingMessage
        Dim localizationTmp As clsEmailClientStrings = localization
        ' Produces text such as "<Sending> 2 <of> 5" for each message as it goes out.
        ShowMessageIfAppIsActive(localizationTmp.msg_Sending & " " & messageNo & " " & localizationTmp.msg_Of.Trim & " " & messagecount, "", True)
        localizationTmp = Nothing
    End Sub
#End Region
#End Region

#End Region

#Region " Open Email Functions - Open messages in read only mode or editable mode "

    ''' <summary>
    ''' Creates an editor file from a received message and records it in openEmailsList with
    ''' isNewEmail False, so CloseMessage later treats it as a view with no save prompt. The file
    ''' name comes from the subject, or from the localized no-subject text when the subject is
    ''' empty.
    ''' </summary>
    Private Function OpenEmailAsReadOnly(ByVal mailMessage As MailMessage) As Boolean
        currentUserOperation = DirectMailClient.util.eUSEROperations.OPEN
        Dim openFileParams As FileParameters
        Dim fformat As Pronto.Editor.API.FileFormat
        Dim ed As util.OpenEmailInfo = New util.OpenEmailInfo


        Dim subject As String = mailMessage.subject
        If String.IsNullOrEmpty(subject) Then subject = localization.msg_NoSubject
        Dim defaultFileName = util.GenerateFileName(subject)

        If mailMessage.messageFormat = DirectMailClient.util.eMessageFormats.RTF Then
            fformat = Pronto.Editor.API.FileFormat.RTF
        Else
            fformat = Pronto.Editor.API.FileFormat.TXT
        End If

        ' A message downloaded with headers only gets a plain-text file holding a notice instead
        ' of its body.
        If mailMessage.headersOnly Then
            openFileParams = Pronto.Editor.API.NewFile(defaultFileName, Pronto.Editor.API.FileFormat.TXT, localization.msg_TheContentsOfTheMessageWasNotDownloadAsItExceededTheDefinedMessageSizeLimit, True, True)
        Else

            Dim messageBody As String
            ' Long bodies are cut. For example, a 40000-character body keeps its first 32000
            ' characters, placed under a localized notice and a dashed separator line.
            If mailMessage.MessageBody.Length > 32000 Then
                Dim expTxt As String
                expTxt = mailMessage.MessageBody.Substring(0, 32000)
                messageBody = localization.msg_MessageBodyIsTruncatedBecauseItExcedesCharacters & vbCrLf _
                      & "---------------------------" & vbCrLf & expTxt
            Else
                messageBody = mailMessage.MessageBody
            End If

            openFileParams = Pronto.Editor.API.NewFile(defaultFileName, fformat, messageBody, True, True)

        End If

        ed.isNewEmail = False
        ed.openEmailMessage = mailMessage
        ed.Editor_OpenMailParams = openFileParams

        ed.Editor_PreviousStatus = openFileParams.Status
        openEmailsList.Add(ed)
    End Function

    ''' <summary>
    ''' Works in two passes when attachments must be saved. The first call (bSaveAttachments True)
    ''' writes the attachment list to an .xml file, starts saving all attachments to Temporary, and
    ''' returns True without opening anything. When SAVE_ALL_ATTACHMENTS ends with
    ''' currentUserOperation OPEN, oMailClient_LOCALOperationEnded calls back with False and the
    ''' editor file is opened. A completed open returns False.
    ''' </summary>
    Private Function OpenEmailAsEditable(ByVal mailMessage As MailMessage, ByVal bSaveAttachments As Boolean) As Boolean
        Dim openFileParams As FileParameters
        Dim fformat As Pronto.Editor.API.FileFormat
        Dim ed As util.OpenEmailInfo

        If mailMessage.attachmentsList.Count > 0 AndAlso bSaveAttachments = True Then
            mailMessage.attachmentsList.SaveAttachmentsList(EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\" + DirectMailClient.util.ConvertStringToValidFileName(mailMessage.messageID) + ".xml")
            oMailClient.SaveAllAttachments(mailMessage, EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\")

            ' This pass returns before currentUserOperation is set below, so the caller must
            ' already have set it to OPEN for the completion event to route back here.
            Return True
        End If

        currentUserOperation = DirectMailClient.util.eUSEROperations.OPEN
        ed = New util.OpenEmailInfo

        ' The editor file is named from the localized new-message text plus the subject.
        Dim defaultFileName = util.GenerateFileName(localization.msg_NewMessage + ": " + mailMessage.subject)

        If mailMessage.messageFormat = DirectMailClient.util.eMessageFormats.RTF Then
            fformat = Pronto.Editor.API.FileFormat.RTF
        Else
            fformat = Pronto.Editor.API.FileFormat.TXT
        End If


        'Check for file associated with the mailMessage
        If mailMessage.attachmentsList.Count > 0 Then

            Dim notFoundAttList As List(Of MailAttachment)
            notFoundAttList = New List(Of MailAttachment)

            Dim att As MailAttachment
            ' Attachments whose file exists in Temporary get that directory as their path. The
            ' others are collected and removed after the loop, because a list cannot be changed
            ' while it is being enumerated.
            For Each att In mailMessage.attachmentsList
                ' The busy indicator is started and stopped around each single file check.
                StartBrailleBusy()
                If File.Exists(EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\" + att.FileName) Then
                    att.FilePath = EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\"
                Else
                    notFoundAttList.Add(att)
                End If
                StopBrailleBusy()
            Next

            If notFoundAttList.Count > 0 Then
                Dim na As MailAttachment
                For Each na In notFoundAttList
                    mailMessage.attachmentsList.Remove(na)
                Next
            End If
        End If

        ' Created with both flags False, unlike the view in OpenEmailAsReadOnly, which passes
        ' True, True.
        openFileParams = Pronto.Editor.API.NewFile(defaultFileName, fformat, mailMessage.MessageBody, False, False)

        ' isNewEmail True makes CloseMessage check this email for unsaved changes and offer to
        ' save.
        ed.isNewEmail = True
        ed.openEmailMessage = mailMessage
        ed.Editor_OpenMailParams = openFileParams

        ed.Editor_PreviousStatus = openFileParams.Status
        openEmailsList.Add(ed)

        ' Switches the editor menu to the email-specific entries for this open message.
        Editor_SetEmailSpecificMenuEntries(True)

        Return False
    End Function

#End Region

#Region " MailMessage - New Message related functions "

#Region " Handles oMailClient.LocalOperationEnded"
    ''' <summary>
    ''' Routes the end of a local background operation. Encode and decode go to their handlers. A
    ''' single saved attachment is opened if the attachments form started an open, or else a saved
    ''' notice is shown. A completed save-all continues a forward or an editable open, depending on
    ''' currentUserOperation, and otherwise shows a notice.
    ''' </summary>
    Private Sub oMailClient_LOCALOperationEnded(ByVal localOperation As DirectMailClient.util.eLOCALOperations, ByVal mailboxName As String, ByVal mail As MailMessage, ByVal accountEmail As String) Handles oMailClient.LOCALOperationEnded
        bShowStatusBox = False

        Select Case (localOperation)
            Case DirectMailClient.util.eLOCALOperations.ENCODE_MESSAGE
                HandleMessageEncodeDone(accountEmail, mailboxName, mail)
            Case DirectMailClient.util.eLOCALOperations.DECODE_MESSAGE
                HandleMessageDecodeDone(accountEmail, mailboxName, mail)
            Case DirectMailClient.util.eLOCALOperations.SAVE_ATTACHMENT
                If formAttachments.bOpenOperationInProgress Then
                    formAttachments.OpenSelectedAttachment(True)
                Else
                    ShowMessageIfAppIsActive(localization.msg_FileSaved, localization.msg_FileSaved, False)
                End If
            Case DirectMailClient.util.eLOCALOperations.SAVE_ALL_ATTACHMENTS
                If currentUserOperation = DirectMailClient.util.eUSEROperations.FORWARD Then
                    ForwardMessage(mail, False)
                ElseIf currentUserOperation = DirectMailClient.util.eUSEROperations.OPEN Then
                    OpenEmailAsEditable(mail, False)
                Else
                    ShowMessageIfAppIsActive(localization.msg_FilesSaved, localization.msg_FilesSaved, False)
                End If

        End Select

    End Sub
#End Region

#Region " Handles oMailClient.LOCALError"
    ''' <summary>
    ''' Reports local operation failures. An encode failure, which happens while saving a message,
    ''' reopens the new-email form for the current open email with its header marked modified,
    ''' together with a message asking to check the attachments list.
    ''' </summary>
    Private Sub oMailClient_LOCALError(ByVal localOperation As DirectMailClient.util.eLOCALOperations, ByVal localError As DirectMailClient.util.eMailClientErrors) Handles oMailClient.LOCALError
        bShowStatusBox = False

        Select Case localOperation
            Case DirectMailClient.util.eLOCALOperations.SAVE_ATTACHMENT, DirectMailClient.util.eLOCALOperations.SAVE_ALL_ATTACHMENTS
                ShowMessageIfAppIsActive(localization.msg_ErrorIn + " " + localization.msg_SaveAttachment, localization.msg_ErrorIn + " " + localization.msg_SaveAttachment, False)
            Case DirectMailClient.util.eLOCALOperations.ENCODE_MESSAGE
                Dim msgToBeDisp As String
                msgToBeDisp = localization.msg_ErrorIn & " " & localization.msg_SavingMessage.Trim & " " & localization.msg_PleaseCheckTheAttachmentsList.Trim
                ' Out-of-memory during encoding adds the not-enough-memory text to that message.
                If localError = DirectMailClient.util.eMailClientErrors.OUT_OF_MEMORY Then
                    msgToBeDisp = msgToBeDisp & " " & localization.msg_NotEnoughAvailableMemory.Trim
                End If
                Dim openEmail As util.OpenEmailInfo = CurrentOpenEmail
                If Not openEmail Is Nothing AndAlso Not openEmail.openEmailMessage Is Nothing Then
                    openEmail.bHeaderDataModified = True
                    formNewEmail.Show(openEmail, True, oMailClient.accounts, False, False)
                End If

                ShowMessageIfAppIsActive(msgToBeDisp, msgToBeDisp, False)

            Case Else
                ' For other operations, out-of-memory goes to the shared out-of-memory handler
                ' instead of the generic failure text.
                If localError = DirectMailClient.util.eMailClientErrors.OUT_OF_MEMORY Then
                    oMailClient_OutOfMemoryException()
                Else
                    ShowMessageIfAppIsActive(localization.msg_OperationFailed, localization.msg_OperationFailed, False)
                End If

        End Select
    End Sub
#End Region
#End Region

End Class

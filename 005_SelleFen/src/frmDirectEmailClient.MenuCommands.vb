Imports DirectMailClient
Imports DirectMailClient.util
Imports System.IO

Imports Pronto.AppsLocalization
Imports Pronto.Calculators
Imports Pronto.Controls
Imports Pronto.Diagnostic
Imports Pronto.Editor
Imports Pronto.ExceptionsSubsystem
Imports Pronto.FileManagerApp
Imports Pronto.KeyPad
Imports Pronto.Speech
Imports Pronto.StandardDialogs

Partial Public Class frmDirectEmailClient
    Inherits System.Windows.Forms.Form

    Private Sub miNewFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNewFolder.Click

        Dim folderInfo As FolderNameInfo = SelectedMailFolderNameInfo()

        If folderInfo Is Nothing Then Exit Sub


        ' The folder form carries out the creation. The selected folder and the mail client are
        ' passed to it as context.
        formEmailFolder.RequestInputToFolderOperation(frmFolder.eFolderOperationType.NewFolder, folderInfo, oMailClient)

    End Sub

    Private Sub miFolderRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFolderRename.Click


        Dim folderInfo As FolderNameInfo = SelectedMailFolderNameInfo()

        If folderInfo Is Nothing Then Exit Sub

        ' Rename goes through the same folder form with the selected folder.
        formEmailFolder.RequestInputToFolderOperation(frmFolder.eFolderOperationType.RenameFolder, folderInfo, oMailClient)

    End Sub

    Private Sub miOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miOpen.Click

        If crtFocusedContext = FocusedContext.FoldersList Then

            FetchMessagesInfo()

        ElseIf crtFocusedContext = FocusedContext.EmailMessage Then

            'get the selected folder from the UI list
            Dim selectedFolder As MailFolder = SelectedMailFolder()

            If selectedFolder Is Nothing Then

                Exit Sub

            End If

            'is it an inbox folder in the POP3 account?
            If selectedFolder.type = FolderType.IMAP Then
                'if there no loaded messages all attempts to load a new page will fail
                If Me.txtEmailMessages.Text = localization.msg_LoadMoreMessages Then

                    ' The last loaded message becomes current so the fetch below continues after
                    ' it. With no loaded messages, CurrentMailMessage is left as it was.
                    If (selectedFolder.messages.Count > 0) Then
                        'must retrieve the last current message only!!!!
                        selectedFolder.CurrentMailMessage = selectedFolder.messages(selectedFolder.messages.Count - 1)
                    End If

                    oMailClient.FetchMoreMessagesinfo(selectedFolder)

                    Exit Sub

                ElseIf selectedFolder.messages.Count = 0 Then 'call FetchMessagesInfo - it executes nop for already fetch pop3 messages

                    ' An Inbox with nothing loaded has no message to open, so the message list is
                    ' fetched instead.
                    FetchMessagesInfo()

                    Exit Sub
                End If
            End If

            currentUserOperation = eUSEROperations.OPEN

            StartUserOperation(selectedFolder.CurrentMailMessage, selectedFolder)

        End If

    End Sub
    Private WithEvents oSaveEmailDlg As SaveAsDlg

    Private Sub mi_email_Save_A_Copy_To_File_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_Save_A_Copy_To_File.Click

        messageToSave = Nothing
        messageDestinationPathAndFileName = ""


        ' Only an opened received message whose editor file is the foreground file can be saved;
        ' new emails are skipped. If nothing matches, messageToSave stays Nothing and the dialog
        ' handlers exit early.
        For Each item As OpenEmailInfo In openEmailsList

            If item.Editor_OpenMailParams Is Pronto.Editor.API.GetForegroundFile() AndAlso item.isNewEmail = False Then
                messageToSave = item.openEmailMessage
                ShowSaveLocalCopyDialog(messageToSave)
            End If

        Next

    End Sub

    Private Sub ShowSaveLocalCopyDialog(ByVal oMailMessage As MailMessage)

        If oMailMessage Is Nothing Then Exit Sub

        ' The dialog is created once and reused. The initial directory, "\edit" on the mail
        ' storage media when it exists, is set only at creation.
        If oSaveEmailDlg Is Nothing Then

            oSaveEmailDlg = New SaveAsDlg

            If Directory.Exists(MailStorageMediaName() + "\edit") Then

                oSaveEmailDlg.Directory = MailStorageMediaName() + "\edit"

            Else

                oSaveEmailDlg.Directory = MailStorageMediaName()

            End If
        End If

        oSaveEmailDlg.FileFilter.ShowFoldersOnly = True
        oSaveEmailDlg.FileFilter.FileSearchPattern = "*.eml"

        ' The suggested file name is built from the subject and always ends in ".eml".
        oSaveEmailDlg.Show(util.GenerateFileName(oMailMessage.subject) + ".eml")

    End Sub

    'save email as file dialog


    Private Sub oSaveEmailDlg_done(ByVal result As SaveAsDlg.enButton, ByVal fullname As String) Handles oSaveEmailDlg.done

        If messageToSave Is Nothing Then

            Exit Sub

        End If

        ' Stored before the overwrite prompt because OnSaveOverwrite runs later from the message
        ' box callback and reads the path from this field.
        messageDestinationPathAndFileName = fullname

        If result = SaveAsDlg.enButton.BtSave AndAlso String.IsNullOrEmpty(fullname) = False Then

            Dim message As String = ""

            If IO.File.Exists(fullname) Then

                ' Only the file name is shown: "\Card\edit\a.eml" gives "a.eml".
                message = fullname.Substring(fullname.LastIndexOf("\") + 1) + " " + localization.msg_FileAlreadyExistsOverwriteIt

                ' The answer arrives asynchronously in OnSaveOverwrite. messageToSave and the
                ' destination path must stay set until then.
                MsgBox.Show(message, message, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtNo, AddressOf OnSaveOverwrite)

            Else

                MessageSaveACopy()

            End If

        End If

    End Sub

    Private Sub OnSaveOverwrite(ByVal dlgRes As DialogResult)

        If messageToSave Is Nothing Then

            Exit Sub

        End If

        Dim message As String = ""

        If dlgRes = DialogResult.Yes Then

            Try

                If IO.File.Exists(Me.messageDestinationPathAndFileName) Then

                    ' The existing file is removed first because the two-argument File.Copy throws
                    ' when the destination already exists.
                    IO.File.Delete(Me.messageDestinationPathAndFileName)

                End If

                MessageSaveACopy()

            Catch ex As Exception

                ' This catches failures of the delete. Copy failures are handled inside
                ' MessageSaveACopy.
                MsgBox.ShowMessage(localization.msg_ErrorIn + " " + localization.msg_SaveAttachment, localization.msg_ErrorIn + " " + localization.msg_SaveAttachment, MsgBox.enMessageType.[error])

            End Try

        End If

    End Sub

    Private Sub MessageSaveACopy()

        Dim message As String = ""

        ' Only a destination with strictly more free space than the message size is written to.
        ' The directory is the path up to the last backslash: for "\Card\edit\a.eml" the space of
        ' "\Card\edit" is checked.
        If (ReturnFreeDiskSpace(Me.messageDestinationPathAndFileName.Substring(0, Me.messageDestinationPathAndFileName.LastIndexOf("\"))) > messageToSave.sizeInBytes) Then

            Try

                StartBrailleBusy()

                ' Non-IMAP messages and Outbox messages are copied from their own folder directory
                ' under rootDirectory. Other IMAP messages are copied from the Temporary
                ' directory. Or evaluates both sides, so oMailClient.folders.Outbox must exist
                ' even for non-IMAP messages.
                If (messageToSave.imapMessage = False Or messageToSave.folderID = oMailClient.folders.Outbox.folderID) Then

                    IO.File.Copy(oMailClient.rootDirectory + pecDBHandler.Instance.GetFolderNameFromID(messageToSave.folderID) + "\" + messageToSave.emlFileName, Me.messageDestinationPathAndFileName)

                Else

                    IO.File.Copy(oMailClient.rootDirectory + "Temporary\" + messageToSave.emlFileName, Me.messageDestinationPathAndFileName)

                End If

                StopBrailleBusy()

            Catch ex As Exception

                StopBrailleBusy()

                MsgBox.Show(localization.msg_OperationFailed, localization.msg_OperationFailed)

                ' Cleared on failure as well, so a later dialog callback cannot save this message
                ' without a new Save a copy command.
                messageToSave = Nothing

                Exit Sub
            End Try

            MsgBox.ShowMessage(localization.msg_FileSaved, localization.msg_FileSaved, MsgBox.enMessageType.hint)

        Else

            message = localization.msg_OperationFailed + localization.msg_NotEnoughAvailableSpaceOnTheStorageMedia
            MsgBox.Show(message, message)

        End If

        'set messageToSave to nothing in order not to be able to save it again
        'just when you press Save a copy to file to it will be set by the program

        messageToSave = Nothing

    End Sub

    Private Sub ShowNoAccountDefinedMessage()

        MsgBox.Show(localization.msg_OperationFailed + " " + localization.msg_NoAccountsDefined, localization.msg_OperationFailed + " " + localization.msg_NoAccountsDefined)

    End Sub


    Private Sub miNewEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miNewEmail.Click

        'create new email by called the function that generates a new email
        CreateNewEmail()

    End Sub

    Private Sub mi_email_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_New.Click

        'create new email but do not take text from text editor to be added in the new email
        CreateNewEmail()

    End Sub


    ''' <summary>
    ''' Both menu handlers call this with the default False, so text from the text editor is never
    ''' taken here.
    ''' </summary>
    Private Sub CreateNewEmail(Optional ByVal bUseTextFromTextEditor As Boolean = False)

        If oMailClient Is Nothing Then Exit Sub

        If oMailClient.accounts.Items.Count > 0 Then


            ' The sending account is the one that owns the selected folder. Without a selected
            ' folder no email is created.
            Dim folderInfo As FolderNameInfo = SelectedMailFolderNameInfo()
            If folderInfo Is Nothing Then Exit Sub

            Dim accountUsed As DirectMailClient.Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(folderInfo.AccountUID)

            formNewEmail.NewEmail(Nothing, accountUsed, oMailClient.accounts, util.eNewEmailType.NewEmail, util.eReply.ToAll, EmailClientAppSettings.Instance.SendEmailsInRTFFormat, bUseTextFromTextEditor)

        Else

            ShowNoAccountDefinedMessage()

        End If

    End Sub

    Private Sub miSelectUnselectCurrentItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSelectUnselectCurrentItem.Click

        Dim SelectedFolder As MailFolder = SelectedMailFolder()

        If SelectedFolder Is Nothing Then Exit Sub

        If SelectedFolder.CurrentMailMessage Is Nothing Then Exit Sub

        ' Toggles the mark of the current message. Nothing happens when no message is current.
        If SelectedFolder.CurrentMailMessage.marked = False Then

            SelectedFolder.MarkCurrentMessage()

        Else

            SelectedFolder.UnMarkCurrentMessage()

        End If

        DisplayCurrentMessageInfo()

    End Sub

    Private Sub miSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSelectAll.Click

        Dim SelectedFolder As MailFolder = SelectedMailFolder()

        If SelectedFolder Is Nothing Then Exit Sub

        If SelectedFolder.LocalMessagesCount() <= 0 Then Exit Sub

        SelectedFolder.MarkAllMessages()
        ' Set after Select all and Reverse selection. Both exit earlier when the folder has no
        ' local messages.
        Me.bSelectOrReverseSelectionCalled = True
        InfoSpeakNumberOfSelectedItems()

        DisplayCurrentMessageInfo()

    End Sub

    Private Sub miSelectionReverse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSelectionReverse.Click

        Dim SelectedFolder As MailFolder = SelectedMailFolder()

        If SelectedFolder Is Nothing Then Exit Sub

        If SelectedFolder.LocalMessagesCount() <= 0 Then Exit Sub

        SelectedFolder.MarkReverse()
        Me.bSelectOrReverseSelectionCalled = True
        InfoSpeakNumberOfSelectedItems()
        DisplayCurrentMessageInfo()

    End Sub

    Private Sub ShowNumberOfLocalMessagesExceededMessage(ByVal folderName As String)


        Dim message As String = localization.msg_OperationNotPermitted.Trim + " " + _
                                localization.msg_TheMaximumLimitOf1000MessagesPerFolderIsAlreadyExceededOrWillBeExceededAfterThisOperation.Trim + " " + _
                                localization.msg_Folder.Trim + " " + folderName

        ' The limit message is shown only when the application is active.
        ShowMessageIfAppIsActive(message, message, False)

    End Sub


    ''' <summary>This function performs the operation specified by the operation param in the selected folder
    ''' </summary>
    ''' <returns>Return false if we should not display the destination folder selection form</returns>
    ''' <remarks></remarks>
    Private Function PerformFolderOperation(ByVal operation As frmFolders.eEmailOperationType) As Boolean

        Dim allFolders As New List(Of FolderNameInfo)()

        Dim SelectedFolder As MailFolder = SelectedMailFolder()

        If SelectedFolder Is Nothing OrElse SelectedFolder.messages.Count < 0 Then

            Return False

        ElseIf SelectedFolder.CurrentMailMessage Is Nothing AndAlso SelectedFolder.NumberOfSelectedMessages <= 0 Then

            Return False

        End If


        ' Destinations exclude the Outbox and the source folder, matched by name. A POP3 Inbox
        ' source offers only folders of its own account. Any other source offers custom folders of
        ' every account.
        For Each folderInfo As FolderNameInfo In lstFolders.Items

            'Each account has an Inbox and custom folders and the Outbox folder
            'The inbox folder of each account has accountUI and accountName empty
            'The outbox folder of each account has accountUI and accountName empty

            If folderInfo.Name <> "Outbox" And folderInfo.Name <> SelectedFolder.name Then

                'reject the same folder option for both move and copy - it's impossible to move/copy messages in the same folder

                If SelectedFolder.type = FolderType.IMAP Then
                    'the selected folder is a POP3 inbox and we add also custom IMAP folders that belong to the same account 

                    If folderInfo.AccountUID = SelectedFolder.accountUID Then

                        allFolders.Add(folderInfo)

                    End If

                ElseIf folderInfo.Type = FolderType.LOCAL Then

                    'the selected folder is an IMAP folder so we can copy/move the messages to the same account servers

                    allFolders.Add(folderInfo)

                End If

            End If

        Next

        ' With no destination, the user is told and the folder selection form is not shown.
        If allFolders.Count = 0 Then

            ShowMessageIfAppIsActive(localization.msg_NoValidDestinationFoldersAvailable, localization.msg_NoValidDestinationFoldersAvailable, False)

            Return False

        End If


        ' The destination form receives a FolderNameInfo built from the source folder so it knows
        ' where the messages come from.
        formEmailFolders.RequestDestinationFolderForEmailOperation(operation, allFolders, _
        New FolderNameInfo(SelectedFolder.name, SelectedFolder.aliasName, SelectedFolder.hierarchySeparator, _
        SelectedFolder.type, SelectedFolder.accountUID, SelectedFolder.accountName))

    End Function

    Private Sub miCopyMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCopyMessage.Click

        If crtFocusedContext <> FocusedContext.EmailMessage Then Exit Sub

        PerformFolderOperation(frmFolders.eEmailOperationType.Copy)

    End Sub

    Private Sub miMoveMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miMoveMessage.Click

        If crtFocusedContext <> FocusedContext.EmailMessage Then Exit Sub

        PerformFolderOperation(frmFolders.eEmailOperationType.Move)

    End Sub

    Private Sub miDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDelete.Click

        ' Delete acts on the folder when the folder list has focus and on the messages when the
        ' message line has focus. In other contexts it does nothing.
        Select Case crtFocusedContext

            Case FocusedContext.FoldersList

                DeleteCurrentFolder()

            Case FocusedContext.EmailMessage

                DeleteMessages()

            Case Else

                Exit Sub

        End Select

    End Sub

    Private Sub miDeleteCompletely_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDeleteCompletely.Click

        ' The flag is set before reusing the normal delete handler and is not cleared here.
        bDeleteCompletely = True
        miDelete_Click(Nothing, Nothing)

    End Sub

    Private Sub ReceiveMessages()

        If oMailClient.Settings.Accounts.Items.Count > 0 Then

            If oMailClient.Settings.Accounts.IsThereAtLeastOneActivePopAccount() Then

                ' Receiving is refused once the Inbox holds more than 1000 messages. At exactly
                ' 1000 it still receives.
                If oMailClient.folders.Inbox.allMessages.Count > 1000 Then
                    Me.ShowNumberOfLocalMessagesExceededMessage(oMailClient.folders.Inbox.ToString)

                Else

                    oMailClient.ReceiveMessages()

                End If

            Else

                ShowMessageIfAppIsActive(localization.msg_NoPOP3AccountsEnabled, localization.msg_NoPOP3AccountsEnabled, False)

            End If

        Else

            ShowMessageIfAppIsActive(localization.msg_NoAccountsDefined, localization.msg_NoAccountsDefined, False)

        End If

    End Sub

    Private Sub miReceive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReceive.Click

        'setting the crtOperation variable to ReceivePOP3 in order to manage the send/receive error appropriately
        crtOperation = CurrentOperation.ReceivePOP
        ReceiveMessages()

    End Sub

    Private Sub miSendAllMessages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSendAllMessages.Click

        'setting the crtOperation variable to SendSMTP in order to manage the send/receive error appropriately
        crtOperation = CurrentOperation.SendSMTP
        oMailClient.SendAllEmailMessages()

    End Sub

    Private Sub miNumberOfMessages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miNumberOfMessages.Click
        InformAboutNumberOfMessages()
    End Sub

    Private Function FolderInfoForBraille() As String

        Dim info As String = ""
        'get the selected folder from the UI list
        Dim selectedFolder As MailFolder = SelectedMailFolder()

        If selectedFolder Is Nothing Then

            Return info

        ElseIf selectedFolder.type = FolderType.LOCAL Then

            'custom folder information consists of numberOfLocalMessages/numberOfUnreadMessages

            If selectedFolder.LocalMessagesCount > 0 Then

                ' Custom folders show local/unread, for example " (12/3)".
                info = " (" + selectedFolder.LocalMessagesCount.ToString + "/" + selectedFolder.ReturnNumberOfUnreadEmails.ToString + ")"

            Else

                info = ", " + localization.msg_NoMessages

            End If

        Else

            'inbox folder information consists of numberOfMessagesOnServer/numberOfLocalMessages/numberOfUnreadMessages

            If selectedFolder.LocalMessagesCount > 0 Then

                ' The Inbox shows server/local/unread, for example " (40/12/3)". With nothing
                ' loaded it shows " (40/0)".
                info = " (" + selectedFolder.numberOfMessagesOnServer.ToString + "/" + selectedFolder.LocalMessagesCount.ToString + "/" + selectedFolder.ReturnNumberOfUnreadEmails.ToString + ")"

            Else

                info = " (" + selectedFolder.numberOfMessagesOnServer.ToString + "/" + selectedFolder.LocalMessagesCount.ToString + ")"

            End If

        End If

        Return info

    End Function

    Private Function FolderInfoForSpeech() As String

        Dim info As String = ""
        'get the selected folder from the UI list
        Dim selectedFolder As MailFolder = SelectedMailFolder()

        If selectedFolder Is Nothing Then

            Return info

        End If

        If selectedFolder.LocalMessagesCount > 0 Then

            If selectedFolder.type = FolderType.IMAP Then

                'inbox folder information consists of numberOfMessagesOnServer, loaded messages, unread messages

                info = String.Format("{0}, {1} {2}, {3} {4}, {5} {6}", selectedFolder.ToString, selectedFolder.numberOfMessagesOnServer, _
                                                    localization.msg_Messages, selectedFolder.LocalMessagesCount, localization.msg_LoadedMessages, _
                                                    selectedFolder.ReturnNumberOfUnreadEmails, localization.msg_Unread)

            Else

                info = String.Format("{0}, {1} {2}, {3} {4} ", selectedFolder.ToString, selectedFolder.LocalMessagesCount, _
                                                 localization.msg_Messages, selectedFolder.ReturnNumberOfUnreadEmails, _
                                                 localization.msg_Unread)

            End If

            ' The marked count is added only when at least one message is marked.
            If selectedFolder.NumberOfSelectedMessages > 0 Then

                info = String.Format("{0}, {1} {2}", info, selectedFolder.NumberOfSelectedMessages, localization.msg_Marked)

            End If

        ElseIf selectedFolder.type = FolderType.IMAP Then

            info = String.Format("{0}, {1} {2}, {3} {4}", selectedFolder.ToString, selectedFolder.numberOfMessagesOnServer, _
                                            localization.msg_Messages, selectedFolder.LocalMessagesCount, localization.msg_LoadedMessages)

        Else

            info = String.Format("{0}, {1}", selectedFolder.ToString, localization.msg_NoMessages)

        End If

        Return info

    End Function

    Private Function EmailLineInfoForSpeech() As String

        Dim info As String = ""
        'in Present the number of messages is stored only in folder.numberOfMessagesOnServer
        'do not use folder.Count because it has beed modified by Fetch More  messages operation

        'get the selected folder from the UI list
        Dim selectedFolder As MailFolder = SelectedMailFolder()

        If selectedFolder Is Nothing Then

            Return info
        End If

        If selectedFolder.LocalMessagesCount() > 0 Then

            Dim message As MailMessage

            ' if no current message, display the first one
            If selectedFolder.CurrentMailMessage Is Nothing Then
                ' Falls back to the first message so a line is still spoken when no message is
                ' current.
                message = selectedFolder.GetFirstMessage()
            Else
                message = selectedFolder.CurrentMailMessage
            End If

            If message Is Nothing Then
                Return info
            End If

            info = MessageInfoForSpeech(message, selectedFolder, oMailClient)

        ElseIf (selectedFolder.type = FolderType.IMAP AndAlso selectedFolder.numberOfMessagesOnServer > 0) Then

            ' An Inbox with messages on the server but none loaded speaks the server count and the
            ' loaded count.
            info = String.Format("{0} {1}, {2} {3}, {4} {5}", selectedFolder.numberOfMessagesOnServer, localization.msg_Messages, _
                selectedFolder.LocalMessagesCount, localization.msg_LoadedMessages, selectedFolder.ToString(), localization.msg_Folder)

        Else

            info = localization.msg_NoMessagesIn + selectedFolder.ToString() + " " + localization.msg_Folder

        End If

        Return info

    End Function

    Private Sub InformAboutNumberOfMessages()

        'get the selected folder from the UI list
        Dim selectedFolder As MailFolder = SelectedMailFolder()

        'do not remove it - selectedFolder - can be Nothing if no folders are displayed in the listbox
        If selectedFolder Is Nothing Then

            Exit Sub

        End If

        Dim message As String = ""

        If selectedFolder.LocalMessagesCount > 0 Then

            If selectedFolder.filterMode Then

                ' The position is the index of the current message plus one. Without a current
                ' message IndexOf gives -1 and the position reads 0.
                message = String.Format("{0} {1} {2} {3}. {4} {5}", localization.msg_SearchResult.Trim(), (selectedFolder.messages.IndexOf(selectedFolder.CurrentMailMessage) + 1).ToString(), _
                        localization.msg_Of.Trim(), selectedFolder.LocalMessagesCount, selectedFolder.ReturnNumberOfUnreadEmails, localization.msg_Unread.Trim())

            ElseIf selectedFolder.type = FolderType.IMAP Then

                message = String.Format("{0} {1} {2} {3} {4}. {5} {6}", localization.msg_Message.Trim(), (selectedFolder.messages.IndexOf(selectedFolder.CurrentMailMessage) + 1).ToString(), _
                        localization.msg_Of.Trim(), selectedFolder.LocalMessagesCount, localization.msg_LoadedMessages, selectedFolder.ReturnNumberOfUnreadEmails, localization.msg_Unread.Trim())

            Else

                message = String.Format("{0} {1} {2} {3}. {4} {5}", localization.msg_Message.Trim(), (selectedFolder.messages.IndexOf(selectedFolder.CurrentMailMessage) + 1).ToString(), _
                        localization.msg_Of.Trim(), selectedFolder.LocalMessagesCount, selectedFolder.ReturnNumberOfUnreadEmails, localization.msg_Unread.Trim())

            End If

            If selectedFolder.NumberOfSelectedMessages > 0 Then

                message = message + ", " + CType(selectedFolder.NumberOfSelectedMessages, String) + " " + localization.msg_Marked

            End If

            MsgBox.Show(message, message)

        Else

            ' Inbox folder information consists of numberOfMessagesOnServer/numberOfLocalMessages(Unread)
            If selectedFolder.type = FolderType.IMAP Then

                ' An Inbox with nothing loaded reports the server count and the loaded count, for
                ' example "40 messages, 0 loaded messages".
                message = selectedFolder.numberOfMessagesOnServer & " " & localization.msg_Messages.Trim() & ", " & selectedFolder.LocalMessagesCount & " " & localization.msg_LoadedMessages.Trim()

            Else

                message = localization.msg_NoMessagesIn + selectedFolder.ToString() + " " + localization.msg_Folder

            End If

            MsgBox.Show(message, message)

        End If

    End Sub

    Private Sub miAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAccounts.Click
        ShowAccountsForm()
    End Sub

    Private Sub miNextEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miNextEmail.Click

        If crtFocusedContext <> FocusedContext.EmailMessage Then Exit Sub

        'get the selected folder from the UI list
        Dim selectedFolder As MailFolder = SelectedMailFolder()

        If selectedFolder Is Nothing Then Exit Sub

        If selectedFolder.LocalMessagesCount() > 0 Then

            Dim oNextMsg As MailMessage = selectedFolder.GetNextMessage()

            If oNextMsg Is Nothing Then

                'there are no more emails in the current folder
                'the next email does not exist

                'when clicking next email button on the last POP3 loaded message
                ' the user should be infoformed that there are messages to be loaded - or there are no more
                ' messages to be loaded from the server

                If selectedFolder.type = FolderType.LOCAL Then

                    Pronto.Audio.beep(Pronto.Audio.enBeep.err)

                ElseIf Me.txtEmailMessages.Text <> localization.msg_LoadMoreMessages AndAlso selectedFolder.filterMode = False Then

                    ' Past the last loaded Inbox message, the load-more prompt replaces the line
                    ' and no message is current. Open then sees this text and fetches the next
                    ' page. A second Next on the prompt, or Next in filter mode, only beeps.
                    Me.txtEmailMessages.Text = localization.msg_LoadMoreMessages
                    selectedFolder.lastCurrentMessageIndex += 1 'to make it 0 again
                    selectedFolder.CurrentMailMessage = Nothing

                Else

                    Pronto.Audio.beep(Pronto.Audio.enBeep.err)

                End If

            Else

                ' The line shows CurrentMailMessage rather than oNextMsg, so it relies on
                ' GetNextMessage having moved the current message.
                DisplayEmailInfoLine(selectedFolder.CurrentMailMessage, selectedFolder)

            End If

        Else

            ' nothing must appear on the screen
            'do not remove this else statement
            DisplayCurrentMessageInfo()

            Exit Sub

        End If


    End Sub

    Private Sub miPreviousEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPreviousEmail.Click

        If crtFocusedContext <> FocusedContext.EmailMessage Then Exit Sub

        'get the selected folder from the UI list
        Dim selectedFolder As MailFolder = SelectedMailFolder()

        If selectedFolder Is Nothing Then Exit Sub

        If selectedFolder.LocalMessagesCount() > 0 Then

            Dim oPrevMsg As MailMessage = selectedFolder.CurrentMailMessage

            oPrevMsg = selectedFolder.GetPreviousMessage()

            If oPrevMsg Is Nothing Then

                Pronto.Audio.beep(Pronto.Audio.enBeep.err)
                'there are no previous emails in the current folder
                'the previous email does not exist

            Else

                DisplayEmailInfoLine(selectedFolder.CurrentMailMessage, selectedFolder)

            End If

        Else

            'nothing must appear onscreen
            DisplayCurrentMessageInfo()

            'do not remove this else statement
            Exit Sub

        End If

    End Sub

    Private Sub miFirstEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFirstEmail.Click

        If crtFocusedContext <> FocusedContext.EmailMessage Then Exit Sub

        'get the selected folder from the UI list
        Dim selectedFolder As MailFolder = SelectedMailFolder()

        If selectedFolder Is Nothing Then Exit Sub

        If selectedFolder.LocalMessagesCount() > 0 Then

            DisplayEmailInfoLine(selectedFolder.GetFirstMessage(), selectedFolder)

        Else

            'nothing must appear onscreen
            'do not remove this else statement
            DisplayCurrentMessageInfo()

            Exit Sub

        End If

    End Sub

    Private Sub miLastEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miLastEmail.Click

        If crtFocusedContext <> FocusedContext.EmailMessage Then Exit Sub

        'get the selected folder from the UI list
        Dim selectedFolder As MailFolder = SelectedMailFolder()

        If selectedFolder Is Nothing Then Exit Sub

        If selectedFolder.LocalMessagesCount > 0 Then

            DisplayEmailInfoLine(selectedFolder.GetLastMessage(), selectedFolder)

        Else

            'nothing must appear on the screen
            'do not remove this else statement
            DisplayCurrentMessageInfo()

            Exit Sub

        End If

    End Sub

    Private Sub DeleteCurrentFolderDialogResult(ByVal dlgRes As DialogResult)
        'test dlgRes is for YES button result
        If dlgRes <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim SelectedFolder As MailFolder = SelectedMailFolder()
        If SelectedFolder Is Nothing Then Exit Sub

        ' A non-empty folder needs a second confirmation. Its marked or current open emails are
        ' closed before that question is asked, even if the user then answers No.
        If SelectedFolder.LocalMessagesCount > 0 Then

            CloseMarkedOrCurrentEmailsFromFolder(SelectedFolder)

            MsgBox.Show(localization.msg_FolderIsNotEmptyAreYouSureYouWantToDeleteIt, _
                localization.msg_FolderIsNotEmptyAreYouSureYouWantToDeleteIt, _
                MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtNo, AddressOf DeleteCallback)

            Exit Sub

        End If

        DeleteFolder(SelectedFolder)

    End Sub

    Private Sub DeleteCurrentFolder()

        Dim folderInfo As FolderNameInfo = SelectedMailFolderNameInfo()

        If folderInfo Is Nothing Then Exit Sub

        Dim ls As clsEmailClientStrings = localization

        Dim message As String

        'Only a 'CustomFolder' can be renamed or deleted
        'replaced an acount folder cannot be deleted or renamed either - will be managed by MailClient.DeleteFolder - thus we do not need to refer to it here

        If Me.oMailClient.folders.IsFolderValidForDeleteRename(folderInfo.Name) Then

            ' The prompt names the folder by its alias, while the validity check above uses its
            ' name.
            message = String.Format("{0} {1} {2}", ls.msg_Folder, folderInfo.AliasName, ls.msg_YouWantToDeleteIt)

            MsgBox.Show(message, message, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtNo, AddressOf DeleteCurrentFolderDialogResult)

        Else

            ' Folders that fail IsFolderValidForDeleteRename are never deleted from here.
            MsgBox.Show(ls.msg_YouAreNotAllowedToRenameOrDeleteThisFolder, ls.msg_YouAreNotAllowedToRenameOrDeleteThisFolder)


        End If

    End Sub

    ''' <summary>
    ''' The folder is read again from the list selection rather than passed along, so it must still
    ''' be selected when the second answer arrives.
    ''' </summary>
    Private Sub DeleteCallback(ByVal dlgRes As DialogResult)

        If dlgRes <> System.Windows.Forms.DialogResult.Yes Then Exit Sub


        Dim SelectedFolder As MailFolder = SelectedMailFolder()

        If SelectedFolder Is Nothing Then Exit Sub

        DeleteFolder(SelectedFolder)

    End Sub

    Private Sub DeleteFolder(ByVal oFolder As MailFolder)

        If Me.oMailClient.folders.DeleteFolder(oFolder, Me.oMailClient) = False Then

            MsgBox.Show(localization.msg_UnableToDeleteFolder, localization.msg_UnableToDeleteFolder)

        Else

            ' The folder list is rebuilt only after a custom folder is deleted.
            If oFolder.type = FolderType.LOCAL Then

                ListLocalEmailFolders()

            End If

        End If

    End Sub

End Class

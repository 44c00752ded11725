' Keeps the main form's folder list box in step with the mail client's local and IMAP folders, and
' handles reply, forward, close and old-format conversion on open messages. Local folders are
' rebuilt at the top of the list. Each account's IMAP folders follow the local folders and the
' folders of earlier accounts, inserted in name order, and stale entries are removed. Reply and
' forward find the editor's foreground file in openEmailsList through CurrentOpenEmail and pass
' its message to formNewEmail. After each list rebuild, the previous selection is restored or
' moved to the nearest entry in the same group.
Option Strict Off
Option Explicit On

Imports Pronto.ApplicationManager
Imports DirectMailClient
Imports DirectMailClient.util
Imports DirectMailClient.Email.Tools
Imports System.IO
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Xml
Imports Pronto
Imports Pronto.Controls
Imports Pronto.StandardDialogs.MsgBox

Partial Public Class frmDirectEmailClient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The dialog does not block. The user's answer reaches
    ''' ConvertLocalMessagesConfirmationCallback, and the same localized string is passed as both
    ''' message arguments.
    ''' </summary>
    Private Sub ConvertLocalMessagesRequestConfirmation()
        Pronto.StandardDialogs.MsgBox.Show(localization.msg_YouHaveEmailMessagesStoredOnProntoDeviceInTheOldFormat_ThisMessagesNeedToBeConvertedInOrderToViewThemWithThisVersionOfEmailClient_DoYouWishToConvertThem, localization.msg_YouHaveEmailMessagesStoredOnProntoDeviceInTheOldFormat_ThisMessagesNeedToBeConvertedInOrderToViewThemWithThisVersionOfEmailClient_DoYouWishToConvertThem, enButtons.YesNo, enDefaultBt.BtYes, AddressOf ConvertLocalMessagesConfirmationCallback)
    End Sub

    Private Sub ConvertLocalMessagesConfirmationCallback(ByVal dlgRes As System.Windows.Forms.DialogResult)
        ' Only Yes queues the conversion. On No nothing happens, and the conversion menu item
        ' stays available so the user can ask again.
        If dlgRes = DialogResult.Yes Then
            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(eMailOperationMode.LOCAL, eLOCALOperations.CONVERT_MESSAGES, Nothing, Nothing, Nothing, Nothing, False), oMailClient)
        End If
    End Sub

    Public Sub DisplayEmailInfoLine(ByVal oMailMessage As DirectMailClient.MailMessage, ByVal oFolder As DirectMailClient.MailFolder)
        txtEmailMessages.Text = util.MessageInfoForBraille(oMailMessage, oFolder, oMailClient)
    End Sub

    ''' <summary>
    ''' Does nothing if formAccounts has not been created yet by InstanciateApplicationForms.
    ''' </summary>
    Private Sub ShowAccountsForm()
        If Not formAccounts Is Nothing Then
            ' Pending queued mail operations are discarded before the accounts form is shown.
            oMailClient.emailOperationsQueue.Clear()
            formAccounts.InitAccountsForm(oMailClient.accounts)
            listofShownForms.Add(formAccounts.Name)
            ' Gives the accounts form the single settings form instance created in
            ' InstanciateApplicationForms.
            formAccounts.formAccountSettings = formAccountSettings
            formAccounts.ShowMe()
            formAccounts.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Maps the editor's foreground file to its OpenEmailInfo by reference identity (Is), not by
    ''' equality. It returns Nothing when there is no foreground file, no open emails, or no entry
    ''' holding that exact parameters object.
    ''' </summary>
    Private ReadOnly Property CurrentOpenEmail As util.OpenEmailInfo
        Get
            Dim oEmailParameters As Editor.API.FileParameters = Nothing
            Try
                oEmailParameters = Editor.API.GetForegroundFile
            Catch ex As Exception

            End Try
            If oEmailParameters Is Nothing Then
                Return Nothing
            End If
            If openEmailsList Is Nothing OrElse openEmailsList.Count = 0 Then
                Return Nothing
            End If
            For Each oOpenEmailInfo As util.OpenEmailInfo In openEmailsList
                If oOpenEmailInfo.Editor_OpenMailParams Is oEmailParameters Then
                    Return oOpenEmailInfo
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Resets the pending user operation, then opens a reply from the account whose address matches
    ''' the message's sCurrentAccountMailAddress. The result is whatever NewEmail reports.
    ''' </summary>
    Private Function ReplyMessage(ByVal oMessage As MailMessage, ByVal replyType As util.eReply) As Boolean
        currentUserOperation = eUSEROperations.NONE
        Dim bSuccess As Boolean = formNewEmail.NewEmail(oMessage, oMailClient.accounts.ReturnAccountBasedOnEmailAddress(oMessage.sCurrentAccountMailAddress), oMailClient.accounts, util.eNewEmailType.Reply, replyType, False, False)
        Return bSuccess
    End Function

    Private Function ReplyCurrentOpenMessage(ByVal replyType As util.eReply) As Boolean
        Dim oCurrentOpenEmail As util.OpenEmailInfo = CurrentOpenEmail
        ' With no matching open email this returns False without any dialog. Newly composed
        ' messages get the not-permitted dialog instead.
        If oCurrentOpenEmail Is Nothing Then Return False
        Me.BringToFront()
        If oCurrentOpenEmail.isNewEmail Then
            ShowOperationNotPermittedMessage()
            Return False
        Else
            Return ReplyMessage(oCurrentOpenEmail.openEmailMessage, replyType)
        End If
    End Function

    ''' <summary>
    ''' Has two paths. When the message has attachments and saving is requested, it only records
    ''' FORWARD in currentUserOperation and writes the attachment list and attachment files. It then
    ''' returns True without opening the compose form. Otherwise it opens a forward straight away,
    ''' using eReply.ToAll.
    ''' </summary>
    Private Function ForwardMessage(ByVal oMessage As MailMessage, ByVal bSaveAttachments As Boolean) As Boolean
        If oMessage.attachmentsList.Count > 0 AndAlso bSaveAttachments Then
            currentUserOperation = eUSEROperations.FORWARD
            ' The XML file is named after the message ID made file-name safe. The path is plain
            ' string concatenation, so RootDirectoryPath must already end with a separator for the
            ' file to land in its Temporary folder.
            oMessage.attachmentsList.SaveAttachmentsList(EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\" & ConvertStringToValidFileName(oMessage.messageID) & ".xml")
            oMailClient.SaveAllAttachments(oMessage, EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\")
            Return True
        Else
            currentUserOperation = eUSEROperations.NONE
            Return formNewEmail.NewEmail(oMessage, oMailClient.accounts.ReturnAccountBasedOnEmailAddress(oMessage.sCurrentAccountMailAddress), oMailClient.accounts, util.eNewEmailType.Forward, util.eReply.ToAll, False, False)
        End If
    End Function

    Private Function ForwardCurrentOpenMessage() As Boolean
        Dim oCurrentOpenEmail As util.OpenEmailInfo = CurrentOpenEmail
        Dim bSuccess As Boolean
        If oCurrentOpenEmail Is Nothing OrElse oCurrentOpenEmail.openEmailMessage Is Nothing Then Return False
        ' Headers-only messages are rejected before the form is brought forward, with an error
        ' rather than the not-permitted dialog.
        If oCurrentOpenEmail.openEmailMessage.headersOnly Then
            ShowMessage(localization.msg_OperationNotPermittedForIncompleteEmailMessages, localization.msg_OperationNotPermittedForIncompleteEmailMessages, enMessageType.[error])
            Return False
        End If
        Me.BringToFront()
        If oCurrentOpenEmail.isNewEmail Then
            ShowOperationNotPermittedMessage()
            Return False
        Else
            ' Forwarding from an open message always asks for attachments to be saved, so a
            ' message with attachments takes the save path in ForwardMessage.
            bSuccess = ForwardMessage(oCurrentOpenEmail.openEmailMessage, True)
        End If
        Return bSuccess
    End Function

    Private Sub ShowOperationNotPermittedMessage()
        Pronto.StandardDialogs.MsgBox.Show(localization.msg_OperationNotPermitedOnNewCreatedEmails, localization.msg_OperationNotPermitedOnNewCreatedEmails, enButtons.OK, enDefaultBt.BtOK, Nothing)
    End Sub

    ''' <summary>
    ''' Creates each child form once and reuses it on later calls. formAttachments must be created
    ''' first because frmEmail and frmNewEmail take it in their constructors, so all three share one
    ''' instance.
    ''' </summary>
    Private Sub InstanciateApplicationForms()
        If formAttachments Is Nothing Then
            formAttachments = New frmAttachments
        End If
        If formViewEmail Is Nothing Then
            formViewEmail = New frmEmail(formAttachments)
        End If
        If formNewEmail Is Nothing Then
            formNewEmail = New frmNewEmail(localization, MailStorageMediaName, formAttachments)
        End If
        If formEmailFolder Is Nothing Then
            formEmailFolder = New frmFolder(localization)
        End If
        If formEmailFolders Is Nothing Then
            formEmailFolders = New frmFolders
        End If
        If formAdvIMAPSettings Is Nothing Then
            formAdvIMAPSettings = New frmAdvIMAPSettings(localization)
        End If
        If formSearch Is Nothing Then
            formSearch = New frmSearch()
        End If

        If formAccountSettings Is Nothing Then
            formAccountSettings = New frmAccountSettings(localization)
        End If
        If formAccounts Is Nothing Then
            formAccounts = New frmAccounts(localization)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the local part of the folder list. It remembers the selected entry and its index,
    ''' removes every LOCAL entry, then reinserts the folders from localFoldersList at the top in
    ''' their order.
    ''' </summary>
    Private Sub ListLocalEmailFolders()
        Dim bLocalEmailsExist As Boolean = False
        Dim oSelectedFolder As FolderNameInfo = Nothing
        Dim nSelectedIndex As Integer = -1
        Dim nIndex As Integer
        Dim oLocalFolderNameInfoList As New List(Of FolderNameInfo)
        If lstFolders.Items.Count > 0 Then
            oSelectedFolder = SelectedMailFolderNameInfo()
            If Not oSelectedFolder Is Nothing Then
                nSelectedIndex = lstFolders.SelectedIndex
            End If
            For Each localFolderNameInfo As FolderNameInfo In lstFolders.Items
                If localFolderNameInfo.Type = FolderType.LOCAL Then
                    oLocalFolderNameInfoList.Add(localFolderNameInfo)
                End If
            Next
        End If
        If oLocalFolderNameInfoList.Count > 0 Then
            For Each localFolderNameInfo As FolderNameInfo In oLocalFolderNameInfoList
                lstFolders.Items.Remove(localFolderNameInfo)
            Next
        End If
        nIndex = 0
        ' Each new entry is selected and the next one goes just after it. For example, the first
        ' is inserted at 0 and nIndex becomes 1, the second at 1 and nIndex becomes 2. This relies
        ' on SelectFolderFromList actually selecting the inserted entry. If it selects nothing,
        ' SelectedIndex is -1 and the next entry goes back to position 0.
        Dim oNewFolderNameInfo As FolderNameInfo
        ' A missing or unreadable folder directory in GetFiles only skips the old-format check for
        ' that folder. Any other failure stops the loop there and the remaining local folders are
        ' not re-added.
        Try
            For Each oFolder As MailFolder In oMailClient.folders.localFoldersList
                oNewFolderNameInfo = New FolderNameInfo(oFolder.name, oFolder.aliasName, oFolder.hierarchySeparator, oFolder.type, oFolder.accountUID, oFolder.accountName)
                lstFolders.Items.Insert(nIndex, oNewFolderNameInfo)
                Try
                    ' Any *.xpml file in a local folder's directory counts as an old-format
                    ' message and enables the conversion menu item.
                    Dim sMsgFilesNames As String() = System.IO.Directory.GetFiles(EmailClientAppSettings.Instance.RootDirectoryPath & oFolder.name, "*.xpml")
                    If sMsgFilesNames.Length > 0 Then
                        bLocalEmailsExist = True
                    End If
                Catch ex As System.Exception
                End Try
                SelectFolderFromList(oNewFolderNameInfo)
                nIndex = lstFolders.SelectedIndex + 1
            Next
        Catch ex As System.Exception
        End Try
        'Select folder
        If lstFolders.Items.Count > 0 Then
            ' On first start with an active POP default account, Inbox wins over any earlier
            ' selection and bFirstStart is cleared. If the earlier selection was not local, the
            ' selection left by the insertion loop stays.
            If bFirstStart AndAlso Not oMailClient.accounts.DefaultAccount Is Nothing AndAlso oMailClient.accounts.DefaultAccount.oPOPSettings.bActive Then
                SelectFolderFromList(oMailClient.folders.Inbox)
                bFirstStart = False
            ElseIf Not oSelectedFolder Is Nothing AndAlso oSelectedFolder.Type = FolderType.LOCAL Then
                If lstFolders.Items.IndexOf(oSelectedFolder) > -1 Then
                    SelectFolderFromList(oSelectedFolder)
                ElseIf nSelectedIndex > -1 Then
                    If ReturnLastFolderIndexBelongingToAnAccount(Nothing) > -1 Then
                        If ReturnLastFolderIndexBelongingToAnAccount(Nothing) >= nSelectedIndex Then
                            lstFolders.SelectedIndex = nSelectedIndex
                        Else
                            lstFolders.SelectedIndex = ReturnLastFolderIndexBelongingToAnAccount(Nothing)
                        End If
                    End If
                Else
                    SelectFolderFromList(oMailClient.folders.Inbox)
                End If
            End If
        End If
        If bLocalEmailsExist Then
            mi_convertOldMessages.Enabled = True
            ' The conversion prompt opens by itself only once while bFirstConversionDone stays
            ' set. After that, only the menu item offers it.
            If Not bFirstConversionDone Then
                bFirstConversionDone = True
                ConvertLocalMessagesRequestConfirmation()
            End If
        Else
            mi_convertOldMessages.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' An empty or Nothing UID means the LOCAL group. It returns the index of the group's last
    ''' entry, or -1 if the group has no entries. The callers use it to clamp a stale selection
    ''' index inside one group.
    ''' </summary>
    Private Function ReturnLastFolderIndexBelongingToAnAccount(ByVal accountUID As String) As Integer
        If lstFolders.Items.Count = 0 Then
            Return -1
        End If
        Dim nIndex As Integer = -1
        Dim bLocalAccount As Boolean = False
        If String.IsNullOrEmpty(accountUID) Then
            bLocalAccount = True
        End If
        For nCnt As Integer = 0 To lstFolders.Items.Count - 1
            If bLocalAccount AndAlso TryCast(lstFolders.Items.Item(nCnt), FolderNameInfo).Type = FolderType.LOCAL Then
                nIndex = nCnt
            ElseIf Not bLocalAccount AndAlso TryCast(lstFolders.Items.Item(nCnt), FolderNameInfo).AccountUID = accountUID Then
                nIndex = nCnt
            End If
        Next
        Return nIndex
    End Function


    Private Sub mi_convertOldMessages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_convertOldMessages.Click
        ConvertLocalMessagesRequestConfirmation()
    End Sub

    ''' <summary>
    ''' Counts the entries that sit before this account's group: every LOCAL entry plus the entries
    ''' of accounts earlier in oMailClient.accounts. For example, with 3 local folders and an
    ''' earlier account showing 4 folders, the result is 7. An account not in the collection gives
    ''' IndexOf -1, so only the local entries are counted.
    ''' </summary>
    Private Function ReturnFirstInsertionIndexInTheFolderList(ByVal oAccount As Account) As Integer
        Dim firstInsertionIndex As Integer = 0
        Dim nAccountIndex As Integer = oMailClient.accounts.Items.IndexOf(oAccount)
        Dim olist As New List(Of Account)
        For nCnt As Integer = 0 To nAccountIndex - 1
            olist.Add(oMailClient.accounts.Item(nCnt))
        Next
        For Each oFolderNameInfo As FolderNameInfo In lstFolders.Items
            If oFolderNameInfo.Type = FolderType.LOCAL Then
                firstInsertionIndex += 1
            Else
                For Each oAccntInList As Account In olist
                    If oFolderNameInfo.AccountUID = oAccntInList.sAccountUID Then
                        firstInsertionIndex += 1
                    End If
                Next
            End If
        Next
        Return firstInsertionIndex
    End Function

    Private Function ReturnSortedInsertionIndexInTheFolderList(ByVal oAccount As Account, ByVal firstInsertionIndex As Integer, ByVal folderName As String) As Integer
        ' If no entries follow the group's start, the new folder simply goes at that start.
        If lstFolders.Items.Count = firstInsertionIndex Then Return firstInsertionIndex
        Dim oImapFolderNameInfoList As New List(Of String)
        For Each oFolderNameInfo As FolderNameInfo In lstFolders.Items
            ' Entries are matched by account UID only, so the new name is ranked against all of
            ' this account's current entries.
            If oFolderNameInfo.AccountUID = oAccount.sAccountUID Then
                oImapFolderNameInfoList.Add(oFolderNameInfo.Name)
            End If
        Next
        oImapFolderNameInfoList.Add(folderName)
        oImapFolderNameInfoList.Sort()
        ' The new name is ranked among the account's names with the default string sort and offset
        ' by the group start. For example, with a start of 7 and existing Inbox and Sent, Drafts
        ' sorts first and goes at 7. With duplicate names, IndexOf takes the first one.
        Dim nInsertionIndex As Integer = oImapFolderNameInfoList.IndexOf(folderName) + firstInsertionIndex
        Return nInsertionIndex
    End Function

    ''' <summary>
    ''' If the account's IMAP folders are not yet in ImapFoldersDictionary, it only asks the folders
    ''' object to load them and leaves the list unchanged. Otherwise it adds missing folders,
    ''' removes entries the loaded list no longer has, and restores the selection.
    ''' </summary>
    Private Sub UpdateListOfIMAPFoldersForAccount(ByVal oAccount As Account)
        If oAccount Is Nothing Then
            Exit Sub
        End If
        ' The focused context is saved here and written back at the end, so the selection changes
        ' made below leave it as it was on entry.
        Dim crtCtx As FocusedContext = crtFocusedContext
        Dim oImapFolderList As New List(Of MailFolder)
        Dim bImapFolderListLoaded As Boolean = oMailClient.folders.ImapFoldersDictionary.TryGetValue(oAccount.sAccountUID, oImapFolderList)
        If Not bImapFolderListLoaded Then
            oMailClient.folders.LoadImapFoldersForAccount(oAccount)
        Else
            Dim oSelectedFolder As FolderNameInfo = SelectedMailFolderNameInfo()
            Dim nSelectedIndex As Integer = -1
            If Not oSelectedFolder Is Nothing Then
                nSelectedIndex = lstFolders.Items.IndexOf(oSelectedFolder)
            End If

            If oImapFolderList.Count > 0 Then
                ' TryGetValue hands back the dictionary's own list, so this sort reorders the
                ' stored list in place.
                oImapFolderList.Sort(New SortFolderByNameComparer)
            End If
            Dim nInsertionIndex As Integer = ReturnFirstInsertionIndexInTheFolderList(oAccount)
            For Each imapFolder As ImapMailFolder In oImapFolderList
                Dim bFound As Boolean = False
                For Each imapFolderNameInfo As FolderNameInfo In lstFolders.Items
                    ' A folder is present only when both the name and the account UID match,
                    ' because different accounts can have folders with the same name.
                    If imapFolder.name = imapFolderNameInfo.Name AndAlso imapFolder.accountUID = imapFolderNameInfo.AccountUID Then
                        bFound = True
                    End If
                Next
                If Not bFound Then
                    imapFolder.accountName = oAccount.sAccountName
                    lstFolders.Items.Insert(ReturnSortedInsertionIndexInTheFolderList(oAccount, nInsertionIndex, imapFolder.name), New FolderNameInfo(imapFolder.name, imapFolder.aliasName, imapFolder.hierarchySeparator, imapFolder.type, imapFolder.accountUID, imapFolder.accountName))
                    ' After each insert, the selection is set to the group's first position, not
                    ' to the inserted entry.
                    lstFolders.SelectedIndex = nInsertionIndex
                End If
            Next
            Dim imapFolderNameInfoList As New List(Of FolderNameInfo)

            For Each imapFolderNameInfo As FolderNameInfo In lstFolders.Items
                If imapFolderNameInfo.AccountUID = oAccount.sAccountUID Then
                    imapFolderNameInfoList.Add(imapFolderNameInfo)
                End If
            Next
            ' Each entry matched by name is dropped from the working list, leaving only the
            ' entries the account no longer has. The Exit For is needed because the list being
            ' enumerated was just changed, and continuing the loop would throw.
            For Each imapFolder As MailFolder In oImapFolderList
                For Each imapFolderNameInfo As FolderNameInfo In imapFolderNameInfoList
                    If imapFolder.name = imapFolderNameInfo.Name Then
                        imapFolderNameInfoList.Remove(imapFolderNameInfo)
                        Exit For
                    End If
                Next
            Next
            If imapFolderNameInfoList.Count > 0 Then
                For Each imapFolderNameInfo As FolderNameInfo In imapFolderNameInfoList
                    lstFolders.Items.Remove(imapFolderNameInfo)
                Next
            End If

            If Not lstFolders.Items Is Nothing AndAlso lstFolders.Items.Count > 0 Then
                ' On first start, only the default account's call selects its Inbox and clears
                ' bFirstStart. Calls for other accounts leave the selection alone.
                If bFirstStart Then
                    If oMailClient.accounts.DefaultAccount Is oAccount Then
                        If Not oMailClient.folders.Inbox(oMailClient.accounts.DefaultAccount) Is Nothing Then
                            bFirstStart = False
                            SelectFolderFromList(oMailClient.folders.Inbox(oMailClient.accounts.DefaultAccount))
                        End If
                    End If
                ElseIf Not oSelectedFolder Is Nothing Then
                    ' If the old entry is gone, its index is clamped to this account's group. If
                    ' there was no old index, the default account's Inbox is used.
                    If Not lstFolders.Items.IndexOf(oSelectedFolder) > -1 Then
                        If nSelectedIndex > -1 Then
                            If ReturnLastFolderIndexBelongingToAnAccount(oSelectedFolder.AccountUID) > -1 Then
                                If ReturnLastFolderIndexBelongingToAnAccount(oSelectedFolder.AccountUID) >= nSelectedIndex Then
                                    lstFolders.SelectedIndex = nSelectedIndex
                                Else
                                    lstFolders.SelectedIndex = ReturnLastFolderIndexBelongingToAnAccount(oSelectedFolder.AccountUID)
                                End If
                            End If
                        Else
                            If Not oMailClient.folders.Inbox(oMailClient.accounts.DefaultAccount) Is Nothing Then
                                SelectFolderFromList(oMailClient.folders.Inbox(oMailClient.accounts.DefaultAccount))
                            End If
                        End If
                    Else
                        SelectFolderFromList(oSelectedFolder)
                    End If
                End If
                ' Falls back to the first entry so the non-empty list never ends up with no
                ' selection.
                If lstFolders.SelectedIndex = -1 Then
                    lstFolders.SelectedIndex = 0
                End If
            End If
        End If
        crtFocusedContext = crtCtx
    End Sub

    Private Sub RemoveImapFoldersFromList(ByVal oAccount As Account)
        ' Matching entries are collected first and removed afterwards, since removing from Items
        ' while enumerating it would throw.
        Dim imapFolderNameInfoList As New List(Of FolderNameInfo)
        For Each imapFolderNameInfo As FolderNameInfo In lstFolders.Items
            If imapFolderNameInfo.Type = FolderType.IMAP AndAlso oAccount.sAccountUID = imapFolderNameInfo.AccountUID Then
                imapFolderNameInfoList.Add(imapFolderNameInfo)
            End If
        Next
        For Each oIMapFolderNameInfo As FolderNameInfo In imapFolderNameInfoList
            lstFolders.Items.Remove(oIMapFolderNameInfo)
        Next
    End Sub

    ''' <summary>
    ''' Refreshes every active IMAP account, then removes IMAP entries whose account UID no longer
    ''' resolves to any account. Entries of accounts that still exist but are inactive are not
    ''' touched here.
    ''' </summary>
    Private Sub UpdateListOfImapEmailFolders()
        For Each oAccount As Account In oMailClient.accounts.ActiveIMAPAccounts
            UpdateListOfIMAPFoldersForAccount(oAccount)
        Next
        Dim newIMAPfolderNameInfoList As New List(Of FolderNameInfo)
        For Each imapFolderName As FolderNameInfo In lstFolders.Items
            If imapFolderName.Type = FolderType.IMAP Then
                If oMailClient.accounts.ReturnAccountBasedOnAccountUID(imapFolderName.AccountUID) Is Nothing Then
                    newIMAPfolderNameInfoList.Add(imapFolderName)
                End If
            End If
        Next
        For Each imapFolderNameInfo As FolderNameInfo In newIMAPfolderNameInfoList
            lstFolders.Items.Remove(imapFolderNameInfo)
        Next
    End Sub

    ''' <summary>
    ''' Closes every opened existing message but leaves newly composed ones open. It works on a copy
    ''' so that changes to openEmailsList cannot disturb the loop. The list is cleared, and True
    ''' returned, only when no composed email remains.
    ''' </summary>
    Private Function CloseAllEmails() As Boolean
        If openEmailsList.Count = 0 Then Return True
        Dim tempMapEmailsList As New List(Of util.OpenEmailInfo)
        tempMapEmailsList.AddRange(openEmailsList)
        Dim bNewEmailOpen As Boolean = False
        For Each oOpenEmailInfo As util.OpenEmailInfo In tempMapEmailsList
            If oOpenEmailInfo.isNewEmail = False Then
                CloseMessage(oOpenEmailInfo, True)
            Else
                bNewEmailOpen = True
            End If
        Next
        If bNewEmailOpen = False Then
            openEmailsList.Clear()
        End If
        Return Not bNewEmailOpen
    End Function

    ''' <summary>
    ''' Closes the open messages that belong to this folder and are either marked or the folder's
    ''' current message. A message is matched by looking up its messageID in the folder. Entries
    ''' leave openEmailsList only when CloseMessage reports success, and the copy lets the loop
    ''' remove them safely.
    ''' </summary>
    Private Sub CloseMarkedOrCurrentEmailsFromFolder(ByVal oFolder As MailFolder)
        If openEmailsList.Count = 0 Then Exit Sub
        If oFolder Is Nothing Then Exit Sub
        Dim tempOpenEmails As New List(Of util.OpenEmailInfo)
        tempOpenEmails.AddRange(openEmailsList)
        For Each openEmailInfo As util.OpenEmailInfo In tempOpenEmails
            If Not openEmailInfo.Editor_OpenMailParams Is Nothing AndAlso Not openEmailInfo.openEmailMessage Is Nothing Then
                Dim oMessage As MailMessage = oFolder.ReturnMessageByUID(openEmailInfo.openEmailMessage.messageID, 0)
                If Not oMessage Is Nothing AndAlso (oMessage.marked = True Or oFolder.CurrentMailMessage Is oMessage) Then
                    If CloseMessage(openEmailInfo, False) Then
                        openEmailsList.Remove(openEmailInfo)
                    End If
                End If
            End If
        Next
    End Sub
End Class

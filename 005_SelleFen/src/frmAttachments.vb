' Shows a mail message's attachments in a list box and lets the user add, delete, open and save
' them; saving and extraction are not done here but requested through the SaveAttachment and
' SaveAllAttachments events, and an edited list goes out through UpdatedAttachmentsList. Show
' stores the open email, account and strings in fields, then LoadAttachmentsList fills the list
' and sets which buttons are enabled. Dialogs and message boxes answer later through done handlers
' and MsgBoxDone callbacks, so fields such as bSaveAllAttachments and sFullFilenameOrPath carry
' the user's choice from one call to the next. ShowMe and HideMe keep the shared listofShownForms
' in step with the form's visibility.
Imports Pronto
Imports DirectMailClient.Email.Tools
Imports DirectMailClient

Public Class frmAttachments

    ''' <summary>
    ''' Raised by btnOK only when the list differs from the loaded one; the argument is a new
    ''' collection built from the list box items in display order.
    ''' </summary>
    Public Event UpdatedAttachmentsList(ByVal attachmentsList As MailAttachments)
    ''' <summary>
    ''' attachmentNumber is the attachment's index, taken from SelectedIndex or, after an overwrite
    ''' prompt, from originalAttachmentsList.IndexOf; the destination is a full file path from the
    ''' save dialog, or the Temporary folder path when opening.
    ''' </summary>
    Public Event SaveAttachment(ByVal message As MailMessage, ByVal attachmentNumber As Integer, ByVal destinationFileNameAndPath As String)
    ''' <summary>
    ''' destinationPath is a folder: the save dialog's chosen name reduced to its directory.
    ''' </summary>
    Public Event SaveAllAttachments(ByVal message As MailMessage, ByVal destinationPath As String)

    ''' <summary>
    ''' Use this overload, not the base Show, so the fields are filled before LoadAttachmentsList
    ''' and later handlers read them; the message size is kept because it counts toward the
    ''' account's attachment limit.
    ''' </summary>
    Public Overloads Sub Show(ByVal openEmail As util.OpenEmailInfo, ByVal selectedAccount As DirectMailClient.Email.Tools.Account, ByVal oEmailClientStrings As clsEmailClientStrings)
        Audio.ShutUp()
        Me.oOpenEmail = openEmail
        Me.oTranslation = oEmailClientStrings
        Me.currentAccount = selectedAccount
        Me.bIsNewEmail = openEmail.isNewEmail
        Me.iMessageSizeInBytes = openEmail.openEmailMessage.MessageSize
        sEMLFileName = openEmail.openEmailMessage.emlFileName
        ' The EML file name and this resolved folder name are stamped into every attachment added
        ' later through the open-file dialog.
        sEMLFolderName = PECDBHandler.Instance.GetFolderNameFromID(openEmail.openEmailMessage.folderID)
        LoadAttachmentsList(openEmail)
        lstAttachments.Focus()
        ShowMe()
    End Sub
    ''' <summary>
    ''' Opening works in two passes: if the attachment is not yet in the Temporary folder under its
    ''' leaf name, the list is written to XML and SaveAttachment is raised to extract it there; with
    ''' ignoreContext True a missing file is reported as a failure instead, so a repeat call does
    ''' not request extraction again.
    ''' </summary>
    Public Sub OpenSelectedAttachment(Optional ByVal ignoreContext As Boolean = False)
        If lstAttachments.Items.Count >= 0 AndAlso lstAttachments.SelectedIndex >= 0 Then
            bOpenOperationInProgress = True
            appMan = New Pronto.AppManager(Me)
            Dim selectedAttachment As MailAttachment = TryCast(lstAttachments.SelectedItem, MailAttachment)
            If selectedAttachment Is Nothing Then
                Exit Sub
            End If

            ' Only the leaf name is used, so an attachment named "docs\report.pdf" maps to
            ' RootDirectoryPath & "Temporary\report.pdf".
            Dim fileFullName As String = EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\" & GetLeafFileName(selectedAttachment.FileName)
            If System.IO.File.Exists(fileFullName) = False Then
                If (ignoreContext) Then
                    Pronto.StandardDialogs.MsgBox.Show(oTranslation.msg_OperationFailed & oTranslation.msg_OpenAttachment, _
                                                oTranslation.msg_OperationFailed & oTranslation.msg_OpenAttachment, _
                                                Pronto.StandardDialogs.MsgBox.enButtons.OK, _
                                                Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, _
                                                Nothing)

                Else
                    ' The XML name comes from the attachment's EMLMessageID passed through
                    ' ConvertStringToValidFileName, and the file is written before the event is
                    ' raised.
                    Me.originalAttachmentsList.SaveAttachmentsList(EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\" + DirectMailClient.util.ConvertStringToValidFileName(selectedAttachment.EMLMessageID) & ".xml")
                    RaiseEvent SaveAttachment(oOpenEmail.openEmailMessage, lstAttachments.SelectedIndex, EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\")
                End If
            Else
                Dim isCompatible As Boolean = False
                ' OfferFile reports through the ByRef isCompatible whether the file could be
                ' handed on; False leads to the "cannot be opened directly" message.
                AppManager.OfferFile(fileFullName, Nothing, isCompatible)
                If isCompatible = False Then
                    Dim errmsg As String = oTranslation.msg_OperationFailed & " " & oTranslation.msg_ThisFileFormatCannotBeOpenDirectly
                    Pronto.StandardDialogs.MsgBox.Show(errmsg, _
                                            errmsg, _
                                            Pronto.StandardDialogs.MsgBox.enButtons.OK, _
                                            Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, _
                                            Nothing)

                End If
                appMan = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' Compares by reference, position by position: the list is unchanged only if it has the same
    ''' count and each item is the same object as in originalAttachmentsList. Example: two loaded
    ''' attachments, one deleted, gives counts 1 and 2, so True. With no baseline (Nothing or
    ''' empty), any listed item means changed.
    ''' </summary>
    Public Function IsAttachmentDataChanged() As Boolean
        If originalAttachmentsList Is Nothing OrElse originalAttachmentsList.Count <= 0 Then
            If lstAttachments.Items.Count > 0 Then
                Return True
            End If
        Else
            If lstAttachments.Items.Count = 0 OrElse lstAttachments.Items.Count <> originalAttachmentsList.Count Then
                Return True
            Else
                For i As Integer = 0 To lstAttachments.Items.Count - 1
                    If CType(lstAttachments.Items.Item(i), MailAttachment) IsNot originalAttachmentsList.Item(i) Then
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Exact string comparison of name and folder, so the same file reached through a differently
    ''' written path counts as new.
    ''' </summary>
    Public Function IsAttachmentAlreadyAdded(ByVal info As IO.FileInfo) As Boolean
        If lstAttachments.Items.Count = 0 Then
            Return False
        Else
            For Each attc As MailAttachment In lstAttachments.Items
                If attc.FileName = info.Name AndAlso attc.FilePath = info.DirectoryName Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' bFormActive follows the form's activation state and is public for reading outside the form.
    ''' </summary>
    Private Sub frmAttachments_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        bFormActive = True
    End Sub
    Private Sub frmAttachments_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        bFormActive = False
    End Sub
    ''' <summary>
    ''' For an existing message deletion first asks for confirmation, and the removal happens later
    ''' in DeleteCurrentAttachmentDialogResult; for a new message the item is removed at once.
    ''' </summary>
    Private Sub btnDeleteSelectedAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteSelectedAttachment.Click
        If lstAttachments.Items.Count >= 0 AndAlso lstAttachments.SelectedIndex >= 0 Then
            If lstAttachments.SelectedItem Is Nothing = False Then
                Dim selectedAttachment As MailAttachment = TryCast(lstAttachments.SelectedItem, MailAttachment)
                lstAttachments.Focus()
                If bIsNewEmail = False Then
                    Dim msg As String = oTranslation.msg_DoYouWantToDeleteTheAttachment & selectedAttachment.FileName
                    Pronto.StandardDialogs.MsgBox.Show(msg, _
                                                                       msg, _
                                                                       Pronto.StandardDialogs.MsgBox.enButtons.YESNO, _
                                                                       Pronto.StandardDialogs.MsgBox.enDefaultBt.BtNo, _
                                                                       New Pronto.StandardDialogs.MsgBox.MsgBoxDone(AddressOf DeleteCurrentAttachmentDialogResult))
                Else
                    RemoveAttachmentFromList()
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' The dialog is created once and reused, so its start folder is set only on first use: the
    ''' media's "edit" folder if it exists, else the media root. When saving all, "*.*" is proposed
    ''' as the name because only the folder part is used afterwards.
    ''' </summary>
    Private Sub ShowSaveAttachmentsDialog()
        If oSaveFileDlg Is Nothing Then
            oSaveFileDlg = New Pronto.StandardDialogs.SaveAsDlg
            If IO.Directory.Exists(GetCurrentMailStorageMediaName() & "\edit") = True Then
                oSaveFileDlg.Directory = GetCurrentMailStorageMediaName() & "\edit"
            Else
                oSaveFileDlg.Directory = GetCurrentMailStorageMediaName()
            End If
        End If

        oSaveFileDlg.FileFilter.ShowFoldersOnly = False
        oSaveFileDlg.FileFilter.FileSearchPattern = "*.*"
        If bSaveAllAttachments = True Then
            oSaveFileDlg.Show("*.*")
        Else
            Dim selectedAttachment As MailAttachment = TryCast(lstAttachments.SelectedItem, MailAttachment)
            oSaveFileDlg.Show(selectedAttachment.FileName)

        End If
    End Sub
    ''' <summary>
    ''' Clearing bOpenOperationInProgress marks the current flow as a save rather than an open.
    ''' </summary>
    Private Sub btnSaveSelectedAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveSelectedAttachment.Click
        bOpenOperationInProgress = False
        If lstAttachments.Items.Count > 0 AndAlso lstAttachments.SelectedIndex >= 0 Then
            bSaveAllAttachments = False
            ShowSaveAttachmentsDialog()
        End If
    End Sub
    Private Sub btnSaveAllAttachments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAllAttachments.Click
        bOpenOperationInProgress = False
        If lstAttachments.Items.Count <= 0 Then Exit Sub
        bSaveAllAttachments = True
        ShowSaveAttachmentsDialog()
    End Sub
    ''' <summary>
    ''' Only the Save button with a non-empty name proceeds. If any target file exists, an overwrite
    ''' prompt is shown and OnSaveOverwrite finishes the job later; otherwise the list is written to
    ''' XML and the matching event is raised here.
    ''' </summary>
    Private Sub oSaveFileDlg_done(ByVal result As Pronto.StandardDialogs.SaveAsDlg.enButton, ByVal fullname As String) Handles oSaveFileDlg.done
        If result = StandardDialogs.SaveAsDlg.enButton.BtSave AndAlso String.IsNullOrEmpty(fullname) = False Then
            If bSaveAllAttachments = True Then
                ' Example: "\SD\edit\*.*" becomes "\SD\edit", the folder that receives all
                ' attachments.
                fullname = IO.Path.GetDirectoryName(fullname)
            End If
            If IsAttachmentFileAlreadyExists(fullname) = True Then
                Dim msg As String = oTranslation.msg_FileAlreadyExistsOverwriteIt
                ' Only Yes continues in OnSaveOverwrite; No and Cancel both drop the save.
                Pronto.StandardDialogs.MsgBox.Show(msg, _
                                                        msg, _
                                                        Pronto.StandardDialogs.MsgBox.enButtons.YESNOCANCEL, _
                                                        Pronto.StandardDialogs.MsgBox.enDefaultBt.BtCancel, _
                                                        New Pronto.StandardDialogs.MsgBox.MsgBoxDone(AddressOf OnSaveOverwrite))

                ' Kept for OnSaveOverwrite, which has no other way to learn the destination.
                sFullFilenameOrPath = fullname

            Else
                ' Here the XML is named after the message's messageID, not the attachment's
                ' EMLMessageID used when opening.
                Me.originalAttachmentsList.SaveAttachmentsList(EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\" + DirectMailClient.util.ConvertStringToValidFileName(oOpenEmail.openEmailMessage.messageID) & ".xml")
                If bSaveAllAttachments = True Then
                    RaiseEvent SaveAllAttachments(oOpenEmail.openEmailMessage, fullname)
                Else
                    RaiseEvent SaveAttachment(oOpenEmail.openEmailMessage, lstAttachments.SelectedIndex, fullname)
                End If

            End If

        End If
    End Sub
    Private Sub btnOpenSelectedAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenSelectedAttachment.Click
        OpenSelectedAttachment()
    End Sub
    ''' <summary>
    ''' Returns the text after the last "\", "/" or ":", e.g. "C:\a\b.txt" gives "b.txt"; with no
    ''' separator LastIndexOfAny is -1, so Substring(0) returns the whole string.
    ''' </summary>
    Private Function GetLeafFileName(ByVal fileName As String) As String
        If String.IsNullOrEmpty(fileName) Then Return ""
        Return fileName.Substring(fileName.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c}) + 1)
    End Function
    ''' <summary>
    ''' Returns the first path segment when the root path starts with "\" and has a second "\": "\SD
    ''' Card\Mail\" gives "\SD Card". Otherwise it returns "", and callers then use "\edit" or "" as
    ''' the start folder.
    ''' </summary>
    Private Function GetCurrentMailStorageMediaName() As String
        Dim mailStoragePath As String = EmailClientAppSettings.Instance.RootDirectoryPath
        Dim mediaName As String = ""
        If mailStoragePath.IndexOf("\"c) = 0 Then 'mailbox is on storage media 'root:'
            If mailStoragePath.IndexOf("\"c, 1) > -1 Then
                mediaName = mailStoragePath.Substring(0, mailStoragePath.IndexOf("\"c, 1))
            End If
        End If
        Return mediaName
    End Function
    ''' <summary>
    ''' An account is required because the attachment size limit is read from it; the dialog is
    ''' reused like the save dialog.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddAttachment.Click
        If currentAccount Is Nothing Then Exit Sub

        If oOpenFileDlg Is Nothing Then
            oOpenFileDlg = New Pronto.StandardDialogs.OpenFileDlg
            If IO.Directory.Exists(GetCurrentMailStorageMediaName() & "\edit") = True Then
                oOpenFileDlg.Directory = GetCurrentMailStorageMediaName() & "\edit"
            Else
                oOpenFileDlg.Directory = GetCurrentMailStorageMediaName()
            End If
        End If

        oOpenFileDlg.FileFilter.ShowFoldersOnly = False
        oOpenFileDlg.FileFilter.FileSearchPattern = "*.*"
        oOpenFileDlg.Show()
    End Sub
    ''' <summary>
    ''' Proceeds only when fullname names an existing file, whichever button closed the dialog, and
    ''' skips files already in the list.
    ''' </summary>
    Private Sub oOpenFileDlg_done(ByVal result As Pronto.StandardDialogs.OpenFileDlg.enButton, ByVal fullname As String) Handles oOpenFileDlg.done
        If IO.File.Exists(fullname) = False Then Exit Sub

        Dim info As New System.IO.FileInfo(fullname)

        If IsAttachmentAlreadyAdded(info) = True Then
            Exit Sub
        End If

        ' The limit covers the message size plus all listed attachments plus the new file.
        ' Example: limit 5,242,880, message 1,000,000, listed 2,000,000, new 2,500,000 gives
        ' 5,500,000, so the file is rejected and the total is shown as 5.25 MB (5,500,000 /
        ' 1,048,576, rounded to two places).
        If currentAccount.MaximumSizeOfAttachmentsInBytes >= info.Length + ReturnCurrentAttachmentsSizeInBytes() Then
            Dim sPath As String = EmailClientAppSettings.Instance.RootDirectoryPath
            ' Free space must be strictly larger than the file; the warning shows the size in KB
            ' rounded to two places.
            If Pronto.Tools.Memory.GetFreeDiskSpace(sPath) <= info.Length Then
                Dim wrnMsg As String = oTranslation.msg_UnableToAttachTheFile & " " & oTranslation.msg_NotEnoughAvailableSpaceOnTheStorageMediaForSavingTheAttachmentFile & " " & _
                oTranslation.msg_TheAttachmentFileSizeInKBIs & Math.Round(info.Length / 1024, 2).ToString

                StandardDialogs.MsgBox.ShowMessage(wrnMsg, wrnMsg, Pronto.StandardDialogs.MsgBox.enMessageType.warning)
            Else
                ' The attachment records the file's source name and folder, which
                ' IsAttachmentDataChanged treats as an addition and IsAttachmentAlreadyAdded
                ' matches against later.
                Dim newAttc As New MailAttachment(sEMLFileName, sEMLFolderName, info.Name, info.DirectoryName, info.Length.ToString, sEMLMessageID)

                lstAttachments.Items.Add(newAttc)
                ' Selecting the new item raises SelectedIndexChanged, which refreshes the button
                ' states.
                lstAttachments.SelectedIndex = lstAttachments.Items.Count - 1
                lstAttachments.Focus()
            End If
        Else
            Dim wrnMsg As String = String.Format("{0} {1}", oTranslation.msg_UnableToAttachTheFile, _
                                                 String.Format(oTranslation.msg_TheTotalSizeOfAttachmentsAllowedForAccountIsXMB_WithThisFileTheAttachmentsSizeIs, currentAccount.sAccountName, _
                                                               currentAccount.MaximumSizeOfAttachmentsInMB, Math.Round((info.Length + ReturnCurrentAttachmentsSizeInBytes()) / (1024 * 1024), 2).ToString))
            StandardDialogs.MsgBox.ShowMessage(wrnMsg, wrnMsg, StandardDialogs.MsgBox.enMessageType.warning)

        End If
    End Sub
    ''' <summary>
    ''' The list is copied before hiding, and the event fires only if IsAttachmentDataChanged finds
    ''' a difference from the loaded list.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim updatedAttachmentsList As New MailAttachments
        For Each attachmentElem As MailAttachment In lstAttachments.Items
            updatedAttachmentsList.Add(attachmentElem)
        Next

        HideMe()

        If IsAttachmentDataChanged() = True Then
            RaiseEvent UpdatedAttachmentsList(updatedAttachmentsList)
        End If
    End Sub
    ''' <summary>
    ''' Cancel raises nothing, so list edits are dropped; the next Show reloads the list from the
    ''' message.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        HideMe()
    End Sub

    Dim oTranslation As clsEmailClientStrings
    ''' <summary>
    ''' Reference to the message's own attachment collection, assigned only when it has items; it is
    ''' the baseline for change detection and is written to XML before save and open events.
    ''' </summary>
    Dim originalAttachmentsList As MailAttachments
    Public oOpenEmail As util.OpenEmailInfo
    Public currentAccount As DirectMailClient.Email.Tools.Account = Nothing
    ''' <summary>
    ''' Tells the dialog handler, the existence check and the overwrite callback whether one
    ''' attachment or all are being saved.
    ''' </summary>
    Dim bSaveAllAttachments As Boolean = False
    Dim bIsNewEmail As Boolean = False
    Dim iMessageSizeInBytes As Integer = 0
    ''' <summary>
    ''' Destination held between the overwrite prompt and its callback.
    ''' </summary>
    Dim sFullFilenameOrPath As String = ""
    Dim sEMLFileName As String = ""
    Dim sEMLFolderName As String = ""
    Dim sEMLMessageID As String = ""

    Public bOpenOperationInProgress As Boolean = False
    Public bFormActive As Boolean = False

    ''' <summary>
    ''' Builds the designer controls first, then localizes them from the default file.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MyNew("EmailClientLoc.xml")
    End Sub
    ''' <summary>
    ''' Sets btnOK as the default button and btnCancel as the cancel button, then translates control
    ''' texts from sLocFile.
    ''' </summary>
    Public Sub MyNew(ByVal sLocFile As String)
        oFR = New Pronto.FormReader(Me, False)
        oFR.SetDefaultButton(btnOK)
        oFR.SetCancelButton(btnCancel)
        oFR.LocalizeControls(sLocFile, Nothing)
    End Sub
    Private Sub DeleteCurrentAttachmentDialogResult(ByVal dlgRes As DialogResult)
        If dlgRes = DialogResult.Yes Then
            RemoveAttachmentFromList()
        End If
    End Sub
    ''' <summary>
    ''' After removal the same index is selected, so the following item becomes current; removing
    ''' the last item selects the new last one. Example: three items, index 2 removed, count becomes
    ''' 2, so index 1 is selected.
    ''' </summary>
    Private Sub RemoveAttachmentFromList()
        If lstAttachments.Items.Count > 0 AndAlso lstAttachments.SelectedIndex <> -1 Then
            Dim indexOfDeletedItem As Integer = lstAttachments.SelectedIndex

            lstAttachments.Items.RemoveAt(indexOfDeletedItem)
            If lstAttachments.Items.Count > 0 Then
                If lstAttachments.Items.Count > indexOfDeletedItem Then
                    lstAttachments.SelectedIndex = indexOfDeletedItem
                ElseIf indexOfDeletedItem >= lstAttachments.Items.Count Then
                    lstAttachments.SelectedIndex = lstAttachments.Items.Count - 1
                Else
                    lstAttachments.SelectedIndex = 0
                End If
            End If

            lstAttachments.Focus()
        End If
    End Sub
    ''' <summary>
    ''' New messages may add and delete but not open or save; received messages are the reverse;
    ''' with no items every item action is off.
    ''' </summary>
    Private Sub SetAvailableControls(ByVal bNewMessage As Boolean, ByVal iAttachmentsCount As Integer)
        btnAddAttachment.Enabled = bNewMessage

        If iAttachmentsCount > 0 Then
            btnDeleteSelectedAttachment.Enabled = bNewMessage
            btnSaveAllAttachments.Enabled = Not bNewMessage
            btnSaveSelectedAttachment.Enabled = Not bNewMessage
            btnOpenSelectedAttachment.Enabled = Not bNewMessage
            btnDeleteSelectedAttachment.Enabled = bNewMessage
        Else
            btnDeleteSelectedAttachment.Enabled = False
            btnSaveAllAttachments.Enabled = False
            btnSaveSelectedAttachment.Enabled = False
            btnOpenSelectedAttachment.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Clears the list and per-message state before filling it; the items added are the message's
    ''' own objects, which the reference comparison in IsAttachmentDataChanged depends on.
    ''' </summary>
    Private Sub LoadAttachmentsList(ByRef openEmailData As util.OpenEmailInfo)
        lstAttachments.Items.Clear()
        sFullFilenameOrPath = ""
        bOpenOperationInProgress = False
        SetAvailableControls(openEmailData.isNewEmail, openEmailData.openEmailMessage.attachmentsList.Count)

        If openEmailData.openEmailMessage.attachmentsList.Count > 0 Then
            originalAttachmentsList = openEmailData.openEmailMessage.attachmentsList
            For index As Integer = 0 To openEmailData.openEmailMessage.attachmentsList.Count - 1
                lstAttachments.Items.Add(openEmailData.openEmailMessage.attachmentsList(index))
            Next
        End If
    End Sub
    ''' <summary>
    ''' When saving all, fullname is a folder and each attachment name is checked there; one
    ''' existing file is enough to prompt for the whole set.
    ''' </summary>
    Private Function IsAttachmentFileAlreadyExists(ByVal fullname As String) As Boolean
        If bSaveAllAttachments = True Then
            For Each attc As MailAttachment In lstAttachments.Items
                If IO.File.Exists(IO.Path.Combine(fullname, attc.FileName)) = True Then
                    Return True
                End If
            Next
        Else
            If IO.File.Exists(fullname) = True Then
                Return True
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' The index comes from originalAttachmentsList.IndexOf, not SelectedIndex, and is -1 if the
    ''' selected item is not in that list.
    ''' </summary>
    Private Sub OnSaveOverwrite(ByVal dlgRes As DialogResult)
        If dlgRes = DialogResult.Yes Then
            Dim selectedAttachment As MailAttachment = TryCast(lstAttachments.SelectedItem, MailAttachment)
            Me.originalAttachmentsList.SaveAttachmentsList(EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\" + DirectMailClient.util.ConvertStringToValidFileName(oOpenEmail.openEmailMessage.messageID) & ".xml")

            If bSaveAllAttachments = True Then
                RaiseEvent SaveAllAttachments(oOpenEmail.openEmailMessage, sFullFilenameOrPath)
            Else
                RaiseEvent SaveAttachment(oOpenEmail.openEmailMessage, originalAttachmentsList.IndexOf(selectedAttachment), sFullFilenameOrPath)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reduces the path to its folder with a trailing backslash, then tries to create a uniquely
    ''' named ".tst" file there; an IOException marks the media read-only, and the probe file is
    ''' deleted if it was created.
    ''' </summary>
    Private Function IsDestinationStorageMediaReadOnly(ByVal path As String) As Boolean
        Dim bIsReadOnly As Boolean = False
        Dim fileStream As IO.Stream = Nothing
        If path.EndsWith("\") = False Then
            path = path.Substring(0, path.LastIndexOf("\") + 1)
        End If

        Dim newFile As String = path & Guid.NewGuid.ToString("N") & ".tst"

        Try
            fileStream = IO.File.Open(newFile, IO.FileMode.Create, IO.FileAccess.ReadWrite)
            fileStream.Close()
        Catch ex As IO.IOException
            bIsReadOnly = True
        End Try
        If IO.File.Exists(newFile) = True Then
            IO.File.Delete(newFile)
        End If

        Return bIsReadOnly
    End Function
    Private Sub ShowMediaReadOnlyMessage()
        Dim msg As String = oTranslation.msg_OperationFailed & " " & oTranslation.msg_EmailClientError_TheStorageMediaIsReadOnly
        Pronto.StandardDialogs.MsgBox.Show(msg, _
                                                    msg, _
                                                    Pronto.StandardDialogs.MsgBox.enButtons.OK, _
                                                    Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, _
                                                    Nothing)
    End Sub
    ''' <summary>
    ''' Sums each attachment's SizeInBytes text through Convert.ToInt64, which throws on non-numeric
    ''' text, then adds the message size.
    ''' </summary>
    Public Function ReturnCurrentAttachmentsSizeInBytes() As Long
        Dim totalSize As Long = 0
        If lstAttachments.Items.Count > 0 Then
            For Each attachmentElem As MailAttachment In lstAttachments.Items
                totalSize += Convert.ToInt64(attachmentElem.SizeInBytes)
            Next
        End If
        totalSize += iMessageSizeInBytes

        Return totalSize
    End Function
    ''' <summary>
    ''' Button states are recomputed on every selection change.
    ''' </summary>
    Private Sub lstAttachments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAttachments.SelectedIndexChanged
        SetAvailableControls(bIsNewEmail, lstAttachments.Items.Count)
    End Sub
    ''' <summary>
    ''' Any entries matching this form's Name are removed first, so the shared list holds at most
    ''' one entry for it before it is added.
    ''' </summary>
    Public Sub ShowMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        frmDirectEmailClient.listofShownForms.Add(Me.Name)
        Me.Show()
    End Sub
    ''' <summary>
    ''' Removes this form's entries from the shared list before hiding, matching ShowMe.
    ''' </summary>
    Public Sub HideMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        Me.Hide()
    End Sub
End Class

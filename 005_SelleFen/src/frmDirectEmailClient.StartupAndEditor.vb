' Starts and stops the email client form according to the storage media state, and keeps emails
' opened in the host editor in step with this form. A menu click or a mailto event goes through
' HandleMailClientStart, and a card insertion goes straight to HandleStorageMediaState. Depending
' on the state, that method asks whether to adopt a new card (continuing in
' NewStorageCardMessageDone), builds a MailClient through InternalEmailClientInitialization, or
' shuts down through ExitApplication. Successful paths then either prompt for account setup or
' load the folders. Messages raised while the application is inactive are stored and replayed by
' ShowLastMessage, and a pending mailto line waits in bMailToAvailable and sMailToLine until a
' client exists. Editor events maintain openEmailsList and the email menu entries.
Imports DirectMailClient.util
Imports Microsoft.WindowsCE.Forms
Imports DirectMailClient.Email
Imports DirectMailClient.Email.Tools
Imports util
Imports Pronto
Imports Pronto.DictionaryMng
Imports Pronto.Audio

Partial Public Class frmDirectEmailClient
    Inherits System.Windows.Forms.Form


#Region " Handling storage media state change "

    ''' <summary>
    ''' Dispatches on the checked media state. IS_NEW only opens a Yes/No dialog and returns, and
    ''' the work continues in NewStorageCardMessageDone. Every other state reaches the common tail
    ''' below, which either exits the application or chooses between the accounts prompt and loading
    ''' folders.
    ''' </summary>
    Private Sub HandleStorageMediaState(ByVal status As clsStorageMediaHandling.StorageMediaState)
        Dim bErrorOnStorageMeniaState As Boolean = False
        Dim bHasChangedStatus As Boolean = False

        Select Case status
            Case clsStorageMediaHandling.StorageMediaState.IS_NEW
                StandardDialogs.MsgBox.Show(localization.msg_WouldYouLikeToUseTheCurrentStorageCardForEmailData, localization.msg_WouldYouLikeToUseTheCurrentStorageCardForEmailData, StandardDialogs.MsgBox.enButtons.YesNo, StandardDialogs.MsgBox.enDefaultBt.BtYes, AddressOf NewStorageCardMessageDone)
                Exit Sub
            Case clsStorageMediaHandling.StorageMediaState.AVAILABLE
                ' An existing client means the media is already in use, so only the menu entries,
                ' the operation timer and any pending mailto are handled. Without a client one is
                ' built, and InternalEmailClientInitialization then processes a pending mailto
                ' itself.
                If Not oMailClient Is Nothing Then
                    Editor_SetEmailSpecificMenuEntries(True)
                    tOperation.Enabled = True

                    If bMailToAvailable Then
                        ProcessMailToLine(sMailToLine)
                    End If
                Else
                    If Not InternalEmailClientInitialization() Then
                        Call ShowApplicationCannotStartErrorMessage()
                        bErrorOnStorageMeniaState = True
                    End If
                End If
            ' A changed card always rebuilds the client and throws away the previous one, which is
            ' why the tail below forces a full folder reload for this state.
            Case clsStorageMediaHandling.StorageMediaState.HAS_CHANGED
                If Not InternalEmailClientInitialization() Then
                    Call ShowApplicationCannotStartErrorMessage()
                    bErrorOnStorageMeniaState = True
                End If

            ' Read-only media cannot hold the email data, so it is handled like a failed
            ' initialization and ends in ExitApplication.
            Case clsStorageMediaHandling.StorageMediaState.IS_READONLY
                Call ShowReadOnlyErrorMessage()
                bErrorOnStorageMeniaState = True
        End Select

        If bErrorOnStorageMeniaState Then
            Call ExitApplication()
            Exit Sub
        Else
            ' With zero accounts the user is sent to account configuration instead of loading any
            ' folders.
            If oMailClient.accounts.Items.Count = 0 Then
                Call ShowConfigureAccountsMessageAndForm()
            Else
                ' Folders are loaded from scratch when the list is empty or the card changed;
                ' otherwise only the IMAP folders are refreshed. For example, restarting on the
                ' same available card with folders already listed takes the update branch.
                If lstFolders.Items.Count = 0 OrElse status = clsStorageMediaHandling.StorageMediaState.HAS_CHANGED Then
                    Call LoadAllFolders()
                Else
                    'folders already loaded and no account changes...
                    Call UpdateListOfImapEmailFolders()
                End If
            End If
        End If
    End Sub
#End Region

#Region "handling Storage Media notifications"

    ''' <summary>
    ''' An insertion is ignored while the application is inactive; the card is checked again when
    ''' the user next starts the client. A removal always shuts the client down, and the error
    ''' dialog is shown only when the application is active.
    ''' </summary>
    Private Sub oStorageMediaHandling_StorageMediaNotify(ByVal path As String, ByVal inserted As Boolean) Handles oStorageMediaHandling.StorageMediaNotify
        If inserted Then

            If Not IsApplicationActive() Then Exit Sub
            Dim status As clsStorageMediaHandling.StorageMediaState = oStorageMediaHandling.CheckCard()
            Call HandleStorageMediaState(status)

        Else

            If IsApplicationActive() Then
                Call StorageCardErrorMessageShow()
            End If
            Call ExitApplication(True)
        End If
    End Sub


    ''' <summary>
    ''' Callback of the IS_NEW dialog. The card is adopted only when the user answers Yes and
    ''' CreateDescriptionData succeeds; AndAlso means that answering No never creates the data.
    ''' Every other outcome, including a failed client build, ends in ExitApplication. Unlike the
    ''' AVAILABLE path, folders are always loaded here because the card is new.
    ''' </summary>
    Private Sub NewStorageCardMessageDone(ByVal DialogRes As DialogResult)
        If DialogRes = Windows.Forms.DialogResult.Yes AndAlso oStorageMediaHandling.CreateDescriptionData() Then

            If InternalEmailClientInitialization() Then
                If oMailClient.accounts.Items.Count = 0 Then
                    Call ShowConfigureAccountsMessageAndForm()
                Else
                    Call LoadAllFolders()
                    If bMailToAvailable Then
                        ProcessMailToLine(sMailToLine)
                    End If
                End If
            Else
                Call ShowApplicationCannotStartErrorMessage()
                Call ExitApplication()
            End If
        Else
            Call ExitApplication()
        End If
    End Sub


    Private Sub StorageCardErrorMessageShow()
        StandardDialogs.MsgBox.Show(localization.msg_EmailClientError_NoStorageCardFound_PleaseInsertTheStorageCardIfYouWantToUseTheEmailClient, localization.msg_EmailClientError_NoStorageCardFound_PleaseInsertTheStorageCardIfYouWantToUseTheEmailClient, StandardDialogs.MsgBox.enButtons.OK)
    End Sub

    ''' <summary>
    ''' Audio output is silenced before each of these error dialogs so that the message is not mixed
    ''' with ongoing output.
    ''' </summary>
    Private Sub ShowReadOnlyErrorMessage()
        Audio.ShutUp()
        Call StandardDialogs.MsgBox.Show(localization.msg_EmailClientError_TheStorageMediaIsReadOnly, localization.msg_EmailClientError_TheStorageMediaIsReadOnly, StandardDialogs.MsgBox.enButtons.OK)
    End Sub

    Private Sub ShowApplicationCannotStartErrorMessage()
        Audio.ShutUp()
        Call StandardDialogs.MsgBox.Show(localization.msg_Error_ApplicationCannotStart_PleseCheckTheStorageMedia, localization.msg_Error_ApplicationCannotStart_PleseCheckTheStorageMedia, StandardDialogs.MsgBox.enButtons.OK)
    End Sub

    Private Sub ShowMediaIsReadOnlyMessage()
        ' Joins the two trimmed localized strings with a single space and uses the result as both
        ' the braille text and the speech text.
        Dim msg As String = String.Format("{0} {1}", localization.msg_OperationFailed.Trim(), localization.msg_EmailClientError_TheStorageMediaIsReadOnly.Trim())
        Call Audio.ShutUp()
        Call StandardDialogs.MsgBox.Show(msg, msg, StandardDialogs.MsgBox.enButtons.OK)
    End Sub

#End Region

#Region " Status Box Interruptable who executes long running work "

    ''' <summary>
    ''' Dialog-closed callback. Clearing bStatusBoxIsVisible makes the next status message open a
    ''' new box instead of updating a closed one.
    ''' </summary>
    Private Sub StatusBoxDone(ByVal dlgRes As DialogResult)
        bStatusBoxIsVisible = False
    End Sub

    ''' <summary>
    ''' Set just before a status box is opened, so that further messages replace the text of the
    ''' open box instead of opening another one.
    ''' </summary>
    Private Sub SetStatusBoxVisibleState(ByVal cookie As Object)
        bStatusBoxIsVisible = True
    End Sub

    ''' <summary>
    ''' Called by the interruptable status box. It cancels only when an operation is running and the
    ''' direct MUA object exists; it then kills the queued current operation and reports the
    ''' cancellation in the status box.
    ''' </summary>
    Private Sub InterruptWork()
        If Not oMailClient.currentOperation Is Nothing Then
            If Not oMailClient.oDirectMUA Is Nothing Then
                oMailClient.emailOperationsQueue.KillCurrentOperation()
                ShowMessageIfAppIsActive(localization.msg_CancelOperation, localization.msg_CancelOperation, True)
            End If
        End If
    End Sub

#End Region

#Region "Show last status message when the application becomes active"

    ''' <summary>
    ''' Replays the single message saved while the application was inactive. The flag is cleared
    ''' first so the message is shown once, and the saved bShowStatusBox value selects the same kind
    ''' of dialog the message was meant for.
    ''' </summary>
    Private Sub ShowLastMessage()
        If isShowLastStatusMessage Then
            isShowLastStatusMessage = False
            If Not String.IsNullOrEmpty(lastStatusMessageBRL) Then
                ShowMessageIfAppIsActive(lastStatusMessageBRL, lastStatusMessageSPC, bShowStatusBox)
            End If
        End If
    End Sub

#End Region

#Region " Show Status Box or Message box "
    ''' <summary>
    ''' When the application is active, the message goes to a status box or a message box. Otherwise
    ''' only the latest message is kept, so of two messages raised while inactive only the second is
    ''' replayed. bShowStatusBox is stored even when inactive so that ShowLastMessage can reuse it.
    ''' </summary>
    Private Sub ShowMessageIfAppIsActive(ByVal sBRL As String, Optional ByVal sSPC As String = "", Optional ByVal bShowInStatusBox As Boolean = False)
        bShowStatusBox = bShowInStatusBox
        If Me.IsApplicationActive Then
            Call Audio.ShutUp()
            ' A running braille busy indicator is stopped before the message is shown.
            If Pronto.Braille.Busy.running Then
                StopBrailleBusy()
            End If
            If bShowInStatusBox Then

                If bStatusBoxIsVisible Then
                    Call StandardDialogs.StatusBox.SetNewMessage(sBRL, sSPC)
                Else
                    Call SetStatusBoxVisibleState(Nothing)
                    ' Only POP receive and SMTP send get a box that can be interrupted through
                    ' InterruptWork. crtOperation is reset to None afterwards, so a later new box
                    ' is a plain status box unless the operation is set again; both kinds poll
                    ' IsWorkDone and report closing to StatusBoxDone.
                    If crtOperation = CurrentOperation.ReceivePOP Or crtOperation = CurrentOperation.SendSMTP Then
                        Call StandardDialogs.StatusBox.ShowInterruptable(sBRL, sSPC, Nothing, Nothing, New StandardDialogs.StatusBox.fnInterruptWork(AddressOf InterruptWork), AddressOf IsWorkDone, AddressOf StatusBoxDone, 500, 0, 500)
                        crtOperation = CurrentOperation.None
                    Else
                        Call StandardDialogs.StatusBox.Show(sBRL, sSPC, Nothing, Nothing, AddressOf IsWorkDone, AddressOf StatusBoxDone, 500, 0, 500)
                    End If

                End If
            Else
                Call StandardDialogs.MsgBox.Show(sBRL, sSPC)
            End If

        Else
            lastStatusMessageBRL = sBRL
            lastStatusMessageSPC = sSPC
            isShowLastStatusMessage = True
        End If
    End Sub
#End Region

#Region "variables providing interface with screen reader and state machine"

    'AppManager object
    Private WithEvents oMng As AppManager

    'FormReader object
    Private WithEvents oFR As FormReader

    ''' <summary>
    ''' Declared WithEvents so that handlers in this class can bind to its events through Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents FL_ifc As FormReader.clsFileListBox

#End Region


#Region "Localizing strings"
    ''' <summary>
    ''' Applies the localization file to the form's controls and to the localization strings object.
    ''' It uses oFR, so it has to run after the FormReader exists.
    ''' </summary>
    Private Sub Localize()
        oFR.LocalizeControls(sLocFile)
        oFR.LocalizeStrings(localization, sLocFile, "")
    End Sub
#End Region

    ' Initialize screen reader et al
    Private Sub InitializeQuaneRexpecific()
        ' Order matters here: the AppManager and the FormReader are created first, the mail menu
        ' is moved into the editor, and Localize runs last because it needs oFR. Clicks on the
        ' menu item registered under sAppName arrive in oMng_On_MenuItemClick.
        oMng = New AppManager(Me)
        oFR = New FormReader(Me, False)
        oMng.AddMenuItem(sAppName, AppManager.MenuSection.main)

        Editor_InitializationCodeForEmailMenu()
        Localize()

    End Sub


    ''' <summary>
    ''' Builds a fresh MailClient and disposes any previous one first. A null client or null folders
    ''' counts as failure: the email menus are disabled, the field is cleared and False is returned.
    ''' On success the editor and mailto handlers are attached again, the open-email list is reset,
    ''' the forms are created and any pending mailto line is processed.
    ''' </summary>
    Private Function InternalEmailClientInitialization() As Boolean

        ' The localized aliases of the system folders, in the order inbox, drafts, outbox, sent
        ' items, deleted items.
        Dim systemFolders As String() = {localization.Inbox_Alias, localization.Drafts_Alias, localization.Outbox_Alias, localization.SentItems_Alias, localization.DeletedItems_Alias}
        Call StartBrailleBusy()

        If Not oMailClient Is Nothing Then
            Call oMailClient.Dispose()
            oMailClient = Nothing
        End If
        oMailClient = New DirectMailClient.MailClient(EC_ACCOUNTS_DATA_AND_SETTINGS_FILE_WITH_PATH, DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath + "EmailNameCounter.xml", systemFolders, localization.msg_Default, localization.msg_POP, localization.msg_IMAP, DirectMailClient.EmailClientAppSettings.Instance.IMAPDataLifeInMinutes, DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath)
        If oMailClient Is Nothing OrElse oMailClient.folders Is Nothing Then
            Call Editor_SetEmailSpecificMenuEntries(False)
            oMailClient = Nothing
            Call StopBrailleBusy()
            Return False
        Else
            Call Editor_SetEmailSpecificMenuEntries(True)
            ' Each handler is removed before it is added, so repeated initialization, for example
            ' after a card change, leaves exactly one registration per event.
            RemoveHandler Pronto.Editor.API.On_ForegroundFileChanged, AddressOf Editor_ForegroundFileChanged
            RemoveHandler Pronto.Editor.API.On_FileClosed, AddressOf Editor_FileClosed
            RemoveHandler Pronto.Editor.API.Menu_FileClose_Click, AddressOf Editor_Menu_FileClose_Click
            RemoveHandler Pronto.Applications.EmailClient.evMailto, AddressOf EmailClient_MailTo
            AddHandler Pronto.Editor.API.On_ForegroundFileChanged, AddressOf Editor_ForegroundFileChanged
            AddHandler Pronto.Editor.API.On_FileClosed, AddressOf Editor_FileClosed
            AddHandler Pronto.Editor.API.Menu_FileClose_Click, AddressOf Editor_Menu_FileClose_Click
            AddHandler Pronto.Applications.EmailClient.evMailto, AddressOf EmailClient_MailTo
            ' A new empty list drops the entries of emails that were opened under the previous
            ' client.
            openEmailsList = New List(Of util.OpenEmailInfo)
            Call InstanciateApplicationForms()

            Call StopBrailleBusy()
            If bMailToAvailable Then
                ProcessMailToLine(sMailToLine)
            End If
            Return True
        End If

    End Function

    ''' <summary>
    ''' ConfigureAccountsCallback opens the accounts form only when the box returns OK; any other
    ''' result exits the application.
    ''' </summary>
    Private Sub ShowConfigureAccountsMessageAndForm()
        Call StandardDialogs.MsgBox.Show(localization.msg_NoPOP3OrIMAPAccountsDefinedOrEnabled, localization.msg_NoPOP3OrIMAPAccountsDefinedOrEnabled, StandardDialogs.MsgBox.enButtons.OK, , AddressOf ConfigureAccountsCallback)
    End Sub

    ''' <summary>
    ''' The actual loading runs in the completion callback of this volatile message, not here.
    ''' </summary>
    Private Sub LoadAllFolders()
        Call StandardDialogs.MsgBox.ShowVolatile(localization.msg_PleaseWait_LoadingEmails, localization.msg_PleaseWait_LoadingEmails, 7000, AddressOf LoadingEmailsVolatileMessageDone)
    End Sub

    ''' <summary>
    ''' Local folders must load, and a failure ends the application. The IMAP folders of all
    ''' accounts are requested last, after the local list is shown and the operation timer is
    ''' enabled.
    ''' </summary>
    Private Sub LoadingEmailsVolatileMessageDone(ByVal DlgRes As DialogResult)
        lstFolders.Items.Clear()
        Call StartBrailleBusy()

        If Not oMailClient.folders.LoadLocalFolders() Then
            Call StopBrailleBusy()
            Call ShowApplicationCannotStartErrorMessage()
            Call ExitApplication()
            Exit Sub
        End If
        Call ListLocalEmailFolders()
        Call StopBrailleBusy()
        tOperation.Enabled = True
        oMailClient.folders.LoadAllImapFolders(oMailClient.accounts)

    End Sub


    Private Sub ConfigureAccountsCallback(ByVal dlgRes As DialogResult)
        If dlgRes = Windows.Forms.DialogResult.OK Then
            ShowAccountsForm()
        Else
            ExitApplication()
        End If
    End Sub

    ''' <summary>
    ''' Shuts down the email UI without disposing the client. It clears the pending mailto, stops
    ''' the timer, empties the operation queue, closes open emails, hides each recorded sub-form,
    ''' marks the application inactive and hides this form.
    ''' </summary>
    Private Sub ExitApplication(Optional ByVal bStorageMediaWasRemoved As Boolean = False)
        _
bMailToAvailable = False
        _
 sMailToLine = ""

        tOperation.Enabled = False
        If Not oMailClient Is Nothing Then
            If Not oMailClient.emailOperationsQueue Is Nothing Then
                oMailClient.emailOperationsQueue.Clear()
            End If

            ' The email menu entries are disabled here only when CloseAllEmails reports success.
            If CloseAllEmails() Then Call Editor_SetEmailSpecificMenuEntries(False)

            'basically the form closing sequence when ESC is pressed.
            If Not listofShownForms Is Nothing Then
                If listofShownForms.Count > 0 Then
                    ' Each recorded name is matched against the name of a sub-form and that form
                    ' is hidden; a name that matches none of them is skipped. The list is cleared
                    ' afterwards.
                    For Each frmName As String In listofShownForms
                        Select Case frmName
                            Case formAccounts.Name
                                formAccounts.Hide()
                            Case formAccountSettings.Name
                                formAccountSettings.Hide()
                            Case formAdvIMAPSettings.Name
                                formAdvIMAPSettings.Hide()

                            Case formAttachments.Name
                                formAttachments.Hide()
                            Case formViewEmail.Name
                                formViewEmail.Hide()

                            Case formNewEmail.Name
                                formNewEmail.Hide()
                            Case formEmailFolder.Name
                                formEmailFolder.Hide()
                            Case formEmailFolders.Name
                                formEmailFolders.Hide()
                        End Select
                    Next
                End If
            End If

            listofShownForms.Clear()
        Else
            'the user PRESSED Cancel button on the MsgBox when asked if he wants to set up the current storage media for e-mail.
            Call Editor_SetEmailSpecificMenuEntries(False)
        End If

        Call SetApplicationActiveStatus(False)

        Me.Hide()
    End Sub
#Region "Application Menu Items Event Handler"

    ''' <summary>
    ''' Shared start sequence for the menu item and for mailto events. The form is shown or brought
    ''' to the front first, and missing media ends the start. The status defaults to AVAILABLE and
    ''' is checked only when mail storage is the storage card; read-only media overrides any result.
    ''' For example, writable internal storage goes straight to AVAILABLE handling.
    ''' </summary>
    Private Sub HandleMailClientStart()
        If Not Me.Visible Then
            Me.Show()
        Else
            Me.BringToFront()
        End If

        If Not IsMailStorageMediaAvailable() Then
            Call StorageCardErrorMessageShow()
            Call ExitApplication()
            Exit Sub
        End If

        Dim status As clsStorageMediaHandling.StorageMediaState = clsStorageMediaHandling.StorageMediaState.AVAILABLE

        If MailStorageMediaName() = Pronto.Strings.Pathes.StorageCard Then
            status = oStorageMediaHandling.CheckCard()        'get the status of "CURRENT" storage card
        End If

        If CheckIfStorageMediaIsReadOnly() Then
            status = clsStorageMediaHandling.StorageMediaState.IS_READONLY
        End If

        Call HandleStorageMediaState(status)
    End Sub

    Private Sub oMng_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles oMng.On_MenuItemClick
        Call HandleMailClientStart()
    End Sub

#End Region

#Region " ON_BrailleOut and ON_SpeechOut Events "
    ''' <summary>
    ''' For the message list the braille label is dropped. For the folder list the content is
    ''' emptied and FolderInfoForBraille is appended to the label, so the braille line shows folder
    ''' information instead of the raw item.
    ''' </summary>
    Private Sub oFR_ON_BrailleOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String) Handles oFR.ON_BrailleOut
        If C.C Is txtEmailMessages Then
            label = ""
        End If

        If C.C Is lstFolders Then
            content = ""
            label = label + FolderInfoForBraille()
        End If

    End Sub

    ''' <summary>
    ''' When the user closes a menu manually, the current email line information is spoken again if
    ''' the message list has focus.
    ''' </summary>
    Private Sub oFR_ON_MenuClosed(ByVal manually As Boolean) Handles oFR.ON_MenuClosed
        If manually Then
            If txtEmailMessages.Focused Then
                Call oFR.SpeechOut(EmailLineInfoForSpeech, True)
            End If
        End If
    End Sub


    ''' <summary>
    ''' For the message list, outside focus messages and when no selection call came just before: in
    ''' spelling mode the content is kept as it is; otherwise non-empty content is replaced by
    ''' EmailLineInfoForSpeech, except on the load-more entry. The label is cleared either way. The
    ''' folder list speaks FolderInfoForSpeech instead of non-empty content.
    ''' </summary>
    Private Sub oFR_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles oFR.ON_SpeechOut
        If C.C Is txtEmailMessages Then
            If Not Pronto.FormReader.IsFocusedElementMessage AndAlso Not bSelectOrReverseSelectionCalled Then
                If ContentSpeechControl.IsSpelling Then
                    label = ""
                Else
                    If Not content = "" Then
                        If Not txtEmailMessages.Text = localization.msg_LoadMoreMessages Then
                            content = EmailLineInfoForSpeech()
                        End If
                    End If
                End If

                label = ""
            End If
        End If

        If C.C Is lstFolders Then
            If Not Pronto.FormReader.IsFocusedElementMessage Then
                If content <> "" Then
                    content = FolderInfoForSpeech()
                End If
            End If

        End If
        ' Reset on every call, so a selection call suppresses the rewrite for one speech event
        ' only.
        bSelectOrReverseSelectionCalled = False
    End Sub

#End Region


    Public Sub ProcessMailToLine(ByVal MailTo As String)

        _
bMailToAvailable = False
        If oMailClient Is Nothing AndAlso MailTo = "" Then
            Exit Sub
        End If

        Dim oMailMessage As New DirectMailClient.MailMessage

        If MailTo.Length < MailTo.IndexOf(":"c) + 1 Then
            Exit Sub
        End If
        ' Without a colon IndexOf returns -1, so the substring starts at 0 and the whole line is
        ' parsed.
        Dim sTemp As String = MailTo.Substring(MailTo.IndexOf(":"c) + 1)

        ' A remainder of zero or one character creates no email and leaves sMailToLine unchanged.
        If sTemp.Length > 1 Then
            Dim OneLetterSeparator() As Char = {"&"c, "?"c}
            Dim allparams As String() = sTemp.Split(OneLetterSeparator)
            Dim eachParam, pName, pVal As String
            For Each eachParam In allparams
                If eachParam.IndexOf("=") > -1 Then
                    pName = eachParam.Substring(0, eachParam.IndexOf("="))
                    pVal = eachParam.Substring(eachParam.IndexOf("=") + 1)
                    Select Case pName.ToLower()
                        Case "cc"
                            oMailMessage.cc = pVal
                        Case "bcc"
                            oMailMessage.bcc = pVal
                        Case "body"
                            oMailMessage.MessageBody = pVal
                        Case "subject"
                            oMailMessage.subject = pVal

                    End Select
                Else
                    If eachParam.IndexOf("@") > -1 Then
                        ' Address parts are appended to the To field exactly as they appear, in
                        ' order.
                        oMailMessage.toField += eachParam
                    End If

                End If

            Next eachParam

            ' The email is opened with the default account and reply mode ToAll, and RTF output
            ' follows the application setting; without any account the user gets the no-account
            ' message instead.
            If oMailClient.accounts.Items.Count > 0 Then
                formNewEmail.NewEmail(oMailMessage, oMailClient.accounts.DefaultAccount, oMailClient.accounts, eNewEmailType.NewEmail, eReply.ToAll,
                            DirectMailClient.EmailClientAppSettings.Instance.SendEmailsInRTFFormat)
            Else
                Call ShowNoAccountDefinedMessage()
            End If

            sMailToLine = ""
        End If

    End Sub

    ''' <summary>
    ''' Empty lines are ignored. Otherwise the line is stored and the full start sequence runs,
    ''' which processes it once a client exists.
    ''' </summary>
    Public Sub EmailClient_MailTo(ByVal MailTo As String)
        If Not MailTo = "" Then
            _
            bMailToAvailable = True

            sMailToLine = MailTo
            Call HandleMailClientStart()
        End If
    End Sub
    ''' <summary>
    ''' If the closed email was also open in the editor, that copy is closed and its entry is
    ''' removed. The info line of the selected folder's current message is then redisplayed.
    ''' </summary>
    Private Sub formViewEmail_OnEmailClose(ByVal oOpenEmailData As util.OpenEmailInfo) Handles formViewEmail.OnEmailClose
        If Not oOpenEmailData.Editor_OpenMailParams Is Nothing Then
            Call CloseMessage(oOpenEmailData)
            If Not openEmailsList Is Nothing Then openEmailsList.Remove(oOpenEmailData)
        End If

        Dim mf As DirectMailClient.MailFolder = SelectedMailFolder()

        If Not mf Is Nothing Then
            DisplayEmailInfoLine(mf.CurrentMailMessage, mf)
        End If

    End Sub

#Region "Editor Related Code"

#Region "Editor-Email Specific Menu Options Items"
    ''' <summary>
    ''' Every entry is disabled first, so passing False turns the whole mail menu off. With True,
    ''' Mail and New are enabled. The rest follows the current open email: a new email allows Send
    ''' and Send Later, a received one allows reply, forward and save a copy, and both allow Header
    ''' and Close.
    ''' </summary>
    Private Sub Editor_SetEmailSpecificMenuEntries(ByVal mailMenuEnabled As Boolean)

        miMail.Enabled = False
        mi_email_New.Enabled = False
        mi_email_Reply.Enabled = False
        mi_email_ReplyToAll.Enabled = False
        mi_email_ReplyOnlyToSender.Enabled = False
        mi_email_Forward.Enabled = False
        mi_email_Header.Enabled = False
        mi_email_CloseEmail.Enabled = False
        mi_email_Send.Enabled = False
        mi_email_Send_Later.Enabled = False
        mi_email_Save_A_Copy_To_File.Enabled = False

        If Not mailMenuEnabled Then
            Exit Sub
        End If

        miMail.Enabled = True
        mi_email_New.Enabled = True

        Dim o As OpenEmailInfo = CurrentOpenEmail

        If Not o Is Nothing Then
            mi_email_Header.Enabled = True
            mi_email_CloseEmail.Enabled = True
            mi_email_Forward.Enabled = Not o.isNewEmail
            mi_email_Reply.Enabled = Not o.isNewEmail
            mi_email_ReplyOnlyToSender.Enabled = Not o.isNewEmail
            mi_email_ReplyToAll.Enabled = Not o.isNewEmail

            mi_email_Send.Enabled = o.isNewEmail
            mi_email_Send_Later.Enabled = o.isNewEmail
            mi_email_Save_A_Copy_To_File.Enabled = Not o.isNewEmail
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Moves miMail out of this form's menu into the editor's menu under the "Mail_Editor_Menu"
    ''' localization key, with all entries disabled to start.
    ''' </summary>
    Public Sub Editor_InitializationCodeForEmailMenu()
        MenuItem1.MenuItems.Remove(miMail)
        Pronto.Editor.API.InsertMenuItem(miMail, sLocFile, "Mail_Editor_Menu")
        Editor_SetEmailSpecificMenuEntries(False)
    End Sub

    ''' <summary>
    ''' The menu entries are refreshed on every foreground change. For the open email whose editor
    ''' file is this exact object, any non-foreground status is stored in Editor_PreviousStatus,
    ''' which Editor_FileClosed reads later.
    ''' </summary>
    Private Sub Editor_ForegroundFileChanged(ByVal File As Pronto.Editor.API.FileParameters)
        Editor_SetEmailSpecificMenuEntries(True)
        If openEmailsList Is Nothing OrElse openEmailsList.Count = 0 Then Exit Sub

        Dim ei As util.OpenEmailInfo
        For Each ei In openEmailsList
            If ei.Editor_OpenMailParams Is File Then
                If File.Status <> (Pronto.Editor.API.FileParameters.enFileStatus.foreground) Then
                    ei.Editor_PreviousStatus = File.Status
                End If
                Exit For
            End If
        Next

    End Sub


    ''' <summary>
    ''' Only the first matching entry is handled. Exit For follows RemoveAt at once, so the loop
    ''' never reads the shifted indices.
    ''' </summary>
    Private Sub Editor_FileClosed(ByVal File As Pronto.Editor.API.FileParameters)
        If openEmailsList Is Nothing OrElse openEmailsList.Count = 0 Then Exit Sub
        Dim i As Integer
        For i = 0 To openEmailsList.Count - 1

            If openEmailsList(i).Editor_OpenMailParams Is File Then

                'file was closed, it was OPENED with Editor, 
                '  and was NOT in view for EDITING when it was closed
                If openEmailsList(i).Editor_PreviousStatus <> Pronto.Editor.API.FileParameters.enFileStatus.foreground Then
                    ' tOperation is enabled only while the client is running, so the form comes
                    ' back to the front only in that case.
                    If tOperation.Enabled Then
                        Me.BringToFront()
                    End If
                End If
                openEmailsList.RemoveAt(i)
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' The first open email whose editor file is the one being closed is closed through
    ''' CloseMessage.
    ''' </summary>
    Private Sub Editor_Menu_FileClose_Click(ByVal File As Pronto.Editor.API.FileParameters, ByRef Handled As Boolean)
        ' Handled is set to True only when an open email matches the closed file.
        If openEmailsList Is Nothing OrElse openEmailsList.Count = 0 Then Exit Sub
        Dim ei As util.OpenEmailInfo

        For Each ei In openEmailsList


            If ei.Editor_OpenMailParams Is File Then
                Handled = True
                Call CloseMessage(ei)
                Exit For
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Shows the header of the email open in the editor foreground: the viewer form for a received
    ''' email, the new-email form for a draft. The loop does not stop at a match, so every entry
    ''' tied to the foreground file is shown.
    ''' </summary>
    Private Sub ShowHeaderForCurrentOpenMessage(Optional ByVal bForceFocusOnSubject As Boolean = False)
        If openEmailsList Is Nothing OrElse openEmailsList.Count = 0 Then Exit Sub

        Dim ei As util.OpenEmailInfo
        For Each ei In openEmailsList

            If ei.Editor_OpenMailParams Is Pronto.Editor.API.GetForegroundFile Then

                If Not ei.isNewEmail Then
                    formViewEmail.Show(ei, bSetFocusToSubject:=True, oEmailClientStrings:=localization, bForceFocusOnSubject:=bForceFocusOnSubject)
                Else
                    formNewEmail.Show(ei, True, oMailClient.accounts, bForceFocusOnSubject:=bForceFocusOnSubject)
                End If

            End If

        Next
    End Sub

#Region "Editor-Email Specific Menu Options Code"
    Private Sub mi_email_Header_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_Header.Click
        Call ShowHeaderForCurrentOpenMessage()
    End Sub

    ''' <summary>
    ''' Sending applies only to a new email in the editor foreground. A received email or no match
    ''' returns without sending. Otherwise the new-email form is bound to that entry, and SendEmail
    ''' runs with the send-later flag.
    ''' </summary>
    Private Sub SendOperation(ByVal bSendLater As Boolean)
        Dim ei As util.OpenEmailInfo = Nothing
        Dim fileFound As Boolean = False
        If Not openEmailsList Is Nothing AndAlso openEmailsList.Count > 0 Then

            For Each i As OpenEmailInfo In openEmailsList
                If i.Editor_OpenMailParams Is Pronto.Editor.API.GetForegroundFile Then
                    fileFound = True
                    If Not i.isNewEmail Then Exit Sub
                    ei = i
                    Exit For
                End If
            Next
        End If

        If Not fileFound Then Exit Sub

        formNewEmail.Show(ei, False, oMailClient.accounts, False, False)
        formNewEmail.SendEmail(bSendLater)
    End Sub

    Private Sub mi_email_Send_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_Send.Click
        Call SendOperation(False)
    End Sub

    Private Sub mi_email_Send_Later_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_Send_Later.Click
        Call SendOperation(True)
    End Sub

    Private Sub mi_email_ReplyToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_ReplyToAll.Click
        Call ReplyCurrentOpenMessage(eReply.ToAll)
    End Sub

    Private Sub mi_email_Reply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_Reply.Click
        Call ReplyCurrentOpenMessage(eReply.OnlyTo_ReplyTo)
    End Sub

    Private Sub mi_email_ReplyOnlyToSender_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_ReplyOnlyToSender.Click
        Call ReplyCurrentOpenMessage(eReply.OnlyToSender)
    End Sub

    Private Sub mi_email_Forward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_Forward.Click
        Call ForwardCurrentOpenMessage()
    End Sub

    ''' <summary>
    ''' Closes the first open email whose editor file is the current foreground file; nothing
    ''' happens if none matches.
    ''' </summary>
    Private Sub mi_email_CloseEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mi_email_CloseEmail.Click
        If openEmailsList Is Nothing OrElse openEmailsList.Count = 0 Then Exit Sub

        Dim ei As util.OpenEmailInfo
        For Each ei In openEmailsList
            If ei.Editor_OpenMailParams Is Pronto.Editor.API.GetForegroundFile Then
                Call CloseMessage(ei)
                Exit For
            End If
        Next
    End Sub


#End Region
End Class

' Lets the user assign an IMAP account's server folders to the inbox, drafts, sent and trash
' roles. FillFoldersList must run before the form is used: it stores the account, loads the same
' folders into four lists and preselects saved or conventional names. OK writes the chosen names
' into the account's IMAP settings, refusing any folder picked for two roles, then raises
' FoldersSet; Cancel raises FoldersSet with bDiscard True. ShowMe and HideMe keep this form's name
' in the shared frmDirectEmailClient.listofShownForms list.
Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports DirectMailClient
Imports DirectMailClient.Email.Tools
Imports Pronto.StandardDialogs
Imports Pronto

<CLSCompliant(False)> Public Partial Class frmAdvIMAPSettings


    ''' <summary>
    ''' Localization runs after InitializeComponent so the designer's controls exist; the string
    ''' table is stored last and is only read when OK reports a conflict.
    ''' </summary>
    Public Sub New(ByVal oMailClientStrings As clsEmailClientStrings)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyNew("EmailClientLoc.xml")
        oEmailClientStrings = oMailClientStrings
    End Sub

    ''' <summary>
    ''' Builds the FormReader for this form, makes btnOK the default button and btnCancel the cancel
    ''' button, then localizes the controls from the named file.
    ''' </summary>
    Public Sub MyNew(ByVal sLocFile As String)

        oFR = New FormReader(Me, False)
        oFR.SetDefaultButton(btnOK)
        oFR.SetCancelButton(btnCancel)
        oFR.LocalizeControls(sLocFile, Nothing)
    End Sub

    ''' <summary>
    ''' Supplies the conflict message text used in btnOK_Click.
    ''' </summary>
    Dim oEmailClientStrings As clsEmailClientStrings
    Private WithEvents oFR As FormReader
    ''' <summary>
    ''' Set by FillFoldersList; the OK and Cancel handlers use it, so they depend on that call
    ''' having happened first.
    ''' </summary>
    Dim oAccount As Email.Tools.Account

    Public Sub FillFoldersList(ByVal listOfImapFolders As List(Of MailFolder), _
                                                      ByVal ListOfLocalFolders As List(Of MailFolder), ByVal oAcc As Account, _
                                                     ByVal bFirstTimeConfigured As Boolean)
        lstFoldersForInbox.Items.Clear()
        lstFoldersForDraft.Items.Clear()
        lstFoldersForSent.Items.Clear()
        lstFoldersForTrash.Items.Clear()
        oAccount = oAcc

        ' On first-time configuration Cancel is disabled, so the user has to confirm a mapping
        ' with OK.
        btnCancel.Enabled = Not bFirstTimeConfigured
        ' First pass selects each list's saved folder by exact name. If two folders share a name,
        ' the later one ends up selected.
        For Each oMailFolder As MailFolder In listOfImapFolders
            lstFoldersForInbox.Items.Add(oMailFolder)
            lstFoldersForDraft.Items.Add(oMailFolder)
            lstFoldersForSent.Items.Add(oMailFolder)
            lstFoldersForTrash.Items.Add(oMailFolder)
            If oMailFolder.name = oAcc.oIMAPSettings.sUserSelectedInboxFolder Then
                lstFoldersForInbox.SelectedItem = oMailFolder
            End If
            If oMailFolder.name = oAcc.oIMAPSettings.sUserSelectedDraftsFolder Then
                lstFoldersForDraft.SelectedItem = oMailFolder
            End If
            If oMailFolder.name = oAcc.oIMAPSettings.sUserSelectedSentFolder Then
                lstFoldersForSent.SelectedItem = oMailFolder
            End If
            If oMailFolder.name = oAcc.oIMAPSettings.sUserSelectedTrashFolder Then
                lstFoldersForTrash.SelectedItem = oMailFolder
            End If

        Next

        ' Second pass only touches lists still without a selection and matches the common names
        ' case-insensitively. For example, if the saved drafts name is missing from the server but
        ' a folder "Drafts" exists, "Drafts" is selected.
        For Each oMailFolder As MailFolder In listOfImapFolders
            If lstFoldersForInbox.SelectedIndex = -1 AndAlso String.Compare(oMailFolder.name, "inbox", True) = 0 Then
                lstFoldersForInbox.SelectedItem = oMailFolder
            End If
            If lstFoldersForDraft.SelectedIndex = -1 AndAlso String.Compare(oMailFolder.name, "drafts", True) = 0 Then
                lstFoldersForDraft.SelectedItem = oMailFolder
            End If
            If lstFoldersForSent.SelectedIndex = -1 AndAlso String.Compare(oMailFolder.name, "sent", True) = 0 Then
                lstFoldersForSent.SelectedItem = oMailFolder
            End If
            If lstFoldersForTrash.SelectedIndex = -1 AndAlso String.Compare(oMailFolder.name, "trash", True) = 0 Then
                lstFoldersForTrash.SelectedItem = oMailFolder
            End If
        Next

    End Sub

    Public Event FoldersSet(ByVal oAccount As Email.Tools.Account, ByVal bDiscard As Boolean)

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Every role needs a selection; focus moves to the first empty list and nothing is
        ' written.
        If lstFoldersForInbox.SelectedIndex = -1 Then
            lstFoldersForInbox.Focus()
            Exit Sub
        End If
        If lstFoldersForDraft.SelectedIndex = -1 Then
            lstFoldersForDraft.Focus()
            Exit Sub
        End If
        If lstFoldersForSent.SelectedIndex = -1 Then
            lstFoldersForSent.Focus()
            Exit Sub
        End If
        If lstFoldersForTrash.SelectedIndex = -1 Then
            lstFoldersForTrash.Focus()
            Exit Sub
        End If

        Dim oMailFolder As MailFolder = Nothing
        ' The previous names are kept so RestoreFolderNames can undo partial writes when a
        ' conflict is found.
        Dim sOldInbox As String = oAccount.oIMAPSettings.sUserSelectedInboxFolder
        Dim sOldDrafts As String = oAccount.oIMAPSettings.sUserSelectedDraftsFolder
        Dim sOldSent As String = oAccount.oIMAPSettings.sUserSelectedSentFolder
        Dim sOldTrash As String = oAccount.oIMAPSettings.sUserSelectedTrashFolder
        ' All four roles are cleared first so each check compares only against roles assigned in
        ' this click. Without this, keeping "Drafts" as drafts would match its own old value and
        ' be rejected.
        oAccount.oIMAPSettings.sUserSelectedInboxFolder = ""
        oAccount.oIMAPSettings.sUserSelectedDraftsFolder = ""
        oAccount.oIMAPSettings.sUserSelectedSentFolder = ""
        oAccount.oIMAPSettings.sUserSelectedTrashFolder = ""
        ' Inbox is assigned without a check because it is first; each later role is checked
        ' against the ones before it. For example, Inbox "INBOX" and Trash "INBOX" passes drafts
        ' and sent, then fails at trash, restores the old names, focuses the trash list and shows
        ' the message.
        oMailFolder = TryCast(lstFoldersForInbox.SelectedItem, MailFolder)
        If oMailFolder IsNot Nothing Then
            oAccount.oIMAPSettings.sUserSelectedInboxFolder = oMailFolder.name
        End If
        oMailFolder = TryCast(lstFoldersForDraft.SelectedItem, MailFolder)
        If oMailFolder IsNot Nothing Then
            If Not IsFolderAlreadyUsed(oMailFolder.name) Then
                oAccount.oIMAPSettings.sUserSelectedDraftsFolder = oMailFolder.name
            Else
                RestoreFolderNames(sOldInbox, sOldDrafts, sOldSent, sOldTrash)
                lstFoldersForDraft.Focus()
                ' The same localized string serves as both message and title.
                MsgBox.Show(oEmailClientStrings.msg_YouCannotAsignTheSameFolderForTwoLocations, oEmailClientStrings.msg_YouCannotAsignTheSameFolderForTwoLocations, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
                Exit Sub
            End If
        End If
        oMailFolder = TryCast(lstFoldersForSent.SelectedItem, MailFolder)
        If oMailFolder IsNot Nothing Then
            If Not IsFolderAlreadyUsed(oMailFolder.name) Then
                oAccount.oIMAPSettings.sUserSelectedSentFolder = oMailFolder.name
            Else
                RestoreFolderNames(sOldInbox, sOldDrafts, sOldSent, sOldTrash)
                lstFoldersForSent.Focus()
                MsgBox.Show(oEmailClientStrings.msg_YouCannotAsignTheSameFolderForTwoLocations, oEmailClientStrings.msg_YouCannotAsignTheSameFolderForTwoLocations, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
                Exit Sub
            End If
        End If
        oMailFolder = TryCast(lstFoldersForTrash.SelectedItem, MailFolder)
        If oMailFolder IsNot Nothing Then
            If Not IsFolderAlreadyUsed(oMailFolder.name) Then
                oAccount.oIMAPSettings.sUserSelectedTrashFolder = oMailFolder.name
            Else
                RestoreFolderNames(sOldInbox, sOldDrafts, sOldSent, sOldTrash)
                lstFoldersForTrash.Focus()
                MsgBox.Show(oEmailClientStrings.msg_YouCannotAsignTheSameFolderForTwoLocations, oEmailClientStrings.msg_YouCannotAsignTheSameFolderForTwoLocations, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
                Exit Sub
            End If
        End If

        ' The form hides before the event, and handlers get the account with its new names and
        ' bDiscard False.
        HideMe()
        RaiseEvent FoldersSet(oAccount, False)
    End Sub

    ''' <summary>
    ''' Treats a null or empty name as used, so a folder without a name can never be assigned.
    ''' Otherwise it checks the name against all four current role settings.
    ''' </summary>
    Private Function IsFolderAlreadyUsed(ByVal folderName As String) As Boolean

        If String.IsNullOrEmpty(folderName) = True Then Return True
        If oAccount.oIMAPSettings.sUserSelectedInboxFolder = folderName Then Return True
        If oAccount.oIMAPSettings.sUserSelectedDraftsFolder = folderName Then Return True
        If oAccount.oIMAPSettings.sUserSelectedSentFolder = folderName Then Return True
        If oAccount.oIMAPSettings.sUserSelectedTrashFolder = folderName Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Puts back the four names captured before the OK handler cleared them.
    ''' </summary>
    Private Sub RestoreFolderNames(ByVal sInbox As String, ByVal sDrafts As String, ByVal sSent As String, ByVal sTrash As String)
        oAccount.oIMAPSettings.sUserSelectedInboxFolder = sInbox
        oAccount.oIMAPSettings.sUserSelectedDraftsFolder = sDrafts
        oAccount.oIMAPSettings.sUserSelectedSentFolder = sSent
        oAccount.oIMAPSettings.sUserSelectedTrashFolder = sTrash
    End Sub

    ''' <summary>
    ''' Only a successful OK changes the settings, so the account passed here keeps its earlier
    ''' folder names.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        HideMe()
        RaiseEvent FoldersSet(oAccount, True)
    End Sub

    Sub ShowMe()
        ' Removes any earlier entries for this form's name before adding it, so the name appears
        ' once, at the end of the shared list.
        If frmDirectEmailClient.listofShownForms.Count > 0 Then frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        frmDirectEmailClient.listofShownForms.Add(Me.Name)
        Me.Show()
    End Sub

    Sub HideMe()
        ' Removes every entry for this form's name; the Count check only skips RemoveAll on an
        ' empty list.
        If frmDirectEmailClient.listofShownForms.Count > 0 Then frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        Me.Hide()
    End Sub
    ''' <summary>
    ''' True while this form is the active window, kept current by the Activated and Deactivate
    ''' handlers below.
    ''' </summary>
    Public bFormActive As Boolean = False

    Private Sub frmAdvIMAPSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        bFormActive = True
    End Sub

    Private Sub frmAdvIMAPSettings_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        bFormActive = False
    End Sub
End Class

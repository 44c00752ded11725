' Dialog that asks for a folder name to create or rename a mail folder.
' RequestInputToFolderOperation resets the controls and fills them by operation type. For a new
' IMAP folder it lists "None" plus the account's folders as possible parents; for a rename it
' pre-fills the last path segment and keeps the prefix in parentPath. OK trims and checks the
' name, hides the form, builds the full path in ReturnNewFolderName and raises
' PerformAFolderOperation. ShowMe and HideMe keep this form's Name in
' frmDirectEmailClient.listofShownForms while it is visible.
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms
Imports DirectMailClient
Imports Pronto.StandardDialogs
Imports System.Xml
Imports System.Xml.XPath
Imports Pronto
Imports ProntoLib

<CLSCompliant(False)> _
Public Class frmFolder

    Public Enum eFolderOperationType
        None
        NewFolder
        RenameFolder
    End Enum

    Private WithEvents oFR As Pronto.FormReader
    Private oFolderInfo As DirectMailClient.FolderNameInfo
    Private sAccountID As String
    ''' <summary>
    ''' Path prefix, separator included, of the folder being renamed; it is empty for new folders
    ''' and for names with no separator.
    ''' </summary>
    Private parentPath As String
    Private oECTranslation As clsEmailClientStrings
    ''' <summary>
    ''' Follows the form's Activated and Deactivate events so other code can tell whether this
    ''' dialog has focus.
    ''' </summary>
    Public bFormActive As Boolean = False
    Public Event PerformAFolderOperation(ByVal folderOperation As eFolderOperationType, ByVal folderName As String, ByVal originalOrReferenceFolder As DirectMailClient.FolderNameInfo)
    Public folderOperationType As eFolderOperationType = eFolderOperationType.None

    ''' <summary>
    ''' oECTranslation is only read in btnOK_Click, so setting it after MyNew is enough.
    ''' </summary>
    Public Sub New(ByVal oMailClientStrings As clsEmailClientStrings)
        InitializeComponent()
        MyNew("EmailClientLoc.xml")
        oECTranslation = oMailClientStrings
    End Sub

    Public Sub MyNew(ByVal sLocFile As String)
        txtFolderName.NonLiteraryContext = True
        oFR = New Pronto.FormReader(Me, False)
        oFR.SetDefaultButton(btnOK)
        oFR.SetCancelButton(btnCancel)
        ' Loads control texts from the given localization file, including lblNewFolder, whose text
        ' is reused in the empty-name message.
        oFR.LocalizeControls(sLocFile, Nothing)
    End Sub

    ''' <summary>
    ''' Request folder name for a folder operation.
    ''' </summary>
    ''' <param name="folderOperation">What operation to perform.</param>
    ''' <param name="originalOrReferenceFolderInfo">For create, this is the reference folder; for rename, this is the original folder to be renamed</param>
    ''' <param name="oMailClient">Required to get the mainfolders</param>
    Public Sub RequestInputToFolderOperation(ByVal folderOperation As eFolderOperationType, ByVal originalOrReferenceFolderInfo As DirectMailClient.FolderNameInfo, ByVal oMailClient As DirectMailClient.MailClient)
        ' Returns without showing the form if either argument is Nothing, so the earlier state is
        ' left in place.
        If originalOrReferenceFolderInfo Is Nothing OrElse oMailClient Is Nothing Then Exit Sub
        folderOperationType = folderOperation
        Me.txtFolderName.Text = ""
        Me.lstFolders.Items.Clear()
        Me.lstFolders.Enabled = False
        Me.lblSubFolderOf.Enabled = False
        oFolderInfo = originalOrReferenceFolderInfo
        ' Cleared so a new-folder request does not reuse a prefix left by an earlier rename.
        parentPath = String.Empty
        Select Case folderOperation
            Case eFolderOperationType.NewFolder
                ' Only IMAP reference folders enable parent selection; other types leave the list
                ' disabled and empty, so the name ends up as parentPath (empty) plus the text.
                If originalOrReferenceFolderInfo IsNot Nothing AndAlso originalOrReferenceFolderInfo.Type = DirectMailClient.util.FolderType.IMAP Then

                    Dim folders As New List(Of MailFolder)
                    Me.lblSubFolderOf.Enabled = True
                    Me.lstFolders.Enabled = True
                    ' "None" is a plain string, so the TryCast in ReturnNewFolderName gives
                    ' Nothing for it and the typed name is used as is.
                    Me.lstFolders.Items.Add("None")
                    ' If the account UID has no entry, the list holds only "None".
                    If oMailClient.folders.ImapFoldersDictionary.TryGetValue(oFolderInfo.AccountUID, folders) Then
                        For Each folder As ImapMailFolder In folders
                            Me.lstFolders.Items.Add(New DirectMailClient.FolderNameInfo(folder.name, folder.aliasName, folder.hierarchySeparator, folder.type, folder.accountUID, folder.accountName))
                        Next
                    End If
                End If
            Case eFolderOperationType.RenameFolder
                ' Shows only the last segment. For example, "INBOX/Work/Old" with "/" gives "Old",
                ' and parentPath becomes "INBOX/Work/" so OK can rebuild the full path.
                txtFolderName.Text = ReturnFolderName(oFolderInfo.AliasName, oFolderInfo.HierarchySeparator)
        End Select
        Me.txtFolderName.Focus()
        ShowMe()
    End Sub

    ''' <summary>
    ''' Splits at the last separator; parentPath is set only when a separator is found.
    ''' </summary>
    Private Function ReturnFolderName(ByVal fullPath As String, ByVal separator As String) As String
        If fullPath.LastIndexOf(separator) < 0 Then Return fullPath
        Try
            Dim folderName As String = fullPath.Substring(fullPath.LastIndexOf(separator) + 1)
            parentPath = fullPath.Substring(0, fullPath.LastIndexOf(separator) + 1)
            Return folderName
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' With a folder selected, the result is its alias, then its separator, then the text with
    ''' separators removed (parent "INBOX", ".", "a.b" gives "INBOX.ab"). With "None" selected it is
    ''' the text alone. With nothing selected, which is the state after each request, it is
    ''' parentPath plus the text.
    ''' </summary>
    Private Function ReturnNewFolderName() As String
        Dim newName As String = String.Empty
        Dim separator As Char = "/"c
        If lstFolders.Items.Count > 0 AndAlso Me.lstFolders.SelectedIndex >= 0 Then
            Dim oNewName As DirectMailClient.FolderNameInfo = TryCast(lstFolders.SelectedItem, DirectMailClient.FolderNameInfo)
            If oNewName IsNot Nothing Then
                separator = oNewName.HierarchySeparator
                newName = oNewName.AliasName + oNewName.HierarchySeparator
                newName += Me.txtFolderName.Text.Replace(separator, "")
            Else
                newName = txtFolderName.Text
            End If

        Else
            newName = parentPath + txtFolderName.Text
        End If

        Return newName
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The trimmed text is written back so both checks and the event see it.
        Me.txtFolderName.Text = Me.txtFolderName.Text.Trim

        If String.IsNullOrEmpty(Me.txtFolderName.Text) Then
            ' Builds the localized message from parts and strips "&" mnemonic markers from the
            ' label text.
            Dim strError As String = oECTranslation.msg_PleaseEnterSomeText.Trim + " " + oECTranslation.msg_In.Trim + " " + Me.lblNewFolder.Text.Replace("&", "").Trim + " " + oECTranslation.msg_TextField.Trim
            Me.txtFolderName.Focus()
            MsgBox.ShowMessage(strError, strError, MsgBox.enMessageType.Error)
            Exit Sub
        End If

        ' On failure the dialog stays open with focus back in the name box.
        If DirectMailClient.util.IsValidFolderName(Me.txtFolderName.Text) = False Then
            Dim strError As String = oECTranslation.msg_Error_NotAValidFolderName
            Me.txtFolderName.Focus()
            MsgBox.ShowMessage(strError, strError, MsgBox.enMessageType.Error)

            Exit Sub
        End If
        'Looks like all checks are passed. Let's interact with the transport layer.
        HideMe()
        ' The form is hidden first, so it is already out of listofShownForms while handlers run.
        ' For a rename oFolderInfo is the original folder; for a new folder it is the reference
        ' folder.
        RaiseEvent PerformAFolderOperation(folderOperationType, ReturnNewFolderName(), oFolderInfo)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        HideMe()
    End Sub

    Public Sub ShowMe()
        txtFolderName.Focus()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            ' Removes any earlier entries for this form's Name before adding one, so repeated
            ' shows do not add duplicates.
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If
        frmDirectEmailClient.listofShownForms.Add(Me.Name)
        Me.Show()
    End Sub

    Public Sub HideMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If
        Me.Hide()
    End Sub

    Private Sub frmFolder_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.bFormActive = True
    End Sub

    Private Sub frmFolder_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Me.bFormActive = False
    End Sub

End Class

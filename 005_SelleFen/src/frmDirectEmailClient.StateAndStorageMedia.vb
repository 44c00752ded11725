' Keeps the main mail client window's state: the mail client object and child windows it listens
' to, the folder list selection, whether any of its windows is active, and checks on the storage
' where mail is kept. Folder lookups map between list box entries and mail folder objects by
' comparing alias and name, plus either the local type or the account UID. When the main window
' becomes active, SetApplicationActiveStatus reshows and brings forward each child window named in
' listofShownForms, then shows the last stored status message. IsApplicationActive walks that same
' list, so an active child window counts as activity of the whole application. The storage checks
' take a root from the configured root directory path, poll for it to appear, and test whether a
' file can be created on it.
Partial Public Class frmDirectEmailClient
  Inherits System.Windows.Forms.Form

  Private WithEvents oMailClient As DirectMailClient.MailClient
  Private WithEvents formAccounts As frmAccounts
  Private WithEvents formViewEmail As frmEmail
  Private WithEvents formNewEmail As frmNewEmail
  Private WithEvents formEmailFolder As frmFolder
  Private WithEvents formEmailFolders As frmFolders
  Private WithEvents formAttachments As frmAttachments
  Private WithEvents formAdvIMAPSettings As frmAdvIMAPSettings
  Private WithEvents formSearch As frmSearch


  Private currentUserOperation As DirectMailClient.util.eUSEROperations = DirectMailClient.util.eUSEROperations.None
  Private listOfCachedTextMessages As New List(Of String)
  Private bSelectOrReverseSelectionCalled As Boolean = False
  Private bMainFormIsActive As Boolean = False

  'for change between brf/spc
  Private isShowLastStatusMessage As Boolean = False
  Private lastStatusMessageBRL As String = ""
  Private lastStatusMessageSPC As String = ""

  'for first time conversion pronto speaks re2
  Private bFirstConversionDone As Boolean = False

#Region " Properties "
  ''' <summary>
  ''' Returns Nothing when nothing is selected, when the selected item isn't a FolderNameInfo, or
  ''' when the client, its folders or its accounts aren't set yet. Otherwise the folders collection
  ''' resolves the entry, using the accounts list.
  ''' </summary>
  Private Function SelectedMailFolder() As DirectMailClient.MailFolder
    If lstFolders.Items.Count = 0 OrElse lstFolders.SelectedIndex = -1 Then Return Nothing
    If oMailClient Is Nothing Then Return Nothing
    If oMailClient.folders Is Nothing Then Return Nothing
    If oMailClient.accounts Is Nothing Then Return Nothing

    Dim tmpFolderNameInfo As DirectMailClient.FolderNameInfo
    ' TryCast gives Nothing instead of throwing if the list holds an entry of another type.
    tmpFolderNameInfo = TryCast(lstFolders.SelectedItem, DirectMailClient.FolderNameInfo)

    If tmpFolderNameInfo Is Nothing Then
      Return Nothing
    Else
      Return oMailClient.folders.ReturnFolderBasedOnFolderNameInfo( _
          tmpFolderNameInfo, oMailClient.accounts)
    End If
  End Function

  ''' <summary>
  ''' Uses the same selection guard as SelectedMailFolder but doesn't touch the mail client, so it
  ''' works before folders or accounts are loaded.
  ''' </summary>
  Private Function SelectedMailFolderNameInfo() As DirectMailClient.FolderNameInfo
    If lstFolders.Items.Count = 0 OrElse lstFolders.SelectedIndex = -1 Then Return Nothing

    Dim tmpFolderNameInfo As DirectMailClient.FolderNameInfo
    tmpFolderNameInfo = TryCast(lstFolders.SelectedItem, DirectMailClient.FolderNameInfo)

    Return tmpFolderNameInfo
  End Function

  ''' <summary>
  ''' Builds a FolderNameInfo from the folder's fields and delegates, so both overloads share one
  ''' matching rule.
  ''' </summary>
  Private Function SelectFolderFromList(ByVal oFolder As DirectMailClient.MailFolder) As Boolean
    If oFolder Is Nothing Then Return False

    With oFolder
      Return SelectFolderFromList( _
          New DirectMailClient.FolderNameInfo(.name, .aliasName, .hierarchySeparator, _
          .type, .accountUID, .accountName))
    End With
  End Function

  Private Function SelectFolderFromList( _
      ByVal oFolderInfo As DirectMailClient.FolderNameInfo) As Boolean
    If oFolderInfo Is Nothing Then Return False
    If lstFolders.Items.Count = 0 Then Return False

    Dim tmpFolderNameInfo As DirectMailClient.FolderNameInfo
    For Each tmpFolderNameInfo In lstFolders.Items
      With oFolderInfo
        ' Alias and name must both be equal. A LOCAL request matches only a LOCAL list entry,
        ' while any other request matches on AccountUID alone. This keeps the same folder name
        ' under two accounts distinct: "Inbox" with UID 7 passes over an "Inbox" with UID 3 and
        ' selects the UID 7 entry.
        If tmpFolderNameInfo.AliasName = .AliasName AndAlso _
        tmpFolderNameInfo.Name = .Name Then
          If .Type = DirectMailClient.util.FolderType.LOCAL Then
            If tmpFolderNameInfo.Type = _
                    DirectMailClient.util.FolderType.LOCAL Then
              lstFolders.SelectedItem = tmpFolderNameInfo
              Return True
            End If
          ElseIf tmpFolderNameInfo.AccountUID = .AccountUID Then
            lstFolders.SelectedItem = tmpFolderNameInfo
            Return True
          End If
        End If
      End With

    Next tmpFolderNameInfo
    ' No entry matched, so the current selection is left unchanged.
    Return False
  End Function

  ''' <summary>
  ''' Delegates through a FolderNameInfo, like the matching SelectFolderFromList overload.
  ''' </summary>
  Private Function RemoveFolderFromList(ByVal oFolder As DirectMailClient.MailFolder) As Boolean
    If oFolder Is Nothing Then Return False

    With oFolder
      Return RemoveFolderFromList( _
          New DirectMailClient.FolderNameInfo(.name, .aliasName, .hierarchySeparator, _
          .type, .accountUID, .accountName))
    End With
  End Function

  Private Function RemoveFolderFromList( _
      ByVal oFolderInfo As DirectMailClient.FolderNameInfo) As Boolean
    If oFolderInfo Is Nothing Then Return False
    If lstFolders.Items.Count = 0 Then Return False

    Dim tmpFolderNameInfo As DirectMailClient.FolderNameInfo
    For Each tmpFolderNameInfo In lstFolders.Items
      With oFolderInfo
        If tmpFolderNameInfo.AliasName = .AliasName AndAlso _
        tmpFolderNameInfo.Name = .Name Then
          If .Type = DirectMailClient.util.FolderType.LOCAL Then
            If tmpFolderNameInfo.Type = _
                                  DirectMailClient.util.FolderType.LOCAL Then
              ' Returning right after Remove means the For Each never advances over the changed
              ' item collection.
              lstFolders.Items.Remove(tmpFolderNameInfo)
              Return True
            End If
          ElseIf tmpFolderNameInfo.AccountUID = .AccountUID Then
            lstFolders.Items.Remove(tmpFolderNameInfo)
            Return True
          End If
        End If
      End With

    Next tmpFolderNameInfo
    Return False
  End Function
#End Region

#Region " Constructor "
  Public Sub New()
    InitializeComponent()
    ' Runs after InitializeComponent, so designer-created controls exist by the time it executes.
    Me.InitializeQuaneRexpecific()
  End Sub
#End Region

#Region " Restore Forms State "
  Dim bFirstStart As Boolean = True

  ''' <summary>
  ''' Each named window is shown if hidden and then brought forward, in list order, so later entries
  ''' end up above earlier ones.
  ''' </summary>
  Private Sub RestoreFormsState()
    If listofShownForms.Count > 0 Then
      Dim formName As String
      For Each formName In listofShownForms
        Select Case formName
          Case formAccounts.Name
            If Not formAccounts.Visible Then
              formAccounts.Show()
            End If
            formAccounts.BringToFront()

          Case formAccountSettings.Name
            If Not formAccountSettings.Visible Then
              formAccountSettings.Show()
            End If
            formAccountSettings.BringToFront()

          Case formAdvIMAPSettings.Name
            If Not formAdvIMAPSettings.Visible Then
              formAdvIMAPSettings.Show()
            End If
            formAdvIMAPSettings.BringToFront()

          Case formAttachments.Name
            ' The attachments window is reshown only when it isn't first in the list. When it is
            ' first, it is hidden after the loop instead.
            If listofShownForms.IndexOf(formName) > 0 Then

              If Not formAttachments.Visible Then
                formAttachments.Show()
              End If
              formAttachments.BringToFront()
            End If

          Case formViewEmail.Name
            If Not formViewEmail.Visible Then
              formViewEmail.Show()
            End If
            formViewEmail.BringToFront()

          Case formNewEmail.Name
            If Not formNewEmail.Visible Then
              formNewEmail.Show()
            End If
            formNewEmail.BringToFront()

          Case formEmailFolder.Name
            If Not formEmailFolder.Visible Then
              ' Focus goes to the folder name box in both branches, so typed text lands there
              ' after restoring.
              formEmailFolder.Show()
              formEmailFolder.txtFolderName.Focus()
            Else
              formEmailFolder.BringToFront()
              formEmailFolder.txtFolderName.Focus()
            End If

          Case formEmailFolders.Name
            If Not formEmailFolders.Visible Then
              formEmailFolders.Show()
            End If
            formEmailFolders.BringToFront()

          Case formSearch.Name
            If Not formSearch.Visible Then
              formSearch.Show()
            End If
            formSearch.BringToFront()

        End Select
      Next formName

      ' Applies the same index-0 rule as the loop: an attachments window listed first is hidden
      ' instead of restored.
      If listofShownForms.IndexOf(formAttachments.Name) = 0 Then
        formAttachments.HideMe()
      End If
    End If
  End Sub
#End Region

  ''' <summary>
  ''' IsWorkDone reports its negation, so work counts as done whenever no status box is requested.
  ''' </summary>
  Private bShowStatusBox As Boolean = False
  Private bStatusBoxIsVisible As Boolean = False
  Private crtOperation As CurrentOperation = CurrentOperation.None
  Private crtFocusedContext As FocusedContext = FocusedContext.None
  Public Function IsWorkDone() As Boolean
    Return Not (bShowStatusBox)
  End Function

  Private bMailToAvailable As Boolean = False
  Private sMailToLine As String = ""

#Region " IsApplication Active "
  ''' <summary>
  ''' The main window and a visible status box count first. Otherwise each listed child window's
  ''' bFormActive flag is checked, and the first True returns at once. An empty list, or no active
  ''' window, gives False.
  ''' </summary>
  Private Function IsApplicationActive() As Boolean
    If bMainFormIsActive Then Return True
    If bStatusBoxIsVisible Then Return True

    Dim isActive As Boolean = False
    If listofShownForms.Count > 0 Then
      Dim formName As String
      For Each formName In listofShownForms
        Select Case formName
          Case formAccounts.Name
            isActive = formAccounts.bFormActive

          Case formAccountSettings.Name
            isActive = formAccountSettings.bFormActive

          Case formAdvIMAPSettings.Name
            isActive = formAdvIMAPSettings.bFormActive

          Case formAttachments.Name
            isActive = formAttachments.bFormActive

          Case formViewEmail.Name
            isActive = formViewEmail.bFormActive

          Case formNewEmail.Name
            isActive = formNewEmail.bFormActive

          Case formEmailFolder.Name
            isActive = formEmailFolder.bFormActive

          Case formEmailFolders.Name
            isActive = formEmailFolders.bFormActive

          Case formSearch.Name
            isActive = formSearch.bFormActive

        End Select

        If isActive = True Then
          Return isActive
        End If
      Next formName
    End If

    Return isActive
  End Function
#End Region

  Private Sub SetApplicationActiveStatus(ByVal bActive As Boolean)
    bMainFormIsActive = bActive

    ' Forms are restored, and a status message stored while inactive is shown, only when the main
    ' form becomes active, not when it is deactivated.
    If bMainFormIsActive Then
      RestoreFormsState()
      ShowLastMessage()
    End If

  End Sub

#Region " Storage Media Methods "
  Private bDeleteCompletely As Boolean = False
  Private iMinCnt As Integer = 0

  ''' <summary>
  ''' Takes the first path segment when RootDirectoryPath starts with a backslash and contains
  ''' another one. For example, "\Card\Mail" gives "\Card". A path without a leading backslash, or
  ''' with no second one, gives "".
  ''' </summary>
  Private Function MailStorageMediaName() As String
    Dim strFileName As String = DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath
    Dim strPath As String = ""
    If strFileName.IndexOf("\"c) = 0 AndAlso strFileName.IndexOf("\"c, 1) > -1 Then
      strPath = strFileName.Substring(0, strFileName.IndexOf("\"c, 1))
    End If
    Return strPath
  End Function

  ''' <summary>
  ''' Probes writability by creating a uniquely named .tst file in the storage root. Only an
  ''' IOException marks the media read-only; other exceptions reach the caller.
  ''' </summary>
  Public Function CheckIfStorageMediaIsReadOnly() As Boolean
    Dim fStorageMediaIsReadOnly As Boolean = False
    Dim oStreamTmp As System.IO.Stream = Nothing
    Dim strTmpfileName As String = Guid.NewGuid.ToString("N") & ".tst"
    Try
      oStreamTmp = System.IO.File.Open(MailStorageMediaName() & "\" & strTmpfileName, IO.FileMode.Create, IO.FileAccess.ReadWrite)
      oStreamTmp.Close()
    Catch ex As System.IO.IOException
      fStorageMediaIsReadOnly = True
    End Try

    ' The probe file is deleted if it exists, whether or not the open succeeded, so nothing is
    ' left behind.
    If System.IO.File.Exists(MailStorageMediaName() & "\" & strTmpfileName) Then System.IO.File.Delete(MailStorageMediaName() & "\" & strTmpfileName)
    Return fStorageMediaIsReadOnly
  End Function

  ''' <summary>
  ''' An empty storage name returns False at once. Otherwise Directory.Exists is polled, giving
  ''' media that is still appearing time to show up.
  ''' </summary>
  Private Function IsMailStorageMediaAvailable() As Boolean
    Dim fAvailable As Boolean = False

    Dim strStorageMedia As String = MailStorageMediaName()
    If strStorageMedia = "" Then
      Return False
    End If
    ' n counts down from 50, giving 51 checks with 10 ms sleeps between them, so roughly half a
    ' second at most before returning False.
    Dim n As Integer = 50
    While ((fAvailable = False))
      Try
        If System.IO.Directory.Exists(strStorageMedia) Then
          fAvailable = True
          Exit While
        End If
      Catch ex As Exception
        Exit While
      End Try

      If n = 0 Then
        Exit While
      End If
      Threading.Thread.Sleep(10)
      n = n - 1
    End While

    Return fAvailable
  End Function
#End Region

End Class

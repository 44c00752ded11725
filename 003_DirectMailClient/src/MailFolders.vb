Imports DirectMailClient.Email
Imports DirectMailClient.Email.Tools
Imports ProntoLib

<CLSCompliantAttribute(False)> Public Class MailFolders

    '==============================================================================
    'Folder names list
    '==============================================================================
    Dim PopFoldersAliasNames As String()
    '==============================================================================
    'End of folder names list
    '==============================================================================

    '==============================================================================
    'Used for caching purposes
    '==============================================================================
    Dim iDataLifeInMinutes As Integer
    '==============================================================================
    'End caching purposes
    '==============================================================================

    'Standart names for pop folders
    Public Const INBOX_FOLDER As String = "Inbox"
    Public Const DRAFTS_FOLDER As String = "Drafts"
    Public Const OUTBOX_FOLDER As String = "Outbox"
    Public Const SENT_ITEMS_FOLDER As String = "Sent Items"
    Public Const DELETED_ITEMS_FOLDER As String = "Deleted Items"

    Public Const ATTACHMENTS_FOLDER As String = "Attachments"
    Public Const TEMPORARY_FOLDER As String = "Temporary"

    Public Delegate Sub RetrieveMailboxesListEventHandler(ByVal oAccount As Account)
    Public Event RetrieveMailboxesList As RetrieveMailboxesListEventHandler

    Public Delegate Sub IMAPFoldersLoadedEventHandler(ByVal oAccount As Account)
    Public Event IMAPFoldersLoaded As IMAPFoldersLoadedEventHandler

    Public Delegate Sub LocalMailFoldersContainOldXPMLFilesEventHandler()
    Public Event LocalMailFoldersContainOldXPMLFiles As LocalMailFoldersContainOldXPMLFilesEventHandler

    'folder list only for local mail folders
    Public localFoldersList As New List(Of MailFolder)

    'stores IMAP folders list for accounts, key is the account uid
    Public ImapFoldersDictionary As New Dictionary(Of String, List(Of MailFolder))

    'names for each pop folder... default are their name, but users can choose to have different name
    Public INBOX_FOLDER_ALIAS As String = INBOX_FOLDER
    Public DRAFTS_FOLDER_ALIAS As String = DRAFTS_FOLDER
    Public OUTBOX_FOLDER_ALIAS As String = OUTBOX_FOLDER
    Public SENT_ITEMS_FOLDER_ALIAS As String = SENT_ITEMS_FOLDER
    Public DELETED_ITEMS_FOLDER_ALIAS As String = DELETED_ITEMS_FOLDER


    Public RootDir As String = ""
    Dim windowHandle As IntPtr

    'Standart pop folders
    Public ReadOnly Property Inbox() As MailFolder
        Get
            Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, INBOX_FOLDER)
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property. Unlike Sent, Drafts and Trash, the inbox ignores bUseLocalFolders.
    ''' An active IMAP account always gets its user-selected IMAP inbox, or Nothing if that folder
    ''' is not loaded.
    ''' </summary>
    Public ReadOnly Property Inbox(ByVal oAcc As Account) As MailFolder
        Get
            'if account is nothing ... i need to return the local folders inbox
            If oAcc Is Nothing Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, INBOX_FOLDER)
            End If

            If (oAcc.oIMAPSettings.bActive = False) Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, INBOX_FOLDER)
            End If

            'for an active imap account return the inbox folder selected by the user
            Return Me.ReturnFolderBasedOnAccountAndFolderName(oAcc, oAcc.oIMAPSettings.sUserSelectedInboxFolder)
        End Get
    End Property

    Public ReadOnly Property Outbox() As MailFolder
        Get
            Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, OUTBOX_FOLDER)
        End Get
    End Property

    Public ReadOnly Property Sent() As MailFolder
        Get
            Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, SENT_ITEMS_FOLDER)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the chosen folder is not in the searched list, for example before the
    ''' account's IMAP folders are loaded.
    ''' </summary>
    Public ReadOnly Property Sent(ByVal oAcc As Account) As MailFolder
        Get
            'if account is nothing ... i need to return the local folders sent
            If oAcc Is Nothing Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, SENT_ITEMS_FOLDER)
            End If

            If (oAcc.oIMAPSettings.bActive = False) Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, SENT_ITEMS_FOLDER)
            End If

            'check if the account is flaged to store sent message in the local folders....
            'if not then return the imap sent folder, else return the local sent folder
            If oAcc.oIMAPSettings.bUseLocalFolders Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, SENT_ITEMS_FOLDER)
            End If

            Return Me.ReturnFolderBasedOnAccountAndFolderName(oAcc, oAcc.oIMAPSettings.sUserSelectedSentFolder)
        End Get
    End Property

    Public ReadOnly Property Drafts() As MailFolder
        Get
            Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, DRAFTS_FOLDER)
        End Get
    End Property

    Public ReadOnly Property Drafts(ByVal oAcc As Account) As MailFolder
        Get
            'if account is nothing ... i need to return the local folders drafts
            If oAcc Is Nothing Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, DRAFTS_FOLDER)
            End If

            If (oAcc.oIMAPSettings.bActive = False) Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, DRAFTS_FOLDER)
            End If

            'check if the account is flaged to use the local folders....
            'if not then return the imap drafts folder, else return the local drafts folder
            If oAcc.oIMAPSettings.bUseLocalFolders Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, DRAFTS_FOLDER)
            End If

            Return Me.ReturnFolderBasedOnAccountAndFolderName(oAcc, oAcc.oIMAPSettings.sUserSelectedDraftsFolder)
        End Get
    End Property

    Public ReadOnly Property Trash() As MailFolder
        Get
            Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, DELETED_ITEMS_FOLDER)
        End Get
    End Property

    Public ReadOnly Property Trash(ByVal oAcc As Account) As MailFolder
        Get
            'if account is nothing ... i need to return the local folders trash
            If oAcc Is Nothing Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, DELETED_ITEMS_FOLDER)
            End If

            If (oAcc.oIMAPSettings.bActive = False) Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, DELETED_ITEMS_FOLDER)
            End If

            'check if the account is flaged to use the local folders....
            'if not then return the imap trash folder, else return the local trash folder
            If oAcc.oIMAPSettings.bUseLocalFolders Then
                Return Me.ReturnFolderBasedOnAccountAndFolderName(Nothing, DELETED_ITEMS_FOLDER)
            End If

            Return Me.ReturnFolderBasedOnAccountAndFolderName(oAcc, oAcc.oIMAPSettings.sUserSelectedTrashFolder)
        End Get
    End Property

    Public Function LoadLocalFolders() As Boolean

        CreateLocalFolders()

        Dim sPath As String

        ' Directories are copied into the database only while it holds no local folders. After
        ' that the database alone defines the local list, and directories added on disk are not
        ' picked up.
        If PECDBHandler.Instance.GetLocalFoldersList.Count = 0 Then

            Dim arrFoldersList() As String = System.IO.Directory.GetDirectories(RootDir)

            For Each sPath In arrFoldersList
                sPath = RootDir & System.IO.Path.GetFileName(sPath)
                Dim folder As PECDBDataSet.FoldersRow = PECDBHandler.Instance.PECDataSet.Folders.NewFoldersRow

                ' Mid is 1-based, so Length + 1 starts just after the root prefix. With RootDir
                ' "\Mail\" (6 characters) and path "\Mail\Inbox", the name is "Inbox". RootDir
                ' must end with a separator or the name keeps a leading one.
                Dim folderName As String = Mid(sPath, Me.RootDir.Length + 1)

                ' Attachments and Temporary are storage directories, not mail folders, so they
                ' never get a database row.
                If folderName <> ATTACHMENTS_FOLDER Then
                    If folderName = TEMPORARY_FOLDER Then
                        Continue For
                    End If

                    If folderName = INBOX_FOLDER Then
                        ' PopFoldersAliasNames must hold at least five entries in this order:
                        ' Inbox, Drafts, Outbox, Sent Items, Deleted Items.
                        folder.AliasName = Me.PopFoldersAliasNames(0)
                    ElseIf folderName = DRAFTS_FOLDER Then
                        folder.AliasName = Me.PopFoldersAliasNames(1)
                    ElseIf folderName = OUTBOX_FOLDER Then
                        folder.AliasName = Me.PopFoldersAliasNames(2)
                    ElseIf folderName = SENT_ITEMS_FOLDER Then
                        folder.AliasName = Me.PopFoldersAliasNames(3)
                    ElseIf folderName = DELETED_ITEMS_FOLDER Then
                        folder.AliasName = Me.PopFoldersAliasNames(4)
                    Else
                        folder.AliasName = Mid(sPath, Me.RootDir.Length + 1)
                    End If

                    folder.Name = Mid(sPath, Me.RootDir.Length + 1)
                    folder.IsImap = False
                    PECDBHandler.Instance.PECDataSet.Folders.AddFoldersRow(folder)
                End If
            Next

            PECDBHandler.Instance.UpdateDBFolderEntries()

        End If

        ' The list is rebuilt from the database on every call, so folder objects from an earlier
        ' load are no longer in it.
        Me.localFoldersList.Clear()
        Me.localFoldersList.AddRange(PECDBHandler.Instance.GetLocalFoldersList)
        Me.localFoldersList.Sort(New SortFolderByNameComparer)

        For Each f As MailFolder In Me.localFoldersList
            f.messages.AddRange(PECDBHandler.Instance.GetEmailMessagesForLocalFolder(f.name))
        Next

        Return True

    End Function

    Public Function ConvertLocalMessages() As Boolean

        Dim localFolders As List(Of MailFolder) = PECDBHandler.Instance.GetLocalFoldersList

        ' With no local folders there is nothing to convert.
        If localFolders Is Nothing OrElse localFolders.Count <= 0 Then
            Return False
        End If

        Dim convertor As New MailMessagesConverter()
        convertor.ConvertAllMessagesFromXPMLToEML(localFolders, Me.RootDir, Me.windowHandle)
        Return True

    End Function


    ''' <summary>
    ''' <para>loads the imap folders for the given account</para>
    ''' <para>folder list is given by calling IMAPFolders.ListFolders</para>
    ''' </summary>
    ''' <param name="oAccount"></param>
    ''' <remarks></remarks>
    Public Function LoadImapFoldersForAccount(ByVal oAccount As Account) As Boolean
        'if account is nothing / leave
        If oAccount Is Nothing Then Return False

        '**************************
        'Set cache settings
        Dim bUpdateForFirstTime As Boolean = False

        ' The cache file lives in the Temporary folder, which the constructor and
        ' CreateLocalFolders empty. After either runs, every account's folder list is fetched
        ' again from the server. RootDir must end with a path separator for this concatenation to
        ' work.
        Dim sFileToCheck As String = RootDir & "Temporary\IMAPFOLDERSFOR_" & oAccount.sAccountUID
        If System.IO.File.Exists(sFileToCheck) = False Then
            bUpdateForFirstTime = True
        Else
            Dim iLastUpdateInMinutes As Int64

            'read the last write time for the folder
            Dim oLastWriteTime As Date = System.IO.File.GetLastWriteTime(sFileToCheck)
            'calculate the difference in minutes between the last write time and the local time
            iLastUpdateInMinutes = DateDiff(DateInterval.Minute, oLastWriteTime, Clock.LocalTime)

            ' The file's last write time is the freshness stamp. With a data life of 30 minutes, a
            ' file written 45 minutes ago triggers a refresh; at exactly 30 minutes it is still
            ' used.
            If iLastUpdateInMinutes > iDataLifeInMinutes Then
                bUpdateForFirstTime = True
            End If
        End If

        'if the folders had not been loaded already than load them
        'RetrieveMailboxesList event was created. it checks if the account is an IMAP one,
        'logs in the imap folders component and gets fresh list of mailboxes from the server
        'and raises xHaveList event that calls IMAPFolders.ListFolders to get the xxx_folders xml file
        'from the server. xxx_folders xml file hold the list of mailboxes
        If bUpdateForFirstTime = True Then
            ' Nothing is loaded on this path. The caller gets False and the dictionary entry for
            ' the account is left as it was.
            RaiseEvent RetrieveMailboxesList(oAccount)
            Return False
        End If

        'load data is needed
        Dim xmlFolders As ImapFoldersXML = ImapFoldersXML.FromFile(sFileToCheck)

        'continue or exit if parsing the file failed
        If xmlFolders Is Nothing Then Exit Function

        ' The existing list is updated in place rather than replaced, so references to it and to
        ' its folders stay valid across refreshes.
        Dim iList As List(Of MailFolder) = Nothing
        'check if there are imap folders in the global imap folders list
        Me.ImapFoldersDictionary.TryGetValue(oAccount.sAccountUID, iList)

        'if folder for client does not exist than create it
        If iList Is Nothing Then
            iList = New List(Of MailFolder)
        End If

        Dim bUpdated As Boolean = False

        For Each folderInfo As IMAPFolderXMLEntry In xmlFolders
            bUpdated = False

            Dim iMailFolder As New ImapMailFolder(RootDir, folderInfo.FolderName, folderInfo.FolderName, _
                            oAccount.sAccountUID, oAccount.sEmailAddress)

            'update for imap was not requested yet, just load the folders
            iMailFolder.name = folderInfo.FolderName
            iMailFolder.aliasName = folderInfo.FriendlyFolderName
            iMailFolder.hierarchySeparator = folderInfo.HierarchySeparator
            iMailFolder.accountUID = folderInfo.AccountUID
            iMailFolder.accountName = oAccount.sAccountName
            iMailFolder.numberOfMessagesOnServer = folderInfo.iNumberOfMessagesOnServer
            iMailFolder.numberOfRecentMessagesOnServer = folderInfo.iNumberOfRecentMessagesOnServer
            iMailFolder.type = util.FolderType.IMAP

            'update the information if the folder already exists in the list
            For Each iFolder In iList
                ' Every entry in the list must be an ImapMailFolder; any other MailFolder type
                ' makes this conversion throw.
                Dim iImap As ImapMailFolder = iFolder
                If iImap.name = iMailFolder.name Then

                    ' For a folder already in the list only the server counts are refreshed; its
                    ' alias, separator and other state are kept.
                    bUpdated = True
                    iImap.numberOfMessagesOnServer = iMailFolder.numberOfMessagesOnServer
                    iImap.numberOfRecentMessagesOnServer = iMailFolder.numberOfRecentMessagesOnServer


                    Exit For
                End If
            Next

            'else add to the local list
            If bUpdated = False Then
                iList.Add(iMailFolder)
            End If
        Next

        'create a list for remember the imapFolders to be removed
        Dim imapFoldersToRemoveList As New List(Of ImapMailFolder)

        ' Start from every known folder and strike out each one still present in the file.
        ' Whatever remains is no longer on the server and is dropped.
        For Each iImap As ImapMailFolder In iList
            imapFoldersToRemoveList.Add(iImap)
        Next

        'keep in the removal list only the folders that were not found in the server imap list found in the file
        For Each folderInfo As IMAPFolderXMLEntry In xmlFolders
            For Each iLocalImapFolder As ImapMailFolder In iList
                If iLocalImapFolder.name = folderInfo.FolderName Then
                    imapFoldersToRemoveList.Remove(iLocalImapFolder)
                End If
            Next
        Next

        ' Removal happens after the scan because removing from iList inside a For Each over it
        ' would throw.
        If imapFoldersToRemoveList.Count > 0 Then
            For Each iImapFolderToRemove As ImapMailFolder In imapFoldersToRemoveList
                iList.Remove(iImapFolderToRemove)
            Next
        End If

        ' A list already in the dictionary was changed in place and needs no re-adding.
        If Me.ImapFoldersDictionary.ContainsKey(oAccount.sAccountUID) = False Then
            Me.ImapFoldersDictionary.Add(oAccount.sAccountUID, iList)
        End If

        ' Raised only once the account's list is in the dictionary.
        RaiseEvent IMAPFoldersLoaded(oAccount)

        Return True

    End Function

    Public Sub UpdateIMAPFolderCount(ByVal strIMAPFolderInfo As util.IMAPFolderInfoStruct, ByVal oMailClient As MailClient)
        Dim iFolder As MailFolder = Me.ReturnFolderBasedOnAccountAndFolderName(oMailClient.accounts.ReturnAccountBasedOnAccountUID(strIMAPFolderInfo.sAccountUID), strIMAPFolderInfo.sFolderName)
        If iFolder Is Nothing Then
            Exit Sub
        End If

        iFolder.numberOfMessagesOnServer = strIMAPFolderInfo.iMessagesCount
        iFolder.numberOfRecentMessagesOnServer = strIMAPFolderInfo.iRecentMessages

        ' A server count of zero means the folder is empty on the server, so the local copy is
        ' emptied to match.
        If iFolder.numberOfMessagesOnServer = 0 Then
            iFolder.EmptyFolder()
        End If
    End Sub


    ''' <summary>
    ''' Loads folders list for all active IMAP accounts
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadAllImapFolders(ByRef oAccounts As Accounts)
        If oAccounts Is Nothing Then Exit Sub

        ' The dictionary is cleared first, so an account whose cache file is missing or stale has
        ' no entry at all until its refresh completes and the account is loaded again.
        Me.ImapFoldersDictionary.Clear()

        For Each oAcc As Account In oAccounts.Items
            ' Inactive accounts get no dictionary entry.
            If oAcc.oIMAPSettings.bActive Then
                LoadImapFoldersForAccount(oAcc)
            End If
        Next

    End Sub

    Public Function ReturnFolderBasedOnFolderNameInfo(ByVal oFolderNameInfo As FolderNameInfo, ByVal oAccounts As Accounts) As MailFolder
        If oFolderNameInfo Is Nothing Then
            Return Nothing
        End If

        If oAccounts Is Nothing Then
            Return Nothing
        End If

        Return Me.ReturnFolderBasedOnAccountAndFolderName(oAccounts.ReturnAccountBasedOnAccountUID(oFolderNameInfo.AccountUID), oFolderNameInfo.Name)
    End Function

    Public Function ReturnFolderBasedOnAccountAndFolderName(ByVal oAcc As Account, ByVal sFolderName As String) As MailFolder
        Dim folderList As List(Of MailFolder)

        If oAcc Is Nothing OrElse oAcc.oIMAPSettings.bActive = False Then
            'return the local folders list
            folderList = Me.localFoldersList
        Else
            'return the account folder list and the local folder list if this flag is set....
            folderList = New List(Of MailFolder)

            Dim imapFolder As New List(Of MailFolder)

            ' TryGetValue sets imapFolder to Nothing when the key is missing, discarding the list
            ' created above. The Nothing check below is therefore required.
            Me.ImapFoldersDictionary.TryGetValue(oAcc.sAccountUID, imapFolder)

            If imapFolder IsNot Nothing AndAlso imapFolder.Count > 0 Then
                folderList.AddRange(imapFolder)
            End If

            ' IMAP folders are added before local ones, so when both match the name, the IMAP
            ' folder is returned.
            If oAcc.oIMAPSettings.bUseLocalFolders Then
                folderList.AddRange(Me.localFoldersList)
            End If
        End If

        'if no list to search for folder return nothing
        If folderList Is Nothing OrElse folderList.Count = 0 Then
            Return Nothing
        End If

        'search all the folders for the one that has the given alias name or name
        For Each iFolder As MailFolder In folderList
            ' Matching is on alias or name and is case-sensitive, after stripping surrounding
            ' double quotes from the query. For example, a query of "Sent Items" wrapped in quotes
            ' finds the Sent Items folder. The first match wins, and sFolderName must not be
            ' Nothing.
            If iFolder.aliasName = sFolderName.Trim(""""c) OrElse iFolder.name = sFolderName.Trim(""""c) Then
                Return iFolder
            End If
        Next

        Return Nothing
    End Function

    Public Sub New(ByVal RootDirectory As String, ByVal iDataLife As Integer, ByVal PopFoldersAliasNames() As String, ByVal whnd As IntPtr)
        MyBase.New()

        windowHandle = whnd
        iDataLifeInMinutes = iDataLife

        RootDir = RootDirectory
        ' This array is used only when LoadLocalFolders seeds the database.
        ' IsFolderValidForDeleteRename checks the public *_FOLDER_ALIAS fields instead.
        Me.PopFoldersAliasNames = PopFoldersAliasNames

        'Empty the temporary folder
        If System.IO.Directory.Exists(RootDir & TEMPORARY_FOLDER) = False Then
            ' A failure to create the folder is ignored here; CreateLocalFolders tries again.
            Try
                System.IO.Directory.CreateDirectory(RootDir & TEMPORARY_FOLDER)
            Catch ex As Exception
            End Try
        Else
            ' Only files are deleted, not subdirectories. Any failure is ignored, so construction
            ' always completes.
            Try
                Dim arrFoldersList() As String = System.IO.Directory.GetFiles(RootDir & TEMPORARY_FOLDER)
                If arrFoldersList.Count > 0 Then
                    For Each sfilename As String In arrFoldersList
                        System.IO.File.Delete(sfilename)
                    Next
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub

    Private Function CreateLocalFolders() As Boolean
        ' Any exception stops the remaining folders from being created and returns False;
        ' LoadLocalFolders ignores that result.
        Try

            If Not System.IO.Directory.Exists(RootDir & TEMPORARY_FOLDER) Then
                System.IO.Directory.CreateDirectory(RootDir & TEMPORARY_FOLDER)
            Else
                Dim arrFoldersList() As String = System.IO.Directory.GetFiles(RootDir & TEMPORARY_FOLDER)
                If arrFoldersList.Count > 0 Then
                    For Each sfilename As String In arrFoldersList
                        System.IO.File.Delete(sfilename)
                    Next
                End If
            End If

            If Not System.IO.Directory.Exists(RootDir & INBOX_FOLDER) Then
                System.IO.Directory.CreateDirectory(RootDir & INBOX_FOLDER)
            End If

            If Not System.IO.Directory.Exists(RootDir & OUTBOX_FOLDER) Then
                System.IO.Directory.CreateDirectory(RootDir & OUTBOX_FOLDER)
            End If

            If Not System.IO.Directory.Exists(RootDir & SENT_ITEMS_FOLDER) Then
                System.IO.Directory.CreateDirectory(RootDir & SENT_ITEMS_FOLDER)
            End If

            If Not System.IO.Directory.Exists(RootDir & DRAFTS_FOLDER) Then
                System.IO.Directory.CreateDirectory(RootDir & DRAFTS_FOLDER)
            End If

            If Not System.IO.Directory.Exists(RootDir & DELETED_ITEMS_FOLDER) Then
                System.IO.Directory.CreateDirectory(RootDir & DELETED_ITEMS_FOLDER)
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Compares case-insensitively against both the standard names and the *_FOLDER_ALIAS fields;
    ''' any match marks a protected standard folder. FolderName must not be Nothing.
    ''' </summary>
    Public Function IsFolderValidForDeleteRename(ByVal FolderName As String) As Boolean
        Dim s As String = FolderName.ToLower
        Select Case s
            Case INBOX_FOLDER.ToLower, INBOX_FOLDER_ALIAS.ToLower, DRAFTS_FOLDER.ToLower, DRAFTS_FOLDER_ALIAS.ToLower, OUTBOX_FOLDER.ToLower, OUTBOX_FOLDER_ALIAS.ToLower, SENT_ITEMS_FOLDER.ToLower, SENT_ITEMS_FOLDER_ALIAS.ToLower, DELETED_ITEMS_FOLDER.ToLower, DELETED_ITEMS_FOLDER_ALIAS.ToLower
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Without an account, only the local folders are searched.
    ''' </summary>
    Public Function FolderExists(ByVal folderName As String, Optional ByVal oAccount As Account = Nothing) As Boolean

        Dim folder As MailFolder = Me.ReturnFolderBasedOnAccountAndFolderName(oAccount, folderName)

        If folder Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function CreateNewFolder(ByVal folderName As String, ByVal sAccountUID As String, ByVal folderType As util.FolderType, ByVal hierarchySeparator As Char, ByVal oMailClient As MailClient) As Boolean

        If folderType = util.FolderType.IMAP Then
            If oMailClient Is Nothing Then Return False

            'Convert to modified UTF7
            folderName = util.ConvertUnicodeToModifiedUTF7(folderName, hierarchySeparator)
            ' IMAP mailbox names go to the server in modified UTF-7, and the separator is passed
            ' so hierarchy separators are kept. True means the request was queued, not that the
            ' server created the folder.
            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.CREATE_FOLDER, oMailClient.accounts.ReturnAccountBasedOnAccountUID(sAccountUID).sEmailAddress, Nothing, Nothing, folderName, False), oMailClient)
            Return True
        Else
            'create the new local mail folder
            If Not FolderExists(folderName) Then
                Dim newfolder As LocalMailFolder
                Try
                    ' Any exception from the constructor, for instance with the storage full,
                    ' leaves newfolder Nothing. The method then returns False without touching the
                    ' list.
                    newfolder = New LocalMailFolder(Me.RootDir, folderName, folderName, True)
                    ' don't create folder if disk is full
                Catch ex As Exception
                    newfolder = Nothing
                End Try

                If newfolder IsNot Nothing Then
                    Me.localFoldersList.Add(newfolder)
                    ' Re-sort so the list keeps the order LoadLocalFolders gives it.
                    Me.localFoldersList.Sort(New SortFolderByNameComparer)

                    Return True
                End If

            End If

            Return False

        End If
    End Function

    Public Function RenameFolder(ByVal oFolder As MailFolder, ByVal NewFolderName As String, ByVal oMailClient As MailClient) As Boolean
        ' A mail client is required even for a local rename.
        If oMailClient Is Nothing Then Return False

        If oFolder.type = util.FolderType.IMAP Then
            'Convert new folder name to modified UTF7
            NewFolderName = util.ConvertUnicodeToModifiedUTF7(NewFolderName, oFolder.hierarchySeparator)

            ' The cached IMAP folder is not changed here; True means the request was queued.
            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.RENAME_FOLDER, _
                                                                                oMailClient.accounts.ReturnAccountBasedOnAccountUID(oFolder.accountUID).sEmailAddress, Nothing, NewFolderName, oFolder.name, False), oMailClient)
            Return True
        Else

            Try
                Dim previousFolderName As String

                ' A rename that changes only letter case goes through a unique temporary name.
                ' Source and target then name the same directory on the case-insensitive file
                ' system, and a single Directory.Move between them throws an IOException.
                If String.Compare(oFolder.name.ToLower, NewFolderName.ToLower) = 0 Then
                    Dim sguid As String = Guid.NewGuid.ToString("N")
                    System.IO.Directory.Move(Me.RootDir & oFolder.name, Me.RootDir & sguid)
                    System.IO.Directory.Move(Me.RootDir & sguid, Me.RootDir & NewFolderName)
                Else
                    System.IO.Directory.Move(Me.RootDir & oFolder.name, Me.RootDir & NewFolderName)
                End If

                ' The old name is taken before the fields change because UpdateFolderData needs it
                ' to find the existing record.
                previousFolderName = oFolder.name

                ' oFolder must be an entry of localFoldersList. The alias is set to the new name
                ' as well, so a custom alias does not survive a rename.
                Me.localFoldersList.Item(Me.localFoldersList.IndexOf(oFolder)).name = NewFolderName
                Me.localFoldersList.Item(Me.localFoldersList.IndexOf(oFolder)).aliasName = NewFolderName
                oFolder.name = NewFolderName
                oFolder.aliasName = NewFolderName

                PECDBHandler.Instance.UpdateFolderData(oFolder, previousFolderName)

                Return True

            Catch ex As Exception
                Return False
            End Try

        End If
    End Function

    Public Function DeleteFolder(ByVal oFolder As MailFolder, Optional ByVal oMailClient As MailClient = Nothing) As Boolean
        ' oFolder must not be Nothing. For IMAP the delete is only queued, and the cached list is
        ' unchanged here.
        If oFolder.type = util.FolderType.IMAP Then
            If oMailClient Is Nothing Then Return False
            Dim iAcc As Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(oFolder.accountUID)
            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.DELETE_FOLDER, iAcc.sEmailAddress, Nothing, Nothing, oFolder.name, False), oMailClient)
            Return True
        Else
            Try
                ' A missing directory is not an error. The steps run disk, messages, folder row,
                ' then list; an exception stops the rest and returns False.
                If System.IO.Directory.Exists(Me.RootDir & oFolder.name) Then System.IO.Directory.Delete(Me.RootDir & oFolder.name, True)

                PECDBHandler.Instance.DeleteAllMessagesFromFolder(oFolder.folderID)

                PECDBHandler.Instance.DeleteFolderFromDataset(oFolder.folderID)

                Me.localFoldersList.Remove(oFolder)

            Catch ex As Exception
                Return False
            End Try

            Return True

        End If
    End Function
End Class

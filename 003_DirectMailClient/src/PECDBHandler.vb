' Links an in-memory typed dataset of message-info and folder rows to a SQL Server Compact file,
' PECDB.sdf, under RootDirectory. PopulateDataSetFromDatabase loads the tables, and later lookups
' and additions work only on the dataset. The Update methods then push pending row changes back
' through the table adapters, each on a new connection built from RootDirectory. RootDirectory
' must be set, with a trailing separator, before any database call, and one shared object is
' reached through Instance. Helper methods map between MailMessage or MailFolder objects and rows,
' and others check, create, verify or repair the file itself.
Imports System.Data.SqlServerCe
Imports System.IO
Imports DirectMailClient.Email.Tools
Imports DirectMailClient.PECDBDataSetUtil

<CLSCompliant(False)>
Public Class PECDBHandler

    Public PEC_DATABASE_NAME As String = "PECDB.sdf"

    ''' <summary>
    ''' The directory holding the database file. It is joined directly with file and folder names,
    ''' so it needs a trailing separator.
    ''' </summary>
    Public RootDirectory As String
    ''' <summary>
    ''' The working copy of the database. FindByMessageUID and the folder queries search only this,
    ''' so it must be populated before lookups give results.
    ''' </summary>
    Public PECDataSet As DirectMailClient.PECDBDataSet = New DirectMailClient.PECDBDataSet
    Public oMessageInfoTableAdapter As DirectMailClient.PECDBDataSetTableAdapters.MessagesInfoTableAdapter = New DirectMailClient.PECDBDataSetTableAdapters.MessagesInfoTableAdapter
    Public oFoldersTableAdapter As DirectMailClient.PECDBDataSetTableAdapters.FoldersTableAdapter = New DirectMailClient.PECDBDataSetTableAdapters.FoldersTableAdapter
    Public oAttachmentsTableAdapter As DirectMailClient.PECDBDataSetTableAdapters.AttachmentsTableAdapter = New DirectMailClient.PECDBDataSetTableAdapters.AttachmentsTableAdapter


#Region "Singleton"

    Private Shared inst As PECDBHandler = Nothing
    ''' <summary>
    ''' Created on first access and shared from then on. A new instance has no RootDirectory until a
    ''' caller sets it.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As PECDBHandler
        Get
            If inst Is Nothing Then
                inst = New PECDBHandler
            End If
            Return inst
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns a new, unopened connection each time it is read, or Nothing when RootDirectory is
    ''' empty. The file path is single-quoted inside the connection string.
    ''' </summary>
    Private ReadOnly Property GetDBConnection() As SqlCeConnection
        Get
            If String.IsNullOrEmpty(RootDirectory) Then Return Nothing
            Dim sConnectionString As String = String.Format("Data Source = '{0}{1}';", RootDirectory, PEC_DATABASE_NAME)
            Dim oConnection As SqlCeConnection = New SqlCeConnection(sConnectionString)
            Return oConnection
        End Get
    End Property

#Region "Dataset methods"

    'populate the Dataset from database
    Public Function PopulateDataSetFromDatabase(Optional ByVal onlyMessages As Boolean = False) As Boolean
        ' Fills MessagesInfo, and Folders too unless onlyMessages is True. Any exception gives
        ' False, and by then MessagesInfo may already have been filled.
        Try
            Me.oMessageInfoTableAdapter.Connection = GetDBConnection
            Me.oMessageInfoTableAdapter.Fill(PECDataSet.MessagesInfo)
            If onlyMessages Then
                Return True
            End If
            Me.oFoldersTableAdapter.Connection = GetDBConnection
            Me.oFoldersTableAdapter.Fill(PECDataSet.Folders)
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    'update database with the messageInfoDataset content
    Public Function UpdateDBMessageInfoEntries() As Boolean
        Try
            ' Update writes the pending added, changed and deleted MessagesInfo rows of the
            ' dataset. The returned row count is not used.
            Me.oMessageInfoTableAdapter.Connection = GetDBConnection

            Dim i As Integer = Me.oMessageInfoTableAdapter.Update(PECDataSet)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    'update database with the folder dataset content
    Public Function UpdateDBFolderEntries() As Boolean
        Try
            ' After folder changes are written, Folders is filled again so the dataset matches the
            ' rows as the database now holds them.
            Me.oFoldersTableAdapter.Connection = GetDBConnection
            Me.oFoldersTableAdapter.Update(Me.PECDataSet)
            Me.oFoldersTableAdapter.Fill(PECDataSet.Folders)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    'do not update database automatically by default
    Public Function AddMessageToDatabase(ByVal messageInfo As MailMessage, Optional ByVal bDontUpdateDatabase As Boolean = False) As Boolean
        Try
            ' A UID not yet in the dataset gets a new row, which is written to the database unless
            ' bDontUpdateDatabase is True. An existing UID goes to UpdateMessageData, which writes
            ' immediately whatever the flag says.
            If PECDataSet.MessagesInfo.FindByMessageUID(messageInfo.messageID) Is Nothing Then
                PECDataSet.MessagesInfo.AddMessagesInfoRow(MessageInfoToMessageInfoRow(messageInfo))
                'update database
                If bDontUpdateDatabase Then Return True
                UpdateDBMessageInfoEntries()
            Else
                'already in dataset
                UpdateMessageData(messageInfo)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    'delete message by ID
    Public Function DeleteMessageFromDatabase(ByVal messageID As String) As Boolean
        ' A missing ID is not an error: nothing is marked, the update still runs and True is
        ' returned.
        Dim oMessageInfoRow As PECDBDataSet.MessagesInfoRow = PECDataSet.MessagesInfo.FindByMessageUID(messageID)
        If Not oMessageInfoRow Is Nothing Then
            oMessageInfoRow.Delete()
        End If
        'update database
        UpdateDBMessageInfoEntries()
        Return True
    End Function

    ''' <summary>
    ''' Overwrites the dataset row found by messageID and writes it to the database at once. Nothing
    ''' happens when the UID is not in the dataset. Here Sender is filled from the message's from
    ''' and ReplyTo is set empty, whereas MessageInfoToMessageInfoRow copies sender and replyTo.
    ''' </summary>
    Public Function UpdateMessageData(ByVal messageInfo As MailMessage) As Boolean

        Dim oMessageInfoRow As PECDBDataSet.MessagesInfoRow = PECDataSet.MessagesInfo.FindByMessageUID(messageInfo.messageID)
        If Not oMessageInfoRow Is Nothing Then
            oMessageInfoRow.Subject = messageInfo.subject
            oMessageInfoRow.InternalDate = messageInfo.dateMsg
            oMessageInfoRow.From = messageInfo.from
            oMessageInfoRow.ToField = messageInfo.toField
            oMessageInfoRow.Cc = messageInfo.cc
            oMessageInfoRow.Bcc = messageInfo.bcc
            oMessageInfoRow.Size = messageInfo.sizeInBytes
            oMessageInfoRow.HasAttachments = messageInfo.hasAttachments
            oMessageInfoRow.Replied = messageInfo.replied
            oMessageInfoRow.HeaderOnly = messageInfo.headersOnly
            oMessageInfoRow.EmlFileName = messageInfo.emlFileName
            oMessageInfoRow.NewMessage = Not messageInfo.read
            oMessageInfoRow.AccountEmailAddress = ""
            oMessageInfoRow.Answered = messageInfo.forwarded
            oMessageInfoRow.Sender = messageInfo.from
            oMessageInfoRow.ReplyTo = ""
            'the updated infos
            oMessageInfoRow.FolderID = messageInfo.folderID
            oMessageInfoRow.MessageUID = messageInfo.messageID
            oMessageInfoRow.AccountEmailAddress = messageInfo.sCurrentAccountMailAddress
            'update database
            UpdateDBMessageInfoEntries()
        End If
    End Function

    'get the message list from a folder name
    Public Function GetEmailMessagesForLocalFolder(ByVal sFolderName As String) As List(Of DirectMailClient.MailMessage)
        ' The folder ID lookup sits inside the Where clause, so it runs once per row as the query
        ' is enumerated below. A name without exactly one local match gives 0, which selects rows
        ' whose FolderID is 0.
        Dim lMailMessageInfoRows As IEnumerable(Of PECDBDataSet.MessagesInfoRow) = From mr In PECDataSet.MessagesInfo Where mr.FolderID = GetLocalFolderIDFromName(sFolderName) Select mr
        Dim lMailMessageList As List(Of DirectMailClient.MailMessage) = New List(Of DirectMailClient.MailMessage)
        For Each oMailMessageRow As PECDBDataSet.MessagesInfoRow In lMailMessageInfoRows
            lMailMessageList.Add(MessageInfoRowToMessageInfo(oMailMessageRow))
        Next
        If lMailMessageList.Count > 0 Then
            ' The list is ordered by SortEmailByDateComparer, and sorting is skipped for an empty
            ' list.
            Dim oMailByDateComparer As New SortEmailByDateComparer
            lMailMessageList.Sort(oMailByDateComparer)
        End If
        Return lMailMessageList
    End Function

    ''' <summary>
    ''' Returns a fresh MailMessage holding only the header fields and flags that
    ''' MessageInfoRowToMessageInfo maps, or Nothing when the UID is not in the dataset.
    ''' </summary>
    Public Function GetLocalEmailMessageFromUID(ByVal messageID As String) As MailMessage
        Dim oMessageInfoRow As PECDBDataSet.MessagesInfoRow = PECDataSet.MessagesInfo.FindByMessageUID(messageID)
        If Not oMessageInfoRow Is Nothing Then
            Dim oMailMessage As MailMessage = MessageInfoRowToMessageInfo(oMessageInfoRow)
            Return oMailMessage
        End If
        Return Nothing
    End Function

    'delete all messages from a folder
    Public Function DeleteAllMessagesFromFolder(ByVal folderID As Integer) As Boolean
        ' Rows are only marked as deleted here, and UpdateDBMessageInfoEntries then removes them
        ' from the database.
        Dim lMailMessageInfoRows As IEnumerable(Of PECDBDataSet.MessagesInfoRow) = From mr In PECDataSet.MessagesInfo Where mr.FolderID = folderID Select mr
        Dim lMailMessageList As List(Of DirectMailClient.MailMessage) = New List(Of DirectMailClient.MailMessage)
        For Each oMailMessageRow As PECDBDataSet.MessagesInfoRow In lMailMessageInfoRows
            oMailMessageRow.Delete()
        Next
        UpdateDBMessageInfoEntries()
    End Function

    ''' <summary>
    ''' The inverse of MessageInfoToMessageInfoRow: the Answered column feeds forwarded, and read is
    ''' the negation of NewMessage. With the new message's empty attachment list, hasAttachments
    ''' then returns exactly the stored column value.
    ''' </summary>
    Public Function MessageInfoRowToMessageInfo(ByVal MessageInfoRow As PECDBDataSet.MessagesInfoRow) As MailMessage
        Dim oMailMessage As New MailMessage
        With MessageInfoRow
            oMailMessage.bcc = .Bcc
            oMailMessage.cc = .Cc
            oMailMessage.dateMsg = .InternalDate
            oMailMessage.folderID = .FolderID
            oMailMessage.forwarded = .Answered
            oMailMessage.from = .From
            oMailMessage.replyTo = .ReplyTo
            oMailMessage.sender = .Sender
            oMailMessage.hasAttachments = .HasAttachments
            oMailMessage.headersOnly = .HeaderOnly
            oMailMessage.messageID = .MessageUID
            oMailMessage.read = Not .NewMessage
            oMailMessage.replied = .Replied
            oMailMessage.sizeInBytes = .Size
            oMailMessage.subject = .Subject
            oMailMessage.toField = .ToField
            oMailMessage.sCurrentAccountMailAddress = .AccountEmailAddress
        End With
        Return oMailMessage
    End Function

    Public Function MessageInfoToMessageInfoRow(ByVal MessageInfo As MailMessage) As PECDBDataSet.MessagesInfoRow
        ' Creates a detached row that joins the table only when AddMessagesInfoRow is called.
        ' EmlFileName is derived from messageID, so it names the file SaveToEml writes.
        Dim oMessageInfoRow As PECDBDataSet.MessagesInfoRow = PECDataSet.MessagesInfo.NewMessagesInfoRow
        oMessageInfoRow.Subject = MessageInfo.subject
        oMessageInfoRow.InternalDate = MessageInfo.dateMsg
        oMessageInfoRow.From = MessageInfo.from
        oMessageInfoRow.ToField = MessageInfo.toField
        oMessageInfoRow.Cc = MessageInfo.cc
        oMessageInfoRow.Bcc = MessageInfo.bcc
        oMessageInfoRow.Size = MessageInfo.sizeInBytes
        oMessageInfoRow.HasAttachments = MessageInfo.hasAttachments
        oMessageInfoRow.Replied = MessageInfo.replied
        oMessageInfoRow.HeaderOnly = MessageInfo.headersOnly
        oMessageInfoRow.EmlFileName = MessageInfo.emlFileName
        oMessageInfoRow.NewMessage = Not MessageInfo.read
        oMessageInfoRow.AccountEmailAddress = ""
        oMessageInfoRow.Answered = MessageInfo.forwarded
        oMessageInfoRow.Sender = MessageInfo.sender
        oMessageInfoRow.ReplyTo = MessageInfo.replyTo
        oMessageInfoRow.FolderID = MessageInfo.folderID
        oMessageInfoRow.MessageUID = MessageInfo.messageID
        oMessageInfoRow.AccountEmailAddress = MessageInfo.sCurrentAccountMailAddress
        Return oMessageInfoRow
    End Function

#End Region

#Region "FolderDB methods"

    ''' <summary>
    ''' Returns the name only when exactly one row has the ID. Zero or several matches give Nothing.
    ''' </summary>
    Public Function GetFolderNameFromID(ByVal folderID As Integer) As String
        Dim foldersQuery As IEnumerable(Of PECDBDataSet.FoldersRow) = From fr In PECDataSet.Folders Where fr.FolderID = folderID Select fr
        If foldersQuery.Count = 1 Then    'if a folder was found
            Return foldersQuery(0).Name
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds a folder row unless an equivalent one exists. An IMAP folder matches only a row with
    ''' the same name, the same account and IsImap set. For a local folder, any row with the same
    ''' name counts, IMAP or not. The row is added to the dataset only, and UpdateDBFolderEntries
    ''' writes it.
    ''' </summary>
    Public Function AddFolderToDataSet(ByVal oMailFolder As MailFolder) As Boolean
        Dim oFoldersRow As PECDBDataSet.FoldersRow = PECDataSet.Folders.NewFoldersRow
        oFoldersRow.AliasName = oMailFolder.aliasName
        oFoldersRow.Name = oMailFolder.name
        oFoldersRow.IsImap = (oMailFolder.type = util.FolderType.IMAP)
        oFoldersRow.AccountID = oMailFolder.accountUID
        'check if folder is the same
        Dim bFound As Boolean = False
        Try
            For Each oFolderRow As PECDBDataSet.FoldersRow In PECDataSet.Folders
                If oFolderRow.Name = oFoldersRow.Name Then
                    If oFoldersRow.IsImap Then
                        If Not oFolderRow.AccountID = oFoldersRow.AccountID Then Continue For
                        If Not oFolderRow.IsImap = oFoldersRow.IsImap Then Continue For
                        bFound = True
                        Exit For
                    Else
                        bFound = True
                        Exit For
                    End If
                End If
            Next
            If Not bFound Then PECDataSet.Folders.AddFoldersRow(oFoldersRow)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Deletes the row and writes to the database immediately. Returns False unless exactly one row
    ''' has the ID.
    ''' </summary>
    Public Function DeleteFolderFromDataset(ByVal folderID As Integer) As Boolean
        Dim foldersQuery As IEnumerable(Of PECDBDataSet.FoldersRow) = From fr In PECDataSet.Folders Where fr.FolderID = folderID Select fr
        If foldersQuery.Count = 1 Then    'if a folder was found
            foldersQuery(0).Delete()
            UpdateDBFolderEntries()
            Return True
        End If
        Return False
    End Function

    'get the folderlist from the database
    Public Function GetLocalFoldersList() As List(Of DirectMailClient.MailFolder)
        Dim lMailFolderList As List(Of DirectMailClient.MailFolder) = New List(Of DirectMailClient.MailFolder)
        ' Lists non-IMAP rows only. A row whose LocalMailFolder constructor throws is skipped
        ' without notice.
        Dim foldersQuery As IEnumerable(Of PECDBDataSet.FoldersRow) = From fr In PECDataSet.Folders Where Not fr.IsImap Select fr
        For Each fr As PECDBDataSet.FoldersRow In foldersQuery
            Try
                Dim oLocalMailFolder As DirectMailClient.LocalMailFolder = New DirectMailClient.LocalMailFolder(RootDirectory, fr.Name, fr.AliasName, False)
                oLocalMailFolder.type = util.FolderType.LOCAL
                oLocalMailFolder.folderID = fr.FolderID
                lMailFolderList.Add(oLocalMailFolder)
            Catch ex As Exception

            End Try
        Next
        Return lMailFolderList
    End Function

    ' get the folder ID from the folder name
    Public Function GetLocalFolderIDFromName(ByVal folderName As String) As Integer
        ' Exactly one non-IMAP row must match. Otherwise Return Nothing yields the Integer default
        ' 0, which callers receive as the folder ID.
        Dim foldersQuery As IEnumerable(Of PECDBDataSet.FoldersRow) = From fr In PECDataSet.Folders Where fr.Name = folderName And fr.IsImap = False Select fr
        If foldersQuery.Count = 1 Then    'if a folder was found
            Dim sName As String = foldersQuery(0).AliasName
            Dim lFolderID As Integer = foldersQuery(0).FolderID
            Return foldersQuery(0).FolderID
        End If
        Return Nothing
    End Function

    ' get the imap folder list
    Public Function GetIMAPFoldersList(ByVal IMAPAccount As DirectMailClient.Email.Tools.Account) As List(Of DirectMailClient.MailFolder)
        Dim lMailFolderList As List(Of DirectMailClient.MailFolder) = New List(Of DirectMailClient.MailFolder)
        ' Returns the IMAP folders whose AccountID equals the account's sAccountUID, each given
        ' the account's email address. Unlike GetLocalFoldersList, this does not copy folderID
        ' onto the folders.
        Dim foldersQuery As IEnumerable(Of PECDBDataSet.FoldersRow) = From fr In PECDataSet.Folders Where fr.IsImap = True And fr.AccountID = IMAPAccount.sAccountUID Select fr
        For Each fr As PECDBDataSet.FoldersRow In foldersQuery
            Dim oImapMailFolder As DirectMailClient.ImapMailFolder = New DirectMailClient.ImapMailFolder(RootDirectory, fr.Name, fr.AliasName, fr.AccountID, IMAPAccount.sEmailAddress)
            oImapMailFolder.type = util.FolderType.IMAP
            lMailFolderList.Add(oImapMailFolder)
        Next
        Return lMailFolderList
    End Function

    Public Function FolderRowToMailFolder(ByVal FolderRow As PECDBDataSet.FoldersRow) As MailFolder
        ' IMAP rows get Nothing for the account email address. A LocalMailFolder whose constructor
        ' throws yields Nothing.
        If FolderRow.IsImap Then
            Return New ImapMailFolder(RootDirectory, FolderRow.Name, FolderRow.AliasName, FolderRow.AccountID, Nothing)
        Else
            Try
                Return New LocalMailFolder(RootDirectory, FolderRow.Name, FolderRow.AliasName, True)
            Catch ex As Exception
                Return Nothing
            End Try
        End If
    End Function

    Public Function MailFolderToFolderRow(ByVal folder As MailFolder) As PECDBDataSet.FoldersRow
        ' Creates a detached row from the folder. FolderID is not copied, and the row joins the
        ' table only when added.
        Dim oFolderRow As PECDBDataSet.FoldersRow = PECDataSet.Folders.NewFoldersRow
        With oFolderRow
            .AliasName = folder.aliasName
            .Name = folder.name
            .IsImap = (folder.type = util.FolderType.IMAP)
            .AccountID = folder.accountUID
        End With
        Return oFolderRow
    End Function

    'update a folder
    Public Function UpdateFolderData(ByVal folder As MailFolder, ByVal oldFolderName As String) As Boolean
        ' Finds the row by both the stored old name and the folder's ID, so a rename must pass the
        ' name currently in the dataset. An unknown pair changes nothing.
        Dim oFolderRow As PECDBDataSet.FoldersRow = PECDataSet.Folders.FindByNameFolderID(oldFolderName, folder.folderID)
        If Not oFolderRow Is Nothing Then
            oFolderRow.Name = folder.name
            oFolderRow.AliasName = folder.aliasName
            UpdateDBFolderEntries()
        End If
    End Function

#End Region

#Region "Attachments"

    Public Function AddAttachmentToDataSet(ByVal oMailAttachment As MailAttachment) As Boolean

    End Function

    Public Function AttachmentRowToMailAttachmentInfo(ByVal AttachmentRow As PECDBDataSet.AttachmentsRow) As MailAttachment
        Return Nothing

    End Function

    Public Function AttachemntInfoToAttachmentRow(ByVal AttachmentInfo As MailAttachment) As PECDBDataSet.AttachmentsRow


        Return Nothing
    End Function

#End Region

#Region "Database methods"

    ' check if the database file exists
    Public Function DatabaseExists() As Boolean
        ' Checks only that the .sdf file is present in RootDirectory, not what it contains.
        Return File.Exists(RootDirectory & PEC_DATABASE_NAME)
    End Function

    'create a new database
    Public Function CreateDatabase() As Boolean
        ' Uses the same file name and directory that GetDBConnection puts into the connection
        ' string.
        Return PECDBGenerator.CreatePECDatabase(PEC_DATABASE_NAME, RootDirectory)
    End Function

    'verify database. If false -> database is corrupted
    Public Function VerifyDatabase() As Boolean
        ' GetDBConnection is dereferenced here, so RootDirectory must be set. The result is the
        ' engine's verdict on the file that the connection string names.
        Dim oSqlCeEngine As SqlCeEngine = New SqlCeEngine(Me.GetDBConnection.ConnectionString)
        Dim bStatus As Boolean = True
        If Not oSqlCeEngine Is Nothing Then
            bStatus = oSqlCeEngine.Verify()
            oSqlCeEngine.Dispose()
        End If
        Return bStatus
    End Function

    ' Removes duplicate entries from the table folders
    Public Function RemoveDuplicateEntriesFromTable() As Boolean
        ' Walks the rows in table order and compares each with the rows seen before it. A row is
        ' queued when an earlier non-IMAP row has the same name, whatever the later row's own
        ' type, so the first occurrence stays. For example, local "Inbox" with ID 3 followed by
        ' local "Inbox" with ID 9 queues 9.
        If Me.PECDataSet.Folders.Count > 0 Then
            Dim PECAllFolders As List(Of PECDBDataSet.FoldersRow) = New List(Of PECDBDataSet.FoldersRow)
            Dim PECFoldersToDelete As List(Of Integer) = New List(Of Integer)
            For Each row As PECDBDataSet.FoldersRow In Me.PECDataSet.Folders
                For Each row2 As PECDBDataSet.FoldersRow In PECAllFolders
                    If row2.Name = row.Name AndAlso Not row2.IsImap Then
                        ' If there are duplicate entries
                        PECFoldersToDelete.Add(row.FolderID)
                        Exit For
                    End If
                Next
                PECAllFolders.Add(row)
            Next
            ' IDs are deleted only after the walk, because each DeleteFolderFromDataset writes to
            ' the database and refills Folders, which would change the collection while it is
            ' being enumerated.
            If PECFoldersToDelete.Count > 0 Then
                For i As Integer = 0 To PECFoldersToDelete.Count - 1
                    Me.DeleteFolderFromDataset(PECFoldersToDelete(i))
                Next
            End If
        End If
    End Function


    Public Function RepairDatabase() As Boolean
        Dim oSqlCeEngine As SqlCeEngine = New SqlCeEngine(Me.GetDBConnection.ConnectionString)
        If oSqlCeEngine Is Nothing Then Return False
        Dim bStatus As Boolean = True
        Try
            ' RecoverCorruptedRows asks the engine to keep the rows it can recover. Any exception
            ' gives False, and the engine is disposed either way.
            oSqlCeEngine.Repair(Nothing, RepairOption.RecoverCorruptedRows)
            bStatus = True
        Catch ex As Exception
            bStatus = False
        Finally
            oSqlCeEngine.Dispose()
        End Try
        Return bStatus
    End Function

#End Region

#Region "Filtering"

#End Region

End Class

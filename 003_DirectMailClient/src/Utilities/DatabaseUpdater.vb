' Rebuilds the locally stored message list for one mail account on a thread-pool thread. The
' caller passes a two-element string array: an account ID and one encoded string holding every
' folder's messages. UpdateDatabaseFromArray deletes the account's existing MessagesInfo rows,
' inserts one row per encoded record, and then writes each folder's message count through
' DataProvider. Both table adapters share the open connections for the whole run, and any
' exception is reported through the RaiseAppError event rather than thrown.
Imports System
Imports System.Data.SqlServerCe
Imports System.Threading
Imports DirectMailClient.PECDBDataSetTableAdapters

Namespace Utilities
Class DatabaseUpdater

    ''' <summary>
    ''' Raised from the worker thread that runs UpdateDatabaseFromArray, so handlers run on that
    ''' thread and not on the caller's.
    ''' </summary>
    Public Event RaiseAppError(ByVal exceptionObject As Exception)
    
    Public Sub DelayedUpdateDatabaseFromArray(ByVal accountIDAndMessagesInfoArray() As String)
        ' Returns at once and the update runs later on a pool thread; the array is passed as the
        ' untyped state object and cast back in UpdateDatabaseFromArray.
        ThreadPool.QueueUserWorkItem(AddressOf Me.UpdateDatabaseFromArray, accountIDAndMessagesInfoArray)
    End Sub

    Private Sub UpdateDatabaseFromArray(ByVal threadContext As Object)
        Dim accountIDAndMessagesInfoArray() As String = DirectCast(threadContext, String())

        ' If the database is not accessible, the method ends quietly: no connection is opened, no
        ' event is raised and the old rows stay.
        If Not Utilities.CheckDatabaseAccess(DirectMailClient.SharedData.database) Then Exit Sub

        'first table used: MessagesFolders 
        'fields: folderID, (NewMessagesCount), totalMessagesCount, SelectedMessagesCount, ConnectionAccountID
        'purpose: register the Messages count info for all folders from account with account ID (param)
        '
        'second table used: MessagesInfo 
        'fields (all): MessageUID, Size, Subject, From, Sender, ReplyTo, Cc, Bcc, ToField, InternalDate, EmlFileName, HeaderOnly, NewMessage, 
        '              Answered, Replied, HasAttachments, AccountEmailAddress, FolderID
        'purpose: register the Messages info from all folders from account with account ID (param)
        Dim messagesFoldersTableAdapter As New MessagesFoldersTableAdapter
        Dim messagesInfoTableAdapter As New MessagesInfoTableAdapter
        Dim accountID, messagesInfo As String
        Dim messageUID As String
        Dim size As Nullable(Of Long)
        Dim subject, from, sender, replyTo, cc, bcc, toField As String
        Dim internalDate As Nullable(Of Date)
        Dim emlFileName As String
        Dim headerOnly, newMessage, answered, replied, hasAttachments As Nullable(Of Boolean)
        Dim accountEmailAddress As String
        ' Each record carries its own folder ID, kept separate from the folderID taken from the
        ' head of the folder segment.
        Dim folderIDFromMessagesInfo As Integer
        Dim totalMessagesCount As Integer

        Try
            ' Both connections stay open across every Insert and folder update, and the Finally
            ' block closes them whatever happens.
            messagesFoldersTableAdapter.Connection.Open()
            messagesInfoTableAdapter.Connection.Open()
            ' Only elements 0 and 1 are read; an array with fewer elements throws, and the Catch
            ' below reports it.
            accountID = accountIDAndMessagesInfoArray(0)
            messagesInfo = accountIDAndMessagesInfoArray(1)
            'first, delete all messages info from MessagesInfo table, the ones with accountEmailAddress=accountID
            Utilities.DataProvider.DeleteRowsFromTable(Nothing, "MessagesInfo", accountID, Nothing)
            'insert the new messages info from server into MessagesInfo table
            Dim index As Integer = 0
            ' Upper bound plus one is the number of folder segments, so each segment is visited
            ' once; the payload is split again on every pass.
            While index < messagesInfo.Split(SharedMethods.MESSAGES_FOLDERS_SPLITTER).GetUpperBound(0) + 1
                Dim folderMessages As String = messagesInfo.Split(SharedMethods.MESSAGES_FOLDERS_SPLITTER)(index)
                ' The first field of a segment is the folder ID; the message records follow from
                ' index 1.
                Dim folderID As String = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(0)
                ' The count restarts for each folder, so it holds only the rows inserted for the
                ' current segment.
                totalMessagesCount = 0
                ' Records are 18 fields wide starting at index 1. A segment "7" plus 36 fields has
                ' upper bound 36, so i takes 1 and 19. With only the folder ID, the upper bound is
                ' 0 and the loop body does not run, so that folder gets a count of zero.
                For i As Integer = 1 To folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER).GetUpperBound(0) Step 18
                    'get the parameters
                    'NOTE: those whithout "CType" need to be verified
                    'that the value is not null, so, I create a distinct variable
                    'If assigning value to not-nullable variable
                    'I also rectify the " value
                    Dim rectifiedValue As String

                    'messageUID
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    ' Each field has the DOUBLE_QUOTATION_REPLACE placeholder turned back into a
                    ' double quote before it is used.
                    messageUID = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, "", rectifiedValue)
                    'size
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 1).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    ' IIf evaluates both branches, so the conversion to Long always runs. Text
                    ' that cannot be converted throws, which ends the whole update. Rows and
                    ' folders already written are kept, because nothing here rolls them back.
                    size = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, CType(rectifiedValue, Long))
                    'subject
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 2).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    subject = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, rectifiedValue)
                    'from
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 3).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    from = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, rectifiedValue)
                    'sender
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 4).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    sender = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, rectifiedValue)
                    'replyTo
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 5).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    replyTo = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, rectifiedValue)
                    'Cc
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 6).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    cc = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, rectifiedValue)
                    'bcc
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 7).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    bcc = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, rectifiedValue)
                    'toField
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 8).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    toField = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, rectifiedValue)
                    'internalDate
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 9).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    ' As with size, the conversion to Date always runs, and unparsable text ends
                    ' the update through the Catch.
                    internalDate = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, CType(rectifiedValue, Date))
                    'emlFileName
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 10).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    emlFileName = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, rectifiedValue)
                    'headerOnly
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 11).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    ' The five flag fields from here through hasAttachments are converted to
                    ' Boolean the same way, and any one that fails stops the run.
                    headerOnly = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, CType(rectifiedValue, Boolean))
                    'newMessage
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 12).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    newMessage = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, CType(rectifiedValue, Boolean))
                    'answered
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 13).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    answered = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, CType(rectifiedValue, Boolean))
                    'replied
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 14).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    replied = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, CType(rectifiedValue, Boolean))
                    'hasAttachments
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 15).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    hasAttachments = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, Nothing, CType(rectifiedValue, Boolean))
                    'accountEmailAddress
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 16).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    accountEmailAddress = IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, "", rectifiedValue)
                    'folderID
                    rectifiedValue = folderMessages.Split(SharedMethods.MESSAGES_INFO_SPLITTER)(i + 17).Replace(SharedMethods.DOUBLE_QUOTATION_REPLACE, Chr(34))
                    ' The per-record folder ID is converted to Integer and goes into the row's
                    ' FolderID column.
                    folderIDFromMessagesInfo = CType(IIf(rectifiedValue Is Nothing Or rectifiedValue Is DBNull.Value, 0, rectifiedValue), Integer)
                    'insert rows
                    messagesInfoTableAdapter.Insert(messageUID, size, subject, from, sender, replyTo, cc, bcc, toField, internalDate, emlFileName, _
                                                    headerOnly, newMessage, answered, replied, hasAttachments, accountEmailAddress, folderIDFromMessagesInfo)
                    ' The count is incremented only after the Insert returns, so it matches the
                    ' rows actually added for this segment.
                    totalMessagesCount += 1
                Next
                ' The index is advanced before the folder update, but folderID still holds this
                ' segment's value, so the update below targets the right folder.
                index += 1

                ' The number of rows just inserted is stored as the folder's total, with Nothing
                ' and zero passed for the other counts, under this account ID.
                DataProvider.UpdateMessagesFoldersInformation(messagesFoldersTableAdapter, folderID, Nothing, totalMessagesCount, 0, accountID)
            End While
        Catch ex As Exception
            ' The exception goes to event handlers instead of propagating. Thrown on a pool
            ' thread, it would otherwise go unhandled.
            RaiseEvent RaiseAppError(ex)
        Finally
            ' Both connections are closed even after a failure, so the next queued update can open
            ' them again.
            messagesFoldersTableAdapter.Connection.Close()
            messagesInfoTableAdapter.Connection.Close()
        End Try
    End Sub

End Class
End Namespace

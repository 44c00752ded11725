' Represents a mail folder kept as a directory of .eml files under a root directory, with each
' message also recorded through PECDBHandler and held in the inherited in-memory messages list.
' Each add, delete, copy and move touches the file on disk, the database record and the in-memory
' list. The disk step comes first, so the database and the list change only once the file is in
' place or gone. The batch delete and move methods first put the chosen messages into a separate
' list, because the single-message methods remove entries from messages. Paths are built as
' rootDirectory + folder name + "\" + file name, so destination folders are expected to sit under
' this folder's root.
Imports System.IO

<CLSCompliant(False)> _
Public Class LocalMailFolder
     Inherits MailFolder

    Public Sub New(ByVal RootDir As String, ByVal folderName As String, ByVal aliasName As String, Optional ByVal addToDB As Boolean = True)
        ' rootDirectory is joined to the folder name with no separator added, so it must already
        ' end with one for the folder directory to be created inside it.
        Me.rootDirectory = RootDir
        Me.name = folderName
        Me.aliasName = aliasName
        Me.isDefaultFolder = False

        If Not Directory.Exists(Me.rootDirectory + folderName) Then
            Directory.CreateDirectory(Me.rootDirectory + folderName)
        End If

        ' With addToDB False nothing is written to the database and folderID is not set here;
        ' otherwise the ID is read back by name only after UpdateDBFolderEntries has written the
        ' new folder.
        If addToDB Then
            'add local folder to DB
            PECDBHandler.Instance.AddFolderToDataSet(Me)
            PECDBHandler.Instance.UpdateDBFolderEntries()
            Me.folderID = PECDBHandler.Instance.GetLocalFolderIDFromName(Me.name)
        End If
    End Sub

    Public Overrides Function UpdateMessage(ByVal msgInfo As Object) As Boolean

    End Function

    Public Overrides Function UpdateMessagesSequence(ByVal sRootDirectory As String) As Boolean

    End Function

    Public Overrides Function MessageAlreadyAdded(ByVal sMessageID As String, ByVal iSequenceNumber As Integer) As Boolean

    End Function

    ''' <summary>
    ''' adds a mail message to the local folder
    ''' </summary>
    ''' <param name="oMessageInfo"></param>
    ''' <param name="bSaveMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function AddMailMessage(ByVal oMessageInfo As MailMessage, ByVal bSaveMessage As Boolean, ByVal oMailClient As MailClient, Optional ByVal bSort As Boolean = True) As Boolean
        'add data to DB
        oMessageInfo.folderID = PECDBHandler.Instance.GetLocalFolderIDFromName(Me.name)
        ' The folder ID is assigned before the client check, so a message rejected for a missing
        ' client still carries this folder's ID; the database write and list insert happen only
        ' when a client is given.
        If oMailClient Is Nothing Then Return False
        PECDBHandler.Instance.AddMessageToDatabase(oMessageInfo, False)

        'if message is already in the collection, remove it
        Dim msgWithSameUID As MailMessage = ReturnMessageByUID(oMessageInfo.messageID, 0)
        ' Any entry ReturnMessageByUID finds for this message ID is removed first, so adding the
        ' same message again replaces it rather than leaving two in the list.
        If msgWithSameUID IsNot Nothing Then RemoveMessageWithUID(msgWithSameUID.messageID, msgWithSameUID.sequenceNumber)

        'add message to collection
        Me.messages.Add(oMessageInfo)
        ' Passing bSort False skips the date sort and leaves the new message at the end of the
        ' list.
        If bSort Then SortEmailsByDate()
        Return True
    End Function

    ''' <summary>
    ''' deletes a message from hard disk and memory
    ''' </summary>
    ''' <param name="oMessage"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function DeleteMailMessage(ByVal oMessage As MailMessage, ByVal oMailClient As MailClient) As Boolean
        If oMessage Is Nothing Then Return False
        Dim deleteSuccess As Boolean = True
        Try
            Try
                ' A failed delete counts as a failure only if the file is still there afterwards;
                ' File.Delete raises no error for a missing file, so a message whose .eml is
                ' already gone can still be removed.
                File.Delete(Me.rootDirectory + Me.name + "\" + oMessage.emlFileName)
            Catch ex As Exception
                If File.Exists(Me.rootDirectory + Me.name + "\" + oMessage.emlFileName) Then deleteSuccess = False
            End Try

            ' Database and in-memory removal run only after the file is gone, and any exception
            ' they raise is swallowed by the outer Catch, which gives False.
            If deleteSuccess Then
                'delete message from DB
                PECDBHandler.Instance.DeleteMessageFromDatabase(oMessage.messageID)

                'remove from memory
                RemoveMessageWithUID(oMessage.messageID, oMessage.sequenceNumber)

                ' This clears only the local ByVal parameter; the caller's reference is untouched.
                oMessage = Nothing
                Return True
            End If

        Catch ex As Exception
        End Try
        Return False
    End Function


    ''' <summary>
    ''' deletes all the selected messages from hard disk and memory
    ''' </summary>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function DeleteMailMessages(ByVal oMailClient As MailClient) As Boolean

        Dim messagesCollection As New List(Of MailMessage)
        If Me.messages.Count <= 0 Then Return False

        ' When every message is selected the whole list is copied; otherwise only marked messages
        ' are taken and unmarked on the way. The copy is needed because DeleteMailMessage removes
        ' each item from messages, which would break a For Each over that same list.
        If NumberOfSelectedMessages = Me.messages.Count Then
            'delete all messages
            messagesCollection.AddRange(Me.messages)
        Else
            For Each message As MailMessage In Me.messages
                If message.marked Then
                    message.marked = False
                    messagesCollection.Add(message)
                End If
            Next
        End If

        If messagesCollection.Count > 0 Then
            For Each item As MailMessage In messagesCollection
                ' The loop stops at the first failed delete, leaving the later messages in place
                ' and returning False.
                If Not DeleteMailMessage(item, oMailClient) Then Return False
            Next
        End If

        Me.CurrentMailMessage = Nothing
        ' Success depends on NumberOfSelectedMessages being 0 after the deletes, not on the loop
        ' finishing.
        If NumberOfSelectedMessages = 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' makes a new copy of the message in the destination folder
    ''' </summary>
    ''' <param name="oMessage"></param>
    ''' <param name="Destination"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CopyMailMessage(ByVal oMessage As MailMessage, ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean
        Dim oNewMessage As New MailMessage(oMessage)
        If oNewMessage Is Nothing Then Return False
        Dim sOldMessagePath As String = Me.rootDirectory + Me.name + "\" + oMessage.emlFileName
        ' The copy goes into the destination's directory under this folder's rootDirectory, using
        ' the file name of the new MailMessage.
        Dim sNewMessagePath As String = Me.rootDirectory + Destination.name + "\" + oNewMessage.emlFileName
        If File.Exists(sOldMessagePath) Then
            Try
                ' File.Copy does not overwrite, so a file of the same name already in the
                ' destination throws and the method returns False.
                File.Copy(sOldMessagePath, sNewMessagePath)
                Destination.AddMailMessage(oNewMessage, False, oMailClient)

                Return True
            Catch ex As Exception
                ' If the file copy did not happen, the new message's ID is deleted from the
                ' database.
                If Not File.Exists(sNewMessagePath) Then
                    'delete message from DB
                    PECDBHandler.Instance.DeleteMessageFromDatabase(oNewMessage.messageID)
                End If
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' creates a new copy of all the selected messages in the destination folder
    ''' </summary>
    ''' <param name="Destination"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CopyMailMessages(ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean
        ' Iterating messages directly works here because copying leaves this folder's list
        ' unchanged; each message is unmarked before its copy, and the first failure ends the loop
        ' with the later marked messages still marked.
        For Each item As MailMessage In Me.messages
            If item.marked Then
                item.marked = False
                If Not CopyMailMessage(item, Destination, oMailClient) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' moves the message to the destination folder
    ''' </summary>
    ''' <param name="oMessage"></param>
    ''' <param name="Destination"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function MoveMailMessage(ByVal oMessage As MailMessage, ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean
        If oMessage Is Nothing Then Return False
        oMessage.marked = False
        Dim sOldMessagePath As String = Me.rootDirectory + Me.name + "\" + oMessage.emlFileName
        Dim sNewMessagePath As String = Me.rootDirectory + Destination.name + "\" + oMessage.emlFileName
        Try
            ' File.Move fails when the target exists, so a file of the same name in the
            ' destination is deleted first and replaced.
            If File.Exists(Me.rootDirectory + Destination.name + "\" + oMessage.emlFileName) Then File.Delete(Me.rootDirectory + Destination.name + "\" + oMessage.emlFileName)
            File.Move(sOldMessagePath, sNewMessagePath)
            ' The destination receives the same MailMessage object, which is then taken out of
            ' this folder's list.
            Destination.AddMailMessage(oMessage, False, oMailClient)
            RemoveMessageWithUID(oMessage.messageID, oMessage.sequenceNumber)
        Catch ex As Exception
            ' If the source file is no longer there, the message's database record and this
            ' folder's entry are removed too; in every error case the move reports False.
            If Not File.Exists(sOldMessagePath) Then
                'delete message from DB
                PECDBHandler.Instance.DeleteMessageFromDatabase(oMessage.messageID)
                RemoveMessageWithUID(oMessage.messageID, oMessage.sequenceNumber)
            End If
            Return False
        End Try

        Me.CurrentMailMessage = Nothing
        Return True
    End Function

    ''' <summary>
    ''' moves all the selected messages to the destination folder
    ''' </summary>
    ''' <param name="Destination"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function MoveMailMessages(ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean
        Dim messagesCollection As New List(Of MailMessage)
        If Me.messages.Count <= 0 Then Return False

        ' The copy of the list is needed because MoveMailMessage removes each item from messages;
        ' unlike the delete batch, marks are cleared inside MoveMailMessage.
        If NumberOfSelectedMessages = Me.messages.Count Then
            'move all messages
            messagesCollection.AddRange(Me.messages)
        Else

            For Each message As MailMessage In Me.messages
                If message.marked Then
                    messagesCollection.Add(message)
                End If
            Next
        End If

        If messagesCollection.Count > 0 Then
            For Each item As MailMessage In messagesCollection
                If Not MoveMailMessage(item, Destination, oMailClient) Then Return False
            Next
        End If

        Me.CurrentMailMessage = Nothing
        ' As with deletes, success depends on NumberOfSelectedMessages being 0 after the moves.
        If NumberOfSelectedMessages = 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Converting the folder to a string gives the alias, not the directory name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.aliasName
    End Function

    'returns the number of unread emails
    Public Overrides Function ReturnNumberOfUnreadEmails() As Integer
        ' Counts the messages whose read flag is False; an empty folder gives 0.
        Dim iUnreadEmails As Integer = 0
        If Me.messages.Count > 0 Then
            For Each item As MailMessage In Me.messages
                If Not item.read Then iUnreadEmails += 1
            Next
        End If
        Return iUnreadEmails
    End Function
End Class

Option Strict On
Option Explicit On

Imports System.xml.serialization
Imports System.Xml


#Region " Sort mail by date comparer "

''' <summary>
''' class that implements the Icomparer Interface in order to be able to sort the Mail Messages by Date
''' </summary>
''' <remarks></remarks>
<CLSCompliant(False)> Public Class SortEmailByDateComparer
    Implements System.Collections.Generic.IComparer(Of MailMessage)

    ''' <summary>
    ''' compare method for sorting
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Compare(ByVal x As MailMessage, ByVal y As MailMessage) As Integer Implements System.Collections.Generic.IComparer(Of MailMessage).Compare
        ' Sorts newest first: when y is later than x, x goes after y. Equal dates give 0, and
        ' List.Sort is not stable, so messages with the same date may change order between sorts.
        If (y.dateMsg > x.dateMsg) Then
            Return 1
        ElseIf (y.dateMsg = x.dateMsg) Then
            Return 0
        Else
            Return -1
        End If
    End Function


End Class

#End Region

#Region " Mail Folder Class"
''' <summary>
''' Mail Folder Class
''' </summary>
''' <remarks></remarks>
<CLSCompliant(False)> Public MustInherit Class MailFolder

#Region ""
    'list of the filtered email messages in this folder
    Public filteredMessages As New List(Of MailMessage)
    'list of all email messages in this folder
    Public allMessages As New List(Of MailMessage)

    ''' <summary>
    ''' this function adds an email message to this folder, based on the type of this folder
    ''' </summary>
    ''' <param name="oMessage"></param>
    ''' <param name="bSaveMessage"></param>
    ''' <param name="oMailClient"></param>
    ''' <param name="bSort"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function AddMailMessage(ByVal oMessage As MailMessage, ByVal bSaveMessage As Boolean, ByVal oMailClient As MailClient, Optional ByVal bSort As Boolean = True) As Boolean


    ''' <summary>
    ''' this function removes an email message from this folder, based on the type of this folder
    ''' </summary>
    ''' <param name="oMessage"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function DeleteMailMessage(ByVal oMessage As MailMessage, ByVal oMailClient As MailClient) As Boolean

    ''' <summary>
    ''' this function deletes all marked email messages in this folder, based on the type of this folder
    ''' </summary>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function DeleteMailMessages(ByVal oMailClient As MailClient) As Boolean


    ''' <summary>
    ''' this function copy an email message to a new folder, based on the types of both folders
    ''' </summary>
    ''' <param name="oMessage"></param>
    ''' <param name="Destination"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function CopyMailMessage(ByVal oMessage As MailMessage, ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean

    ''' <summary>
    ''' this function copy all selected email messages to a new folder, based on the types of both folders
    ''' </summary>
    ''' <param name="Destination"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function CopyMailMessages(ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean


    ''' <summary>
    ''' this function moves an email message to a new folder, based on the types of both folders
    ''' </summary>
    ''' <param name="oMessage"></param>
    ''' <param name="Destination"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function MoveMailMessage(ByVal oMessage As MailMessage, ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean

    ''' <summary>
    ''' this function moves all selected email messages to a new folder, based on the types of both folders
    ''' </summary>
    ''' <param name="Destination"></param>
    ''' <param name="oMailClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function MoveMailMessages(ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean

    ''' <summary>
    ''' this function returns the count of unread email messages in this folder
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function ReturnNumberOfUnreadEmails() As Integer

    ''' <summary>
    ''' this function indicates if an email message is already in this folder or not
    ''' </summary>
    ''' <param name="sMessageID"></param>
    ''' <param name="iSequenceNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function MessageAlreadyAdded(ByVal sMessageID As String, ByVal iSequenceNumber As Integer) As Boolean


    ''' <summary>
    ''' this function updates all email messages in this folder
    ''' </summary>
    ''' <param name="msgInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function UpdateMessage(ByVal msgInfo As Object) As Boolean

    ''' <summary>
    ''' method that updates the sequence number for all 
    ''' imap email messages in this folder when the folder is compacted (messages are deleted)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function UpdateMessagesSequence(ByVal sRootDirectory As String) As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' the list of messages in this folder, based on if the filter mode is used or not
    ''' if the filter mode is used => the filtered list is returned, else the list with all mail messages is returned
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property messages() As List(Of MailMessage)
        Get
            Dim messagesList As List(Of MailMessage)

            ' Returns the list object itself, not a copy, so Sort, Add or Remove through this
            ' property change allMessages or filteredMessages directly.
            If (filterMode) Then
                messagesList = filteredMessages
            Else
                messagesList = allMessages
            End If

            Return messagesList
        End Get
    End Property

    'the name of this mail folder
    Private sName As String = ""

    ''' <summary>
    ''' the name of this mail folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property name() As String
        Get
            Return sName
        End Get
        Set(ByVal value As String)
            sName = value
        End Set
    End Property

    'the alias name of this mail folder
    Private sAliasName As String = ""
    ''' <summary>
    ''' the alias name of this mail folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property aliasName() As String
        Get
            Return sAliasName
        End Get
        Set(ByVal value As String)
            sAliasName = value
        End Set
    End Property

    'the root directory of this mail folder
    Private sRootDirectory As String

    ''' <summary>
    ''' the root directory path of this mail folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property rootDirectory() As String
        Get
            Return sRootDirectory
        End Get
        Set(ByVal value As String)
            sRootDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' SortFolderByNameComparer reads this to put default folders ahead of the rest.
    ''' </summary>
    Private bIsDefaultFolder As Boolean
    'true => if this mail folder is an account's default folder
    'false => if this mail folder isn't an account's default folder

    Public Property isDefaultFolder() As Boolean
        Get
            Return bIsDefaultFolder
        End Get
        Set(ByVal value As Boolean)
            bIsDefaultFolder = value
        End Set
    End Property


    'hierarchy separator used by the folder name
    Public hierarchySeparator As Char = "/"c

    'the type of this mail folder
    Public type As util.FolderType = util.FolderType.LOCAL

    '*************Properties that offer mail accounts independence**************
    'the uid of the account that contains this folder
    Private sAccountUID As String = ""
    ''' <summary>
    ''' the uid of the account that contains this folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property accountUID() As String
        Get
            Return sAccountUID
        End Get
        Set(ByVal value As String)
            sAccountUID = value
        End Set
    End Property

    'the name of the account that contains this folder
    Private sAccountName As String = ""
    ''' <summary>
    ''' the name of the account that contains this folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property accountName() As String
        Get
            Return sAccountName
        End Get
        Set(ByVal value As String)
            sAccountName = value
        End Set
    End Property
    '***********Properties that offer mail accounts independence end*************

    'if the folder is found in the hierarchy
    '(it is defined in DB, and it exists in the client's root directory)
    Private bFileFound As Boolean = False
    ''' <summary>
    ''' if the folder is found in the hierarchy
    ''' (it is defined in DB, and it exists in the client's root directory)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property fileFound() As Boolean
        Get
            Return bFileFound
        End Get
        Set(ByVal value As Boolean)
            bFileFound = value
        End Set
    End Property

    'the ID of this mail folder in the mail folders' table
    Private iFolderID As Integer = 0
    ''' <summary>
    ''' the ID of this mail folder in the mail folders' table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property folderID() As Integer
        Get
            Return iFolderID
        End Get
        Set(ByVal value As Integer)
            iFolderID = value
        End Set
    End Property

    'offers the possibility to work with the filtered list of messages (if this property si set to true) or with the full of messages (if this property is set to false)
    Private bFilteredMode As Boolean = False

    ''' <summary>
    ''' Switching this changes the list used by marking, counting, sorting, navigation and
    ''' CurrentMailMessage. The current message is dropped on the next read if the newly chosen list
    ''' lacks it.
    ''' </summary>
    Public Property filterMode() As Boolean
        Get
            Return bFilteredMode
        End Get
        Set(ByVal value As Boolean)
            bFilteredMode = value
        End Set
    End Property

#End Region

#Region "Folder sort methods"

    'sorts the email messages by date
    Protected Sub SortEmailsByDate()
        ' Any exception, such as a Nothing entry reaching the comparer, is swallowed here, so the
        ' list can stay unsorted without the caller knowing.
        Try
            Dim oSortEmailByDateComparer As New SortEmailByDateComparer
            ' Sorts whichever list filterMode selects; the other list keeps its order.
            messages.Sort(oSortEmailByDateComparer)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' this function sorts all the mail messages of this folder descending by date
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortAllEmailsByDate()
        ' Sorts allMessages even in filter mode. Any exception is swallowed as in
        ' SortEmailsByDate.
        Try
            Dim oSortEmailByDateComparer As New SortEmailByDateComparer
            allMessages.Sort(oSortEmailByDateComparer)

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' this function sorts the filtered list of mail messages of this folder descending by date
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortFilteredEmailsByDate()
        Try

            Dim oSortEmailByDateComparer As New SortEmailByDateComparer
            filteredMessages.Sort(oSortEmailByDateComparer)

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Marked Messages service methods"

    ''' <summary>
    ''' this function builds the list of marked messages and serialize it using the MarkedMessagesInfo class
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateMarkedMessagesList() As Boolean
        Dim bSuccess As Boolean = False
        Dim msgInfoList As New MarkedMessagesInfo

        ' Only marked messages of the current view are collected, each as a messageID and
        ' sequenceNumber pair.
        For Each markedMsg As MailMessage In messages
            If markedMsg.marked Then
                msgInfoList.Add(New MarkedMessageInfo(markedMsg.messageID, markedMsg.sequenceNumber))
            End If
        Next

        Try
            ' With no marked message nothing is written and False is returned.
            If msgInfoList.Count > 0 Then
                ' A fixed path at the root of the device file system, shared by every folder.
                bSuccess = msgInfoList.ToFile("\MarkedMessagesList.xml")
            End If

        Catch ex As Exception
            bSuccess = False
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' this function marks all the messages in this folder
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MarkAllMessages()
        ' Only messages in the current view are marked. In filter mode, messages outside the
        ' filter keep their state.
        For Each msgInfo As MailMessage In messages
            If msgInfo.marked = False Then
                msgInfo.marked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' this function unmarkes all the mail messages in the folder
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UnmarkAllMessages()
        ' Same scope as MarkAllMessages: only the current view is changed.
        For Each msgInfo As MailMessage In messages
            If msgInfo.marked = True Then
                msgInfo.marked = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' this function marks / unmarks all messages depending on their status
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MarkReverse()
        ' Each message in the current view flips independently, so running this twice restores the
        ' original marks.
        For Each msgInfo As MailMessage In messages
            If msgInfo.marked Then
                msgInfo.marked = False
            Else
                msgInfo.marked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' mark current
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MarkCurrentMessage()
        ' Needs a current message that is still in messages. Otherwise the getter returns Nothing
        ' and this line throws NullReferenceException.
        CurrentMailMessage.marked = True
    End Sub

    ''' <summary>
    ''' unmark current
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UnMarkCurrentMessage()
        ' Same precondition as MarkCurrentMessage.
        CurrentMailMessage.marked = False
    End Sub

    'the current opened message in this folder
    Private crtMailMessage As MailMessage
    ''' <summary>
    ''' this value contains the last valid CurrentMailMessage value
    ''' </summary>
    ''' <remarks></remarks>
    Public lastCurrentMessageIndex As Integer = -1

    ''' <summary>
    ''' The getter has side effects. It looks the stored message up in messages, writes its position
    ''' to lastCurrentMessageIndex (an index into the current view, not allMessages), and drops the
    ''' message when that list no longer holds it, for example after filterMode changes or a
    ''' removal. Even a plain comparison against this property runs these steps.
    ''' </summary>
    Public Property CurrentMailMessage() As MailMessage
        Get
            Dim messageIndex As Integer
            If Not (crtMailMessage Is Nothing) Then
                messageIndex = messages.IndexOf(crtMailMessage)

                If (messageIndex > -1) Then
                    lastCurrentMessageIndex = messageIndex
                Else
                    'current message not in the list
                    'set current message to be nothing
                    crtMailMessage = Nothing
                End If

            End If

            Return crtMailMessage
        End Get
        Set(ByVal value As MailMessage)
            ' A value that is not in messages, Nothing included, clears the current message but
            ' leaves lastCurrentMessageIndex as it was, so navigation can resume from the old
            ' position.
            If (messages.IndexOf(value) > -1) Then
                lastCurrentMessageIndex = messages.IndexOf(value)
                crtMailMessage = value

                If Not (crtMailMessage Is Nothing) Then
                    crtMailMessage.parentFolder = Me
                End If

            Else
                crtMailMessage = Nothing
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' this function empty the folder meaning it will 
    ''' remove all email messages contained in this folder
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EmptyFolder()
        allMessages.Clear()
        filteredMessages.Clear()

        numberOfMessagesOnServer = 0
        numberOfRecentMessagesOnServer = 0
        ' -1 means no remembered position. GetNextMessage and GetPreviousMessage then return
        ' Nothing until a message is made current.
        lastCurrentMessageIndex = -1
        ' The field is reset directly, so the property setter and its list lookup are skipped.
        crtMailMessage = Nothing
    End Sub

    'the number of selected messages in the list of messages of this folder
    Public ReadOnly Property NumberOfSelectedMessages() As Integer
        Get

            Dim iSelectedMessagesCount As Integer = 0

            ' Counts only within the current view; hidden marked messages are not included.
            For Each msgInfo As MailMessage In messages
                If msgInfo.marked Then
                    iSelectedMessagesCount += 1
                End If
            Next

            Return iSelectedMessagesCount
        End Get
    End Property

#Region " Folder Messages Count"

    ''' <summary>
    ''' this function checks if the email message oEmailMessage already exists in messages list
    ''' </summary>
    ''' <param name="oEmailMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckMessageAlreadyExists(ByVal oEmailMessage As MailMessage) As Boolean
        If (oEmailMessage Is Nothing Or messages.Count <= 0) Then
            Return False
        End If

        For Each oMessage As MailMessage In messages

            ' Only messageID is compared. Sequence number and folder type are ignored, so IMAP
            ' entries that share a UID count as duplicates. In filter mode a message hidden by the
            ' filter is reported as absent.
            If oMessage.messageID = oEmailMessage.messageID Then
                Return True
            End If

        Next

        Return False
    End Function

#End Region

    ''' <summary>
    ''' this function returns the mail message identified
    ''' with the message UID "sMessageID" and the sequence Number sequenceNumber
    ''' (in the case of a local folder or a new message from a POP3 account the sequence number is not used)
    ''' </summary>
    ''' <param name="sMessageID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReturnMessageByUID(ByVal sMessageID As String, Optional ByVal sequenceNumber As Integer = 0) As MailMessage
        ' Searches allMessages whatever filterMode is. CheckMessageAlreadyExists looks only at the
        ' current view.
        If String.IsNullOrEmpty(sMessageID) Or (Me.allMessages.Count = 0) Then
            Return Nothing
        End If

        For Each oMessage As MailMessage In Me.allMessages
            If oMessage.messageID = sMessageID Then
                ' For IMAP both UID and sequence number must match, and the default 0 finds only a
                ' message whose sequence number is 0. Other folder types match on UID alone and
                ' return the first such message.
                If Me.type <> util.FolderType.IMAP OrElse oMessage.sequenceNumber = sequenceNumber Then
                    Return oMessage
                End If
            End If
        Next

        Return Nothing
    End Function

    'the current value of the destination folder (where the selected emails will be 
    'copied or moved depending on the last action)
    Public destinationFolder As String = ""

    'the number of messages in this folder, from server
    Public numberOfMessagesOnServer As Integer = 0

    'the number of recent messages in this folder, from server
    Public numberOfRecentMessagesOnServer As Integer = 0

#Region "messages list access methods for IMAP protocol"

    ''' <summary>
    ''' Counts the current view; in filter mode this is the filtered count, not allMessages.Count.
    ''' </summary>
    Public Function LocalMessagesCount() As Integer
        Return Me.messages.Count
    End Function

    ''' <summary>
    ''' this function returns the first message in the list
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFirstMessage() As MailMessage
        ' Clearing first means an empty list leaves no current message. Otherwise the first entry
        ' of the current view becomes current.
        Me.CurrentMailMessage = Nothing

        If (Me.LocalMessagesCount > 0) Then
            Me.CurrentMailMessage = Me.messages(0)
        End If

        Return Me.CurrentMailMessage
    End Function

    ''' <summary>
    ''' this function returns the last message in the list
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLastMessage() As MailMessage
        ' Same as GetFirstMessage, but the last entry of the current view becomes current.
        Me.CurrentMailMessage = Nothing

        If (Me.LocalMessagesCount > 0) Then
            Me.CurrentMailMessage = Me.messages(Me.LocalMessagesCount - 1)
        End If

        Return Me.CurrentMailMessage
    End Function

    ''' <summary>
    ''' this function returns the next message in the list
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNextMessage() As MailMessage
        If LocalMessagesCount() <= 0 Then
            CurrentMailMessage = Nothing
            Return Nothing
        End If

        ' After a removal has cleared the current message, the message that moved into its old
        ' index becomes current. Example: index 3 is current and gets removed; the message
        ' formerly at index 4 now sits at 3 and is returned here.
        If CurrentMailMessage Is Nothing AndAlso Me.lastCurrentMessageIndex > -1 AndAlso Me.lastCurrentMessageIndex < LocalMessagesCount() Then
            CurrentMailMessage = Me.messages(Me.lastCurrentMessageIndex)
            Return CurrentMailMessage
        End If

        If (Me.CurrentMailMessage Is Nothing) Then

            Return Nothing

        Else
            'if current message is in the message list
            If Me.messages.IndexOf(Me.CurrentMailMessage) > -1 Then

                ' At the end of the list no message is returned, but the last message stays
                ' current.
                If Me.messages.IndexOf(Me.CurrentMailMessage) + 1 < LocalMessagesCount() Then
                    Me.CurrentMailMessage = Me.messages(Me.messages.IndexOf(Me.CurrentMailMessage) + 1)
                    Return Me.CurrentMailMessage

                End If
            Else
                Me.CurrentMailMessage = Nothing
                Return Me.CurrentMailMessage

            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' this function returns the previous message in the list
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPreviousMessage() As MailMessage
        If LocalMessagesCount() <= 0 Then
            CurrentMailMessage = Nothing
            Return Nothing
        End If

        If (Me.CurrentMailMessage Is Nothing) Then

            ' The remembered index is tried first, then the one before it. Example: 5 messages,
            ' index 4 current and removed, count drops to 4, index 4 is out of range, so index 3
            ' becomes current.
            If (Me.lastCurrentMessageIndex >= 0) AndAlso (Me.lastCurrentMessageIndex < LocalMessagesCount()) Then
                Me.CurrentMailMessage = Me.messages(Me.lastCurrentMessageIndex)
                Return Me.CurrentMailMessage
            ElseIf (Me.lastCurrentMessageIndex - 1 >= 0) AndAlso (Me.lastCurrentMessageIndex - 1 < LocalMessagesCount()) Then
                Me.CurrentMailMessage = Me.messages(Me.lastCurrentMessageIndex - 1)
                Return Me.CurrentMailMessage
            Else
                Return Nothing
            End If

        Else
            'if current message is in the message list
            If Me.messages.IndexOf(Me.CurrentMailMessage) > -1 Then

                '(the case if(Me.messages.IndexOf(Me.CurrentMailMessage) - 1 >= 0) 
                'is when the current message is the first message in the list 
                'so the previous message is out of bounds and the retrun is nothing

                If Me.messages.IndexOf(Me.CurrentMailMessage) - 1 >= 0 Then
                    Me.CurrentMailMessage = Me.messages(Me.messages.IndexOf(Me.CurrentMailMessage) - 1)
                    Return Me.CurrentMailMessage

                End If
            Else
                Me.CurrentMailMessage = Nothing
                Return Me.CurrentMailMessage

            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' this function removes the message from our message list if the delete action for this message is successfull
    ''' </summary>
    ''' <param name="sMessageUID"></param>
    ''' <param name="sequenceNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveMessageWithUID(ByVal sMessageUID As String, ByVal sequenceNumber As Integer) As Boolean
        Try

            ' Each list is searched on its own, so a message that is only in allMessages is still
            ' removed. The result is True even when nothing matched, and False only when an
            ' exception occurs.
            For Each msg As MailMessage In filteredMessages
                If msg.messageID = sMessageUID Then
                    If Me.type <> util.FolderType.IMAP OrElse msg.sequenceNumber = sequenceNumber Then
                        ' Clearing through the property keeps lastCurrentMessageIndex, so the next
                        ' navigation call lands on whichever message takes this slot.
                        If msg Is CurrentMailMessage Then
                            CurrentMailMessage = Nothing
                        End If
                        filteredMessages.Remove(msg)
                        ' Leaving the loop right after Remove keeps the For Each valid, because
                        ' moving on after the list has changed throws. It also limits removal to
                        ' the first match in each list.
                        Exit For
                    End If
                End If
            Next

            For Each msg As MailMessage In allMessages
                If msg.messageID = sMessageUID Then
                    If Me.type <> util.FolderType.IMAP OrElse msg.sequenceNumber = sequenceNumber Then
                        If msg Is CurrentMailMessage Then
                            CurrentMailMessage = Nothing
                        End If
                        allMessages.Remove(msg)
                        Exit For
                    End If
                End If
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "other methods"

    ''' <summary>
    ''' this function removes all the marked message from this folder
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveMarkedMessages() As Boolean
        Dim lstMessagesToDelete As New List(Of MailMessage)

        ' The marked count is taken over the current view. On this path EmptyFolder also resets
        ' the server counters and lastCurrentMessageIndex, which the item-by-item path below
        ' leaves untouched.
        If Me.NumberOfSelectedMessages = Me.allMessages.Count Then
            Me.EmptyFolder()
            Return True
        End If

        ' Marked messages are collected first and removed afterwards, because removing from a List
        ' while For Each walks it throws InvalidOperationException.
        For Each oMessage As MailMessage In allMessages
            If oMessage.marked Then
                lstMessagesToDelete.Add(oMessage)
            End If
        Next

        If lstMessagesToDelete.Count > 0 Then
            For Each oMessage As MailMessage In lstMessagesToDelete
                Me.allMessages.Remove(oMessage)
            Next
        End If

        lstMessagesToDelete.Clear()

        ' Second pass over filteredMessages. The same objects can sit in both lists, so a marked
        ' message is removed from each.
        For Each oMessage As MailMessage In filteredMessages
            If oMessage.marked Then
                lstMessagesToDelete.Add(oMessage)
            End If
        Next

        If lstMessagesToDelete.Count > 0 Then
            For Each oMessage As MailMessage In lstMessagesToDelete
                filteredMessages.Remove(oMessage)
            Next
        End If

        ' lastCurrentMessageIndex is kept, so navigation resumes at that position in the shortened
        ' list.
        CurrentMailMessage = Nothing

        Return True


    End Function

#End Region

#Region "Pattern Search Methods"

    ''' <summary>
    ''' searches in subject ,in quoted text, in from , to ,cc or bcc field 
    ''' the email pattern string that are in sFieldName
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LocalSearch(ByVal criteriaCollection As SearchCriteriaList, ByVal oMailClient As MailClient) As Boolean
        ' The filtered view is switched off while the list is rebuilt, and it stays off here. The
        ' caller must set filterMode to show the results.
        filterMode = False

        filteredMessages.Clear()

        Dim bIsMatching As Boolean

        For Each oMessage As MailMessage In allMessages

            bIsMatching = SearchHelper.IsLocalMessageMatchingTheCriteria(oMessage, criteriaCollection)

            If bIsMatching Then
                ' The filtered list holds the same MailMessage objects as allMessages, in the same
                ' order, so a mark set in one view shows in the other.
                filteredMessages.Add(oMessage)
            End If
        Next

        ' Always True when it returns; an exception from the criteria check propagates to the
        ' caller.
        Return True

    End Function

#End Region

End Class

#End Region

#Region " Folder Name Info"

''' <summary>
''' Values are set only by the constructors and exposed read-only, so an instance does not change
''' after creation.
''' </summary>
<CLSCompliant(False)> Public Class FolderNameInfo
    Private _folderName As String = "" 'the name of the folder. This is the folder full name, from root for imap folders.
    Private _aliasName As String = "" 'the alias name of the folder
    Private _hierarchySeparator As Char = "/"c 'hierarchy separator used by the folder name
    Private _accountUID As String = "" 'the UID of the account that contains this folder
    Private _accountName As String = "" 'the name of the account that contains this folder
    Private _folderType As util.FolderType = util.FolderType.LOCAL 'the type of this information (imap or local)

    ''' <summary>
    ''' the name of the folder. This is the folder full name, from root.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            Return _folderName
        End Get
    End Property

    ''' <summary>
    ''' the alias of the folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AliasName() As String
        Get
            Return _aliasName
        End Get
    End Property

    ''' <summary>
    ''' hierarchy separator used by the folder name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HierarchySeparator() As Char
        Get
            Return _hierarchySeparator
        End Get
    End Property

    ''' <summary>
    ''' the name of the account that contains this folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AccountName() As String
        Get
            Return _accountName
        End Get
    End Property

    ''' <summary>
    ''' the uid of the account that contains this folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AccountUID() As String
        Get
            Return _accountUID
        End Get
    End Property

    ''' <summary>
    ''' the type of this folder's type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Type() As util.FolderType
        Get
            Return _folderType
        End Get
    End Property

    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        _folderName = ""
        _aliasName = ""
        _hierarchySeparator = "/"c
        _accountUID = ""
        _accountName = ""
        _folderType = util.FolderType.LOCAL
    End Sub

    ''' <summary>
    ''' Constructor based on the full name of the folder
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="aliasFolderName"></param>
    ''' <param name="hierarchySeparator"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal name As String, ByVal aliasFolderName As String, ByVal hierarchySeparator As Char, ByVal folderType As util.FolderType, ByVal accountUID As String, ByVal accountName As String)
        _folderName = name
        _aliasName = aliasFolderName
        _hierarchySeparator = hierarchySeparator
        _accountUID = accountUID
        _accountName = accountName
        _folderType = folderType
    End Sub

    ''' <summary>
    ''' IMAP folders show as alias@account; for example, alias "Inbox" and account "Work" give
    ''' "Inbox@Work". Other types show the alias alone.
    ''' </summary>
    Public Overrides Function ToString() As String
        If (Me.Type = util.FolderType.IMAP) Then
            Return Me.AliasName & "@" & Me.AccountName
        End If

        Return Me.AliasName
    End Function

End Class

#End Region

#Region " Sort Folder by name comparer "

''' <summary>
''' class that implements the Icomparer Interface in order to be able to sort the mail folders by name
''' </summary>
''' <remarks></remarks>
<CLSCompliant(False)> Public Class SortFolderByNameComparer
    Implements System.Collections.Generic.IComparer(Of MailFolder)

    ''' <summary>
    ''' compare method for sorting
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Compare(ByVal x As MailFolder, ByVal y As MailFolder) As Integer Implements System.Collections.Generic.IComparer(Of MailFolder).Compare
        Try


            ' Nothing entries sort after every folder.
            If (x Is Nothing) Then
                Return 1
            End If

            If (y Is Nothing) Then
                Return -1
            End If

            If (x.Equals(y)) Then
                'the two mail folders are the same
                'return equal
                Return 0
            End If

            If (x.isDefaultFolder AndAlso y.isDefaultFolder) Then
                'only one account can be default 
                Return x.name.CompareTo(y.name)
            End If

            ' Default folders sort before all others; non-default folders are ordered by name.
            If (x.isDefaultFolder AndAlso (Not y.isDefaultFolder)) Then
                Return -1
            End If

            If (y.isDefaultFolder AndAlso (Not x.isDefaultFolder)) Then
                Return 1
            End If

            ' CompareTo here is a culture-sensitive string comparison. A Nothing name on x raises
            ' an exception, which is handled below.
            Return x.name.CompareTo(y.name)

        Catch ex As Exception
            ' Any exception makes the pair compare as equal.
            Return 0
        End Try
    End Function

End Class

#End Region

Imports Evvelio.Net.Mail.Imap
Imports System.Collections.Generic
Imports System.IO

''' <summary>
''' Derived class for an IMAP folder
''' </summary>
<CLSCompliant(False)>
Public Class ImapMailFolder
    Inherits MailFolder

    ''' <summary>
    ''' The folder name, alias and account UID are kept here. The queue methods below use the UID
    ''' to look up the owning account.
    ''' </summary>
    Public Sub New(ByVal RootDir As String, ByVal FolderName As String, ByVal AliasName As String, ByVal sAccUID As String, ByVal sAccEmailAddress As String)
        MyBase.name = FolderName
        MyBase.aliasName = AliasName
        MyBase.accountUID = sAccUID
    End Sub

    ''' <summary>
    ''' Adds an email message to this folder. If it is saved to disk  it generates an append mail operation and adds it to the folder operations list.
    ''' </summary>
    ''' <param name="oMessage">The email message to add</param>
    ''' <param name="bSaveMessage">Specifies if the email will be saved to disk after it is added</param>
    ''' <param name="oMailClient">A valid MailClient object</param>
    ''' <returns>True/False</returns>
    Public Overrides Function AddMailMessage(ByVal oMessage As MailMessage, ByVal bSaveMessage As Boolean, ByVal oMailClient As MailClient, Optional ByVal bSort As Boolean = True) As Boolean
        ' Without saving, the message only joins the in-memory list and nothing is queued. With
        ' saving, it is not added locally; an APPEND_TO_FOLDER job carries the message and this
        ' folder's name instead. True is returned either way.
        If bSaveMessage = False Then
            MyBase.messages.Add(oMessage)

            ' Passing bSort False lets callers adding many messages sort once at the end instead
            ' of after each add.
            If bSort = True Then
                MyBase.SortEmailsByDate()
            End If
        Else
            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.APPEND_TO_FOLDER, oMessage.sCurrentAccountMailAddress, oMessage, Nothing, Me.name, False), oMailClient)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Check if an email message already is added to the IMAP folder. The search is made either by sMessageID or by sMessageID and iSequenceNumber
    ''' </summary>
    ''' <param name="sMessageID">The Message ID to query</param>
    ''' <param name="iSequenceNumber">The sequence number of the message in folder</param>
    ''' <returns>True/False</returns>
    Public Overrides Function MessageAlreadyAdded(ByVal sMessageID As String,ByVal iSequenceNumber As Integer) As Boolean
        ' A sequence number of 0 matches on Message-ID alone; any other value requires both to
        ' match. This searches allMessages, while UpdateMessage searches messages.
        For Each mailMsg In MyBase.allMessages
            If mailMsg.messageID = sMessageID Then
                If iSequenceNumber <> 0 Then
                    If mailMsg.sequenceNumber = iSequenceNumber Then
                        Return True
                    End If
                Else
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Updates an IMAP Message/MailMessage's properties (its flags)
    ''' </summary>
    ''' <param name="msgInfo">Evvelio.Net.Mail.Imap.MessageInfo object</param>
    ''' <returns>True/False</returns>
    Public Overrides Function UpdateMessage(msgInfo As Object) As Boolean
        Dim oMessage As Evvelio.Net.Mail.Imap.MessageInfo = TryCast(msgInfo, Evvelio.Net.Mail.Imap.MessageInfo)

        If oMessage Is Nothing Then
            Return False
        End If

        ' A server sequence number of 0 counts as found without touching flags. Only a match on
        ' both Message-ID and sequence number updates the flags and re-parents the message.
        For Each mailMsg In MyBase.messages
            If mailMsg.messageID = oMessage.Envelope.MessageID Then
                If oMessage.SequenceNumber <> 0 Then
                    If mailMsg.sequenceNumber = oMessage.SequenceNumber Then
                        util.ProcessMessageFlags(oMessage.Flags, mailMsg)
                        mailMsg.parentFolder = Me
                        Return True
                    End If
                Else
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Drops local messages whose sequence number is not listed in the saved sequence file.
    ''' Example: local numbers 1, 2 and 3 with a file listing 1 and 3 remove message 2. A missing
    ''' file empties the folder and returns False; an unreadable file returns False with nothing
    ''' changed.
    ''' </summary>
    Public Overrides Function UpdateMessagesSequence(sRootDirectory As String) As Boolean
        If LocalMessagesCount() = 0 Then
            Return True
        End If

        ' The root is concatenated directly, so it must end with a backslash. The name becomes
        ' Temporary\<converted folder name>_<account UID>.xml.
        Dim sXmlFile As String = sRootDirectory & "Temporary\" & util.ConvertStringToValidFileName(Me.name) & "_" & Me.accountUID & ".xml"
        If File.Exists(sXmlFile) = False Then
            Me.EmptyFolder()
            Return False
        End If

        Dim oMsgSeq As MessageSequence = util.MessageSequenceFromFile(sXmlFile)
        If oMsgSeq Is Nothing Then
            Return False
        End If

        ' Work on a copy so the list being enumerated is never changed during the scan.
        Dim oCopy As New List(Of MailMessage)
        oCopy.addRange(Me.messages)

        For i As Integer = 0 To oMsgSeq.Count - 1
            For Each mailMsg In MyBase.messages
                If mailMsg.sequenceNumber = oMsgSeq(i) Then
                    oCopy.Remove(mailMsg)
                End If
            Next
        Next

        If oCopy.Count < 0 Then
            Return True
        End If

        ' Removal happens after both loops because RemoveMessageWithUID changes the message list.
        For Each mailMsg In oCopy
            RemoveMessageWithUID(mailMsg.messageID, mailMsg.sequenceNumber)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Adds an IMAP operation in the IMAP operations Queue to COPY the email message. Can be used with IMAP servers
    ''' </summary>
    ''' <param name="oMessage">The email message to COPY</param>
    ''' <param name="Destination">The folder where the message will be COPYED to</param>
    ''' <param name="oMailClient">A valid MailClient object</param>
    ''' <returns>True/False</returns>
    Public Overrides Function CopyMailMessage(ByVal oMessage As MailMessage, ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean
        If oMessage Is Nothing OrElse oMailClient Is Nothing Then
            Return False
        End If

        Dim Account As DirectMailClient.Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(Me.accountUID)
        If Account Is Nothing Then
            Return False
        End If

        ' A local destination receives the message at once and nothing is queued. A server
        ' destination gets a job with no message attached, so the message is found again later
        ' through the marked-message file written first.
        If Destination.type = util.FolderType.LOCAL Then
            Dim oLocalFolder As MailFolder = Destination
            If oLocalFolder Is Nothing Then
                Return False
            End If

            oLocalFolder.AddMailMessage(oMessage, False, oMailClient, True)
        Else
            ' The marker file must exist before the job is queued; if it cannot be written,
            ' nothing is queued.
            If util.CreateMarkedMessageInfoFile(oMessage) = False Then
                Return False
            End If
            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.COPY_MESSAGE, Account.sEmailAddress, Nothing, Destination.name, Me.name, False), oMailClient)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds an IMAP operation COPY the selected messages to the IMAP operations Queue. Can be used with IMAP servers
    ''' </summary>
    ''' <param name="Destination">The folder where the message will be COPYED to</param>
    ''' <param name="oMailClient">A valid MailClientobject</param>
    ''' <returns>True/False</returns>

    Public Overrides Function CopyMailMessages(ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean
        ' Queues one COPY job without writing any marker file, so the messages to copy must
        ' already have been marked by the caller.
        If oMailClient Is Nothing Then
            Return False
        End If

        Dim Account As DirectMailClient.Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(Me.accountUID)

        oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.COPY_MESSAGE, Account.sEmailAddress, Nothing, Destination.name, Me.name, False), oMailClient)
        Return True
    End Function

    ''' <summary>
    ''' Adds an IMAP operation in the IMAP operations Queue to DELETE the email message. Can be used with IMAP servers
    ''' </summary>
    ''' <param name="oMessage">The email message to DELETE</param>
    ''' <param name="oMailClient">A valid MailClientobject</param>
    ''' <returns>True/False</returns>
    Public Overrides Function DeleteMailMessage(ByVal oMessage As MailMessage, ByVal oMailClient As MailClient) As Boolean
        If oMailClient Is Nothing Then
            Return False
        End If

        Dim Account As DirectMailClient.Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(Me.accountUID)
        If Account Is Nothing Then
            Return False
        End If

        If oMessage Is Nothing Then
            Return False
        End If

        ' The marker is written first; if that fails, False is returned and no DELETE job is
        ' queued.
        If util.CreateMarkedMessageInfoFile(oMessage) Then
            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.DELETE_MESSAGE, Account.sEmailAddress, Nothing, Nothing, Me.name, False), oMailClient)
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds an IMAP operation in the IMAP operations Queue to DELETE the selected email messages. Can be used with IMAP servers
    ''' </summary>
    ''' <param name="oMailClient">A valid MailClientobject</param>
    ''' <returns>True/False</returns>
    Public Overrides Function DeleteMailMessages(ByVal oMailClient As MailClient) As Boolean
        ' Like CopyMailMessages, this queues a DELETE job for messages that were already marked,
        ' and writes no marker itself.
        If oMailClient Is Nothing Then
            Return False
        End If

        Dim Account As DirectMailClient.Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(Me.accountUID)

        oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.DELETE_MESSAGE, Account.sEmailAddress, Nothing, Nothing, Me.name, False), oMailClient)
        Return True
    End Function

    ''' <summary>
    ''' Adds an IMAP operation in the IMAP operations Queue to MOVE the specified email message. Can be used with IMAP servers
    ''' </summary>
    ''' <param name="oMessage">The email message to MOVE</param>
    ''' <param name="Destination">The folder where the message will be moved to</param>
    ''' <param name="oMailClient">A valid MailClientobject</param>
    ''' <returns>True/False</returns>
    Public Overrides Function MoveMailMessage(ByVal oMessage As MailMessage, ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean
        If oMailClient Is Nothing Then
            Return False
        End If

        Dim Account As DirectMailClient.Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(Me.accountUID)
        If Account Is Nothing Then
            Return False
        End If

        If oMessage Is Nothing Then
            Return False
        End If

        ' Same ordering as delete: the MOVE job is queued only after the marker file is written.
        If util.CreateMarkedMessageInfoFile(oMessage) Then
            oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.MOVE_MESSAGE, Account.sEmailAddress, Nothing, Destination.name, Me.name, False), oMailClient)
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds an IMAP operation in the IMAP operations Queue to MOVE the selected email messages. Can be used with IMAP servers
    ''' </summary>
    ''' <param name="Destination">The folder where the message will be moved on</param>
    ''' <param name="oMailClient">A valid MailClientobject</param>
    ''' <returns>True/False</returns>
    Public Overrides Function MoveMailMessages(ByVal Destination As MailFolder, ByVal oMailClient As MailClient) As Boolean
        ' Queues a MOVE job for messages that were already marked; no marker is written here.
        If oMailClient Is Nothing Then
            Return False
        End If

        Dim Account As DirectMailClient.Email.Tools.Account = oMailClient.accounts.ReturnAccountBasedOnAccountUID(Me.accountUID)

        oMailClient.emailOperationsQueue.EnqueueOperation(New MailOperation(util.eMailOperationMode.IMAP, util.eIMAPOperations.MOVE_MESSAGE, Account.sEmailAddress, Nothing, Destination.name, Me.name, False), oMailClient)
        Return True
    End Function

    ''' <summary>
    ''' Returns the number of Messages marked as unread
    ''' </summary>
    ''' <returns>Integer</returns>
    Public Overrides Function ReturnNumberOfUnreadEmails() As Integer
        ' Counts only messages currently in the messages list, so the result covers loaded mail
        ' only.
        Dim iUnread As Integer = 0
        If MyBase.LocalMessagesCount > 0 Then
            For Each mm In MyBase.messages
                If mm.read = False Then
                    iUnread += 1
                End If
            Next
        End If
        Return iUnread
    End Function

    ''' <summary>
    ''' Custom string rappresentation of the object
    ''' </summary>
    ''' <returns>String</returns>
    Public Overrides Function ToString() As String
        ' Shown as alias@account, for example "Inbox@Work" for alias Inbox on account Work.
        Return aliasName & "@" & accountName
    End Function
End Class

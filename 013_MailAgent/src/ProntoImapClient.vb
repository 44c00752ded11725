' Runs one IMAP operation at a time for a single mail account and reports the outcome to a client
' window. The caller picks the account with SetAccount, sets the operation and its arguments with
' SetAdditionalParameters, and then calls Work, which hands off to one private routine. Each of
' those routines opens its own session through Connect, works on the folder held in mailbox_name,
' and normally ends with Disconnect. Routines that change folders then run ListMailboxes in a new
' session. Failures are logged and posted as UWM_MA_IMAP_ERROR with an eMailClientErrors code in
' wParam. Folder counts go to the window by a blocking WM_COPYDATA, and message headers go as XML
' through omaP2PQueue.
Imports DirectMailClient
Imports DirectMailClient.util
Imports Evvelio.Net.Mail.Imap
Imports Evvelio.Net.Mail
Imports OpenNETCF.WindowsCE.Messaging
Imports Microsoft.WindowsCE.Forms
Imports CEMessage = Microsoft.WindowsCE.Forms.Message
Imports System
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.IO.IsolatedStorage

<CLSCompliant(False)> _
Public Class ProntoImapClient
    Inherits Client

    ''' <summary>
    ''' Shared by every operation. Each operation connects and logs in again on this same instance
    ''' rather than keeping a session open between calls to Work.
    ''' </summary>
    Private WithEvents oImap As ImapClient
    Private oCurrentMessageEntry As IMAPMessageEntryStruct
    Private oIMAPFolderEntries As New ImapFoldersXML
    Private messageUID As String = "" 'the message id of the email
    ''' <summary>
    ''' Its meaning depends on crtImapOperation. It holds the destination folder for COPY and MOVE,
    ''' the new name for RENAME, and a numeric flag mask for SET_MESSAGE_FLAGS.
    ''' </summary>
    Private partID_or_mailbox_name2 As String = "" 'partID OR 'the destination mailbox name during MOVE and COPY operations
    Private mailbox_name As String = "" 'the name of the imap folder, to be used in all the operations


    ''' <summary>
    ''' Set only by SetAdditionalParameters and read by Work and FetchMessagesInfo to choose the
    ''' routine and how far the fetch goes.
    ''' </summary>
    Private crtImapOperation As eIMAPOperations

    ''' <summary>
    ''' Only queues an error for the client window, with Reason as wParam. PostMessage returns at
    ''' once, so the window handles it later on its own thread.
    ''' </summary>
    Public Sub CancelRetrieve(ByVal Reason As eMailClientErrors)
        Call MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(Reason), IntPtr.Zero))
    End Sub

    Public Sub New(ByVal clWnd As IntPtr)
        MyBase.New(MailOperationMode.IMAP, clWnd)
        oImap = New ImapClient(True)
    End Sub


    ''' <summary>
    ''' Work needs oAcc for the server settings and the account UID, so this must succeed before
    ''' Work is called. It returns False when no settings are loaded or when no account matches the
    ''' address.
    ''' </summary>
    Public Overrides Function SetAccount(ByVal sAccountEmalAddress As String) As Boolean
        If oAccountsAndSettings Is Nothing Then Return False
        oAcc = oAccountsAndSettings.Accounts.ReturnAccountBasedOnEmailAddress(sAccountEmalAddress)
        If oAcc Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' param1 and param2 are required, and param3 and param4 may be empty. The parse ignores case,
    ''' so "list_mailboxes" selects LIST_MAILBOXES; a name that is not in eIMAPOperations makes
    ''' Enum.Parse throw an ArgumentException to the caller.
    ''' </summary>
    Public Overrides Function SetAdditionalParameters(ByVal param1 As String, ByVal param2 As String, ByVal param3 As String, ByVal param4 As String) As Boolean
        If String.IsNullOrEmpty(param1) Or String.IsNullOrEmpty(param2) Then Return False
        crtImapOperation = CType(System.Enum.Parse(GetType(eIMAPOperations), param1, True), eIMAPOperations)
        messageUID = param2
        partID_or_mailbox_name2 = param3
        mailbox_name = param4
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when a login was attempted and completed. A failure to connect is posted
    ''' as CONNECT_FAILED but does not stop the login attempt, which runs whenever the state reads
    ''' NonAuthenticated; a login failure is posted as AUTHENTICATION_FAILED.
    ''' </summary>
    Private Function Connect(ByVal oMailAccount As Email.Tools.Account) As Boolean
        Try
            If oImap.State = ConnectionState.NonAuthenticated Then oImap.Disconnect()

            Dim oServerInfo As New ServerInfo
            oServerInfo.Host = oMailAccount.oIMAPSettings.sIMAPAddr
            ' The port comes straight from the account settings. With bUseSSL set, the session is
            ' encrypted from the start instead of being sent in plain text.
            oServerInfo.Port = oMailAccount.oIMAPSettings.sIMAPPort
            If oMailAccount.oIMAPSettings.bUseSSL Then
                oServerInfo.Security = ServerInfo.SecurityMode.Ssl
            Else
                oServerInfo.Security = ServerInfo.SecurityMode.None
            End If
            oImap.Host = oServerInfo
            oImap.Connect()
            LogEC.LogIt("Called IMAP connect", "Host:", oServerInfo.Host, "Port:", oServerInfo.Port, oServerInfo.Security)

        Catch ex As ImapException
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.CONNECT_FAILED), IntPtr.Zero))
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))

        End Try

        Try
            If oImap.State = ConnectionState.NonAuthenticated Then
                oImap.Login(oMailAccount.oIMAPSettings.sIMAPUser, oMailAccount.oIMAPSettings.sIMAPPass)
                LogEC.LogIt("imapuser", oMailAccount.oIMAPSettings.sIMAPUser)
                ' Tells the window that the session is ready before the caller starts its own
                ' commands.
                MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_SERVER_CONNECTED, IntPtr.Zero, IntPtr.Zero))
                Return True
            End If

        Catch ex As ImapException
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.AUTHENTICATION_FAILED), IntPtr.Zero))
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Calls the library's Disconnect only while the state reads NonAuthenticated. Any other state
    ''' returns True without sending anything.
    ''' </summary>
    Private Function Disconnect() As Boolean
        Try
            If oImap.State = ConnectionState.NonAuthenticated Then oImap.Disconnect()
            Return True
        Catch mex As ImapException
            LogEC.LogIt(mex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.DISCONNECT_FAILED), IntPtr.Zero))
            Return False
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on the operation set by SetAdditionalParameters. The three fetch-info operations
    ''' share FetchMessagesInfo, which tells them apart by reading crtImapOperation itself.
    ''' </summary>
    Public Overrides Sub Work()
        Select Case crtImapOperation
            Case eIMAPOperations.LIST_MAILBOXES
                ListMailboxes()
            Case eIMAPOperations.CREATE_DEFAULT_MAILBOXES
                CreateDefaultFolders()
            Case eIMAPOperations.FETCH_FIRST_MESSAGES_INFO, eIMAPOperations.FETCH_EXISTING_MESSAGES_INFO, eIMAPOperations.FETCH_MORE_MESSAGES_INFO
                FetchMessagesInfo()
            Case eIMAPOperations.FETCH_MESSAGE_TEXT
            Case eIMAPOperations.FETCH_MESSAGE_ATTACHMENT
            Case eIMAPOperations.FETCH_COMPLETE_ENCODED_MESSAGE
                GetCompleteEncodedMessage()
            Case eIMAPOperations.APPEND_TO_FOLDER
                AppendToFolder()
            Case eIMAPOperations.DELETE_MESSAGE
                DeleteMessages()
            Case eIMAPOperations.COPY_MESSAGE
                CopyMessages()
            Case eIMAPOperations.MOVE_MESSAGE
                MoveMessages()
            Case eIMAPOperations.CREATE_FOLDER
                CreateFolder()
            Case eIMAPOperations.DELETE_FOLDER
                DeleteFolder()
            Case eIMAPOperations.RENAME_FOLDER
                RenameFolder()
            Case eIMAPOperations.SET_MESSAGE_FLAGS
                SetFlagsForMessage()
        End Select
    End Sub

    ''' <summary>
    ''' Makes sure the four standard folders exist. A folder is created and subscribed only when
    ''' Examine does not return a result for it, and an exception from Examine also leads to an
    ''' attempt to create it.
    ''' </summary>
    Private Sub CreateDefaultFolders()
        Dim errorsAreEncountered As Boolean = False
        If Not Connect(oAcc) Then Return

        Dim defaultFoldersNames As New List(Of String)(New String() {"Inbox", "Sent", "Trash", "Drafts"})
        For Each sFolderName As String In defaultFoldersNames
            Try
                Dim oMBExaminationResult = oImap.Examine(sFolderName)
                ' An existing folder is left untouched and not subscribed again.
                If oMBExaminationResult IsNot Nothing Then Continue For
            Catch ex As Exception
                LogEC.LogIt(ex.ToString)
            End Try

            Try
                oImap.CreateMailbox(Nothing, sFolderName)
                oImap.Subscribe(sFolderName)
            Catch ex As Exception
                LogEC.LogIt(ex.ToString)
                ' One failed folder does not stop the loop, so the others are still tried and a
                ' single error is posted after all four.
                errorsAreEncountered = True
            End Try
        Next
        If errorsAreEncountered = True Then
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.CREATING_DEFAULT_FOLDERS_FAILED), IntPtr.Zero))
        End If
        ' The session is closed before ListMailboxes because ListMailboxes opens its own
        ' connection through Connect.
        Disconnect()
        If errorsAreEncountered = False Then ListMailboxes()
    End Sub


    ''' <summary>
    ''' Creates and subscribes the folder named in mailbox_name. On success it rebuilds the saved
    ''' folder list so the window sees the new folder.
    ''' </summary>
    Private Sub CreateFolder()
        Dim errorsAreEncountered As Boolean = False
        Try
            If Not Connect(oAcc) Then Return
            oImap.CreateMailbox(Nothing, mailbox_name)
            oImap.Subscribe(mailbox_name)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.CREATING_FOLDER_FAILED), IntPtr.Zero))
            errorsAreEncountered = True
        End Try
        Disconnect()
        If errorsAreEncountered = False Then ListMailboxes()
    End Sub

    ''' <summary>
    ''' Renames mailbox_name to partID_or_mailbox_name2 and subscribes the new name. On success the
    ''' folder list file is rebuilt.
    ''' </summary>
    Private Sub RenameFolder()
        Dim errorsAreEncountered As Boolean = False
        Try
            If Not Connect(oAcc) Then Return
            oImap.ListMailboxes(Nothing, False)
            oImap.RenameMailbox(mailbox_name, partID_or_mailbox_name2)
            oImap.Subscribe(partID_or_mailbox_name2) 'partID_OR_DestinationMailboxName contains the new folder name of the renamed Folder
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.RENAMING_FOLDER_FAILED), IntPtr.Zero))
            errorsAreEncountered = True
        End Try
        Disconnect()
        If errorsAreEncountered = False Then ListMailboxes()
    End Sub

    ''' <summary>
    ''' Removes mailbox_name from the server. The folder list is refreshed only when no exception
    ''' occurred.
    ''' </summary>
    Private Sub DeleteFolder()
        Dim errorsAreEncountered As Boolean = False
        Try
            If Not Connect(oAcc) Then Return
            oImap.DeleteMailbox(mailbox_name)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.DELETING_FOLDER_FAILED), IntPtr.Zero))
            errorsAreEncountered = True
        End Try
        Disconnect()
        If errorsAreEncountered = False Then ListMailboxes()
    End Sub


    ''' <summary>
    ''' Copies the messages that ImapTools returns for the selected source folder into
    ''' partID_or_mailbox_name2. An empty or null list counts as a failure. Counts are sent only for
    ''' the destination, since a copy leaves the source unchanged.
    ''' </summary>
    Private Sub CopyMessages()
        Dim errorsAreEncountered As Boolean = False
        Try
            If Not Connect(oAcc) Then Return
            oImap.Select(mailbox_name)
            Dim oMessages As List(Of MessageInfo) = ImapTools.ReturnAllFoundMarkedMessages(oImap)
            If oMessages IsNot Nothing AndAlso oMessages.Count > 0 Then
                oImap.CopyMessages(oMessages.ToArray, partID_or_mailbox_name2)  'here partID_or_mailbox_name2 contains the name of the destination mailbox
            Else
                errorsAreEncountered = True
            End If
            ' This runs even when nothing was copied, so the window still gets current counts for
            ' the destination.
            SendFolderInfo(partID_or_mailbox_name2)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            errorsAreEncountered = True
        End Try
        If errorsAreEncountered = True Then
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.COPYING_MESSAGES_FAILED), IntPtr.Zero))
        End If
        Disconnect()
    End Sub

    ''' <summary>
    ''' Like CopyMessages but uses the server move. Both the source and the destination lose or gain
    ''' messages, so both folders report their counts again.
    ''' </summary>
    Private Sub MoveMessages()
        Dim errorsAreEncountered As Boolean = False
        Try
            If Not Connect(oAcc) Then Return
            oImap.Select(mailbox_name)
            Dim oMessages As List(Of MessageInfo) = ImapTools.ReturnAllFoundMarkedMessages(oImap)
            If oMessages IsNot Nothing AndAlso oMessages.Count > 0 Then
                oImap.MoveMessages(oMessages.ToArray, partID_or_mailbox_name2)  'here partID_or_mailbox_name2 contains the name of the destination mailbox
            Else
                errorsAreEncountered = True
            End If
            SendFolderInfo(mailbox_name)
            SendFolderInfo(partID_or_mailbox_name2)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            errorsAreEncountered = True
        End Try
        If errorsAreEncountered Then
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.MOVING_MESSAGES_FAILED), IntPtr.Zero))
        End If
        Disconnect()
    End Sub

    ''' <summary>
    ''' Deletes the listed messages one call at a time in the selected folder. An exception on any
    ''' one of them stops the loop and posts DELETING_MESSAGES_FAILED.
    ''' </summary>
    Private Sub DeleteMessages()
        Dim errorsAreEncountered As Boolean = False
        Try
            If Not Connect(oAcc) Then Return
            oImap.Select(mailbox_name)
            Dim oMessages As List(Of MessageInfo) = ImapTools.ReturnAllFoundMarkedMessages(oImap)
            If oMessages IsNot Nothing AndAlso oMessages.Count > 0 Then
                For Each oMessage As MessageInfo In oMessages
                    oImap.DeleteMessage(oMessage)
                Next
            Else : errorsAreEncountered = True
            End If
            SendFolderInfo(mailbox_name)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            errorsAreEncountered = True
        End Try
        If errorsAreEncountered = True Then
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.DELETING_MESSAGES_FAILED), IntPtr.Zero))
        End If
        Disconnect()
    End Sub


    ''' <summary>
    ''' Walks the mailbox tree depth-first and adds an entry for each folder that can be selected,
    ''' with counts from Examine. Noselect folders are not added, but their children are still
    ''' visited. If Examine throws an ImapException, that folder is not added because the exception
    ''' comes before Add, yet its children are still walked. It returns False only for other
    ''' exceptions at this level, and the results from child calls are ignored.
    ''' </summary>
    Public Function EnumerateMaiboxes(ByRef oIMAPFolderEntries As ImapFoldersXML, ByVal oMailbox As Mailbox) As Boolean
        If oMailbox Is Nothing Then Return False
        If oIMAPFolderEntries Is Nothing Then Return False
        Try
            ' Tests the single Noselect bit in the flag mask, so other attributes set at the same
            ' time do not affect the result.
            If (CInt(oMailbox.Flags) And CInt(MailboxAttributes.Noselect)) <> MailboxAttributes.Noselect Then
                Dim oFolder As New IMAPFolderXMLEntry
                With oFolder
                    .FolderName = oMailbox.FullName
                    .FriendlyFolderName = oMailbox.ToString
                    .HierarchySeparator = oMailbox.Delimiter
                    .AccountUID = oAcc.sAccountUID
                    Dim mailboxSelectionInfo = oImap.Examine(oMailbox)
                    If Not mailboxSelectionInfo Is Nothing Then
                        .iNumberOfMessagesOnServer = mailboxSelectionInfo.MessageCount
                        ' The unseen count from Examine is what is stored as the number of recent
                        ' messages.
                        .iNumberOfRecentMessagesOnServer = mailboxSelectionInfo.Unseen
                    End If
                End With
                oIMAPFolderEntries.Add(oFolder)
            End If
            If oMailbox.Children.Count = 0 Then
                Return True
            Else
                For Each oMB As Mailbox In oMailbox.Children.Values
                    EnumerateMaiboxes(oIMAPFolderEntries, oMB)
                Next
                Return True
            End If
        Catch imapEx As ImapException
            LogEC.LogIt(imapEx.ToString)

            If oMailbox.Children.Count = 0 Then
                Return True
            Else
                For Each oMB As Mailbox In oMailbox.Children.Values
                    EnumerateMaiboxes(oIMAPFolderEntries, oMB)
                Next
                Return True
            End If
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists all top-level mailboxes, expands each one through EnumerateMaiboxes into a new list,
    ''' and saves it under Temporary\IMAPFOLDERSFOR_ plus the account UID. The Finally block
    ''' disconnects even when Connect failed and the routine returned early.
    ''' </summary>
    Private Sub ListMailboxes()
        Try
            If Not Connect(oAcc) Then Return
            Dim folders = New ImapFoldersXML
            Dim multipleErrorsAreEncountered As Boolean = False
            Dim allMailboxes As IEnumerable(Of Mailbox) = oImap.ListMailboxes(Nothing, False)
            For Each mb As Mailbox In allMailboxes
                If EnumerateMaiboxes(folders, mb) = False Then multipleErrorsAreEncountered = True
            Next
            ' Or does not short-circuit, so Save always runs. An empty list is reported as a
            ' failure even when the save succeeds.
            If folders.Save(EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\IMAPFOLDERSFOR_" + oAcc.sAccountUID) = False Or folders.Count = 0 Then
                MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.FETCHING_FOLDERS_LIST_FAILED), IntPtr.Zero))
            ElseIf folders.Count > 0 Then
                ' With a non-empty list saved, a False from any top-level walk is reported as a
                ' partial result instead of a failure.
                If multipleErrorsAreEncountered Then MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.FETCHING_FOLDERS_LIST_PARTIALY_RECEIVED), IntPtr.Zero))
            End If
        Catch ioex As IOException
            LogEC.LogIt(ioex.ToString)
            ' An IOException, for example from the file save, is reported as a lack of local
            ' storage.
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.NOT_ENOUGH_LOCAL_STORAGE), IntPtr.Zero))
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.FETCHING_FOLDERS_LIST_FAILED), IntPtr.Zero))
        Finally
            Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Uploads a locally saved .eml file, named from messageUID, into mailbox_name. The file is
    ''' read from the Drafts directory when the target is the user's drafts folder and from
    ''' Temporary otherwise. The local file is deleted only after the upload succeeds.
    ''' </summary>
    Private Sub AppendToFolder()
        Dim errorsAreEncountered As Boolean = False
        Try
            Dim sMessagePath As String = ""
            If mailbox_name = oAcc.oIMAPSettings.sUserSelectedDraftsFolder Then
                sMessagePath = EmailClientAppSettings.Instance.RootDirectoryPath + "Drafts\" + ConvertStringToValidFileName(messageUID) + ".eml"
            Else : sMessagePath = EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\" + ConvertStringToValidFileName(messageUID) + ".eml"
            End If

            ' The check runs before connecting, so a missing file costs no server round trip.
            If IO.File.Exists(sMessagePath) = False Then
                MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.APPENDING_MESSAGE_TO_FOLDER_FAILED), IntPtr.Zero))
                Return
            End If
            If Not Connect(oAcc) Then Return
            oImap.Select(mailbox_name)
            Dim oMessages As List(Of MessageInfo) = ImapTools.ReturnAllFoundMarkedMessages(oImap)
            If oMessages IsNot Nothing AndAlso oMessages.Count > 0 Then
                ' Any messages that ImapTools returns for the target folder are removed before the
                ' upload, so the new copy replaces them instead of sitting next to them.
                oImap.DeleteMessages(oMessages.ToArray)
            End If
            oImap.UploadMessage(mailbox_name, sMessagePath)
            IO.File.Delete(sMessagePath)
            SendFolderInfo(mailbox_name)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            errorsAreEncountered = True
        End Try
        If errorsAreEncountered = True Then
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.APPENDING_MESSAGE_TO_FOLDER_FAILED), IntPtr.Zero))
        End If
        Disconnect()
    End Sub

    ''' <summary>
    ''' Sends the message count and unseen count of one folder to the window as WM_COPYDATA. An
    ''' empty name does nothing. If Examine returns Nothing, the structure is still sent with its
    ''' default field values.
    ''' </summary>
    Private Sub SendFolderInfo(ByVal sFolderName As String)
        If String.IsNullOrEmpty(sFolderName) Then Return
        Dim imapFolderCopyDataStruct As New util.COPYDATASTRUCT
        Try
            Dim oFolderInfoStruct As New util.IMAPFolderInfoStruct
            Dim imapMailboxSelectionInfo = oImap.Examine(sFolderName)
            If Not imapMailboxSelectionInfo Is Nothing Then
                oFolderInfoStruct.iMessagesCount = imapMailboxSelectionInfo.MessageCount
                oFolderInfoStruct.iRecentMessages = imapMailboxSelectionInfo.Unseen
                oFolderInfoStruct.sFolderName = sFolderName
                oFolderInfoStruct.sAccountUID = oAcc.sAccountUID
            End If
            ' The receiver uses this value to tell this payload apart from other WM_COPYDATA
            ' kinds.
            imapFolderCopyDataStruct.dwData = 1  '1 to specify this is a IMAPFolderInfo 
            imapFolderCopyDataStruct.cbData = System.Runtime.InteropServices.Marshal.SizeOf(GetType(util.IMAPFolderInfoStruct))
            ' Two unmanaged blocks are needed: one for the folder-info payload that lpData points
            ' to, and one for the COPYDATASTRUCT whose address goes in lParam.
            imapFolderCopyDataStruct.lpData = System.Runtime.InteropServices.Marshal.AllocHGlobal(imapFolderCopyDataStruct.cbData)
            System.Runtime.InteropServices.Marshal.StructureToPtr(oFolderInfoStruct, imapFolderCopyDataStruct.lpData, False)

            Dim lpImapMessagesInfoStartLocation As IntPtr
            lpImapMessagesInfoStartLocation = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(imapFolderCopyDataStruct))
            System.Runtime.InteropServices.Marshal.StructureToPtr(imapFolderCopyDataStruct, lpImapMessagesInfoStartLocation, False)

            Dim oMessage As CEMessage = CEMessage.Create(clientWnd, WM_COPYDATA, New IntPtr(1), lpImapMessagesInfoStartLocation)
            ' SendMessage blocks until the window has handled the message, which is why both
            ' blocks can be freed right after it. A posted message could be read after the memory
            ' was released.
            Call MessageWindow.SendMessage(oMessage)
            Dim nReturnedValue As IntPtr = oMessage.Result
            Dim nValueOfReturnedInt As Integer = nReturnedValue.ToInt32

            ' If an exception is thrown before this point, neither block is freed.
            System.Runtime.InteropServices.Marshal.FreeHGlobal(imapFolderCopyDataStruct.lpData)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(lpImapMessagesInfoStartLocation)

        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.FETCHING_FOLDERS_LIST_FAILED), IntPtr.Zero))
        End Try
    End Sub

    ''' <summary>
    ''' Serializes each MessageInfo to XML and sends the UTF-8 bytes as one queue message. The first
    ''' send that does not return Success stops the loop and leaves the remaining items unsent.
    ''' </summary>
    Private Function SendMessagesInfo(ByVal listOfMessagesInfo As List(Of Evvelio.Net.Mail.Imap.MessageInfo)) As Integer
        Try
            For Each oMessageInfo As MessageInfo In listOfMessagesInfo
                With oMessageInfo
                    ' A new XmlSerializer is built for every item, even though the type is the
                    ' same each time.
                    Dim ser As New XmlSerializer(GetType(MessageInfo))
                    Dim writer As New StringWriter()
                    ser.Serialize(writer, oMessageInfo)
                    Dim ia As Byte() = Encoding.UTF8.GetBytes(writer.ToString())

                    writer.Close()
                    Dim msg As New OpenNETCF.WindowsCE.Messaging.Message(ia)
                    Dim rwr As ReadWriteResult
                    rwr = omaP2PQueue.Send(msg)
                    If rwr <> ReadWriteResult.Success Then
                        Return 0
                    End If
                End With
            Next
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))
        End Try
    End Function

    ''' <summary>
    ''' Keeps a UID file for each folder and account under Temporary, which stores the messages the
    ''' device already knows about, and sends header info in batches. FETCH_FIRST ignores the saved
    ''' file, FETCH_EXISTING adds to it, and FETCH_MORE sends info for the whole saved list. The
    ''' file is deleted before it is rebuilt, so if an error happens in between, the next fetch
    ''' starts from an empty list.
    ''' </summary>
    Private Sub FetchMessagesInfo()
        Dim oOldlist As Evvelio.Net.Mail.Imap.MessageSequence
        Dim oNewMessagesOnServerList As Evvelio.Net.Mail.Imap.MessageSequence
        Dim oNewMessagesToRetrieveFromServerList As Evvelio.Net.Mail.Imap.MessageSequence
        Dim messagesRetrievedInThisIncrement As Evvelio.Net.Mail.Imap.MessageSequence
        Dim oCurrentHeadersSequence As Evvelio.Net.Mail.Imap.MessageSequence
        Dim conversationFileName As String
        Try
            If Not Connect(oAcc) = True Then Return
            Dim oSelectionInfo = oImap.Select(mailbox_name)
            If oSelectionInfo Is Nothing Then Return
            conversationFileName = EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\" + util.ConvertStringToValidFileName(mailbox_name) + "_" + oAcc.sAccountUID + ".xml"
            Dim oSearchCriteria As New Evvelio.Net.Mail.Imap.SearchCriteria()  'Get all the messages 
            ' An empty SearchCriteria matches every message in the selected folder.
            oCurrentHeadersSequence = oImap.SearchMessages(oSearchCriteria)
            ' An empty folder removes the saved file and returns without sending folder counts.
            If oCurrentHeadersSequence Is Nothing OrElse oCurrentHeadersSequence.Count = 0 Then
                Try
                    IO.File.Delete(conversationFileName)
                Catch ex2 As Exception
                    LogEC.LogIt(ex2.ToString)
                End Try
                Return
            End If
            oOldlist = MessageSequenceFromFile(conversationFileName)
            ' Or does not short-circuit, but both sides are plain values here. Either a missing
            ' file or a FETCH_FIRST request starts from an empty known list, so every message on
            ' the server counts as new.
            If oOldlist Is Nothing Or crtImapOperation = eIMAPOperations.FETCH_FIRST_MESSAGES_INFO = True Then  'new mailbox encountered with no conversation file or user swiped screen
                oOldlist = New Evvelio.Net.Mail.Imap.MessageSequence()
            End If
            If IO.File.Exists(conversationFileName) = True Then
                Try
                    IO.File.Delete(conversationFileName)
                Catch ex2 As Exception
                    LogEC.LogIt(ex2.ToString)
                End Try
            End If

            oNewMessagesOnServerList = New Evvelio.Net.Mail.Imap.MessageSequence
            messagesRetrievedInThisIncrement = New Evvelio.Net.Mail.Imap.MessageSequence
            oNewMessagesToRetrieveFromServerList = New Evvelio.Net.Mail.Imap.MessageSequence

            If crtImapOperation = eIMAPOperations.FETCH_FIRST_MESSAGES_INFO Or crtImapOperation = eIMAPOperations.FETCH_EXISTING_MESSAGES_INFO Then
                Dim oDifferenceBetweenOlderSequenceAndCurrent = oCurrentHeadersSequence.Difference(oOldlist)
                oNewMessagesOnServerList.AddRange(oDifferenceBetweenOlderSequenceAndCurrent)
                Dim m As Integer = 0
                If oNewMessagesOnServerList.Count > 0 Then
                    ' Takes items from the end of the list backwards, up to the configured batch
                    ' size. For example, with 5 new entries and a limit of 3, it takes indexes 4,
                    ' 3 and 2, in that order.
                    For n As Integer = oNewMessagesOnServerList.Count - 1 To 0 Step -1
                        If m >= EmailClientAppSettings.Instance.iRetrieveAtOnceAproximatelyThisNumberOfMessages Then Exit For
                        messagesRetrievedInThisIncrement.Add(oNewMessagesOnServerList(n))
                        m += 1
                    Next n
                End If
                If messagesRetrievedInThisIncrement.Count > 0 Then  'if new messages found, retrieve their infos
                    ' Added to the known list before their info is sent, so the saved file already
                    ' covers this batch and the next call continues with the earlier ones.
                    oOldlist.AddRange(messagesRetrievedInThisIncrement)
                    SendMessagesInfo(oImap.ListMessages(messagesRetrievedInThisIncrement))
                End If
            End If


            If oOldlist.Count > 0 Then
                oNewMessagesOnServerList.Clear()
                oNewMessagesOnServerList.AddRange(oOldlist) 'The new list will be clean from non existing UIDs in IMAP Folder
                oNewMessagesToRetrieveFromServerList.Clear()
                Dim oDifferenceBetweenCurrentAndDeviceSequence = oOldlist.Difference(oCurrentHeadersSequence)
                oNewMessagesToRetrieveFromServerList.AddRange(oDifferenceBetweenCurrentAndDeviceSequence)

                ' For every entry of oOldlist.Difference(current) that also appears in the known
                ' list, the nested loops remove it from oOldlist. The counts come from the
                ' unchanged copy in oNewMessagesOnServerList, so removals do not shift the indexes
                ' being compared.
                If oNewMessagesToRetrieveFromServerList.Count > 0 Then 'check ressurected UIDs and remove them from the NEW payload
                    For n As Integer = 0 To oNewMessagesOnServerList.Count - 1
                        For m As Integer = 0 To oNewMessagesToRetrieveFromServerList.Count - 1
                            If oNewMessagesOnServerList(n) = oNewMessagesToRetrieveFromServerList(m) Then oOldlist.Remove(oNewMessagesOnServerList(n))
                        Next
                    Next
                End If

                If oOldlist.Count > 0 Then
                    If crtImapOperation = eIMAPOperations.FETCH_MORE_MESSAGES_INFO Then
                        SendMessagesInfo(oImap.ListMessages(oOldlist))
                    End If
                    ' The file is written only when at least one known UID remains; otherwise it
                    ' stays deleted.
                    MessageSequenceToFile(conversationFileName, oOldlist)
                End If
            End If
            SendFolderInfo(mailbox_name)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.FETCHING_MESSAGE_INFO_FAILED), IntPtr.Zero))
        End Try
        Disconnect()
    End Sub


    ''' <summary>
    ''' Downloads the first message that ImapTools returns for mailbox_name to Temporary, using its
    ''' Message-ID as the file name. Both mailbox_name and messageUID must be set. If the size check
    ''' fails, the error reports either the account limit or, when the limit is not exceeded, a lack
    ''' of local storage.
    ''' </summary>
    Private Sub GetCompleteEncodedMessage()
        Dim messageLocalFullPath As String = ""
        Try
            If String.IsNullOrEmpty(mailbox_name) = True Or String.IsNullOrEmpty(messageUID) = True Then
                MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.FETCHING_COMPLETE_MESSAGE_FAILED), IntPtr.Zero))
                Return
            End If
            If Not Connect(oAcc) Then Return
            oImap.Select(mailbox_name)

            Dim oMessages As List(Of MessageInfo) = ImapTools.ReturnAllFoundMarkedMessages(oImap)
            If oMessages IsNot Nothing AndAlso oMessages.Count > 0 Then
                Dim firstMessageInfo As MessageInfo = oMessages(0)
                If util.IsMessageDownloadableOrSendable(firstMessageInfo.Size, oAcc, EmailClientAppSettings.Instance.RootDirectoryPath) Then
                    messageLocalFullPath = EmailClientAppSettings.Instance.RootDirectoryPath + "Temporary\" + util.ConvertStringToValidFileName(firstMessageInfo.Envelope.MessageID) + ".eml"
                    oImap.DownloadMessage(firstMessageInfo, messageLocalFullPath)
                Else
                    If oAcc.IsMessageLimitExceeded(firstMessageInfo.Size) Then
                        MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.MESSAGE_EXCEEDS_THE_LIMIT), IntPtr.Zero))
                    Else
                        MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.NOT_ENOUGH_LOCAL_STORAGE), IntPtr.Zero))
                    End If
                End If
            Else
                MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.FETCHING_COMPLETE_MESSAGE_FAILED), IntPtr.Zero))
                Disconnect()
                Return
            End If
            Disconnect()
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            ' A failed download may leave a partial .eml file, so any file at that path is deleted
            ' before the error is posted.
            If String.IsNullOrEmpty(messageLocalFullPath) = False AndAlso IO.File.Exists(messageLocalFullPath) Then IO.File.Delete(messageLocalFullPath)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.FETCHING_COMPLETE_MESSAGE_FAILED), IntPtr.Zero))
        End Try
    End Sub

    ''' <summary>
    ''' Applies Seen and/or Flagged to the first message that ImapTools returns, using a numeric
    ''' mask passed in partID_or_mailbox_name2.
    ''' </summary>
    Private Sub SetFlagsForMessage()
        Dim messageLocalFullPath As String = ""
        Try
            If String.IsNullOrEmpty(mailbox_name) Then
                MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.SETTINGS_MESSAGE_FLAGS), IntPtr.Zero))
                Return
            End If
            If Not Connect(oAcc) Then Return
            oImap.Select(mailbox_name)
            Dim oMessages As List(Of MessageInfo) = ImapTools.ReturnAllFoundMarkedMessages(oImap)
            If oMessages IsNot Nothing AndAlso oMessages.Count > 0 Then
                Dim firstMessageInfo As MessageInfo = oMessages(0)
                Dim oFlags As New List(Of Flags)
                ' Surrounding double quotes are trimmed before the conversion, so a value of "3"
                ' with its quotes still parses. Text that is not a number from 0 to 255 makes
                ' CByte throw, which is reported as SETTINGS_MESSAGE_FLAGS.
                Dim nFlags As Byte = CByte(partID_or_mailbox_name2.Trim(""""c))
                If (nFlags And ImapFlagsNumericChars.Seen) = ImapFlagsNumericChars.Seen Then oFlags.Add(CType(ImapFlagsNumericChars.Seen, Flags))
                If (nFlags And ImapFlagsNumericChars.Flagged) = ImapFlagsNumericChars.Flagged Then oFlags.Add(CType(ImapFlagsNumericChars.Flagged, Flags))
                ' When the mask has neither bit set, no command is sent and the message is left
                ' unchanged.
                If oFlags.Count > 0 Then oImap.SetFlags(firstMessageInfo, oFlags.ToArray)
            Else
                MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.SETTINGS_MESSAGE_FLAGS), IntPtr.Zero))
                Return
            End If
            Disconnect()
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            MessageWindow.PostMessage(CEMessage.Create(clientWnd, UWM_MA_IMAP_ERROR, New IntPtr(eMailClientErrors.SETTINGS_MESSAGE_FLAGS), IntPtr.Zero))
        End Try
    End Sub

End Class

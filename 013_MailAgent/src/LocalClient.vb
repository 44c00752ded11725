' Runs one local mail operation, with no server access, against files kept under the application
' root directory. SetAdditionalParameters stores the operation name, message UID, part number and
' mailbox name, and Work then dispatches to the matching private routine. The routines read
' per-message temporary files from the Temporary folder, which are named after the UID. They
' report failures only by posting UWM_MA_LOCAL_ERROR, with an error code in wParam, to the client
' window passed to the constructor.
Imports DirectMailClient
<CLSCompliant(False)> Public Class LocalClient
    Inherits Client
    Sub New(ByVal clWnd As IntPtr)
        MyBase.New(MailOperationMode.LOCAL, clWnd)
    End Sub
    ''' <summary>
    ''' No account is needed for local operations, so any value, including an empty string, is
    ''' accepted.
    ''' </summary>
    Public Overrides Function SetAccount(ByVal mailAcc As String) As Boolean
        Return True
    End Function
    Public Overrides Function SetAdditionalParameters(ByVal param1 As String, ByVal param2 As String, ByVal param3 As String, ByVal param4 As String) As Boolean
        ' The operation name is matched case-insensitively, so "decode_message" also selects
        ' DECODE_MESSAGE. An unknown name makes Enum.Parse throw instead of returning False.
        Me.crtLocalOperation = [Enum].Parse(GetType(util.eLOCALOperations), param1, True)
        'should be the message uid
        Me.messageUID = param2
        'should be the part number for savaAttachment
        Me.partNbr = param3
        'should be the mailbox name
        Me.mailbox_name = param4
        Return True
    End Function
    ''' <summary>
    ''' The Boolean results of the routines are discarded here, so the caller learns of failure only
    ''' through the posted error messages. An operation value not listed below does nothing.
    ''' </summary>
    Public Overrides Sub Work()
        Select Case crtLocalOperation
            Case util.eLOCALOperations.ENCODE_MESSAGE
                Me.EncodeMessage()
            Case util.eLOCALOperations.DECODE_MESSAGE
                Me.DecodeMessage()
            Case util.eLOCALOperations.SAVE_ALL_ATTACHMENTS
                Me.SaveAllAttachments()
            Case util.eLOCALOperations.SAVE_ATTACHMENT
                Me.SaveAttachment()
        End Select
    End Sub
    ''' <summary>
    ''' Loads the attachment list that was saved as Temporary\&lt;uid&gt;.xml and saves every entry
    ''' into the mailbox. Unlike SaveAttachment, it leaves the list file in place.
    ''' </summary>
    Private Function SaveAllAttachments() As Boolean
        Dim attachFilePath As String = EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\" & util.ConvertStringToValidFileName(Me.messageUID) & ".xml"
        Dim attachments As MailAttachments = MailAttachments.AttachmentsListFromFile(attachFilePath)
        If attachments Is Nothing Then
            Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.DATA_UNAVAILABLE), IntPtr.Zero))
            Return False
        End If
        ' An empty list counts as success without calling the helper.
        If attachments.Count > 0 Then
            If Not DecodingAndEncodingHelper.SaveAttachments(attachments, Me.mailbox_name, True) Then
                Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Saves a single attachment, chosen by partNbr, from the same Temporary\&lt;uid&gt;.xml list
    ''' that SaveAllAttachments uses.
    ''' </summary>
    Private Function SaveAttachment() As Boolean
        Dim attachFilePath As String = EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\" & util.ConvertStringToValidFileName(Me.messageUID) & ".xml"
        If Not IO.File.Exists(attachFilePath) Then
            Return False
        End If
        Dim attachments As MailAttachments = MailAttachments.AttachmentsListFromFile(attachFilePath)
        Try
            ' The list file is removed as soon as it is read, so a later SaveAttachment or
            ' SaveAllAttachments for the same UID finds no file. A failed delete is only logged.
            IO.File.Delete(attachFilePath)
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
        End Try
        If attachments Is Nothing Then
            Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.DATA_UNAVAILABLE), IntPtr.Zero))
            Return False
        End If

        ' CInt throws on non-numeric text, so partNbr must hold a number that the list's Item
        ' accepts.
        Dim attachment As MailAttachment = attachments.Item(CInt(Me.partNbr))
        If attachment Is Nothing Then
            Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.DATA_UNAVAILABLE), IntPtr.Zero))
            Return False
        End If
        ' The list is reduced to the chosen entry so the shared SaveAttachments helper writes just
        ' that one attachment.
        attachments.Clear()
        attachments.Add(attachment)
        If Not DecodingAndEncodingHelper.SaveAttachments(attachments, Me.mailbox_name, False) Then
            Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the message from Temporary\&lt;uid&gt;.eml.tmp and writes it as an .eml file into
    ''' &lt;root&gt;\&lt;mailbox&gt;\. SaveToEml returns zero on success and otherwise an error
    ''' code, which is posted unchanged as wParam.
    ''' </summary>
    Private Function EncodeMessage() As Boolean
        LogEC.LogIt("Encoding message ", Me.messageUID)
        Dim tmpXMLFile As String = EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\" & util.ConvertStringToValidFileName(Me.messageUID) & ".eml.tmp"
        Dim errorCode As Integer = 0
        Dim encodingMessage As MailMessage
        Try
            '2 create the MailMessage object; parse the file and load the object
            encodingMessage = MailMessage.FromFile(tmpXMLFile)
            If encodingMessage Is Nothing Then
                Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.DATA_UNAVAILABLE), IntPtr.Zero))
                ' This return runs the Finally block while errorCode is still 0, so the temporary
                ' file is kept in this case.
                Return False
            End If

            errorCode = encodingMessage.SaveToEml(EmailClientAppSettings.Instance.RootDirectoryPath & Me.mailbox_name & "\")

        Catch m As OutOfMemoryException
            LogEC.LogIt(m.ToString)
            errorCode = util.eMailClientErrors.OUT_OF_MEMORY
        Catch ex As Exception
            LogEC.LogIt(ex.ToString)
            errorCode = util.eMailClientErrors.OPERATION_FAILED
        Finally
            ' The temporary file is deleted only when encoding failed. After success it is left
            ' for other code to use.
            If errorCode <> 0 Then
                If IO.File.Exists(tmpXMLFile) Then
                    IO.File.Delete(tmpXMLFile)
                End If
            End If
        End Try
        If errorCode <> 0 Then
            Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(errorCode), IntPtr.Zero))
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Parses Temporary\&lt;uid&gt;.eml.tmp, decodes its body against a mailbox folder, and then
    ''' replaces the .eml.tmp file with a temporary XML form written by SaveToTempXML into the same
    ''' folder.
    ''' </summary>
    Private Function DecodeMessage() As Boolean
        Dim tempDir As String = EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\"
        Dim tmpXMLFile As String = tempDir & util.ConvertStringToValidFileName(Me.messageUID) & ".eml.tmp"
        Dim ok As Boolean = True
        Try
            Dim lreader As MailMessage
            Try
                lreader = MailMessage.FromFile(tmpXMLFile)
                If lreader Is Nothing Then
                    Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.DATA_UNAVAILABLE), IntPtr.Zero))
                    Return False
                End If
                ' IMAP messages are decoded from the Temporary folder unless the mailbox is Outbox
                ' or Drafts and already holds the message's eml file. For example, "Inbox" becomes
                ' "Temporary", while "Drafts" stays "Drafts" only when <root>\Drafts\<emlFileName>
                ' exists. The field itself is overwritten.
                If lreader.imapMessage Then
                    If Me.mailbox_name = "Outbox" Or Me.mailbox_name = "Drafts" Then
                        If Not IO.File.Exists(EmailClientAppSettings.Instance.RootDirectoryPath & Me.mailbox_name & "\" & lreader.emlFileName) Then
                            Me.mailbox_name = "Temporary"
                        End If
                    Else
                        Me.mailbox_name = "Temporary"
                    End If
                End If
                If lreader.ReadAndDecodeBody(EmailClientAppSettings.Instance.RootDirectoryPath & Me.mailbox_name & "\", EmailClientAppSettings.Instance.RootDirectoryPath) = True Then
                    ' The .eml.tmp file is removed before SaveToTempXML runs, so if that save
                    ' fails no temporary form of the message remains.
                    IO.File.Delete(tmpXMLFile)
                    If Not lreader.SaveToTempXML(tempDir) Then
                        Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))
                        Return False
                    End If
                Else
                    Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))
                    Return False
                End If
            Catch m As OutOfMemoryException
                LogEC.LogIt(m.ToString)
                ok = False
                Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.OUT_OF_MEMORY), IntPtr.Zero))
            Catch ex As Exception
                LogEC.LogIt(ex.ToString)
                ok = False
                Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(Microsoft.WindowsCE.Forms.Message.Create(clientWnd, util.UWM_MA_LOCAL_ERROR, New IntPtr(util.eMailClientErrors.OPERATION_FAILED), IntPtr.Zero))
            End Try
        Finally
            ' ok turns False only in the exception handlers. The early Return False paths leave it
            ' True, so in those cases the .eml.tmp file is not deleted.
            If ok = False Then
                If IO.File.Exists(tmpXMLFile) Then
                    IO.File.Delete(tmpXMLFile)
                End If
            End If
        End Try
        Return ok
    End Function


    ''' <summary>
    ''' The text is converted with CInt in SaveAttachment to pick the list index.
    ''' </summary>
    Private partNbr As String = ""
    Private mailbox_name As String = ""

    ''' <summary>
    ''' The UID is turned into a valid file name to build every temporary file path used above.
    ''' </summary>
    Private messageUID As String = ""
    Private crtLocalOperation As util.eLOCALOperations

End Class

Imports System.IO
Imports System.Text
Imports nsoftware.BribeNex
Imports ProntoLib
Imports ProntoLib.PortableClasses


''' <summary>
''' XmlSerializer writes the public read/write properties and public fields of this class and builds
''' instances through the parameterless constructor. Members marked XmlIgnore and the read-only
''' emlFileName and MessageSize are left out, so SaveToTempXML and FromFile round-trip only the
''' rest.
''' </summary>
<CLSCompliant(False)> _
Public Class MailMessage

#Region "Private Properties"
    ''' <summary>
    ''' Private backing fields for the properties below. XmlSerializer never sees them directly,
    ''' only through those properties.
    ''' </summary>
    Private sReplyTo As String
    Private sSender As String
    Private sSubject As String
    Private dDateMsg As DateTime
    Private sFrom As String
    Private sToField As String
    Private sCc As String
    Private sBcc As String
    ''' <summary>
    ''' Holds the length of the .eml on disk once SaveToEml succeeds, and is stored as the database
    ''' Size. It is separate from iMessageSize, which counts body characters and attachment sizes.
    ''' </summary>
    Private iSizeInBytes As Long
    Private bHasAttachments As Boolean
    Private bReplied As Boolean
    Private bForwarded As Boolean
    Private bHeadersOnly As Boolean
    Private bRead As Boolean
    Private sMessageID As String
    Private iFolderID As Integer
    Private iSequenceNumber As Integer
    Private bMarked As Boolean
    ''' <summary>
    ''' A public field, so it is serialized with the message. hasAttachments and the attachment
    ''' methods assume it is not Nothing.
    ''' </summary>
    Public attachmentsList As MailAttachments
    Private sMessageBody As String = ""
    Private bImapMessage As Boolean
    ''' <summary>
    ''' A running total of the body length in characters plus each attachment's SizeInBytes. For
    ''' example, a 5-character body with a 100-byte attachment gives 105. It is kept current by
    ''' MessageBody, AddAttachment and RemoveAttachment, and ReadAndDecodeBody rebuilds it.
    ''' </summary>
    Private iMessageSize As Integer = 0
    ''' <summary>
    ''' Passed to DecodingAndEncodingHelper by ReadAndDecodeBody when the .eml is decoded.
    ''' </summary>
    Private enMessageFormat As util.eMessageFormats = util.eMessageFormats.TXT
    ''' <summary>
    ''' Ends up in the database row's AccountEmailAddress column through sCurrentAccountMailAddress.
    ''' </summary>
    Private currentAccountMailAddress As String = ""
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Every string starts empty, every counter at 0 and the attachment list empty, so
    ''' hasAttachments, MessageBody and the size arithmetic work on a new message.
    ''' </summary>
    Public Sub New()
        sReplyTo = ""
        sSender = ""
        bImapMessage = False
        bMarked = False
        sMessageID = ""
        sSubject = ""
        ' The message date defaults to Clock.LocalTime at construction, and later assignments
        ' overwrite it.
        dDateMsg = Clock.LocalTime
        sFrom = ""
        sToField = ""
        sCc = ""
        sBcc = ""
        iSizeInBytes = 0
        bHasAttachments = False
        bReplied = False
        bForwarded = False
        bHeadersOnly = False
        bRead = False
        iFolderID = 0
        iSequenceNumber = 0
        sMessageBody = ""
        attachmentsList = New MailAttachments()
        bSendMessage = False
    End Sub

    ''' <summary>
    ''' Copies all state except the ID. The copy gets a fresh GUID in its 32-hex-digit "N" form, so
    ''' its emlFileName differs from the source's. When oMessage is Nothing the object keeps only
    ''' its field initializers, which leaves most strings and attachmentsList as Nothing.
    ''' </summary>
    Public Sub New(ByVal oMessage As MailMessage)
        If oMessage Is Nothing Then
            Exit Sub
        End If

        With oMessage
            Me.sReplyTo = .sReplyTo
            Me.sSender = .sSender
            Me.bImapMessage = .bImapMessage
            Me.bMarked = .bMarked
            Me.sMessageID = Guid.NewGuid.ToString("N")
            Me.sSubject = .sSubject
            Me.dDateMsg = .dDateMsg
            Me.sFrom = .sFrom
            Me.sToField = .sToField
            Me.sCc = .sCc
            Me.sBcc = .sBcc
            Me.iSizeInBytes = .iSizeInBytes
            Me.bHasAttachments = .bHasAttachments
            Me.bReplied = .bReplied
            Me.bForwarded = .bForwarded
            Me.bHeadersOnly = .bHeadersOnly
            Me.bRead = .bRead
            Me.iFolderID = .iFolderID
            Me.iSequenceNumber = .iSequenceNumber
            ' The copy gets a list object of its own. When the source list is Nothing, the copy's
            ' list stays Nothing too.
            If .attachmentsList IsNot Nothing Then
                Me.attachmentsList = New MailAttachments()
                Me.attachmentsList.AddRange(.attachmentsList)
            End If
            Me.bSendMessage = .bSendMessage
            Me.sMessageBody = .sMessageBody
            Me.iMessageSize = .iMessageSize
            Me.enMessageFormat = .enMessageFormat
            Me.currentAccountMailAddress = .currentAccountMailAddress
        End With
    End Sub

    ''' <summary>
    ''' XmlIgnore keeps this flag and parentFolder out of the XML snapshot, so after FromFile they
    ''' are back at False and Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public bSendMessage As Boolean = False

    <System.Xml.Serialization.XmlIgnore()> _
    Public parentFolder As MailFolder = Nothing

    ''' <summary>
    ''' Returns the subject, so anything that converts the message to text shows its subject.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return subject
    End Function

#End Region

#Region "Public Properties"
    Public Property replyTo() As [String]
        Get
            Return Me.sReplyTo
        End Get
        Set(ByVal Value As [String])
            Me.sReplyTo = Value
        End Set
    End Property

    Public Property sender() As [String]
        Get
            Return Me.sSender
        End Get
        Set(ByVal Value As [String])
            Me.sSender = Value
        End Set
    End Property

    Public Property subject() As [String]
        Get
            Return Me.sSubject
        End Get
        Set(ByVal Value As [String])
            Me.sSubject = Value
        End Set
    End Property

    Public Property imapMessage() As [Boolean]
        Get
            Return Me.bImapMessage
        End Get
        Set(ByVal Value As [Boolean])
            Me.bImapMessage = Value
        End Set
    End Property

    Public Property marked() As [Boolean]
        Get
            Return Me.bMarked
        End Get
        Set(ByVal Value As [Boolean])
            Me.bMarked = Value
        End Set
    End Property

    Public Property dateMsg() As [DateTime]
        Get
            Return Me.dDateMsg
        End Get
        Set(ByVal Value As [DateTime])
            Me.dDateMsg = Value
        End Set
    End Property

    Public Property from() As [String]
        Get
            Return Me.sFrom
        End Get
        Set(ByVal Value As [String])
            Me.sFrom = Value
        End Set
    End Property

    Public Property toField() As [String]
        Get
            Return Me.sToField
        End Get
        Set(ByVal Value As [String])
            Me.sToField = Value
        End Set
    End Property

    Public Property cc() As [String]
        Get
            Return Me.sCc
        End Get
        Set(ByVal Value As [String])
            Me.sCc = Value
        End Set
    End Property

    Public Property bcc() As [String]
        Get
            Return Me.sBcc
        End Get
        Set(ByVal Value As [String])
            Me.sBcc = Value
        End Set
    End Property

    Public Property sizeInBytes() As Long
        Get
            Return Me.iSizeInBytes
        End Get
        Set(ByVal Value As Long)
            Me.iSizeInBytes = Value
        End Set
    End Property

    ''' <summary>
    ''' True when the stored flag is set or the list holds at least one item. For example, flag
    ''' False with two listed attachments gives True. The setter stores only the flag, so setting
    ''' False cannot hide listed attachments. When the flag is False the list must not be Nothing,
    ''' because AndAlso then evaluates Count.
    ''' </summary>
    Public Property hasAttachments() As [Boolean]
        Get
            If (bHasAttachments = False) AndAlso (attachmentsList.Count <= 0) Then
                Return False
            Else
                Return True
            End If

        End Get
        Set(ByVal Value As [Boolean])
            Me.bHasAttachments = Value
        End Set
    End Property

    Public Property replied() As [Boolean]
        Get
            Return Me.bReplied
        End Get
        Set(ByVal Value As [Boolean])
            Me.bReplied = Value
        End Set
    End Property

    Public Property forwarded() As [Boolean]
        Get
            Return Me.bForwarded
        End Get
        Set(ByVal Value As [Boolean])
            Me.bForwarded = Value
        End Set
    End Property

    Public Property headersOnly() As [Boolean]
        Get
            Return Me.bHeadersOnly
        End Get
        Set(ByVal Value As [Boolean])
            Me.bHeadersOnly = Value
        End Set
    End Property

    Public Property read() As [Boolean]
        Get
            Return Me.bRead
        End Get
        Set(ByVal Value As [Boolean])
            Me.bRead = Value
        End Set
    End Property

    Public Property folderID() As Integer
        Get
            Return Me.iFolderID
        End Get
        Set(ByVal Value As Integer)
            Me.iFolderID = Value
        End Set
    End Property

    Public Property sequenceNumber() As Integer
        Get
            Return Me.iSequenceNumber
        End Get
        Set(ByVal Value As Integer)
            Me.iSequenceNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed from messageID on each read, so changing messageID changes which file SaveToEml,
    ''' SaveToTempXML and the database rows point to. Because it is read-only, it is not serialized.
    ''' </summary>
    Public ReadOnly Property emlFileName() As [String]
        Get
            Return util.ConvertStringToValidFileName(Me.messageID) + ".eml"
        End Get
    End Property

    Public Property messageID() As [String]
        Get
            Return Me.sMessageID
        End Get
        Set(ByVal Value As [String])
            Me.sMessageID = Value
        End Set
    End Property

    Public Property messageFormat() As util.eMessageFormats
        Get
            Return Me.enMessageFormat
        End Get
        Set(ByVal Value As util.eMessageFormats)
            Me.enMessageFormat = Value
        End Set
    End Property

    Public Property sCurrentAccountMailAddress() As String
        Get
            Return Me.currentAccountMailAddress
        End Get
        Set(ByVal Value As String)
            Me.currentAccountMailAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps the old body's length for the new one in iMessageSize. For example, a size
    ''' of 10 with body "abc" becomes 10 - 3 + 5 = 12 after setting "hello". Lengths are counted in
    ''' characters, not encoded bytes. The new value must not be Nothing. Deserialization also goes
    ''' through this setter, so a loaded body adds its length.
    ''' </summary>
    Public Property MessageBody() As String
        Get
            Return Me.sMessageBody
        End Get
        Set(ByVal Value As String)
            If Not sMessageBody = "" Then
                iMessageSize -= sMessageBody.Length
            End If
            sMessageBody = Value
            iMessageSize += sMessageBody.Length
        End Set
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The attachment's size is added to MessageSize before listing it. CInt throws
    ''' OverflowException if SizeInBytes is beyond the Integer range.
    ''' </summary>
    Public Sub AddAttachment(ByVal oAttachment As MailAttachment)
        iMessageSize += CInt(oAttachment.SizeInBytes)
        attachmentsList.Add(oAttachment)
    End Sub

    ''' <summary>
    ''' Mirrors AddAttachment. Pass an attachment that is in the list so MessageSize keeps matching
    ''' the body plus the listed attachments.
    ''' </summary>
    Public Sub RemoveAttachment(ByVal oAttachment As MailAttachment)
        attachmentsList.Remove(oAttachment)
        iMessageSize -= CInt(oAttachment.SizeInBytes)
    End Sub

    Public ReadOnly Property MessageSize() As Integer
        Get
            Return iMessageSize
        End Get
    End Property

    ''' <summary>
    ''' Loads the body and attachments from the path prefix plus the sanitized messageID plus
    ''' ".eml". The prefix is joined as given, so a folder prefix needs its trailing separator.
    ''' Returns False with state untouched when the file is missing, and False on any exception.
    ''' </summary>
    Public Function ReadAndDecodeBody(ByVal folderPathAndPartialFileName As String, ByVal rootDirectory As String) As Boolean
        Try
            Dim fileNameAndPath As String = folderPathAndPartialFileName + util.ConvertStringToValidFileName(messageID) + ".eml"
            If Not System.IO.File.Exists(fileNameAndPath) Then Return False
            ' Cleared before decoding so attachments from an earlier read are not listed twice.
            attachmentsList.Clear()
            Dim success As Boolean = DecodingAndEncodingHelper.DecodeMessageBodyFromFile(fileNameAndPath, messageFormat, attachmentsList, sMessageBody)
            ' Rebuilt from scratch instead of adjusted, because both the body and the list were
            ' replaced. A Nothing body counts as 0, and each attachment's size is then added.
            iMessageSize = If(sMessageBody Is Nothing, 0, sMessageBody.Length)
            For Each attachment As MailAttachment In attachmentsList
                ' Each decoded attachment is tagged with this message's ID.
                attachment.EMLMessageID = messageID
                iMessageSize += CInt(attachment.SizeInBytes)
            Next
            Return success
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Serializes this object as UTF-16 XML to folderPath plus emlFileName plus ".tmp", overwriting
    ''' any existing file. Only an IOException while opening becomes False, and other open errors
    ''' propagate. If serialization fails, the partial file is deleted so FromFile never finds a
    ''' truncated snapshot.
    ''' </summary>
    Public Function SaveToTempXML(ByVal folderPath As String) As Boolean
        Dim s As StreamWriter = Nothing
        Dim tempFile As String = folderPath + emlFileName + ".tmp"
        Try
            s = New StreamWriter(tempFile, False, System.Text.Encoding.Unicode)
        Catch ioe As IOException
            Return False
        End Try

        Try
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(MailMessage))
            x.Serialize(s, Me)
            s.Close()
        Catch ex As Exception
            s.Close()
            If File.Exists(tempFile) Then File.Delete(tempFile)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads the XML written by SaveToTempXML, using the same UTF-16 encoding. Returns Nothing when
    ''' opening throws an IOException or the content does not deserialize.
    ''' </summary>
    Public Shared Function FromFile(ByVal fileName As String) As MailMessage
        Dim sReader As StreamReader = Nothing
        Dim oMessage As MailMessage = Nothing
        Try
            sReader = New StreamReader(fileName, System.Text.Encoding.Unicode)
        Catch ioe As IOException
            Return oMessage
        End Try

        Try
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(MailMessage))

            Dim xmlReader As New Xml.XmlTextReader(sReader)
            ' With no resolver, external DTDs and entities referenced by the file are not fetched
            ' during parsing.
            xmlReader.XmlResolver = Nothing
            oMessage = x.Deserialize(xmlReader)
            xmlReader.Close()
        Catch ex As Exception
            sReader.Close()
            Return oMessage
        End Try
        sReader.Close()
        Return oMessage
    End Function

    ''' <summary>
    ''' Returns 0 on success, otherwise a util.eMailClientErrors value. An exception in the encoder,
    ''' or a failure with corrupted attachments, gives OUT_OF_MEMORY, and any other failure gives
    ''' OPERATION_FAILED. On success sizeInBytes becomes the written file's length.
    ''' </summary>
    Public Function SaveToEml(ByVal folderPath As String) As Integer
        Dim success As Boolean = True
        Dim errorCode As Integer = 0
        Dim attachmentsAreCorrupted As Boolean = False

        Dim fileName As String = folderPath + emlFileName
        Try
            success = DecodingAndEncodingHelper.EncodeMailMessageToFile(Me, folderPath, fileName, attachmentsAreCorrupted)
        Catch
            Return util.eMailClientErrors.OUT_OF_MEMORY
        End Try

        ' When the encoder succeeds but the file length cannot be read, the result is
        ' OPERATION_FAILED even though the .eml was written.
        If success = True Then
            Try
                Dim emlFileInfo As FileInfo = New FileInfo(fileName)
                If emlFileInfo IsNot Nothing Then
                    sizeInBytes = emlFileInfo.Length
                End If
            Catch ex As Exception
                errorCode = util.eMailClientErrors.OPERATION_FAILED
            End Try
        Else
            If attachmentsAreCorrupted = True Then
                errorCode = util.eMailClientErrors.OUT_OF_MEMORY
            Else
                errorCode = util.eMailClientErrors.OPERATION_FAILED
            End If
        End If

        Return errorCode
    End Function

    ''' <summary>
    ''' Reduces each address entry to its display part: the text before the first "&lt;" with
    ''' trailing spaces removed. An entry without "&lt;", or one that starts with it (IndexOf
    ''' returns 0), is returned whole. Neither the array nor any element may be Nothing.
    ''' </summary>
    Public Function GetPersonsNamesFromEmailAddressesFields(ByVal EmailAddressesStrings As String()) As String()
        Dim result As New List(Of String)
        For Each email As String In EmailAddressesStrings
            If email.IndexOf("<") > 0 Then
                result.Add(email.Substring(0, email.IndexOf("<")).TrimEnd())
            Else
                result.Add(email)
            End If
        Next

        Return result.ToArray
    End Function

#End Region


End Class

''' <summary>
''' Each method takes the Mime and Netcode objects to work with. EmlMessageFromXPML resets Mime for
''' every message, so one pair can serve a whole conversion run.
''' </summary>
<CLSCompliant(False)> _
Public Class MailMessagesConverter
    Private progressControl As System.Windows.Forms.Control
    ''' <summary>
    ''' Runtime license string passed to the Mime and Netcode constructors in
    ''' ConvertAllMessagesFromXPMLToEML.
    ''' </summary>
    Public Const sCode As String = "YOUR_BRIBENEX_RUNTIME_LICENSE"

    ''' <summary>
    ''' Builds the complete .eml text: the message's own header lines, then the MIME headers and
    ''' encoded body from LegacyEncodeBody. Address and subject values are passed through
    ''' DecodingAndEncodingHelper before being written. The CC and BCC lines appear even when they
    ''' are empty.
    ''' </summary>
    Public Function EncodeLegacyMailMessage(ByVal oMailMessage As LegacyMailMessage, ByVal RootDirPath As String, ByVal oMime As Mime, ByVal oNetCode As Netcode) As String
        Dim bodyParts As String()
        Dim messageBuilder As New StringBuilder()
        messageBuilder.AppendLine("Message-ID: " + oMailMessage.sMessageUID)
        ' Invariant culture keeps day and month abbreviations in English whatever the device
        ' culture. The pattern ends in a space, so the util.BiasAsHMString text follows directly
        ' after the time.
        messageBuilder.AppendLine("Date: " + oMailMessage.oMessageDate.ToString("ddd, dd MMM yyyy HH':'mm':'ss ", System.Globalization.CultureInfo.InvariantCulture) + util.BiasAsHMString(oMailMessage.oMessageDate))
        messageBuilder.AppendLine("From: " + DecodingAndEncodingHelper.EncodeEmailAddresses(oMailMessage.sMessageFrom))
        messageBuilder.AppendLine("To: " + DecodingAndEncodingHelper.EncodeEmailAddresses(oMailMessage.sMessageTo))
        messageBuilder.AppendLine("CC: " + DecodingAndEncodingHelper.EncodeEmailAddresses(oMailMessage.sCC))
        messageBuilder.AppendLine("BCC: " + DecodingAndEncodingHelper.EncodeEmailAddresses(oMailMessage.sBCC))
        messageBuilder.AppendLine("Subject: " + DecodingAndEncodingHelper.EncodeSingleText(oMailMessage.sMessageSubject))
        messageBuilder.AppendLine("X-Mailer: Pronto Email Client 3.3")
        bodyParts = LegacyEncodeBody(oMailMessage.sMessageBody, oMailMessage.AttachmentsList, RootDirPath, oMime, oNetCode)
        ' If MIME encoding fails, Nothing is returned so no headers-only message is written.
        If bodyParts Is Nothing Then
            Return Nothing
        End If
        messageBuilder.Append(bodyParts(0))
        messageBuilder.Append(bodyParts(1))
        Return messageBuilder.ToString()
    End Function

    ''' <summary>
    ''' Fills oMime with one text part plus one part per attachment, then encodes them and returns
    ''' {headers, body}, or Nothing if encoding throws. Part index i of 1 or more maps to list item
    ''' i-1, so two attachments give PartCount 3 with parts 1 and 2.
    ''' </summary>
    Public Function LegacyEncodeBody(ByVal Body As String, ByVal oAttachments As List(Of LegacyMailAttachment), ByVal RootFolder As String, ByRef oMime As Mime, ByVal oNetCode As Netcode) As String()
        Dim result(1) As String
        oMime.PartCount = 1
        If oAttachments IsNot Nothing AndAlso oAttachments.Count > 0 Then
            oMime.PartCount += oAttachments.Count
        End If
        ' A fresh GUID boundary for each message makes it unlikely that the separator appears
        ' inside any part's content.
        oMime.Boundary = Guid.NewGuid().ToString()
        ' The body is stored as UTF-8 bytes to match the charset=utf-8 attribute below.
        ' Quoted-printable keeps the encoded text within 7-bit ASCII.
        oMime.PartDecodedStringB(0) = Encoding.UTF8.GetBytes(Body)
        oMime.PartEncoding(0) = MimePartEncodings.peQuotedPrintable
        oMime.PartContentType(0) = "text/plain"
        oMime.PartContentTypeAttr(0) = "charset=utf-8"
        Dim partIndex As Integer
        If oAttachments IsNot Nothing AndAlso oAttachments.Count > 0 Then
            For partIndex = 1 To oAttachments.Count
                ' Attachment content is read from its temp file under RootFolder\Attachments, so
                ' that folder must still exist when EncodeToString runs. RootFolder needs a
                ' trailing separator.
                oMime.PartDecodedFile(partIndex) = RootFolder + "Attachments\" + oAttachments(partIndex - 1).TempFileName
                oMime.PartEncoding(partIndex) = MimePartEncodings.peBase64
                oMime.PartContentDisposition(partIndex) = "attachment"
                ' The real file name goes through EncodeSingleText in both the filename and name
                ' attributes, so non-ASCII names become encoded words inside the quotes.
                oMime.PartContentDispositionAttr(partIndex) = "filename=""" + EncodeSingleText(oAttachments(partIndex - 1).RealFileName, oNetCode) + """"
                oMime.PartContentType(partIndex) = DecodingAndEncodingHelper.GetContentTypeFromFileName(oAttachments(partIndex - 1).RealFileName)
                oMime.PartContentTypeAttr(partIndex) = "name=""" + EncodeSingleText(oAttachments(partIndex - 1).RealFileName, oNetCode) + """"
            Next
        End If
        ' Only the encode step is guarded, so errors while setting the parts above propagate to
        ' the caller.
        Try
            oMime.EncodeToString()
            result(0) = oMime.MessageHeaders
            result(1) = oMime.Message
        Catch ex As Exception
            Return Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Produces header text as space-separated encoded words of the form =?utf-8?Q?...?=, one per
    ''' chunk from EncodeUTF8TextToQuotedPrintable. In VB, Nothing compares equal to "", so Nothing
    ''' also returns an empty string.
    ''' </summary>
    Public Function EncodeSingleText(ByVal sText As String, ByVal oNetCode As Netcode) As String
        If sText = "" Then
            Return ""
        End If
        Dim encodedParts As String()
        Dim charsetName As String
        Dim formatString As String = "=?{0}?{1}?{2}?="
        Dim result As String = ""
        charsetName = Encoding.UTF8.WebName
        encodedParts = EncodeUTF8TextToQuotedPrintable(sText, oNetCode)
        For Each part As String In encodedParts
            ' The order matters. Literal underscores and question marks are escaped before spaces
            ' become "_", because in Q encoding "_" stands for a space and "?" closes the word.
            ' With quoted-printable leaving these characters literal, "a_b c?" becomes
            ' "a=5Fb_c=3F".
            part = part.Replace("_", "=5F")
            part = part.Replace("?", "=3F")
            part = part.Replace(" "c, "_"c)
            If result = "" Then
                result = String.Format(formatString, charsetName, "Q", part)
            Else
                result = result + " " + String.Format(formatString, charsetName, "Q", part)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Splits the text into chunks and quoted-printable encodes each one with oNetCode, counting
    ''' UTF-8 bytes per UTF-16 character. For example, 25 ASCII characters close a chunk after the
    ''' 19th (19 * 3 = 57 &gt; 54), and the last 6 form the final chunk. With 2-byte characters, a
    ''' chunk closes after the 10th (60 &gt; 54).
    ''' </summary>
    Private Function EncodeUTF8TextToQuotedPrintable(ByVal sText As String, ByVal oNetCode As Netcode) As String()
        Dim charBytes As Byte()
        Dim result As List(Of String)
        Dim chunk As String
        Dim chunkByteCount As Integer = 0
        Dim index As Integer = 0
        chunk = ""
        result = New List(Of String)
        Dim chunkBytes As Byte()
        Dim encodedData As String
        For index = 0 To sText.Length - 1
            charBytes = Encoding.UTF8.GetBytes(CStr(sText(index)))
            chunk += CStr(sText(index))
            chunkByteCount += charBytes.Length
            ' Each byte may become three characters ("=XX"). A chunk closes once past 18 bytes
            ' (57 > 54); one character adds at most 3 bytes, so a chunk stays within 21 bytes
            ' (63), and with "=?utf-8?Q?" and "?=" within 75. The last character always closes
            ' the final chunk.
            If chunkByteCount * 3 > 54 Or index = sText.Length - 1 Then
                chunkBytes = Encoding.UTF8.GetBytes(chunk.ToString())
                oNetCode.DecodedData = Encoding.Default.GetString(chunkBytes, 0, chunkBytes.Length)
                ' The format is set again before every encode, so the shared Netcode object always
                ' encodes quoted-printable here.
                oNetCode.Format = NetcodeFormats.fmtQP
                oNetCode.EncodeToString()
                encodedData = oNetCode.EncodedData
                ' A trailing "=" is a quoted-printable soft line break. It is dropped so the
                ' encoded word ends cleanly before its "?=" closer.
                If encodedData.EndsWith("=") Then
                    encodedData = encodedData.Remove(encodedData.LastIndexOf("="c), 1)
                End If
                result.Add(encodedData)
                chunk = ""
                chunkByteCount = 0
            End If
        Next
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' Converts one .xpml file into an .eml and returns a MailMessage describing it. Returns
    ''' Nothing when the source is missing or unreadable, the target cannot be created, or encoding
    ''' fails. Without a target path, the .eml is placed beside the source and named from the
    ''' sanitized UID. That name equals the returned message's emlFileName, because messageID is set
    ''' to the same UID.
    ''' </summary>
    Public Function EmlMessageFromXPML(ByVal mailMessageFileNameAndPath As String, ByVal emlMailMessageFileNameAndPath As String, ByVal RootPath As String, ByVal oMime As Mime, ByVal oNetCode As Netcode) As MailMessage
        ' Clears parts and settings left by the previous message, because the caller reuses one
        ' Mime object for every file.
        oMime.ResetData()
        Dim encodedMessage As String
        Dim writer As StreamWriter
        Dim legacyMessage As LegacyMailMessage
        Dim result As New MailMessage()
        If Not File.Exists(mailMessageFileNameAndPath) Then
            Return Nothing
        End If
        ' Length is read near the end, while the source still exists, because the caller deletes
        ' it only after this method returns.
        Dim xpmlFileInfo As New FileInfo(mailMessageFileNameAndPath)
        legacyMessage = LegacyMailMessage.FromFile(mailMessageFileNameAndPath, False)
        If legacyMessage Is Nothing Then
            Return Nothing
        End If
        writer = Nothing
        Try
            If emlMailMessageFileNameAndPath Is Nothing Then
                emlMailMessageFileNameAndPath = mailMessageFileNameAndPath.Substring(0, mailMessageFileNameAndPath.LastIndexOf("\") + 1) + util.ConvertStringToValidFileName(legacyMessage.sMessageUID) + ".eml"
            End If
            ' CreateText overwrites an existing file with the same name.
            writer = File.CreateText(emlMailMessageFileNameAndPath)
        Catch ex As Exception
            Return Nothing
        End Try
        If writer Is Nothing Then
            Return Nothing
        End If
        encodedMessage = EncodeLegacyMailMessage(legacyMessage, RootPath, oMime, oNetCode)
        If String.IsNullOrEmpty(encodedMessage) Then
            writer.Close()
            Return Nothing
        End If
        writer.Write(encodedMessage)
        writer.Close()
        ' Only header fields and flags are copied. The attachment list stays empty and the flag
        ' False, so hasAttachments reads False, and folderID stays 0 until the caller sets it.
        With result
            .subject = legacyMessage.sMessageSubject
            .dateMsg = legacyMessage.oMessageDate
            .from = legacyMessage.sMessageFrom
            .toField = legacyMessage.sMessageTo
            .cc = legacyMessage.sCC
            .bcc = legacyMessage.sBCC
            ' Records the source .xpml's length, not the new .eml's.
            .sizeInBytes = xpmlFileInfo.Length
            .replied = legacyMessage.bReplyed
            .forwarded = legacyMessage.bForwarded
            .headersOnly = legacyMessage.bHeadersOnly
            .read = legacyMessage.bRead
            .messageID = legacyMessage.sMessageUID
            .sCurrentAccountMailAddress = legacyMessage.sCurrentAccountMailAddress
        End With
        Return result
    End Function

    ''' <summary>
    ''' Converts every .xpml file in each local folder under rootPath and posts to wHnd:
    ''' CONVERSION_STARTED, then CONVERSION_PROGRESS with converted and total after each success,
    ''' then CONVERSION_COMPLETED with converted and failed. Every element of localFolders must be a
    ''' LocalMailFolder because the loop casts to it, and rootPath needs a trailing separator. The
    ''' function returns True whatever happens, so failures show only in the counts.
    ''' </summary>
    Public Function ConvertAllMessagesFromXPMLToEML(ByVal localFolders As List(Of MailFolder), ByVal rootPath As String, ByVal wHnd As IntPtr) As Boolean
        Dim convertedCount, failedCount, totalCount As Integer
        Dim msg As New Microsoft.WindowsCE.Forms.Message()
        msg.HWnd = wHnd
        msg.Msg = util.UWM_MC_CONVERSION_STARTED
        Dim oMime As Mime
        Dim oNetCode As Netcode
        Dim files As String()
        Dim convertedMessage As MailMessage
        Dim attachmentFiles As String()
        msg.WParam = New IntPtr(0)
        ' PostMessage queues the notice and returns at once, so the same msg structure can be
        ' refilled for later notices.
        Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(msg)
        failedCount = 0
        oMime = New Mime(sCode)
        oNetCode = New Netcode(sCode)
        totalCount = 0
        convertedCount = 0
        ' A first pass counts all files so every progress notice carries the full total. For
        ' example, 10 files with 2 failures end at progress 8 of 10 and completion counts 8 and 2.
        For Each folder As LocalMailFolder In localFolders
            ' Each folder's directory is rootPath joined with the folder name, and only *.xpml
            ' files are picked up.
            files = Directory.GetFiles(rootPath & folder.name, "*.xpml")
            If files.Count() > 0 Then
                totalCount += files.Count()
            End If
        Next
        For Each folder As LocalMailFolder In localFolders
            files = Directory.GetFiles(rootPath & folder.name, "*.xpml")
            If files.Count() > 0 Then
                For Each xpmlFile As String In files
                    convertedMessage = Nothing
                    convertedMessage = EmlMessageFromXPML(xpmlFile, Nothing, rootPath, oMime, oNetCode)
                    Try
                        ' The source is deleted only when conversion succeeded, so a failed
                        ' message is kept for a later run. Deletion errors are ignored.
                        If convertedMessage IsNot Nothing Then File.Delete(xpmlFile)
                    Catch ex As Exception
                    End Try
                    If convertedMessage IsNot Nothing Then
                        convertedCount += 1
                    Else
                        failedCount += 1
                        Continue For
                    End If
                    ' GetLocalFolderIDFromName returns 0 when the name does not match exactly one
                    ' local folder row.
                    convertedMessage.folderID = PECDBHandler.Instance.GetLocalFolderIDFromName(folder.name)
                    ' True defers the database write, so new rows collect in the dataset and are
                    ' written once after the loop. A UID already present goes through
                    ' UpdateMessageData instead and is written immediately.
                    PECDBHandler.Instance.AddMessageToDatabase(convertedMessage, True)
                    msg.HWnd = wHnd
                    msg.Msg = util.UWM_MC_CONVERSION_PROGRESS
                    msg.WParam = New IntPtr(convertedCount)
                    msg.LParam = New IntPtr(totalCount)
                    Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(msg)
                Next
            End If
        Next
        PECDBHandler.Instance.UpdateDBMessageInfoEntries()
        ' The attachments folder is removed only after all messages are encoded, since
        ' encoding reads attachment files from it; a failed message still needs it. Errors
        ' here are ignored.
        If failedCount = 0 AndAlso Directory.Exists(rootPath & "Attachments") Then
            attachmentFiles = Directory.GetFiles(rootPath & "Attachments")
            Try
                For Each attachmentFile As String In attachmentFiles
                    File.Delete(attachmentFile)
                Next
                Directory.Delete(rootPath & "Attachments")
            Catch ex As Exception
            End Try
        End If
        msg.HWnd = wHnd
        msg.Msg = util.UWM_MC_CONVERSION_COMPLETED
        msg.WParam = New IntPtr(convertedCount)
        msg.LParam = New IntPtr(failedCount)
        Microsoft.WindowsCE.Forms.MessageWindow.PostMessage(msg)
        Return True
    End Function
End Class

' Defines the XML form of a stored message and its attachments. XmlSerializer writes
' LegacyMailMessage under a MailMessage root, with attachments nested as MailAttachment items.
' FromFile loads a whole saved message, while ReadBody copies only the body text from a saved file
' into an existing object. The body setter and the attachment methods keep a running size in
' iMessageSize, and that size is saved too. It should change only through those members so that it
' stays consistent.
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Represents an email attachment
''' </summary>
Public Class LegacyMailAttachment
    Private AttachmentTempName As String
    Private AttachmentRealName As String
    ''' <summary>
    ''' This is kept as text, but AddAttachment and RemoveAttachment convert it with CInt, which
    ''' throws on non-numeric text. It must therefore hold a whole number before either method is
    ''' called.
    ''' </summary>
    Private AttachmentSizeInBytes As String

    ''' <summary>
    ''' XmlSerializer uses this parameterless constructor for each MailAttachment item it reads.
    ''' </summary>
    Public Sub New()
        AttachmentTempName = ""
        AttachmentRealName = ""
        AttachmentSizeInBytes = ""

        AttachmentTempName = ""
        AttachmentRealName = ""
        AttachmentSizeInBytes = ""
    End Sub

    Public Sub New(ByVal sTempFileName As String, ByVal sRealFileName As String, ByVal sSizeInKB As String)
        AttachmentTempName = ""
        AttachmentRealName = ""
        AttachmentSizeInBytes = ""

        AttachmentTempName = sTempFileName
        AttachmentRealName = sRealFileName
        AttachmentSizeInBytes = sSizeInKB
    End Sub

    Public Property TempFileName() As String
        Get
            Return AttachmentTempName
        End Get
        Set(ByVal Value As String)
            AttachmentTempName = Value
        End Set
    End Property

    Public Property RealFileName() As String
        Get
            Return AttachmentRealName
        End Get
        Set(ByVal Value As String)
            AttachmentRealName = Value
        End Set
    End Property

    Public Property SizeInBytes() As String
        Get
            Return AttachmentSizeInBytes
        End Get
        Set(ByVal Value As String)
            AttachmentSizeInBytes = Value
        End Set
    End Property

End Class

''' <summary>
''' Represents an email message
''' </summary>
<CLSCompliant(False)>
<XmlRootAttribute("MailMessage")>
Public Class LegacyMailMessage

    Public bRead As Boolean
    Public bReplyed As Boolean
    Public bForwarded As Boolean
    Public bSent As Boolean = False
    ''' <summary>
    ''' Written as an Attachments element holding one MailAttachment element per entry.
    ''' </summary>
    <XmlArrayAttribute("Attachments"), XmlArrayItemAttribute("MailAttachment", GetType(LegacyMailAttachment))> Public AttachmentsList As List(Of LegacyMailAttachment)
    ''' <summary>
    ''' XmlIgnore members are not saved, so after FromFile they hold their defaults: False here and
    ''' 0 for iSequenceNumber.
    ''' </summary>
    <XmlIgnore()> Public bPreviewMode As Boolean = False
    <XmlIgnore()> Public bMarked As Boolean = False

    Public eMessageFormat As util.eMessageFormats
    Public sCharset As String

    Public bImapMessage As Boolean
    Public bIncompleteMessage As Boolean

    Public sMessageFileName As String = ""
    Public sMessageUID As String = ""

    <XmlIgnore()>
    Public iSequenceNumber As Integer = 0

    Public sCurrentAccountMailAddress As String

    Public sMessageHeaders As String = ""
    Public sMessageBody As String = ""
    Public bHeadersOnly As Boolean = False

    Public oMessageDate As Date
    Public sMessageSubject As String = ""
    Public iMessageNumber As Integer = 0
    Public iMessageSize As Integer = 0
    Public sMessageFrom As String = ""
    Public sMessageTo As String = ""
    Public sCC As String = ""
    Public sBCC As String = ""
    Public sReplyTo As String = ""
    Public sDeliveryNotificationTo As String = ""
    Public eImportance As nsoftware.BribeNex.SmtpImportances = nsoftware.BribeNex.SmtpImportances.miUnspecified
    Public sReadReceiptTo As String = ""
    Public eSensitivity As nsoftware.BribeNex.SmtpSensitivities = nsoftware.BribeNex.SmtpSensitivities.esUnspecified

    Public Overrides Function ToString() As String
        Return sMessageSubject
    End Function

    Public Sub New()
        bRead = False
        bReplyed = False
        bForwarded = False
        bHeadersOnly = False
        bImapMessage = False
        bIncompleteMessage = False

        eMessageFormat = util.eMessageFormats.TXT

        ' XmlSerializer also runs this constructor, so both new and loaded messages start with a
        ' list for AddAttachment to add to.
        AttachmentsList = New List(Of LegacyMailAttachment)()
    End Sub

    ''' <summary>
    ''' IMAP messages get a name built from the UID part of sMessageUID plus ".eml". Other messages
    ''' use the stored sMessageFileName.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property MessageFileName() As String
        Get
            Dim sTempString As String = ""
            If bImapMessage = True Then
                sTempString = util.LegacyExtractTheUIDPartFromNetUID(sMessageUID) & ".eml"
            Else
                sTempString = sMessageFileName
            End If
            Return sTempString
        End Get
    End Property

    ''' <summary>
    ''' The setter keeps iMessageSize in step, counting characters. For example, size 100 with a
    ''' 20-character body becomes 100 - 20 + 50 = 130 when a 50-character body is set. The value
    ''' must not be Nothing, because its Length is read. Loading fills sMessageBody directly, so it
    ''' leaves the saved size unchanged.
    ''' </summary>
    <XmlIgnore()> Public Property MessageBody() As String
        Get
            Return sMessageBody
        End Get
        Set(ByVal Value As String)
            If sMessageBody <> "" Then
                iMessageSize -= sMessageBody.Length
            End If
            sMessageBody = Value
            iMessageSize += sMessageBody.Length
        End Set
    End Property


    ''' <summary>
    ''' The attachment's SizeInBytes text is added to the same counter that holds body characters.
    ''' </summary>
    Public Sub AddAttachment(ByVal oAttachment As LegacyMailAttachment)
        iMessageSize += CInt(oAttachment.SizeInBytes)
        AttachmentsList.Add(oAttachment)
    End Sub

    ''' <summary>
    ''' The size is subtracted whether or not Remove found the attachment, so pass only one that was
    ''' added.
    ''' </summary>
    Public Sub RemoveAttachment(ByVal oAttachment As LegacyMailAttachment)
        AttachmentsList.Remove(oAttachment)
        iMessageSize -= CInt(oAttachment.SizeInBytes)
    End Sub

    Public ReadOnly Property MessageSize() As Integer
        Get
            Return iMessageSize
        End Get
    End Property

    ''' <summary>
    ''' Reads nodes until the first element named sMessageBody, then sets its text through
    ''' MessageBody so the size counter is updated. If that element is absent, the body stays
    ''' unchanged. Any exception is swallowed, and Finally closes the reader.
    ''' </summary>
    Public Sub ReadBody(ByVal Folderpath As String)
        Dim oXmlTextReader As XmlTextReader = Nothing
        Try
            Dim TempFileName As String = (Folderpath & "\" & sMessageFileName)
            oXmlTextReader = New XmlTextReader(TempFileName)
            ' No external resources such as DTDs are resolved while reading.
            oXmlTextReader.XmlResolver = Nothing
            While oXmlTextReader.Read()
                If oXmlTextReader.Name = "sMessageBody" Then
                    MessageBody = oXmlTextReader.ReadString()
                    bPreviewMode = False
                    Exit While
                End If
            End While
        Catch ex As Exception
        Finally
            If oXmlTextReader IsNot Nothing Then oXmlTextReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads an xml file with informations about a Legacy saved as xml file email message from the disk
    ''' </summary>
    ''' <param name="FileName">The xml file name to be loaded</param>
    ''' <returns>Returns LegacyMailMessage loaded from the disk</returns>
    Public Shared Function FromFile(ByVal FileName As String, Optional ByVal bKeepTheBody As Boolean = False) As LegacyMailMessage
        Dim oMsg As LegacyMailMessage = Nothing
        Dim sFileStream As Stream = Nothing
        Try
            sFileStream = File.Open(FileName, FileMode.Open, FileAccess.ReadWrite)
        Catch ex As IOException
            Return oMsg
        Catch ex As UnauthorizedAccessException
            Return oMsg
        End Try

        Try
            Dim oMessageSerializer As New XmlSerializer(GetType(LegacyMailMessage))
            Dim oXmlTextReader As New XmlTextReader(sFileStream)
            oXmlTextReader.XmlResolver = Nothing

            oMsg = TryCast(oMessageSerializer.Deserialize(oXmlTextReader), LegacyMailMessage)
            oMsg.bPreviewMode = False
            oXmlTextReader.Close()
        Catch ex As Exception
            sFileStream.Close()
            Return oMsg
        End Try

        sFileStream.Close()
        Return oMsg
    End Function

    ''' <summary>
    ''' Returns from an array of MailAddresses objects the Users realname
    ''' </summary>
    ''' <param name="EmailAddressesStrings">Array of MailAddresses objects to examined filed (ex: oMessage.sMessageTo.Split(";"))</param>
    ''' <returns>Returns string array</returns>
    Public Function GetPersonsNamesFromEmailAddressesFields(ByVal EmailAddressesStrings() As String) As String()
        ' For "Name <addr>", the text before "<" without trailing spaces is returned, giving
        ' "Name". Entries without "<", or starting with it, are returned unchanged.
        Dim slist As New List(Of String)
        For Each sString As String In EmailAddressesStrings
            If sString.IndexOf("<") > 0 Then
                slist.Add(sString.Substring(0, sString.IndexOf("<")).TrimEnd())
            Else
                slist.Add(sString)
            End If
        Next
        Return slist.ToArray()
    End Function
End Class

' Saves and loads IMAP folder and message details as XML files through XmlSerializer.
' ImapFoldersXML holds per-folder entries, while ImapMessagesInFolderXML holds one folder's
' message entries and handles its own XML so the account UID and folder name travel as root
' attributes. Each Save overwrites its file and returns False only on an IOException when opening
' it. Each FromFile returns an empty list, never Nothing, when the file is missing or cannot be
' deserialized.
Option Explicit On
Option Strict On
Imports Evvelio.Net.Mail.Imap
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Collections.Generic

''' <summary>
''' Keeps infos about an IMAPFolder that should be kept on the disk
''' </summary>
Public Class ImapFoldersXML
    Inherits List(Of IMAPFolderXMLEntry)

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create the list while reading.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' FileMode.Create truncates an existing file, so a save replaces the old content. An exception
    ''' while serializing is not caught here; it reaches the caller after Finally closes the stream.
    ''' </summary>
    Public Function Save(ByVal sXmlFile As String) As Boolean
        Dim xmlStream As Stream = Nothing
        Try
            xmlStream = File.Open(sXmlFile, FileMode.Create, FileAccess.ReadWrite)
        Catch ex As IOException
            Return False
        End Try

        Dim xmlSerializer As New XmlSerializer(GetType(ImapFoldersXML))
        Try
            xmlSerializer.Serialize(xmlStream, Me)
        Finally
            xmlStream.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' A missing file raises FileNotFoundException, which is an IOException, so callers get an
    ''' empty list and cannot tell a missing file from a saved empty one.
    ''' </summary>
    Public Shared Function FromFile(ByVal sXmlFile As String) As ImapFoldersXML
        Dim oImapFolderInfo As New ImapFoldersXML
        Dim xmlStream As Stream = Nothing
        Try
            xmlStream = File.Open(sXmlFile, FileMode.Open, FileAccess.Read)
        Catch ex As IOException
            Return oImapFolderInfo
        End Try

        Try
            Dim xmlSerializer As New XmlSerializer(GetType(ImapFoldersXML))
            oImapFolderInfo = TryCast(xmlSerializer.Deserialize(xmlStream), ImapFoldersXML)
        Catch ex As Exception
            xmlStream.Close()
            Return oImapFolderInfo
        End Try
        xmlStream.Close()
        Return oImapFolderInfo
    End Function

End Class

Public Class IMAPFolderXMLEntry
    Public FolderName As String = ""
    Public FriendlyFolderName As String = ""
    Public AccountUID As String = ""
    Public iNumberOfMessagesOnServer As Integer = 0
    Public iNumberOfRecentMessagesOnServer As Integer = 0
    Public HierarchySeparator As Char = "/"c 
End Class

''' <summary>
''' Keeps infos about the messages of an IMAP folder that should be kept on the disk. XmlSerializer
''' writes only the items of a list class, so ReadXml and WriteXml keep the account and folder as
''' attributes of the root; the root keeps its name, so files saved before still load.
''' </summary>
<CLSCompliant(False)>
<XmlRoot("ArrayOfIMAPMessageEntry")>
Public Class ImapMessagesInFolderXML
    Inherits List(Of IMAPMessageEntry)
    Implements IXmlSerializable

    Public AccountUID As String = ""
    Public FolderName As String

    Public Function Save(ByVal sXmlFile As String) As Boolean
        Dim xmlStream As Stream = Nothing
        Try
            xmlStream = File.Open(sXmlFile, FileMode.Create, FileAccess.ReadWrite)
        Catch ex As IOException
            Return False
        End Try

        Dim xmlSerializer As New XmlSerializer(GetType(ImapMessagesInFolderXML))
        Try
            xmlSerializer.Serialize(xmlStream, Me)
        Finally
            xmlStream.Close()
        End Try
        Return True
    End Function

    Public Shared Function FromFile(ByVal sXmlFile As String) As ImapMessagesInFolderXML
        Dim oImapMessagesInfo As New ImapMessagesInFolderXML
        Dim xmlStream As Stream = Nothing
        Try
            xmlStream = File.Open(sXmlFile, FileMode.Open, FileAccess.Read)
        Catch ex As IOException
            Return oImapMessagesInfo
        End Try

        Try
            Dim xmlSerializer As New XmlSerializer(GetType(ImapMessagesInFolderXML))
            oImapMessagesInfo = TryCast(xmlSerializer.Deserialize(xmlStream), ImapMessagesInFolderXML)
        Catch ex As Exception
            xmlStream.Close()
            Return oImapMessagesInfo
        End Try
        xmlStream.Close()
        Return oImapMessagesInfo
    End Function

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        ' The attributes are read while the reader still sits on the root start tag. A missing
        ' AccountUID becomes "", but a missing FolderName stays Nothing, which mirrors WriteXml
        ' leaving that attribute out.
        AccountUID = If(reader.GetAttribute("AccountUID"), "")
        FolderName = reader.GetAttribute("FolderName")
        ' This is captured before ReadStartElement moves past the root. A self-closing root has no
        ' end tag, so the early return keeps ReadEndElement from running on it.
        Dim bEmpty As Boolean = reader.IsEmptyElement
        reader.ReadStartElement()
        If bEmpty Then Return
        Dim xmlSerializer As New XmlSerializer(GetType(IMAPMessageEntry))
        ' MoveToContent skips whitespace between entries, and each child element goes to a
        ' serializer that expects elements named after IMAPMessageEntry. The loop ends at the
        ' root's end tag, which ReadEndElement consumes so the outer reader continues after it.
        Do While reader.MoveToContent() = XmlNodeType.Element
            Add(CType(xmlSerializer.Deserialize(reader), IMAPMessageEntry))
        Loop
        reader.ReadEndElement()
    End Sub

    ''' <summary>
    ''' XmlSerializer has already written the root start tag when it calls this, so the attributes
    ''' must come before any entry element.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteAttributeString("AccountUID", AccountUID)
        If FolderName IsNot Nothing Then writer.WriteAttributeString("FolderName", FolderName)
        Dim xmlSerializer As New XmlSerializer(GetType(IMAPMessageEntry))
        For Each entry As IMAPMessageEntry In Me
            xmlSerializer.Serialize(writer, entry)
        Next
    End Sub

End Class

<CLSCompliant(False)>
Public Class IMAPMessageEntry
    Public sMessageHeaders As String = ""
    Public eMessageFormat As util.eMessageFormats = util.eMessageFormats.TXT
    Public sMessageUID As String = ""
    Public sMessageFlags As String = ""
    Public sCurrentAccountMailAddress As String = ""
    Public oMessageDate As Date
    Public sEncodedMessageSubject As String = ""
    Public iMessageNumber As Integer = 0
    Public iMessageSize As Integer = 0
    Public sEncodedMessageFrom As String = ""
    Public sEncodedMessageTo As String = ""
    Public sEncodedCC As String = ""
    Public sEncodedBCC As String = ""
    Public sEncodedReplyTo As String = ""
    Public sEncodedDeliveryNotificationTo As String = ""
    Public sReadReceiptTo As String = ""
End Class

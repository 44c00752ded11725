' Holds a mail message's attachment entries as a list that XmlSerializer reads from and writes to
' a file, and totals their sizes. Each MailAttachment keeps its size as a string, so the totals
' and the display parse it and treat values that cannot be parsed as zero.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class MailAttachments
    Inherits List(Of MailAttachment)

    ''' <summary>
    ''' Returns Nothing when the file is missing, cannot be opened, or does not deserialize to a
    ''' MailAttachments list. The file is opened for read only.
    ''' </summary>
    Public Shared Function AttachmentsListFromFile(ByVal attachmentsListFileWithPath As String) As MailAttachments
        ' Reads an XML file into a MailAttachments object.
        Dim message As MailAttachments
        Dim strm As Stream = Nothing
        Try
            If Not (File.Exists(attachmentsListFileWithPath)) Then
                Return Nothing
            End If
            ' Only IOException is caught here; any other exception from File.Open reaches the
            ' caller.
            strm = File.Open(attachmentsListFileWithPath, FileMode.Open, FileAccess.Read)
        Catch ex As System.IO.IOException
            Return Nothing
        End Try

        Try
            Dim x As XmlSerializer = New XmlSerializer(GetType(MailAttachments))
            message = TryCast(x.Deserialize(strm), MailAttachments)
        Catch ex As Exception
            ' The stream is closed on both the error path and the success path before returning.
            strm.Close()
            Return Nothing
        End Try

        strm.Close()
        Return message
    End Function

    Public Function SaveAttachmentsList(ByVal attachmentsListFileWithPath As String) As Boolean
        ' Writes an object instance to an XML file.
        Dim strm As Stream = Nothing
        Try
            ' FileMode.Create overwrites an existing file. An IOException on open gives False, but
            ' an exception from Serialize reaches the caller after Finally has closed the stream.
            strm = File.Open(attachmentsListFileWithPath, FileMode.Create, FileAccess.ReadWrite)
        Catch ex As System.IO.IOException
            Return False
        End Try

        ' Construct an XmlSerializer for the MailAttachments class.
        Dim x As New XmlSerializer(GetType(MailAttachments))
        ' Serialize this instance of the MailAttachments class.
        Try
            x.Serialize(strm, Me)
        Finally
            strm.Close()
        End Try
        Return True
    End Function

    Public Function GetAllAttachmentsSizeInBytes() As Long
        Dim size As Long = 0
        If Me.Count <= 0 Then Return size
        For Each item As MailAttachment In Me
            Try
                ' Entries whose size string is empty or not a whole number are skipped, so sizes
                ' "100", "abc" and "200" total 300.
                size += Convert.ToInt64(item.SizeInBytes)
            Catch ex As Exception
            End Try
        Next
        Return size
    End Function

    Public Function GetAllAttachmentsSizeInMegaBytes() As Double
        ' The byte total is divided by util.ONE_MB_IN_BYTES and rounded to two decimal places.
        Return Math.Round(GetAllAttachmentsSizeInBytes() / util.ONE_MB_IN_BYTES, 2)
    End Function

End Class

''' <summary>
''' Describes one attachment file and the .eml message it belongs to; XmlSerializer uses the public
''' parameterless constructor and the read/write properties to save and load it.
''' </summary>
Public Class MailAttachment
    ''' <summary>
    ''' Every field starts as an empty string, so an attachment loaded without a size element has
    ''' SizeInBytes "" and counts as 0.
    ''' </summary>
    Private sFileName As String = ""
    Private sFilePath As String = ""
    Private sSizeInBytes As String = ""
    Private sEMLFileName As String = ""
    Private sEMLFolderName As String = ""
    Private sEMLMessageID As String = ""

    Public Sub New()
        Me.sFileName = ""
        Me.sFilePath = ""
        Me.sSizeInBytes = ""
        Me.sEMLFileName = ""
        Me.sEMLFolderName = ""
        Me.sEMLMessageID = ""
    End Sub

    ''' <summary>
    ''' The sizeInKB argument is stored unchanged as SizeInBytes, and both the list totals and
    ''' ToString read it as a count of bytes.
    ''' </summary>
    Public Sub New(ByVal emlFileName As String, ByVal emlFolderName As String, ByVal fileName As String, ByVal filePath As String, ByVal sizeInKB As String, ByVal emlID As String)
        Me.sFileName = fileName
        Me.sFilePath = filePath
        Me.sEMLFileName = emlFileName
        Me.sEMLFolderName = emlFolderName
        Me.sEMLMessageID = emlID
        Me.sSizeInBytes = sizeInKB
    End Sub

    Public Property EMLMessageID As String
        Get
            Return Me.sEMLMessageID
        End Get
        Set(ByVal value As String)
            Me.sEMLMessageID = value
        End Set
    End Property

    Public Property EMLFileName As String
        Get
            Return Me.sEMLFileName
        End Get
        Set(ByVal value As String)
            Me.sEMLFileName = value
        End Set
    End Property

    Public Property EMLFolderName As String
        Get
            Return Me.sEMLFolderName
        End Get
        Set(ByVal value As String)
            Me.sEMLFolderName = value
        End Set
    End Property

    Public Property FileName As String
        Get
            Return Me.sFileName
        End Get
        Set(ByVal value As String)
            Me.sFileName = value
        End Set
    End Property

    Public Property FilePath As String
        Get
            Return Me.sFilePath
        End Get
        Set(ByVal value As String)
            Me.sFilePath = value
        End Set
    End Property

    Public Property SizeInBytes As String
        Get
            Return Me.sSizeInBytes
        End Get
        Set(ByVal value As String)
            Me.sSizeInBytes = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' An empty or non-numeric size shows as 0 KB, as the list totals skip such
        ' entries. Example: 1536 shows as "1.5 KB", and values of 1,048,576 or more show in
        ' MB.
        Dim size As Long = 0
        Try
            size = CLng(Me.SizeInBytes)
        Catch ex As Exception
        End Try
        If size >= util.ONE_MB_IN_BYTES Then
            Return Me.FileName + " " & Math.Round(size / util.ONE_MB_IN_BYTES, 2) & " MB"
        Else
            Return Me.FileName + " " & Math.Round(size / util.ONE_KB_IN_BYTES, 2) & " KB"
        End If
    End Function

End Class

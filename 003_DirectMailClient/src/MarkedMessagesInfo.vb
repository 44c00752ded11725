' Keeps a list of message ID and sequence number pairs and saves or loads it as XML, by default at
' \MarkedMessagesList.xml.
Imports System.IO

Public Class MarkedMessagesInfo
    Inherits List(Of MarkedMessageInfo)

#Region "Public Properties"
    ''' <summary>
    ''' Returns Nothing when the file is missing, cannot be opened, or does not deserialize. A
    ''' deserialization error is swallowed and the stream is still closed.
    ''' </summary>
    Public Shared Function FromFile(Optional ByVal sFileName As String = "\MarkedMessagesList.xml") As MarkedMessagesInfo
        Dim sFileStream As Stream = Nothing
        Dim oMarkedMessagesInfo As MarkedMessagesInfo = Nothing
        If File.Exists(sFileName) Then
            Try
                sFileStream = File.Open(sFileName, FileMode.Open, FileAccess.Read)
            Catch ioe As IOException
                Return oMarkedMessagesInfo
            End Try
        Else
            Return Nothing
        End If

        Try
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(MarkedMessagesInfo))
            oMarkedMessagesInfo = x.Deserialize(sFileStream)
        Catch ex As Exception
        End Try
        sFileStream.Close()
        Return oMarkedMessagesInfo
    End Function

    ''' <summary>
    ''' FileMode.Create truncates an existing file. An IOException on open returns False, while a
    ''' serialization error propagates after the stream is closed.
    ''' </summary>
    Public Function ToFile(Optional ByVal sFileName As String = "\MarkedMessagesList.xml") As Boolean
        Dim sFileStream As Stream = Nothing
        Try
            sFileStream = File.Open(sFileName, FileMode.Create, FileAccess.ReadWrite)
        Catch ioe As IOException
            Return False
        End Try

        Dim x As New System.Xml.Serialization.XmlSerializer(GetType(MarkedMessagesInfo))
        Try
            x.Serialize(sFileStream, Me)
        Finally
            sFileStream.Close()
        End Try
        Return True
    End Function

#End Region
End Class

Public Class MarkedMessageInfo
    Public sMessageID As String = ""
    ''' <summary>
    ''' Stays -1 unless the two-argument constructor sets it. The parameterless constructor is the
    ''' one XmlSerializer uses when reading.
    ''' </summary>
    Public iSequenceNumber As Integer = -1

    Sub New(ByVal messageID As String, ByVal sequenceNumber As Integer)
        sMessageID = messageID
        iSequenceNumber = sequenceNumber
    End Sub

    Sub New()
        sMessageID = ""
        iSequenceNumber = -1
    End Sub
End Class

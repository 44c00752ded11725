' Keeps a small XML description file for mail storage that holds a random identifier and a
' timestamp. CreateAndWriteDescriptionData makes the Mail directory, creates or truncates the
' file, fills a new instance and hands it to Save; FromFile reads it back. Save opens with
' FileMode.Open, so it needs the file to exist already, which the create step ensures first.
Imports System.IO
Imports System.Xml.Serialization

Public Class clsMailFoldersDescriptionData
    Public sStorageCardGUID As String
    Public sTimeStamp As String

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to build instances in FromFile.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Shared Function CreateAndWriteDescriptionData() As clsMailFoldersDescriptionData

        Dim f As Stream = Nothing
        Try
            'Create the mail directory if not already created.
            If Not Directory.Exists(Pronto.Strings.Pathes.StorageCard & "\Mail") Then Directory.CreateDirectory(Pronto.Strings.Pathes.StorageCard & "\Mail")

            'Create the settings file
            f = File.Open(util.EMAILCLIENT_DESCRIPTION_DATA_PATH, FileMode.Create, FileAccess.ReadWrite)
            ' Closed at once: only the empty file is wanted here, and Save reopens it by name.
            f.Close()
        Catch ex As IOException
            Return Nothing
        End Try

        Dim desc As New clsMailFoldersDescriptionData()
        ' Format "N" gives 32 hex digits without hyphens.
        desc.sStorageCardGUID = System.Guid.NewGuid().ToString("N")
        If File.Exists(util.EMAILCLIENT_DESCRIPTION_DATA_PATH) = True Then
            desc.sTimeStamp = File.GetCreationTime(util.EMAILCLIENT_DESCRIPTION_DATA_PATH).ToString
        End If
        If Not desc.Save(util.EMAILCLIENT_DESCRIPTION_DATA_PATH) Then Return Nothing
        Return desc

    End Function

    Public Function Save(ByVal sXmlFile As String) As Boolean

        Dim f As Stream = Nothing
        Try
            f = File.Open(sXmlFile, FileMode.Open, FileAccess.ReadWrite)
        Catch ex As IOException
            Return False
        End Try
        Dim s As New XmlSerializer(GetType(clsMailFoldersDescriptionData))
        Try
            ' Serialization errors are not caught; Finally still closes the stream before they
            ' propagate.
            s.Serialize(f, Me)
        Finally
            f.Close()
        End Try
        Return True

    End Function

    Public Shared Function FromFile(ByVal sXmlFile As String) As clsMailFoldersDescriptionData

        Dim desc As New clsMailFoldersDescriptionData
        Dim f As Stream = Nothing
        Try
            f = File.Open(sXmlFile, FileMode.Open, FileAccess.Read)
        Catch ex As IOException
            ' On failure a fresh instance with both fields Nothing is returned rather than Nothing
            ' itself.
            Return desc
        End Try

        Try
            Dim s As New XmlSerializer(GetType(clsMailFoldersDescriptionData))
            desc = TryCast(s.Deserialize(f), clsMailFoldersDescriptionData)
        Catch ex As Exception
            f.Close()
            Return desc
        End Try
        f.Close()
        Return desc

    End Function

End Class

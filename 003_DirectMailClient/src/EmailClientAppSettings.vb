' Keeps the mail client's settings as public fields and stores them as XML at a fixed settings
' path. Instance loads the settings once through FromFile and caches them. FromFile returns
' default values if the file is missing, cannot be opened or cannot be deserialized. If the file
' is missing, it also writes those defaults to disk.
Imports System.IO
Imports System.Xml.Serialization
Imports Pronto.Strings

Public Class EmailClientAppSettings
	Public RootDirectoryPath As String
	Public SendEmailsInRTFFormat As Boolean
	Public IMAPDataLifeInMinutes As Integer = 10
    Public logErrors As Boolean
    Public logFileWithPath As String
    Public iRetrieveAtOnceAproximatelyThisNumberOfMessages As Integer = 20
    Public absoluteAllAttachmentsSizeLimitInMB As Double = 12 ' limit of attachment for one message

    Private Shared inst As EmailClientAppSettings = Nothing

    ''' <summary>
    ''' Only the first access reads the file. Later edits to the file are not picked up.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As EmailClientAppSettings
        Get
            If inst Is Nothing Then
                inst = EmailClientAppSettings.FromFile
            End If
            Return inst
        End Get
    End Property

    Public Function Save() As Boolean
        Dim fStream As Stream = Nothing
        Try
            ' FileMode.Create overwrites an existing file. Only an IOException here returns False;
            ' a serialization failure is raised after the stream closes.
            fStream = File.Open(util.EC_APP_SETTINGS_FILE_NAME_WITH_PATH, FileMode.Create, FileAccess.ReadWrite)
        Catch ioe As IOException
            Return False
        End Try
        Dim s As New XmlSerializer(GetType(EmailClientAppSettings))

        Try
            s.Serialize(fStream, Me)
        Finally
            fStream.Close()
        End Try
        Return True
    End Function

    Public Shared Function FromFile() As EmailClientAppSettings
        Dim vSettings As New EmailClientAppSettings
        Dim fStream As Stream = Nothing
        Dim b As Boolean = File.Exists(util.EC_APP_SETTINGS_FILE_NAME_WITH_PATH)
        If b = True Then
            Try
                fStream = File.Open(util.EC_APP_SETTINGS_FILE_NAME_WITH_PATH, FileMode.Open, FileAccess.Read)
            Catch ioe As IOException
                Return vSettings
            End Try
        Else
            ' Creates the missing file with defaults so the next start reads them back.
            vSettings.Save()
            Return vSettings
        End If

        Try
            Dim s As New XmlSerializer(GetType(EmailClientAppSettings))
            ' XmlSerializer builds the object through the constructor, so fields absent from the
            ' XML keep their default values.
            vSettings = TryCast(s.Deserialize(fStream), EmailClientAppSettings)
        Catch ex As Exception
            fStream.Close()
            Return vSettings
        End Try

        fStream.Close()
        Return vSettings
    End Function

    ReadOnly Property RoundedAbsoluteAllAttachmentsSizeLimitInMB() As Integer
        Get
            ' Math.Round uses banker's rounding here, so 12.5 gives 12 and 13.5 gives 14.
            Return CType(Math.Round(absoluteAllAttachmentsSizeLimitInMB), Integer)
        End Get
    End Property

    Public Sub New()
        ' The device form "\Storage Card\Mail\" (Path.Combine would join with "/" off the device).
        Me.RootDirectoryPath = Pathes.StorageCard & "\Mail\"
        Me.IMAPDataLifeInMinutes = 10
        Me.SendEmailsInRTFFormat = False
        Me.logFileWithPath = Path.Combine(Pathes.StorageCard, "log_email_client.txt")
        Me.logErrors = False
    End Sub
End Class

''' <summary>
''' Holds one radio station's name, URL, genre and bitrate, with empty-string and zero defaults. The
''' copy constructor copies all four values and leaves the defaults when given Nothing. The
''' lowercase public properties are the members XmlSerializer writes for each preset. ToString
''' returns just the name when the genre is empty or the bitrate is 0; otherwise it formats all
''' three through FrmInternetRadio.localizationStrings.msg_StationInfoString. With the default
''' pattern, "Rock One", "Rock" and 128 give "Rock One - Rock, 128kbps".
''' </summary>
Public Class Station
    Private nameField As String = ""
    Private urlField As String = ""

    Private genreField As String = ""
    Private bitrateField As Integer = 0

    Sub New()
    End Sub
    Sub New(ByVal name As String, _
            ByVal url As String, _
            ByVal genre As String, _
            ByVal bitrate As Integer, _
            Optional ByVal customStation As Boolean = False)

        Me.nameField = name
        Me.urlField = url
        Me.genreField = genre
        Me.bitrateField = bitrate
    End Sub
    Sub New(ByVal st As Station)
        If (st Is Nothing) Then

            Return

        End If
        Me.nameField = st.name
        Me.urlField = st.url
        Me.genreField = st.genre
        Me.bitrateField = st.bitrate
    End Sub

    Public Property name() As String
        Get

            Return Me.nameField

        End Get
        Set(ByVal value As String)

            Me.nameField = value
        End Set
    End Property
    Public Property url() As String
        Get

            Return Me.urlField

        End Get
        Set(ByVal value As String)

            Me.urlField = value
        End Set
    End Property
    Public Property bitrate() As Integer
        Get

            Return Me.bitrateField

        End Get
        Set(ByVal value As Integer)

            Me.bitrateField = value
        End Set
    End Property
    Public Property genre() As String
        Get

            Return Me.genreField

        End Get
        Set(ByVal value As String)

            Me.genreField = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(genre) OrElse bitrate = 0 Then
            Return name
        End If
        Return String.Format(FrmInternetRadio.localizationStrings.msg_StationInfoString, name, genre, bitrate)
    End Function
End Class

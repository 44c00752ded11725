' Turns one station description from an XML node into an InternetRadioStation whose metadata is
' fixed at construction, together with the URL of its PLS playlist. Reading Senders downloads that
' playlist, parses it with GetValueString and refills one InternetRadioSenders collection owned by
' the station. If the download or parsing fails, Senders raises StationNotAvailable. Each
' InternetRadioSender holds one playlist entry.
Imports System.Net
Imports System.IO
Public Class InternetRadioStation
    Private sc As InternetRadioSenders
    ''' <summary>
    ''' Appending the station id from the attribute layout to this prefix gives the playlist URL
    ''' that Senders fetches.
    ''' </summary>
    Private BASE_PLS_ADDRESS As String = "http://yp.shoutcast.com/sbin/tunein-station.pls?id="
    Private _Name, _Genre, _NowPlaying As String
    Private _Listeners As Integer
    Private _Bitrate As Integer
    Private _MediaType As String
    Private _PlayListURL As String
    Public Event StationNotAvailable(ByVal Name As String)
    Public Overrides Function ToString() As String
        Return _Name
    End Function

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    Public ReadOnly Property Genre() As String
        Get
            Return _Genre
        End Get
    End Property
    Public ReadOnly Property NowPlaying() As String
        Get
            Return _NowPlaying
        End Get
    End Property
    Public ReadOnly Property Listeners() As Integer
        Get
            Return _Listeners
        End Get
    End Property
    Public ReadOnly Property Bitrate() As Integer
        Get
            Return _Bitrate
        End Get
    End Property
    Public ReadOnly Property MediaType() As String
        Get
            Return _MediaType
        End Get
    End Property
    ''' <summary>
    ''' Finds Key case-insensitively and returns the text after it up to the next line feed, or an
    ''' empty string when Key is absent. For "numberofentries=2" &amp; vbLf &amp; "File1=…" with a
    ''' 16-character key, InStr returns 1, so ValueStart = 1 + 16 - 1 = 16, the 0-based index just
    ''' past the key. The line feed is the 2nd character after that point, so Substring(16, 1)
    ''' returns "2".
    ''' </summary>
    Private Function GetValueString(ByVal S As String, ByVal Key As String) As String
        Dim ValueStart, ValueEnd, KeyLength As Integer
        KeyLength = Key.Length
        ValueStart = InStr(S, Key, CompareMethod.Text)
        If ValueStart = 0 Then Return ""
        ValueStart = ValueStart + KeyLength - 1
        'Search for the end of the line
        ValueEnd = InStr(S.Substring(ValueStart), vbLf)
        Return S.Substring(ValueStart, ValueEnd - 1)
    End Function
    ''' <summary>
    ''' Downloads the playlist on every read, with a 10-second timeout. It then refills the single
    ''' sc collection and returns that same instance.
    ''' </summary>
    Public ReadOnly Property Senders() As InternetRadioSenders
        Get
            Dim sr As StreamReader = Nothing
            Dim wr As WebResponse = Nothing
            Try
                Dim nCount As Integer
                Dim S As String
                Dim objRequest As WebRequest = HttpWebRequest.Create(_PlayListURL)
                objRequest.Timeout = 10000 'timeout of 10 seconds
                wr = objRequest.GetResponse()
                sr = New StreamReader(wr.GetResponseStream())
                S = sr.ReadToEnd()
                ' The implicit conversion to Integer throws on an empty or non-numeric count. That
                ' sends control to the Catch before sc.Clear, so earlier entries stay in place.
                nCount = GetValueString(S, "numberofentries=")
                sc.Clear()
                For i As Integer = 1 To nCount
                    Dim isc As New InternetRadioSender
                    ' Trim drops a carriage return that is left on CRLF files, because
                    ' GetValueString cuts only at the line feed.
                    isc.URL = GetValueString(S, "File" & i.ToString & "=").Trim
                    isc.Title = GetValueString(S, "Title" & i.ToString & "=")
                    Try
                        isc.Length = GetValueString(S, "Length" & i.ToString & "=")
                    Catch
                        ' -1 marks a missing or non-numeric length without dropping the entry.
                        isc.Length = -1
                    End Try
                    sc.Add(isc)
                Next
            Catch ex As Exception
                RaiseEvent StationNotAvailable(_Name)
            Finally
                If sr Is Nothing = False Then sr.Close()
                If wr Is Nothing = False Then wr.Close()
            End Try
            Return sc
        End Get
    End Property
    ''' <summary>
    ''' With False, the node must have the child elements Name, Genre, Nowplaying, Listeners and
    ''' Bitrate, plus a Playstring attribute that is the playlist URL itself. With True, the node
    ''' must have the attributes name, genre, ct, lc, br, mt and id. Non-numeric listener or bitrate
    ''' text throws here.
    ''' </summary>
    Friend Sub New(ByVal X As System.Xml.XmlNode, Optional ByVal NewTypeXMLRadioStation As Boolean = False)
        If NewTypeXMLRadioStation = False Then
            _Name = X("Name").InnerText
            _Genre = X("Genre").InnerText
            _NowPlaying = X("Nowplaying").InnerText
            _Listeners = X("Listeners").InnerText
            _Bitrate = X("Bitrate").InnerText
            _PlayListURL = X.Attributes("Playstring").Value
            _MediaType = ""
        Else
            _Name = X.Attributes("name").Value
            _Genre = X.Attributes("genre").Value
            _NowPlaying = X.Attributes("ct").Value
            _Listeners = X.Attributes("lc").Value
            _Bitrate = X.Attributes("br").Value
            _MediaType = X.Attributes("mt").Value
            _PlayListURL = BASE_PLS_ADDRESS & X.Attributes("id").Value
        End If
        sc = New InternetRadioSenders
    End Sub
End Class

Public Class InternetRadioSenders
    Inherits CollectionBase
    ''' <summary>
    ''' Returns Nothing when the list is empty; otherwise the index goes straight to InnerList,
    ''' which throws when it is out of range.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As InternetRadioSender
        Get
            If InnerList.Count < 1 Then Return Nothing
            Return DirectCast(InnerList(index), InternetRadioSender)
        End Get
    End Property
    Friend Sub Add(ByVal Item As InternetRadioSender)
        InnerList.Add(Item)
    End Sub
    Public Function ReturnAvailableSender() As InternetRadioSender
        If InnerList.Count > 0 Then Return DirectCast(InnerList(0), InternetRadioSender)
        Return Nothing
    End Function
End Class
Public Class InternetRadioSender
    Public URL As String
    Public Title As String
    Public Length As Integer
End Class

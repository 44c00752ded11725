' Provides an internet connectivity check, and turns a user-entered stream or playlist URL into a
' Station. The check tries ICMP pings to two test hosts first and falls back to HTTP requests.
' ParseURL reuses InternetRadioStation by wrapping the URL in the older XML layout.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports OpenNETCF.Net
Imports Pronto

Module Util
    Public Const IRADIO_LOC_XML_FILE_NAME As String = "IRadio.xml"
    Public Const IRADIO_OPTIONS_XML_FILE_NAME As String = "IRadioOptions.xml"
    Const PING_REQUEST_TIMED_OUT As Integer = 11010
    Const TEST_URL1 As String = "www.bing.com"
    Const TEST_URL2 As String = "www.bahn.de"
    ''' <summary>
    ''' Returns 0 when the ping succeeds within 3 seconds. For a PingException wrapping a
    ''' Win32Exception, it returns that exception's native error code; in every other caught case it
    ''' returns -1. Other exception types propagate.
    ''' </summary>
    Private Function PingSite(ByVal IPAddress As String) As Integer
        Dim pinger As New OpenNETCF.Net.NetworkInformation.Ping
        Dim reply As OpenNETCF.Net.NetworkInformation.PingReply
        Try
            reply = pinger.Send(IPAddress, 3000) ' timeout 3 seconds

            If reply.Status = OpenNETCF.Net.NetworkInformation.IPStatus.Success Then
                Return 0
            End If
        Catch e As OpenNETCF.Net.NetworkInformation.PingException
            Dim inner As Win32Exception = TryCast(e.InnerException, Win32Exception)
            If inner IsNot Nothing Then
                Return inner.NativeErrorCode
            End If
        End Try
        Return -1
    End Function

    Private Function CheckSiteResponse(ByVal webAddress As String) As Integer
        Try
            Dim req As HttpWebRequest = CType(HttpWebRequest.Create(CType(IIf(webAddress.StartsWith("http"), webAddress, "http://" & webAddress), String)), HttpWebRequest)


            req.Credentials = CredentialCache.DefaultCredentials

            req.Timeout = 3000
            Dim res As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)

            If res IsNot Nothing AndAlso CInt(res.StatusCode) = 200 Then
                res.Close()
                res = Nothing
                Return 0
            End If
        Catch ex As Exception
            'Skipped
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' If the first host's ping returns -1, the second host is pinged. If the resulting code equals
    ''' PING_REQUEST_TIMED_OUT, an HTTP check of the first host follows, and a -1 from that check
    ''' leads to an HTTP check of the second host. If both pings return -1, the code goes straight
    ''' to the second host's HTTP check. Any other error code returns False with no HTTP attempt.
    ''' </summary>
    Public Function IsConnectedToInternet() As Boolean
        Dim ping As Integer = 0

        ping = PingSite(TEST_URL1)
        If ping = -1 Then
            ping = PingSite(TEST_URL2)
        ElseIf ping = 0 Then
            Return True
        End If

        If ping = 0 Then
            Return True
        End If

        If ping = PING_REQUEST_TIMED_OUT Then
            ping = CheckSiteResponse(TEST_URL1)
        End If

        If ping = -1 Then
            ping = CheckSiteResponse(TEST_URL2)

        ElseIf ping = 0 Then
            Return True
        End If

        If ping = 0 Then
            Return True
        End If

        Return False
    End Function

    Private Function ExtractStationLinkFromPLS(ByVal plsData As String) As String()
        Return Nothing
    End Function

    Public Function ParseURL(ByVal url As String, ByVal name As String) As Station
        Dim result As Station = Nothing

        ' XmlEscape keeps the URL and name from breaking the element text.
        Dim xmlData As String = "<?xml version='1.0' encoding='UTF-8'?><Station Playstring='" & XmlEscape(url) & "'><Name>" & XmlEscape(name) & "</Name><Bitrate>0</Bitrate><Genre/><Nowplaying/><Listeners>0</Listeners></Station>"
        Dim doc As New XmlDocument()

        Try
            doc.LoadXml(xmlData)
            Dim nodes As XmlNodeList = doc.GetElementsByTagName("Station")
            Dim irs As InternetRadioStation
            irs = New InternetRadioStation(nodes(0), False)
            ' Each read of Senders downloads the playlist again. A fetch that fails before its
            ' Clear call leaves the entry added here in place for the read below.
            If irs.Senders.ReturnAvailableSender() Is Nothing Then
                Dim ire As New InternetRadioSender()
                If url.EndsWith(".m3u") Or url.EndsWith(".wmx") Then
                    ' Try to get the url from within the playlist
                    Dim req As WebRequest = WebRequest.Create(url)
                    Dim resp As WebResponse = req.GetResponse()
                    Dim sr As New StreamReader(resp.GetResponseStream())

                    Dim line As String = ""

                    While (line = "" Or Not line.StartsWith("http://")) AndAlso sr.Peek() > 0
                        line = sr.ReadLine()
                    End While
                    sr.Close()
                    If line <> "" Then
                        ire.URL = line
                    End If
                Else
                    ire.URL = url
                End If
                ire.Title = ""
                ire.Length = -1
                irs.Senders.Add(ire)
            End If

            result = New Station(irs.Name, irs.Senders(0).URL, irs.Genre, irs.Bitrate)
        Catch e As Exception
            Pronto.StandardDialogs.MsgBox.Show(e.Message, e.Message, Pronto.StandardDialogs.MsgBox.enButtons.OK)

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Assigning InnerText and reading InnerXml escapes the text, so "a&amp;b&lt;c" becomes
    ''' "a&amp;amp;b&amp;lt;c".
    ''' </summary>
    Public Function XmlEscape(ByVal unescaped As String) As String
        Dim doc As New XmlDocument()
        Dim node As XmlNode = doc.CreateElement("root")
        node.InnerText = unescaped
        Return node.InnerXml
    End Function

    ''' <summary>
    ''' This is the reverse of XmlEscape: "a&amp;amp;b" becomes "a&amp;b".
    ''' </summary>
    Public Function XmlUnescape(ByVal escaped As String) As String
        Dim doc As New XmlDocument()
        Dim node As XmlNode = doc.CreateElement("root")
        node.InnerXml = escaped
        Return node.InnerText
    End Function
End Module

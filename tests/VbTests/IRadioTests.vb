Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Starts the radio directory stand-in (stubs/RadioDirectory, which also serves the stations'
''' streams) on 127.0.0.1, points the program at it with the setting PRONTO_RADIO_DIRECTORY_URL, and
''' then starts the program, whose loader makes the radio's forms (and its directory client). The
''' saved settings (IRadioOptions.xml) hold only a page size of 5 stations, so presets start empty.
''' A playlist server (.pls, .m3u) stands for the stations' web sites.
''' </summary>
Public Class IRadioStart
    Implements IDisposable

    Public ReadOnly Directory As RadioDirectory.RadioDirectoryServer
    Public ReadOnly Start As StartFixture
    Public ReadOnly Playlists As New HttpListener
    Public ReadOnly PlaylistUrl As String = "http://127.0.0.1:" & IRadioTests.FreePort() & "/"

    Public Sub New()
        File.WriteAllText("/Pronto/User/IRadioOptions.xml", "<Preferences><fetchAtOnceThisNumberOfRadioStations>5</fetchAtOnceThisNumberOfRadioStations></Preferences>")
        Directory = New RadioDirectory.RadioDirectoryServer(IRadioTests.FreePort())
        Environment.SetEnvironmentVariable("PRONTO_RADIO_DIRECTORY_URL", Directory.Url)
        Start = New StartFixture()
        Playlists.Prefixes.Add(PlaylistUrl)
        Playlists.Start()
        Dim serve As New Thread(AddressOf ServePlaylists)
        serve.IsBackground = True
        serve.Start()
    End Sub

    ''' <summary>a.pls lists stream 6 as File1, b.m3u lists stream 7 after a comment.</summary>
    Private Sub ServePlaylists()
        Do
            Dim c As HttpListenerContext
            Try
                c = Playlists.GetContext()
            Catch ex As Exception
                Return
            End Try
            Dim body As String = If(c.Request.Url.AbsolutePath = "/a.pls",
                "[playlist]" & vbLf & "NumberOfEntries=1" & vbLf & "File1=" & Directory.StreamUrl(6) & vbLf & "Title1=Folk" & vbLf & "Length1=-1" & vbLf & "Version=2" & vbLf,
                "#EXTM3U" & vbLf & "#EXTINF:-1,City" & vbLf & Directory.StreamUrl(7) & vbLf)
            Dim b As Byte() = System.Text.Encoding.ASCII.GetBytes(body)
            c.Response.OutputStream.Write(b, 0, b.Length)
            c.Response.Close()
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Start.Dispose()
        Playlists.Close()
        Directory.Dispose()
    End Sub
End Class

<CollectionDefinition("Internet radio")>
Public Class IRadioCollection
    Implements ICollectionFixture(Of IRadioStart)
End Class

''' <summary>
''' 008_QuaneRexIRadio, the internet radio, opened from the main menu item "Internet Radio" (after
''' its connectivity check, which pings names the installed hosts file points at this machine) and
''' driven through its menu items, buttons and lists on the program's UI thread. It plays through
''' ProntoLib.Mp3PlayerEx and the xasrv stand-in, which connects to the stream. The plug-in comes from
''' \Pronto, so its members are reached by name.
''' </summary>
<Collection("Internet radio")>
Public Class IRadioTests

    Private ReadOnly radio As IRadioStart
    Private ReadOnly app As Form
    Private ReadOnly manager As Form

    Public Sub New(ByVal radio As IRadioStart)
        Me.radio = radio
        Assert.True(radio.Start.Shown, "the main menu was not shown")
        ClickMainMenu("Internet Radio")
        app = CType(OnUi(Function() Application.OpenForms.Cast(Of Form).First(Function(f) f.Name = "FrmInternetRadio" AndAlso f.Visible)), Form)
        manager = CType(M(app, "formManageRadioStations"), Form)
        ' Each test starts stopped.
        Click(app, "miStop")
        WaitFor("stopped", Function() Status() = "free")
    End Sub

#Region "Helpers"
    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Shared Sub WaitFor(ByVal what As String, ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 10)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until CBool(OnUi(Function() condition()))
            Assert.True(Date.Now < deadline, "timed out waiting for " & what)
            Thread.Sleep(100)
        Loop
    End Sub

    Private Function Status() As String
        Return M(manager, "PlayerStatus").ToString
    End Function

    Private Function Info() As String
        Return CType(M(app, "tbInfo"), Control).Text
    End Function

    Private Function Stations() As ListBox
        Return CType(M(manager, "lstRadioStations"), ListBox)
    End Function

    ''' <summary>Waits for the program's message box, returns its text and presses its OK button.</summary>
    Private Shared Function Answer() As String
        Dim box As Pronto.StandardDialogs.MsgBox = Nothing
        WaitFor("a message", Function()
                                 box = Application.OpenForms.OfType(Of Pronto.StandardDialogs.MsgBox)().FirstOrDefault(Function(f) f.Visible)
                                 Return box IsNot Nothing
                             End Function)
        Answer = CStr(OnUi(Function() box.TbMessage.Text))
        DoUi(Sub() box.BtOK.PerformClick())
    End Function

    Private Function Listed() As String()
        Return CType(OnUi(Function() Stations.Items.Cast(Of Object).Select(Function(s) s.ToString).ToArray), String())
    End Function

    ''' <summary>Opens the station manager (menu "Scan for radio stations"), sets the filters, fetches the first page and answers the message.</summary>
    Private Function Fetch(ByVal name As String, ByVal genre As String, Optional ByVal bitrate As String = "") As String
        Click(app, "miScanForRadioStations")
        Dim genres As ListBox = CType(M(manager, "lstGenres"), ListBox)
        ' As a user waits for the "please wait" box: genres are loaded on every show.
        WaitFor("the genres", Function() genres.Items.Count > 0 AndAlso Not CBool(M(manager, "busy")))
        DoUi(Sub()
                 CType(M(manager, "txtFilterByName"), TextBox).Text = name
                 CType(M(manager, "chkFilterByGenre"), CheckBox).Checked = genre <> ""
                 If genre <> "" Then genres.SelectedItem = genre
                 CType(M(manager, "chkFilterByBitRate"), CheckBox).Checked = bitrate <> ""
                 If bitrate <> "" Then CType(M(manager, "lstBitRates"), ListBox).SelectedItem = bitrate
             End Sub)
        Click(manager, "btnFetchRadioStations")
        Return Answer()
    End Function

    ''' <summary>Menu "Load URL": name and address, OK.</summary>
    Private Sub LoadUrl(ByVal name As String, ByVal url As String)
        Click(app, "miLoadURL")
        Dim dlg As Form = CType(M(app, "formLoadURL"), Form)
        DoUi(Sub()
                 CType(M(dlg, "txtStationName"), TextBox).Text = name
                 CType(M(dlg, "txtURL"), TextBox).Text = url
             End Sub)
        Click(dlg, "BtnOK")
    End Sub

    ''' <summary>As a user leaves the manager: moves to its Close button (leaving the list stops a preview) and presses it.</summary>
    Private Sub CloseManager()
        Dim close As Control = CType(M(manager, "btnClose"), Control)
        DoUi(Sub() close.Focus())
        WaitFor("the Close button", Function() close.Focused)
        Click(manager, "btnClose")
    End Sub

    Private Function Playing(ByVal url As String, ByVal since As Long) As Boolean
        Return Status() = "playing" AndAlso LoggedSince(since).Contains("SOUND " & url)
    End Function
#End Region

    ''' <summary>
    ''' Genres come from the service; the first page holds 5 stations, the next one the rest; the
    ''' genre, name and bitrate filters narrow the list.
    ''' </summary>
    <Fact>
    Public Sub StationManager_ListsGenresAndFilteredStations()
        Assert.Equal("Fetched 5 stations", Fetch("", ""))
        Assert.Equal({"Classical", "Folk", "Jazz", "News", "Rock"}, CType(M(manager, "lstGenres"), ListBox).Items.Cast(Of String).ToArray)
        Click(manager, "btnFetchRadioStations")
        Assert.Equal("Fetched 3 stations", Answer())
        Assert.Equal(8, Listed.Length)
        Assert.Equal(5, CInt(OnUi(Function() Stations.SelectedIndex)))
        Fetch("", "Jazz")
        Assert.Equal({"Blue Note Radio - Jazz, 128kbps", "Smooth Jazz Lounge - Jazz, 64kbps"}, Listed)
        Fetch("talk", "")
        Assert.Equal({"City Talk - News, 64kbps"}, Listed)
        Fetch("", "", "256")
        Assert.Equal({"Baroque Hours - Classical, 256kbps"}, Listed)
        CloseManager()
    End Sub

    ''' <summary>Closing the manager plays the chosen station; Play/Pause/Resume pauses and resumes it; Stop stops it.</summary>
    <Fact>
    Public Sub Play_PausesResumesAndStops()
        Fetch("Baroque", "")
        Dim before As Long = LogLength()
        CloseManager()
        WaitFor("playing", Function() Playing(radio.Directory.StreamUrl(3), before))
        Assert.Equal("1/1 Baroque Hours - Classical, 256kbps", Info)
        Click(app, "miTogglePlayPauseResume")
        WaitFor("paused", Function() Status() = "paused")
        Click(app, "miTogglePlayPauseResume")
        WaitFor("playing", Function() Status() = "playing")
        Click(app, "miStop")
        WaitFor("stopped", Function() Status() = "free")
    End Sub

    ''' <summary>Seek up and down play the next and previous listed station; past either end an error beep sounds.</summary>
    <Fact>
    Public Sub Seek_PlaysNextAndPreviousStation_BeepsAtTheEnds()
        Fetch("", "Jazz")
        CloseManager()
        Dim before As Long = LogLength()
        Click(app, "miSeekUP")
        WaitFor("the next station", Function() Playing(radio.Directory.StreamUrl(1), before))
        Assert.Equal("2/2 Smooth Jazz Lounge - Jazz, 64kbps", Info)
        before = LogLength()
        Click(app, "miSeekUP")
        WaitFor("the beep", Function() LoggedSince(before).ToLower.Contains("err.wav"))
        Click(app, "miSeekDN")
        WaitFor("the previous station", Function() Playing(radio.Directory.StreamUrl(0), before))
        before = LogLength()
        Click(app, "miSeekDN")
        WaitFor("the beep", Function() LoggedSince(before).ToLower.Contains("err.wav"))
    End Sub

    ''' <summary>
    ''' Automatic preset stores the listed stations; quick store puts the current one into slot 3;
    ''' both are saved, and after the settings are read again (as at a start) preset 3 plays it;
    ''' "next stored" moves on to the empty slot 4.
    ''' </summary>
    <Fact>
    Public Sub Presets_AreStoredSavedAndPlayed()
        Fetch("", "News")
        Click(app, "miAutomaticPreset")
        Assert.Equal("2 stations were preset.", Answer())
        Fetch("Rock", "")
        CloseManager()
        Click(app, "miQSS04")
        Dim saved As XDocument = XDocument.Load("/Pronto/User/IRadioOptions.xml")
        Assert.Equal({"Morning News", "City Talk", "", "Rock Garage", ""}, saved.Descendants("Station").Take(5).Select(Function(x) x.Element("name").Value).ToArray)

        Dim prefs As Type = manager.GetType.Assembly.GetType("QuaneRexIRadio.Preferences")
        Dim field As FieldInfo = manager.GetType.GetField("preferences", BindingFlags.Static Or BindingFlags.NonPublic)
        DoUi(Sub() field.SetValue(Nothing, prefs.GetMethod("FromFile").Invoke(Nothing, Nothing)))
        Click(app, "miStop")
        Dim before As Long = LogLength()
        Click(app, "miPRS04")
        WaitFor("preset 3", Function() Playing(radio.Directory.StreamUrl(4), before))
        Assert.Equal("PS 4 Rock Garage - Rock, 128kbps", Info)
        Click(app, "miNextStoredRadioStation")
        Assert.Equal("No preset stored at position 5", Info)
    End Sub

    ''' <summary>
    ''' Load URL: a plain address goes to the top of the list and plays; a .pls gives its File1, an
    ''' .m3u its first http line; an address already listed is refused with its position.
    ''' </summary>
    <Fact>
    Public Sub LoadUrl_AddsPlainPlsAndM3uStations_RefusesDuplicates()
        Fetch("Classic", "")
        CloseManager()
        Dim before As Long = LogLength()
        LoadUrl("Mine", radio.Directory.StreamUrl(5))
        WaitFor("the loaded station", Function() Playing(radio.Directory.StreamUrl(5), before))
        Assert.Equal("1/2 Mine", Info)
        LoadUrl("Pls", radio.PlaylistUrl & "a.pls")
        LoadUrl("M3u", radio.PlaylistUrl & "b.m3u")
        Assert.Equal({"M3u", "Pls", "Mine", "Classic Hall - Classical, 128kbps"}, Listed)
        Assert.Equal(radio.Directory.StreamUrl(7), CStr(OnUi(Function() M(Stations.Items(0), "url"))))
        Assert.Equal(radio.Directory.StreamUrl(6), CStr(OnUi(Function() M(Stations.Items(1), "url"))))
        LoadUrl("Again", radio.Directory.StreamUrl(5).ToUpper)
        Assert.Equal("This station is already present in the list of stations, at position 3.", Answer())
        Assert.Equal(4, Listed.Length)
    End Sub

    ''' <summary>A station whose address doesn't answer gives the player's error message.</summary>
    <Fact>
    Public Sub Play_StationNotAnswering_SaysSo()
        LoadUrl("Gone", "http://127.0.0.1:" & FreePort() & "/stream")
        Assert.Equal("Unable to play the selected station.", Answer())
        Assert.Equal("free", Status())
    End Sub

    ''' <summary>
    ''' Preferences: without "play in background" (saved), leaving the info box pauses the playback.
    ''' </summary>
    <Fact>
    Public Sub Preferences_PlayInBackgroundOff_LeavingPauses()
        Dim prefs As Form = CType(M(app, "formPreferences"), Form)
        DoUi(Sub() prefs.GetType.GetMethod("Show", Type.EmptyTypes).Invoke(prefs, Nothing))
        DoUi(Sub() CType(M(prefs, "chkPlayinBackground"), CheckBox).Checked = False)
        Click(prefs, "btnOK")
        Assert.Contains("<playInBackground>false</playInBackground>", File.ReadAllText("/Pronto/User/IRadioOptions.xml"))
        Try
            Fetch("Folk", "")
            CloseManager()
            WaitFor("playing", Function() Status() = "playing")
            DoUi(Sub() CType(M(app, "tbInfo"), Control).Focus())
            DoUi(Sub() prefs.GetType.GetMethod("Show", Type.EmptyTypes).Invoke(prefs, Nothing))
            WaitFor("paused", Function() Status() = "paused")
        Finally
            DoUi(Sub() CType(M(prefs, "chkPlayinBackground"), CheckBox).Checked = True)
            Click(prefs, "btnOK")
        End Try
    End Sub
End Class

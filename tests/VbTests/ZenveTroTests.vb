Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Two short MP3 files (made with lame) and one WAV file for the media player tests, in
''' \Storage Card\ZenveTro&lt;process id&gt; (a.mp3 6 s, b.mp3 8 s, sub\c.wav 2 s).
''' </summary>
Public Class ZenveTroMedia
    Implements IDisposable

    Public Shared ReadOnly Name As String = "ZenveTro" & Process.GetCurrentProcess.Id
    Public Shared ReadOnly Dir As String = "/Storage Card/" & Name

    Public Sub New()
        Directory.CreateDirectory(Dir & "/sub")
        WriteWav(Dir & "/sub/c.wav", 2, 8000)
        For Each song As KeyValuePair(Of String, Integer) In {New KeyValuePair(Of String, Integer)("a", 6), New KeyValuePair(Of String, Integer)("b", 8)}
            Dim wav As String = Dir & "/" & song.Key & ".tmp"
            WriteWav(wav, song.Value, 44100)
            Dim p As Process = Process.Start(New ProcessStartInfo("lame", "--quiet -b 128 """ & wav & """ """ & Dir & "/" & song.Key & ".mp3""") With {.UseShellExecute = False})
            p.WaitForExit()
            File.Delete(wav)
        Next
    End Sub

    ''' <summary>Silence, 16-bit mono PCM.</summary>
    Private Shared Sub WriteWav(ByVal path As String, ByVal seconds As Integer, ByVal rate As Integer)
        Dim data As Integer = seconds * rate * 2
        Using w As New BinaryWriter(File.Create(path))
            w.Write("RIFF".ToCharArray) : w.Write(36 + data) : w.Write("WAVEfmt ".ToCharArray)
            w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(rate) : w.Write(rate * 2) : w.Write(CShort(2)) : w.Write(CShort(16))
            w.Write("data".ToCharArray) : w.Write(data) : w.Write(New Byte(data - 1) {})
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub
End Class

''' <summary>
''' 004_ZenveTro, the media player, as the running program holds it: the Mp3App its Loader made,
''' opened from the main menu item "Media Player" and driven through its menu items and dialogs on
''' the program's UI thread. It plays through Pronto.Audio.MP3Player and ProntoLib.Mp3PlayerEx
''' (the xasrv stand-in keeps position, duration and state; nothing is heard). The plug-in comes
''' from \Pronto, so its members are reached by name.
''' </summary>
<Collection("Pronto started")>
Public Class ZenveTroTests
    Implements IClassFixture(Of ZenveTroMedia)

    Private Shared ReadOnly D As String = ZenveTroMedia.Dir
    ''' <summary>The same folder as the device names it.</summary>
    Private Shared ReadOnly W As String = "\Storage Card\" & ZenveTroMedia.Name
    Private ReadOnly app As Form

    Public Sub New(ByVal start As StartFixture, ByVal media As ZenveTroMedia)
        Assert.True(start.Shown, "the main menu was not shown")
        Assert.Contains("Media Player", start.MainMenuTexts)
        ClickMainMenu("Media Player")
        app = CType(OnUi(Function() Application.OpenForms.Cast(Of Form).First(Function(f) f.GetType.FullName = "ZenveTro.Mp3Player.Mp3App")), Form)
        ' Each test starts stopped, with an empty playlist and default options.
        If Status() <> "free" Then Click(app, "miStop") : WaitFor(Function() Status() = "free")
        Click(Pls, "miPlNew")
        SetOption("cbAutoAdvance", False) : SetOption("cbConinuosPlay", False) : SetOption("cbRandom", False)
    End Sub

#Region "Helpers"

    Private Shared Sub SetText(ByVal form As Object, ByVal name As String, ByVal text As String)
        Dim c As Control = CType(M(form, name), Control)
        DoUi(Sub() c.Text = text)
    End Sub

    Private Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 5)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until CBool(OnUi(Function() condition()))
            Assert.True(Date.Now < deadline, "timed out at '" & StatusLine() & "', " & Status())
            Thread.Sleep(100)
        Loop
    End Sub

    Private ReadOnly Property Pls As Form
        Get
            Return CType(M(app, "oPlsDlg"), Form)
        End Get
    End Property

    Private ReadOnly Property Playlist As Object
        Get
            Return M(Pls, "Playlist")
        End Get
    End Property

    Private Function Status() As String
        Return M(M(app, "oPlayer"), "status").ToString
    End Function

    Private Function StatusLine() As String
        Return CType(M(app, "tbStatus"), Control).Text
    End Function

    Private Function Song(ByVal member As String) As Object
        Return M(M(Playlist, "CurrentSong"), member)
    End Function

    Private Function Titles() As String
        Dim songs As IEnumerable = CType(M(Playlist, "Songs"), IEnumerable)
        Return String.Join(",", songs.Cast(Of Object).Select(Function(s) CStr(M(s, "Name"))))
    End Function

    ''' <summary>Ticks the option's box both ways, so the option is stored even where the box already showed it.</summary>
    Private Sub SetOption(ByVal box As String, ByVal value As Boolean)
        Dim cb As CheckBox = CType(M(Pls, box), CheckBox)
        DoUi(Sub()
                 cb.Checked = Not value
                 cb.Checked = value
             End Sub)
    End Sub

    ''' <summary>Picks a file (or folder) in a shown OpenFileDlg as a user does and presses Open.</summary>
    Private Shared Sub Pick(ByVal dlg As Pronto.StandardDialogs.OpenFileDlg, ByVal folder As String, ByVal name As String)
        DoUi(Sub()
                 dlg.Directory = folder
                 dlg.RefreshFileList(False)
                 For i As Integer = 0 To dlg.FileList.Items.Count - 1
                     If CStr(M(dlg.FileList.Items(i), "name")) = name Then dlg.FileList.SelectedIndex = i
                 Next
                 dlg.BT_Open.PerformClick()
             End Sub)
    End Sub

    Private Sub OpenAndPlay(ByVal folder As String, ByVal name As String)
        Click(app, "miOpenFile")
        Pick(CType(M(app, "oFileDlg"), Pronto.StandardDialogs.OpenFileDlg), folder, name)
        WaitFor(Function() Status() = "playing")
    End Sub

    Private Sub OfferFiles(ByVal ParamArray names() As String)
        Dim marked As New ArrayList(names.Select(Function(n) W & "\" & n).ToArray)
        Dim consumed As Boolean = False
        DoUi(Sub() Pronto.AppManager.OfferFile(CStr(marked(0)), marked, consumed))
        Assert.True(consumed)
        WaitFor(Function() Status() = "playing")
    End Sub

    Private Shared Function UserData(ByVal section As String, ByVal key As String) As String
        Dim x As XDocument = XDocument.Load("/Pronto/User/MediaPlayer.xml")
        Return x.Root.Element(section)?.Element(key)?.Value
    End Function
#End Region

    <Fact>
    Public Sub OpenFile_PlaysWithTimeCodes_PauseResumeAndStop()
        OpenAndPlay(W, "a.mp3")
        ' The status line "NN% mm:ss name n/N" follows the time codes.
        WaitFor(Function() StatusLine() Like "##% 00:0[1-9] a 1/1")
        Dim logStart As Long = New FileInfo(ProntoDevice.DeviceLog.Path).Length
        Click(app, "miPlayPause")
        WaitFor(Function() Status() = "paused")
        ' The state change is spoken.
        WaitFor(Function() LoggedSince(logStart).Contains(" SPEECH Paused"))
        Dim held As Integer = CInt(Song("Position"))
        Thread.Sleep(1500)
        Assert.Equal(held, CInt(Song("Position")))
        Click(app, "miPlayPause")
        WaitFor(Function() Status() = "playing" AndAlso CInt(Song("Position")) > held)
        Click(app, "miStop")
        WaitFor(Function() Status() = "free" AndAlso StatusLine() = "00% 00:00 a 1/1")
    End Sub

    <Fact>
    Public Sub OfferedFiles_NextPreviousFirstLast_AutoAdvanceAndRandomRound()
        OfferFiles("sub\c.wav", "a.mp3", "b.mp3")
        Assert.Equal("c,a,b", Titles())
        ' The marked files are queued; the last one added is selected and plays.
        Assert.Equal(3, CInt(M(Playlist, "Position")))
        Click(app, "miPlayPrev")
        WaitFor(Function() StatusLine().EndsWith("a 2/3"))
        Click(app, "miPlayFirst")
        WaitFor(Function() StatusLine().EndsWith("c 1/3"))
        Click(app, "miPlayLast")
        WaitFor(Function() StatusLine().EndsWith("b 3/3"))
        ' Without continuous play, Next on the last song does nothing.
        Click(app, "miPlayNext")
        Assert.Equal(3, CInt(M(Playlist, "Position")))
        ' Automatic advance: c (2 s) ends and a follows.
        SetOption("cbAutoAdvance", True)
        Click(app, "miPlayFirst")
        WaitFor(Function() StatusLine().EndsWith("a 2/3") AndAlso Status() = "playing", 6)
        ' Random and continuous play: three Nexts play each song once.
        SetOption("cbRandom", True) : SetOption("cbConinuosPlay", True)
        Dim played As New HashSet(Of Integer)
        For i As Integer = 1 To 3
            Click(app, "miPlayNext")
            played.Add(CInt(M(Playlist, "Position")))
        Next
        Assert.Equal(3, played.Count)
    End Sub

    <Fact>
    Public Sub OfferedPlaylist_PlaysItsFirstSong()
        File.WriteAllLines(D & "/offer.m3u", {"b.mp3", "a.mp3"})
        OfferFiles("offer.m3u")
        Assert.Equal(1, CInt(M(Playlist, "Position")))
    End Sub

    <Fact>
    Public Sub RewindJumpsAndFastForward_MoveThePosition_BadTimeIsRefused()
        OpenAndPlay(W, "a.mp3")
        WaitFor(Function() CInt(Song("Duration")) = 6 AndAlso CInt(Song("Position")) >= 2)
        ' Rewind by 10 s stops at the start.
        Click(app, "miRewind")
        WaitFor(Function() CInt(Song("Position")) <= 1)
        Dim jump As Form = CType(M(app, "oJumpDlg"), Form)
        Click(app, "miJumpToPerc")
        Dim percent As Control = Ctl(jump, "Percent"), seconds As Control = Ctl(jump, "Seconds")
        WaitFor(Function() Focused() Is percent)
        SetText(jump, "Percent", "50")
        Click(jump, "btnOK")
        WaitFor(Function() CInt(Song("Position")) >= 3)
        ' 99:99:99 is refused and the dialog stays open for a correction.
        Click(app, "miPlayPause")
        WaitFor(Function() Status() = "paused")
        Click(app, "miJumpToTime")
        ' The reused dialog opens on its first shown field: the seconds, for a song of 6 s.
        WaitFor(Function() Focused() Is seconds)
        SetText(jump, "Hours", "99") : SetText(jump, "Minutes", "99") : SetText(jump, "Seconds", "99")
        Click(jump, "btnOK")
        Assert.Equal("Please insert a valid value", StatusLine())
        Assert.True(CBool(OnUi(Function() jump.Visible)))
        Click(jump, "btnCancel")
        ' Fast forward by 10 s goes to one second before the end: the song ends within a second.
        Click(app, "miPlayPause")
        WaitFor(Function() Status() = "playing")
        Click(app, "miFastForward")
        WaitFor(Function() Status() = "free", 1.5)
    End Sub

    <Fact>
    Public Sub ResumeLast_PlaysTheSavedSongAtItsPosition()
        Dim since As Date = File.GetLastWriteTime("/Pronto/User/MediaPlayer.xml")
        OpenAndPlay(W, "b.mp3")
        ' While playing, the song and its position are written every 3 s.
        WaitFor(Function() File.GetLastWriteTime("/Pronto/User/MediaPlayer.xml") > since AndAlso UserData("LastMedia", "Name") = "b" AndAlso CInt(UserData("LastMedia", "Position")) > 0, 5)
        Dim saved As Integer = CInt(UserData("LastMedia", "Position"))
        Click(app, "miStop")
        WaitFor(Function() Status() = "free")
        Click(Pls, "miPlNew")
        Click(app, "miResLastPlayed")
        WaitFor(Function() Status() = "playing" AndAlso CInt(Song("Position")) >= saved)
        Assert.Equal("b", Song("Name"))
    End Sub

    <Fact>
    Public Sub SongInfo_ShowsTitleListPositionDurationAndChannels()
        OpenAndPlay(W, "a.mp3")
        Click(app, "miSongInfo")
        Dim info As ListBox = CType(M(M(app, "oInfoDlg"), "lsInfo"), ListBox)
        WaitFor(Function() info.Items.Count = 4)
        Assert.Equal({"Title: a", "Position: 1/1", "Duration: 00:00:06", "Mono"}, OnUi(Function() info.Items.Cast(Of String).ToArray))
        Click(M(app, "oInfoDlg"), "btClose")
    End Sub

    <Fact>
    Public Sub VolumeBalanceAndEqualizer_ReachThePlayerAndAreSaved()
        Dim player As Object = M(app, "oPlayer")
        Dim volume As Integer = CInt(M(player, "volume"))
        Click(app, "miVolDown")
        Assert.Equal(volume - 10, CInt(M(player, "volume")))
        Click(app, "miBalCent", "miBalLeft")
        Assert.Equal(49, CInt(M(player, "balance")))
        ' The position watch writes changed levels (steps) within 3 s.
        WaitFor(Function() UserData("Volume_Levels", "Volume") = CStr(volume \ 10 - 1) AndAlso UserData("Balance_Levels", "Balance") = "19", 7)
        Click(app, "miVolUp", "miBalCent")

        ' Equalizer: OK saves the band, Cancel brings the saved state back.
        Dim eq As Form = CType(M(app, "oEqDlg"), Form)
        Dim bands As ListBox = CType(M(eq, "lsBands"), ListBox)
        Click(app, "miEq")
        DoUi(Sub() CType(M(eq, "cbEnableEq"), CheckBox).Checked = True)
        Assert.True(CBool(M(player, "EqualizerEnabled")))
        DoUi(Sub() bands.SelectedIndex = 0)
        Dim before As String = CStr(OnUi(Function() bands.Items(0).ToString))
        Click(eq, "miEqIncrCrtBand")
        Dim raised As String = CStr(OnUi(Function() bands.Items(0).ToString))
        Assert.NotEqual(before, raised)
        Click(eq, "btOk")
        Assert.True(CBool(UserData("EqualizerStatus", "EqualizerEnabled")))
        Click(app, "miEq")
        DoUi(Sub() bands.SelectedIndex = 0)
        Click(eq, "miEqDecrCrtBand")
        DoUi(Sub() CType(M(eq, "cbEnableEq"), CheckBox).Checked = False)
        Click(eq, "btCancel")
        Assert.Equal(raised, OnUi(Function() bands.Items(0).ToString))
        Assert.True(CBool(M(player, "EqualizerEnabled")))
        ' Back to the flat equalizer, off.
        Click(app, "miEq")
        DoUi(Sub() bands.SelectedIndex = 0)
        Click(eq, "miEqDecrCrtBand")
        DoUi(Sub() CType(M(eq, "cbEnableEq"), CheckBox).Checked = False)
        Click(eq, "btOk")
    End Sub

    <Fact>
    Public Sub PlaylistDialog_BuildSortSaveAndReopen()
        Dim dlg As Form = Pls
        Dim open As Pronto.StandardDialogs.OpenFileDlg = CType(M(dlg, "oFileDlg"), Pronto.StandardDialogs.OpenFileDlg)
        Click(app, "miPlaylist")
        ' A folder is added with its subfolders; a file is inserted after the selection.
        Click(dlg, "miPlAddDir")
        Pick(open, "\Storage Card", ZenveTroMedia.Name)
        Assert.Equal("c", Titles().Split(","c)(2))
        Dim sort As Form = CType(M(dlg, "oSortDlg"), Form)
        Dim sortBy As Action(Of Integer, Boolean) =
            Sub(criterion, reverse)
                Click(dlg, "miPlSort")
                DoUi(Sub()
                         CType(M(sort, "lsCriteria"), ListBox).SelectedIndex = criterion
                         CType(M(sort, "cbReverseSorting"), CheckBox).Checked = reverse
                     End Sub)
                Click(sort, "btnOK")
            End Sub
        sortBy(0, False)
        Assert.Equal("a,b,c", Titles())
        Click(dlg, "miPlAddFile")
        Pick(open, W, "b.mp3")
        Assert.Equal("a,b,b,c", Titles())
        Click(dlg, "miPlRemSel")
        Assert.Equal("a,b,c", Titles())
        DoUi(Sub() CType(M(dlg, "lsFiles"), ListBox).SelectedIndex = 2)
        Click(dlg, "miPlMoveFirst")
        Assert.Equal("c,a,b", Titles())
        Click(dlg, "miPlMoveDown")
        Assert.Equal("a,c,b", Titles())
        ' Sort by type (.mp3 before .wav), then by name reversed.
        sortBy(3, False)
        Assert.Equal("c", Titles().Split(","c)(2))
        sortBy(0, True)
        Assert.Equal("c,b,a", Titles())
        ' Save as mix.m3u, clear, open it again.
        Click(dlg, "miPlSave")
        Dim save As Form = CType(M(dlg, "oSaveDlg"), Form)
        SetText(save, "TB_Path", W) : SetText(save, "TB_Name", "mix")
        Click(save, "BT_Save")
        Assert.Equal("#EXTM3U", File.ReadAllLines(D & "/mix.m3u")(0))
        Click(dlg, "miPlNew")
        Assert.Equal("", Titles())
        Click(dlg, "miPlOpen")
        Pick(open, W, "mix.m3u")
        Assert.Equal("c,b,a", Titles())
        ' Play starts the selected song and closes the dialog.
        Click(dlg, "btPlay")
        WaitFor(Function() Status() = "playing")
        Assert.Equal("c", Song("Name"))
    End Sub

    <Fact>
    Public Sub PlaylistFile_PlainEntriesResolveAgainstItsFolder_HttpEntryRejectsTheList()
        Dim dlg As Form = Pls
        Dim open As Pronto.StandardDialogs.OpenFileDlg = CType(M(dlg, "oFileDlg"), Pronto.StandardDialogs.OpenFileDlg)
        File.WriteAllLines(D & "/sub/plain.m3u", {"c.wav", "..\a.mp3"})
        File.WriteAllLines(D & "/web.m3u", {"#EXTM3U", "#EXTINF:radio", "http://127.0.0.1/stream.mp3"})
        Click(dlg, "miPlOpen")
        Pick(open, W & "\sub", "plain.m3u")
        Assert.Equal("\c.wav,\a.mp3", Titles())
        Assert.True(File.Exists(CStr(Song("Path"))))
        Click(dlg, "miPlOpen")
        Pick(open, W, "web.m3u")
        Assert.Equal("", Titles())
    End Sub
End Class

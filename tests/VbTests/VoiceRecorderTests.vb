Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' 011_QuaneRexVoiceRecorder, the voice recorder, as the running program holds it: the form its
''' Loader made, opened from the main-menu item "Voicerecorder" and driven through its menu items,
''' its dialogs, the global key R of the key script and a file offered as the file manager offers
''' it. It records through ProntoLib.SoundRecorder and the NativeHelpers stand-in (silence, into real
''' WAV and MP3 files) and plays back through the player stand-in (SOUND lines in the device log).
''' The plug-in comes from \Pronto, so its members are reached by name.
''' </summary>
<Collection("Pronto started")>
Public Class VoiceRecorderTests
    Implements IDisposable

    Private Const Folder As String = "/Storage Card/VOICE"
    Private ReadOnly app As Form

    ''' <summary>Opens the recorder (which plays the last recording, if any); it then records WAV for 1 s at most.</summary>
    Public Sub New(ByVal start As StartFixture)
        Assert.True(start.Shown, "the main menu was not shown")
        Assert.Contains("Voicerecorder", start.MainMenuTexts)
        OpenFromMenu()
        app = CType(OnUi(Function() Application.OpenForms.Cast(Of Form).First(Function(f) f.GetType.FullName = "QuaneRexVoiceRecorder.VoiceRecorder.Voice")), Form)
        WaitFor(Function() Status() = "free")
        SetSetting("Encoding", "WAV")
        SetSetting("RecordTime", 1000)
    End Sub

    ''' <summary>Leaves no recordings behind.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        File.Delete("/Storage Card/CardID.wav")
    End Sub

#Region "Helpers"
    ''' <summary>The main-menu item: shows the recorder with its folder read anew, and plays the last file.</summary>
    Private Shared Sub OpenFromMenu()
        ClickMainMenu("Voicerecorder")
    End Sub

    Private Sub SetSetting(ByVal name As String, ByVal value As Object)
        Dim settings As Object = M(app, "oSet")
        DoUi(Sub() settings.GetType.GetField(name).SetValue(settings, value))
    End Sub

    ''' <summary>
    ''' Presses a button (BtYes, BtNO, BtOK) of the message box on screen once it has the focus, as a
    ''' user does, and waits until the form under it has it back and the box has taken its own
    ''' deactivation (Mono's IsActive), which the display sends later: a box that loses the focus is
    ''' cancelled, and the box is shared, so a late one would cancel the next box.
    ''' </summary>
    Private Sub Answer(ByVal button As String, ByVal back As Form)
        WaitFor(Function() TypeOf Form.ActiveForm Is Pronto.StandardDialogs.MsgBox)
        Dim box As Object = OnUi(Function() Form.ActiveForm)
        Click(box, button)
        WaitFor(Function() Form.ActiveForm Is back AndAlso Not CBool(M(box, "IsActive")))
    End Sub

    Private Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 10)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until CBool(OnUi(Function() condition()))
            Assert.True(Date.Now < deadline, "timed out; status " & Status())
            Thread.Sleep(100)
        Loop
    End Sub

    Private Function Status() As String
        Return M(app, "status").ToString
    End Function

    ''' <summary>Starts a recording with the menu item and waits until it has ended (the set time).</summary>
    Private Sub RecordWith(ByVal item As String)
        Click(app, item)
        Assert.Equal("recording", Status())
        WaitFor(Function() Status() = "free")
    End Sub

    ''' <summary>A new, empty voice folder holding the given 1 s WAV files.</summary>
    Private Shared Sub NewFolder(ByVal ParamArray names() As String)
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Folder)
        For Each n As String In names
            WriteWav(Folder & "/" & n)
        Next
    End Sub

    ''' <summary>1 s of silence, 16-bit mono PCM at 8 kHz.</summary>
    Private Shared Sub WriteWav(ByVal path As String)
        Using w As New BinaryWriter(File.Create(path))
            w.Write("RIFF".ToCharArray) : w.Write(36 + 16000) : w.Write("WAVEfmt ".ToCharArray)
            w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(8000) : w.Write(16000) : w.Write(CShort(2)) : w.Write(CShort(16))
            w.Write("data".ToCharArray) : w.Write(16000) : w.Write(New Byte(15999) {})
        End Using
    End Sub

    ''' <summary>A whole RIFF WAV file of 16-bit mono PCM at 44.1 kHz: its sizes agree with its length.</summary>
    Private Shared Sub AssertWav(ByVal path As String, ByVal dataBytes As Integer)
        Dim b() As Byte = File.ReadAllBytes(path)
        Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(b, 0, 4))
        Assert.Equal("WAVEfmt ", Text.Encoding.ASCII.GetString(b, 8, 8))
        Assert.Equal({1, 1, 44100, 16}, {BitConverter.ToInt16(b, 20), BitConverter.ToInt16(b, 22), BitConverter.ToInt32(b, 24), BitConverter.ToInt16(b, 34)})
        Assert.Equal(b.Length - 8, BitConverter.ToInt32(b, 4))
        Assert.Equal(dataBytes, BitConverter.ToInt32(b, 40))
        Assert.Equal(44 + dataBytes, b.Length)
    End Sub

    Private Shared Function UserSetting(ByVal key As String) As String
        Return XDocument.Load("/Pronto/User/Voice.xml").Root.Element("Voice_Settings").Element(key).Value
    End Function
#End Region

    ''' <summary>Record: the folder is made; each recording ends at the set time (1 s = 88200 bytes) and takes the next number.</summary>
    <Fact>
    Public Sub Record_MakesFolderAndNextNumberedWavFiles()
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        RecordWith("MI_Record")
        RecordWith("MI_Record")
        Dim names() As String = Directory.GetFiles(Folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n).ToArray
        Assert.Equal(2, names.Length)
        Assert.Matches("^\d{6}_001\.wav$", names(0))
        Assert.Equal(names(0).Replace("_001", "_002"), names(1))
        AssertWav(Folder & "/" & names(0), 88200)
        AssertWav(Folder & "/" & names(1), 88200)
    End Sub

    ''' <summary>The format dialog's choice (MP3 128 kbit/s) is saved, and the next recording is such an MP3 file.</summary>
    <Fact>
    Public Sub RecordFormat_SavedAndRecordsMp3()
        Click(app, "mi_RecFormat")
        Dim dlg As Form = CType(M(app, "RecFormatDlg"), Form)
        DoUi(Sub() CType(M(dlg, "lstFormats"), ListBox).SelectedIndex = 2)
        Click(dlg, "btnOk")
        Assert.Equal({"MP3", "1"}, {UserSetting("Encoding"), UserSetting("Quality")})
        NewFolder()
        RecordWith("MI_Record")
        Dim mp3 As String = Directory.GetFiles(Folder).Single
        Assert.EndsWith("_001.mp3", mp3)
        Dim b() As Byte = File.ReadAllBytes(mp3)
        ' An MPEG-1 layer III frame header at 128 kbit/s (bitrate index 9), 44.1 kHz.
        Assert.Equal({&HFF, &HFB, &H90}, {b(0), b(1), b(2) And &HFC})
    End Sub

    ''' <summary>The time dialog refuses 200 minutes with the code's message and saves 30 minutes in ms.</summary>
    <Fact>
    Public Sub RecordTime_Refuses200AndSaves30()
        Click(app, "mi_Time")
        Dim dlg As Form = CType(M(app, "RecTimeDlg"), Form)
        Dim log As Long = LogLength()
        DoUi(Sub() CType(M(dlg, "txtRecTime"), Control).Text = "200")
        Click(dlg, "btnOK")
        WaitFor(Function() LoggedSince(log).Contains("SPEECH Please insert a valid value between 10 and 120"))
        Assert.Equal(1000, CInt(M(M(app, "oSet"), "RecordTime")))
        Answer("BtOK", dlg)
        DoUi(Sub() CType(M(dlg, "txtRecTime"), Control).Text = "30")
        Click(dlg, "btnOK")
        Assert.Equal("1800000", UserSetting("RecordTime"))
    End Sub

    ''' <summary>Play: the file selected in the list plays, with the auto power-off held off meanwhile, and the recorder is free again after it.</summary>
    <Fact>
    Public Sub PlayShownFile_PlaysSelectedFile()
        NewFolder("a.wav", "b.wav")
        OpenFromMenu()
        WaitFor(Function() Status() = "free")
        Dim log As Long = LogLength()
        SelectFile("a.wav")
        Click(app, "MI_PlayShownFile")
        Assert.Equal("special_playback", Status())
        Assert.True(CBool(M(M(app, "PreventFromShutdown_Timer"), "Enabled")), "auto power-off not held off")
        WaitFor(Function() Status() = "free")
        Assert.Contains(" SOUND " & Folder & "/a.wav", LoggedSince(log))
    End Sub

    ''' <summary>Delete asks first: "no" keeps the file, "yes" deletes it.</summary>
    <Fact>
    Public Sub Delete_OnlyAfterYes()
        NewFolder("a.wav", "b.wav")
        OpenFromMenu()
        WaitFor(Function() Status() = "free")
        SelectFile("a.wav")
        Click(app, "MI_Delete")
        Answer("BtNO", app)
        Assert.True(File.Exists(Folder & "/a.wav"))
        Dim log As Long = LogLength()
        Click(app, "MI_Delete")
        Answer("BtYes", app)
        Assert.False(File.Exists(Folder & "/a.wav"))
        Assert.True(File.Exists(Folder & "/b.wav"))
        WaitFor(Function() LoggedSince(log).Contains("SPEECH voicemessage deleted"))
    End Sub

    ''' <summary>The card ID is recorded as WAV whatever format is set.</summary>
    <Fact>
    Public Sub RecordCardID_AlwaysWav()
        File.Delete("/Storage Card/CardID.wav")
        SetSetting("Encoding", "MP3")
        RecordWith("miRecCardID")
        AssertWav("/Storage Card/CardID.wav", 88200)
    End Sub

    ''' <summary>An existing card ID is recorded anew once the user answers OK.</summary>
    <Fact>
    Public Sub RecordCardID_ExistingReplacedAfterOK()
        WriteWav("/Storage Card/CardID.wav")
        Click(app, "miRecCardID")
        Answer("BtOK", app)
        WaitFor(Function() Status() = "free")
        AssertWav("/Storage Card/CardID.wav", 88200)
    End Sub

    ''' <summary>An alarm sound goes to \Pronto\Beep with the number after the largest one there.</summary>
    <Fact>
    Public Sub RecordAlarm_TakesNumberAfterLargest()
        Dim names() As String = {"timalarm_07.wav", "timalarm_02.wav", "timalarm_08.wav"}
        WriteWav("/Pronto/Beep/" & names(0)) : WriteWav("/Pronto/Beep/" & names(1))
        Try
            RecordWith("miRecAlarm")
            AssertWav("/Pronto/Beep/" & names(2), 88200)
        Finally
            For Each n As String In names
                File.Delete("/Pronto/Beep/" & n)
            Next
        End Try
    End Sub

    ''' <summary>The global key R (key script): held long it records until let go; pressed short it plays the last recording.</summary>
    <Fact>
    Public Sub GlobalKeyR_LongRecordsShortPlaysLast()
        NewFolder()
        SetSetting("RecordTime", 60000)
        Dim log As Long = LogLength()
        File.AppendAllText(ProntoDevice.DeviceKeys.ScriptPath, "rec hold 1500" & vbLf)
        WaitFor(Function() Directory.GetFiles(Folder).Length = 1 AndAlso Status() = "free")
        Dim recorded As String = Directory.GetFiles(Folder).Single
        Dim bytes As Integer = CInt(New FileInfo(recorded).Length)
        Assert.InRange(bytes, 44 + 88200 \ 4, 44 + 88200 * 3 \ 2)
        AssertWav(recorded, bytes - 44)
        File.AppendAllText(ProntoDevice.DeviceKeys.ScriptPath, "rec" & vbLf)
        WaitFor(Function() LoggedSince(log).Contains(" SOUND " & recorded))
    End Sub

    ''' <summary>A .wav offered (as the file manager offers it) is taken and played.</summary>
    <Fact>
    Public Sub FileOffered_WavIsPlayed()
        NewFolder("a.wav", "b.wav")
        Dim offered As String = New FileInfo(Folder & "/a.wav").FullName
        Dim consumed As Boolean = False
        Dim log As Long = LogLength()
        DoUi(Sub() Pronto.AppManager.OfferFile(offered, New ArrayList, consumed))
        Assert.True(consumed)
        WaitFor(Function() LoggedSince(log).Contains(" SOUND " & offered))
    End Sub

    Private Sub SelectFile(ByVal name As String)
        Dim list As ListBox = CType(M(app, "LB_Files"), ListBox)
        DoUi(Sub()
                 For i As Integer = 0 To list.Items.Count - 1
                     If CStr(M(list.Items(i), "name")) = name Then list.SelectedIndex = i
                 Next
             End Sub)
    End Sub

End Class

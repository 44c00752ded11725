' Arbitrates all sound output shown here: text-to-speech speakers, a WAV player, an MP3 player and
' externally driven sound each own a clsAudioIfc, call request to get a channel number from the
' shared Manager, and are then driven by StartAud, PauseAud and StopAud events until they call
' released. init has to run first, because it creates Manager, loads the shared AudioSettings,
' builds the pause and beep helpers, enumerates voices and creates the speakers, then reapplies
' the mixer and tone settings. Speech text is queued per speaker, cut into sentence pieces, parsed
' by the chosen voice and handed to clsMySpeaker, whose status machine turns engine or timeout
' events into start, end and word-marker events. Those events flow back through Voice to
' clsSpeaker, which sends the next piece or releases the channel, and maps marker positions back
' into the caller's text through clsTextShift.
Imports System.IO
Imports Pronto.SpeechParser
Public Class Audio
  ''' <summary>
  ''' Single arbitration manager shared by every clsAudioIfc; request, released and ShutUp all go
  ''' through it, so it is Nothing until init has run.
  ''' </summary>
  Friend Shared Manager As clsAudioManager
  ''' <summary>
  ''' The values themselves live in Shared fields of AudioSettings; this instance is the object
  ''' handed to FormReader for reading and writing Pronto.xml.
  ''' </summary>
  Friend Shared AudSett As AudioSettings
#Region "SpeakerSystem"
  ''' <summary>
  ''' Settings file for the System and Content speakers (sections "SystemVoice" and "ReadingVoice")
  ''' and for per-voice parameter sets (sections named from the voice name and speaker type).
  ''' </summary>
  Private Shared XML_File As String = "SpeakerSettings.xml"
  ''' <summary>
  ''' Created by clsSpeaker.common.InitSpeakers; Voice.KillIfUnused and ActivateIfUsed inspect these
  ''' fields to decide whether a voice engine is still needed.
  ''' </summary>
  Public Shared SpeakerSystem As clsSpeaker, SpeakerContent As clsSpeaker
  ''' <summary>
  ''' Created with no voice and it never reads or writes settings, so its voices stay Nothing until
  ''' SetSingleVoice or SetAutoVoices assigns them.
  ''' </summary>
  Friend Shared SpeakerTemp As clsSpeaker
  ''' <summary>
  ''' Beep helper used by beep and play_wav_or_mp3.
  ''' </summary>
  Private Shared bp As clsAudioBeep
  ''' <summary>
  ''' Pause helper; beep queues a 100 ms pause through it before each beep, and Audio.pause queues
  ''' arbitrary pauses.
  ''' </summary>
  Private Shared WithEvents pa As clsAudioPause
#End Region

#Region "init"
  ''' <summary>
  ''' Order matters: Manager must exist before any request, AudioSettings must be loaded before
  ''' Mixer.init pushes the master volume and before the tone values are written, and speakers are
  ''' created only after settings are in place.
  ''' </summary>
  Friend Shared Sub init()
    Manager = New clsAudioManager
    AudSett = New AudioSettings
    ' Overwrites the Shared defaults in AudioSettings with whatever Pronto.xml holds.
    FormReader.ReadUserData(AudSett, "Pronto.xml", "")
    pa = New clsAudioPause
    bp = New clsAudioBeep
    ' Enumerates the installed voices and builds the System, Content and Temp speakers.
    clsSpeaker.common.init()
    ' Forces the stored master volume out to the device once at start-up.
    Mixer.init()
    ProntoLib.SoundChip.AdvancedAudio.Initialize(True)
    ' Clamps bass and treble into -5..5 before applying them; the SaveSettings call that follows
    ' therefore stores the clamped values.
    SetCodec_BassTreble()
    SaveSettings()
  End Sub
  Friend Shared Sub SaveSettings()
    FormReader.WriteUserData(AudSett, "Pronto.xml", "")
  End Sub
  ''' <summary>
  ''' Persisted audio values with their defaults; the fields are Shared, so every reader and the
  ''' FormReader instance see the same values.
  ''' </summary>
  Friend Class AudioSettings
    Public Shared MasterVolume As Integer = 75
    Public Shared MP3Volume As Integer = 50
    Public Shared MP3Balance As Integer = 0
    Public Shared BassTurboBoost As Boolean = False
    Public Shared BassBoost As Integer = 0
    Public Shared TrebleBoost As Integer = 0
    ''' <summary>
    ''' Rate shift used by clsMySpeaker.SetSpeakerSettings only for continuous reading; the default
    ''' 0 leaves the rate untouched.
    ''' </summary>
    Public Shared ReadingVoice_RateShiftContRead As Integer
  End Class
#End Region
  ''' <summary>
  ''' Static front end for master and MP3 volume: both setters clamp into 0..100 and act only when
  ''' the value really changes.
  ''' </summary>
  Public Class Mixer
    Public Shared Event OnMP3VolumeChanged(ByVal volume As Integer)

    ''' <summary>
    ''' Setter clamps first, e.g. 150 becomes 100 and -3 becomes 0; the value is written to the
    ''' utilities master volume only when Config reports that the device has no volume control of
    ''' its own.
    ''' </summary>
    Public Shared Property MasterVolume() As Integer
      Get
        Return AudioSettings.MasterVolume
      End Get
      Set(ByVal value As Integer)
        If value < 0 Then value = 0
        If value > 100 Then value = 100
        If value <> AudioSettings.MasterVolume Then
          AudioSettings.MasterVolume = value
          If Not Config.DeviceHasVolumeControl() Then
            ProntoLib2.Utilities.MasterVolume = CShort(value)
          End If
        End If
      End Set
    End Property

    ''' <summary>
    ''' Clamps into 0..100 and raises OnMP3VolumeChanged only on a change; MP3Player.volume writes
    ''' AudioSettings.MP3Volume directly and so does not raise this event.
    ''' </summary>
    Public Shared Property MP3Volume() As Integer
      Get
        Return AudioSettings.MP3Volume
      End Get
      Set(ByVal value As Integer)
        If value < 0 Then value = 0
        If value > 100 Then value = 100
        If value <> AudioSettings.MP3Volume Then
          AudioSettings.MP3Volume = value
          RaiseEvent OnMP3VolumeChanged(value)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Because the setter ignores unchanged values, writing 0 and then the stored value forces the
    ''' stored volume out to the device, e.g. stored 75 pushes 0 and then 75; with a stored 0
    ''' neither write changes anything, so nothing is pushed.
    ''' </summary>
    Friend Shared Sub init()
      Dim q As Integer = MasterVolume
      MasterVolume = 0
      MasterVolume = q
    End Sub
  End Class

#Region "clsSpeaker"
  ''' <summary>
  ''' One speaking channel (System, Content or Temp) with its own settings, voice choice (one single
  ''' voice or one voice per language area), parser control and queue of pending utterances. speak
  ''' queues a clsSpData and requests a channel; when the manager starts it, pieces are sent one by
  ''' one to a Voice, each piece end sends the next, and after the last one the channel is released.
  ''' </summary>
  Public Class clsSpeaker
#Region "init"
    ''' <summary>
    ''' Immer ans Ende.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class common
      ''' <summary>
      ''' When True, ordinary speak calls are not spoken but still report EndOfSpeech at once;
      ''' spelled dots are still queued.
      ''' </summary>
      Public Shared mute As Boolean
      ''' <summary>
      ''' Voices must be enumerated before InitSpeakers, because GetFallbackVoice and FindVoice
      ''' search AllVoices; mute is cleared last.
      ''' </summary>
      Friend Shared Sub init()
        EnumerateSpDevices()
        InitSpeakers()
        mute = False
      End Sub
      ''' <summary>
      ''' Filled once and sorted with Voice.CompareTo, so licensed voices come first, then voices in
      ''' the device language, then by language number and name.
      ''' </summary>
      Friend Shared AllVoices As New List(Of Voice)
      ''' <summary>
      ''' Expects the layout speech root, one directory per version, one directory per language,
      ''' then ProntoVoice*.xml files; each file builds a Voice, which reads its XML, tests its
      ''' license and reads and writes its parameters. A missing speech root makes GetDirectories
      ''' throw.
      ''' </summary>
      Private Shared Sub EnumerateSpDevices()
        Dim VersionDirInfo As New DirectoryInfo(Strings.Pathes.Speech)
        For Each VersionDir As DirectoryInfo In VersionDirInfo.GetDirectories()
          For Each LanguageDir As DirectoryInfo In VersionDir.GetDirectories()
            For Each Voicefile As FileInfo In LanguageDir.GetFiles("ProntoVoice*.xml")
              AllVoices.Add(New Voice(Voicefile.FullName))
            Next
          Next
        Next
        AllVoices.Sort()
      End Sub
      ''' <summary>
      ''' Speakers are created before ActivateUsedVoices, because UsedBySpk looks at SpeakerSystem,
      ''' SpeakerContent and SpeakerTemp to decide which engines to start.
      ''' </summary>
      Private Shared Sub InitSpeakers()
        Dim SystemVoice As Voice = GetFallbackVoice(Config.SystemVoice)
        Dim ReadingVoice As Voice = GetFallbackVoice(Config.ReadingVoice)
        SpeakerSystem = New clsSpeaker(SystemVoice, enSpeakerType.System)
        SpeakerContent = New clsSpeaker(ReadingVoice, enSpeakerType.Content)
        SpeakerTemp = New clsSpeaker(Nothing, enSpeakerType.Temp)

        ActivateUsedVoices()
        ' Only a missing system voice is logged; a missing reading voice is not reported here.
        If SystemVoice Is Nothing Then
          Globals.err_file.write("no voice found", True)
        End If
      End Sub
      ''' <summary>
      ''' Gets the first voice from the config variable or the first available voice (for arabic, russian, ..)
      ''' </summary>
      Friend Shared Function GetFallbackVoice(ByVal name As String) As Voice
        ' Among licensed voices only: a case-insensitive name match returns at once; otherwise the
        ' first licensed voice in the device language wins, else the first licensed voice of all,
        ' else Nothing. Example with sorted voices deA, deB, enC on a German device and an unknown
        ' name: deA is returned.
        Dim ArbitraryWorkingVoice As Voice = Nothing
        Dim best As Voice = Nothing
        For Each v As Voice In AllVoices
          If v.IsLicensed Then
            If v.DesignData.Name.ToLower = name.ToLower Then Return v
            If best Is Nothing Then
              If v.DesignData.Language = Config.DeviceLanguage Then best = v
            End If
            If ArbitraryWorkingVoice Is Nothing Then ArbitraryWorkingVoice = v
          End If
        Next
        If best IsNot Nothing Then
          Return best
        Else
          Return ArbitraryWorkingVoice
        End If
      End Function
      ''' <summary>
      ''' Disposes the engine of every voice no speaker references any more.
      ''' </summary>
      Friend Shared Sub KillUnusedVoices()
        For Each v As Voice In AllVoices
          v.KillIfUnused()
        Next
      End Sub
      ''' <summary>
      ''' Starts an engine only for voices some speaker references.
      ''' </summary>
      Friend Shared Sub ActivateUsedVoices()
        For Each v As Voice In AllVoices
          v.ActivateIfUsed()
        Next
      End Sub
      ''' <summary>
      ''' Returns the first voice of that language that already has an engine; if none has one, the
      ''' last voice of that language in sort order, licensed or not; Nothing if the language has no
      ''' voice.
      ''' </summary>
      Friend Shared Function GetMatchingVoice(ByVal language As Integer) As Voice
        Dim LastFoundVoice As Voice = Nothing
        For Each v As Voice In AllVoices
          If v.DesignData.Language = language Then
            If v.IsAvailable() Then Return v
            LastFoundVoice = v
          End If
        Next
        Return LastFoundVoice
      End Function
    End Class
#End Region
#Region "clsSpeaker"
    ''' <summary>
    ''' Values index Voice.Parameters 0..2; max equals Temp, so loops from System to max cover all
    ''' three types.
    ''' </summary>
    Friend Enum enSpeakerType
      System = 0
      Content = 1
      Temp = 2
      max = 2
    End Enum
    ''' <summary>
    ''' Fixed at construction; selects the settings section and the parameter set used by the voice.
    ''' </summary>
    Friend ReadOnly SpeakerType As enSpeakerType
    ''' <summary>
    ''' Caller hooks for one utterance: the status callback gets start, end and discard, the marker
    ''' callback gets positions in the caller's text, and cookie is passed back unchanged to both.
    ''' </summary>
    Public Class SpeechNotifications
      Public Enum NotificationTypes
        StartOfSpeech
        EndOfSpeech
        SpeechDiscarded
      End Enum
      ''' <summary>
      ''' position is an index into the text given to speak, or -1 when the utterance has ended.
      ''' </summary>
      Public Delegate Sub SpeechMarkerCallbackFn(ByVal position As Integer, ByVal cookie As Object)
      Public Delegate Sub SpeechStatusCallbackFn(ByVal type As NotificationTypes, ByVal cookie As Object)

      Public MarkerCallback As SpeechMarkerCallbackFn = Nothing
      Public StatusCallback As SpeechStatusCallbackFn = Nothing
      Public cookie As Object
      ''' <summary>
      ''' Read in speak to choose the SpeakVolumeChanges flag, in send_next_textpiece to avoid
      ''' sentence splitting, and in SetSpeakerSettings to shift rate or pitch.
      ''' </summary>
      Friend SpeechMode As enSpeechMode = enSpeechMode.Normal
      Public Sub New(ByVal StatusCallback As SpeechStatusCallbackFn, Optional ByVal MarkerCallback As SpeechMarkerCallbackFn = Nothing, Optional ByVal cookie As Object = Nothing)
        Me.MarkerCallback = MarkerCallback
        Me.StatusCallback = StatusCallback
        Me.cookie = cookie
      End Sub
      Friend Enum enSpeechMode
        Normal
        ContinousRead
        BlockRead
        AutoHelp
      End Enum
    End Class
    ''' <summary>
    ''' One queued utterance. pos_akt is where the piece now being spoken starts in text and
    ''' pos_next where the next piece starts; text is finished when pos_next reaches its length.
    ''' </summary>
    Friend Class clsSpData
      Public text As String
      Public pos_next As Integer
      Public pos_akt As Integer
      Public pri As Audio.enPriority
      ''' <summary>
      ''' 0 until the manager's channel number is known; get_data binds the first entry still at 0
      ''' to a channel.
      ''' </summary>
      Public num As Integer
      Public notify As SpeechNotifications
      Public parserControlData As ParserControl
      Public brlCuID As BrailleCoding.BrailleCultureID
      Public spellIndex As Integer
      ''' <summary>
      ''' Filled in by send_next_textpiece so engine events can be routed back to this speaker and
      ''' voice.
      ''' </summary>
      Public Speaker As clsSpeaker = Nothing
      Public Voice As Voice = Nothing
      ''' <summary>
      ''' When True, language-area splitting is skipped and the speaker's normal voice choice is
      ''' used.
      ''' </summary>
      Public UseMainVoice As Boolean = False
      Public Sub New(ByVal text As String, ByVal pri As Audio.enPriority, ByVal num As Integer, ByVal parserControlData As ParserControl, _
                     Optional ByVal spellIndex As Integer = -1, Optional ByVal brlCuID As BrailleCoding.BrailleCultureID = Nothing, _
                     Optional ByRef SpeechNotifications As SpeechNotifications = Nothing)
        Me.text = text
        Me.num = num
        Me.pri = pri
        pos_next = 0
        pos_akt = 0
        notify = SpeechNotifications
        Me.parserControlData = parserControlData
        Me.brlCuID = brlCuID
        Me.spellIndex = spellIndex
      End Sub
    End Class
    ''' <summary>
    ''' Reads and writes this speaker type's parameter set on the current single voice. If that
    ''' voice is Nothing the exception is swallowed and the getter returns 0; the setter clamps into
    ''' 0..100 and does nothing while automatic voice selection is on.
    ''' </summary>
    Public Property volume() As Integer
      Get
        Try ''AC_NULL
          Return MySingleVoice.volume(SpeakerType)
        Catch
        End Try
      End Get
      Set(ByVal value As Integer)
        If value < 0 Then value = 0
        If value > 100 Then value = 100
        If Not settings.AutoVoiceSel Then
          Try ''AC_NULL
            MySingleVoice.volume(SpeakerType) = value
          Catch
          End Try
        End If
      End Set
    End Property
    ''' <summary>
    ''' Same pattern as volume: single voice, this speaker type, clamped to 0..100, ignored in
    ''' automatic voice selection.
    ''' </summary>
    Public Property rate() As Integer
      Get
        Try ''AC_NULL
          Return MySingleVoice.rate(SpeakerType)
        Catch
        End Try
      End Get
      Set(ByVal value As Integer)
        If value < 0 Then value = 0
        If value > 100 Then value = 100
        If Not settings.AutoVoiceSel Then
          Try ''AC_NULL
            MySingleVoice.rate(SpeakerType) = value
          Catch
          End Try
        End If
      End Set
    End Property
    ''' <summary>
    ''' Same pattern as volume and rate for the pitch parameter.
    ''' </summary>
    Public Property pitch() As Integer
      Get
        Try
          Return MySingleVoice.pitch(SpeakerType)
        Catch
        End Try
      End Get
      Set(ByVal value As Integer)
        If value < 0 Then value = 0
        If value > 100 Then value = 100
        If Not settings.AutoVoiceSel Then
          Try
            MySingleVoice.pitch(SpeakerType) = value
          Catch
          End Try
        End If
      End Set
    End Property

    ''' <summary>
    ''' Plain speaking with ParserControl.Normal, no spelling index and the language-area voice
    ''' choice left on.
    ''' </summary>
    Public Sub speak(ByVal text As String, Optional ByVal SpeechNotifications As SpeechNotifications = Nothing, Optional ByVal unerasable As Boolean = False)
      speak(text, ParserControl.Normal, -1, Nothing, SpeechNotifications, unerasable, False)
    End Sub
    '''<summary>
    '''Verarztet Text und spielt ihn mit Pauzen zwischen Sätzen
    '''</summary>
    ''' <param name="text">Text, der gesprochen werden soll</param>
    ''' <param name="control">Verbosity und Number settings</param>
    ''' <param name="spellIndex">Falls control.verbosity = enVerbosity.SpellDots: Das pos-te char wird ausgesprochen</param>
    ''' <param name="brlCuID">Sprachenkennung CultureID als twodots-text oder byte, oder Nothing. Darf nur gesetzt werden, wenn auch Parser verwendet wird.</param>
    ''' <param name="SpeechNotifications">Falls gesetzt, schreibt es notifications zurück</param>
    ''' <param name="unerasable"></param>
    Public Sub speak(ByVal text As String, ByVal control As ParserControl, Optional ByVal spellIndex As Integer = -1, Optional ByVal brlCuID As BrailleCoding.BrailleCultureID = Nothing, Optional ByVal SpeechNotifications As SpeechNotifications = Nothing, Optional ByVal unerasable As Boolean = False, Optional ByVal UseMainVoice As Boolean = False)

      ' Nothing is queued and no notification is sent when the single voice has no engine, even
      ' when automatic voice selection is on.
      If Not MySingleVoice.IsAvailable Then Return
      If control Is Nothing Then control = ParserControl.Normal
      ' Spelling by dots queues one request per character with UseMainVoice True; a spellIndex
      ' outside the text speaks nothing.
      If control.verbosity = enVerbosity.SpellDots Then
        Dim l, i As Integer
        If spellIndex = -1 Then
          l = text.Length - 1
          For i = 0 To l
            speak(GetSpellText(text(i), 3), ParserControl.Normal, , , , , True)
          Next
        ElseIf spellIndex < text.Length And spellIndex >= 0 Then
          speak(GetSpellText(text(spellIndex), 3), ParserControl.Normal, , , , , True)
        End If
      ElseIf common.mute Then
        If SpeechNotifications IsNot Nothing Then
          If SpeechNotifications.StatusCallback IsNot Nothing Then : SpeechNotifications.StatusCallback(SpeechNotifications.NotificationTypes.EndOfSpeech, SpeechNotifications.cookie)
          End If
        End If
      ElseIf text <> Nothing AndAlso text.Length > 0 Then
        ' When Globals.Codec.Speaker is False, a 100 ms pause is queued before the speech.
        If Not Globals.Codec.Speaker Then Audio.pause(100, Nothing, Nothing)
        ' The entry is added before request, so if StartAud arrives before request returns,
        ' get_data still finds it through its num of 0.
        Dim data As New clsSpData(text, enPriority.NORMAL, 0, control, spellIndex, brlCuID, SpeechNotifications)
        data.UseMainVoice = UseMainVoice
        dataList.Add(data)
        ' Continuous and block reading pass False as SpeakVolumeChanges to the manager, other
        ' speech passes True.
        Dim pause_spk As Boolean = False
        If SpeechNotifications IsNot Nothing Then
          If (SpeechNotifications.SpeechMode = SpeechNotifications.enSpeechMode.ContinousRead) Or (SpeechNotifications.SpeechMode = SpeechNotifications.enSpeechMode.BlockRead) Then pause_spk = True
        End If
        ' The returned channel number replaces the 0 placeholder.
        data.num = ifc.request(enPriority.NORMAL, unerasable, Not pause_spk, data)
      End If
    End Sub
    ''' <summary>
    ''' The spell text is passed with DontParse, so it is spoken exactly as GetSpellText built it,
    ''' with the main voice.
    ''' </summary>
    Public Sub spell_char(ByVal c As Char, ByVal level As Integer)
      speak(GetSpellText(c, level), ParserControl.DontParse, , , , , True)
    End Sub
    ''' <summary>
    ''' The whole word goes to the parser with the Spell control, which decides how each letter is
    ''' spoken.
    ''' </summary>
    Public Sub spell_word(ByVal txt As String)
      speak(txt, ParserControl.Spell, , , , , True)
    End Sub
    ''' <summary>
    ''' Level 0 or 1 gives the short spelling, 2 the expanded spelling and 3 the dot pattern. A
    ''' result of Nothing falls back to the short spelling; any other level leaves the result as the
    ''' empty string it started with.
    ''' </summary>
    Public Function GetSpellText(ByVal c As Char, ByVal level As Integer) As String
      Dim result As String = ""
      If level = 3 Then
        ' A space and ChrW(10240) are not described by dots; they drop to level 1 and are spoken
        ' as a space.
        If c = " " OrElse c = ChrW(10240) Then level = 1 : c = " "
      End If
      ' The parser property looks the parser up on each access, so it is fetched once here.
      Dim p As SpeechParser.Parser = parser
      Select Case level
        Case 0, 1
          If p Is Nothing Then
            result = simpleParser.get_stb(c)
          Else
            result = p.Parse(c.ToString(), ParserControl.Spell, ParserControlData, -1, Nothing, AddressOf clsTextShift.add)
          End If
        Case 2
          If p Is Nothing Then
            result = simpleParser.get_ltb(c)
          Else
            result = p.Parse(c.ToString(), ParserControl.SpellExpanded, ParserControlData, -1, Nothing, AddressOf clsTextShift.add)
          End If
        Case 3
          If p Is Nothing Then
            result = simpleParser.get_ltb_text("dots", result)
          Else
            result = Strings.RichtextboxControl.Sp_Brailledots
          End If
          ' The dot pattern from the Braille tables follows the word for dots.
          result &= " " & Braille.Tables.char_to_dotstring(c)
          ' In localisation editing the numeric code of the character is appended, e.g. "A" adds
          ' ". unicode 65".
          If Config.EditLocalize Then
            result &= ". unicode " & AscW(c).ToString()
          End If
      End Select

      If result Is Nothing Then
        If p Is Nothing Then
          result = simpleParser.get_stb(c)
        Else
          result = p.Parse(c.ToString(), ParserControl.Spell, ParserControlData, -1, Nothing, AddressOf clsTextShift.add)
        End If
      End If
      Return result
    End Function
    ''' <summary>
    ''' Temp speakers skip reading settings, voice setup and saving, so their voices stay Nothing.
    ''' ParserControlData starts as Reading and is then adjusted from the stored settings.
    ''' </summary>
    Friend Sub New(ByVal FallbackVoice As Voice, ByVal SpkType As enSpeakerType)
      SpeakerType = SpkType
      settings = New clsSettings()
      ifc = New clsAudioIfc
      dataList = New ArrayList
      is_speaking_num = 0
      ParserControlData = ParserControl.Reading
      If SpkType <> enSpeakerType.Temp Then
        ReadSettings()
        SetParserControlData()
        SetVoices(FallbackVoice)
        ' Writes the settings back at once, so the file holds the values actually in use.
        SaveSettings()
      End If
    End Sub
    ''' <summary>
    ''' AutoVoices is a comma list indexed by enLanguageArea; missing, blank or unknown names take
    ''' the fallback. Example ",Anna": slot 0 and slots 2..5 get the fallback, slot 1 gets Anna if a
    ''' licensed voice has that name.
    ''' </summary>
    Friend Sub SetVoices(ByVal FallbackVoice As Voice)
      MySingleVoice = FindVoice(settings.SingleVoice, FallbackVoice)
      Dim sa() As String = settings.AutoVoices.Split(",".ToCharArray)
      For i As enLanguageArea = 0 To enLanguageArea.max
        If i >= sa.Length OrElse sa(i).Trim() = "" Then
          MyVoices(i) = FallbackVoice
        Else
          MyVoices(i) = FindVoice(sa(i), FallbackVoice)
        End If
      Next
    End Sub
    ''' <summary>
    ''' Licensed voices only, name compared case-insensitively; an empty name or no match returns
    ''' the fallback.
    ''' </summary>
    Private Function FindVoice(ByVal voicename As String, ByVal fallback As Voice) As Voice
      If voicename = "" Then Return fallback
      For Each v As Voice In common.AllVoices
        If v.IsLicensed Then
          If v.DesignData.Name.ToLower() = voicename.ToLower() Then
            Return v
          End If
        End If
      Next
      Return fallback
    End Function
    ''' <summary>
    ''' The old voice is cleared before KillUnusedVoices so its engine can be disposed when no other
    ''' speaker uses it; returning early for the same voice keeps its engine alive. Passing Nothing
    ''' leaves the speaker with no single voice.
    ''' </summary>
    Friend Sub SetSingleVoice(ByVal v As Voice)
      If MySingleVoice Is v Then Exit Sub
      MySingleVoice = Nothing
      common.KillUnusedVoices()
      If v Is Nothing Then Exit Sub
      MySingleVoice = v
      v.MakeAvailable()
    End Sub
    Friend Function GetSingleVoice() As Voice
      Return MySingleVoice
    End Function

    ''' <summary>
    ''' Expects at least max+1 entries; engines are not started here, ActivateAutoVoices does that.
    ''' </summary>
    Friend Sub SetAutoVoices(ByVal v() As Voice)
      For i As enLanguageArea = 0 To enLanguageArea.max
        MyVoices(i) = v(i)
      Next
    End Sub
    ''' <summary>
    ''' Unreferenced engines are disposed first, then every filled slot gets an engine; empty slots
    ''' are skipped.
    ''' </summary>
    Friend Sub ActivateAutoVoices()
      common.KillUnusedVoices()
      For i As enLanguageArea = 0 To enLanguageArea.max
        If MyVoices(i) Is Nothing Then Continue For
        MyVoices(i).MakeAvailable()
      Next
    End Sub
    ''' <summary>
    ''' Returns a new array, but the Voice objects in it are the ones this speaker uses.
    ''' </summary>
    Friend Function GetAutoVoices() As Voice()
      Dim result(enLanguageArea.max) As Voice
      For i As enLanguageArea = 0 To enLanguageArea.max
        result(i) = MyVoices(i)
      Next
      Return result
    End Function


    ''' <summary>
    ''' In automatic selection the language comes from the Neutral slot voice, otherwise from the
    ''' single voice.
    ''' </summary>
    Public ReadOnly Property language() As Integer
      Get
        Dim v As Voice = MySingleVoice
        If settings.AutoVoiceSel Then v = MyVoices(0)
        Return v.DesignData.Language

      End Get
    End Property
    Public ReadOnly Property neutralLanguage() As Integer
      Get
        Return CultureTools.NeutralCulture(language)
      End Get
    End Property

    ''' <summary>
    ''' A ParserLanguage of 0 means the voice's own Language is used for the parser lookup.
    ''' </summary>
    Private ReadOnly Property parser() As SpeechParser.Parser
      Get
        Dim v As Voice = MainVoice()
        Dim lang As Integer = v.DesignData.ParserLanguage
        If lang = 0 Then lang = v.DesignData.Language
        Return SpeechParser.Parser.GetParser(lang, v.DesignData.Language, v.DesignData.Path, False)
      End Get
    End Property

    ''' <summary>
    ''' The voice used for spelling and parser lookups: the Neutral slot in automatic selection,
    ''' otherwise the single voice.
    ''' </summary>
    Private Function MainVoice() As Voice
      If settings.AutoVoiceSel Then
        Return MyVoices(0)
      Else
        Return MySingleVoice
      End If
    End Function

    ''' <summary>
    ''' Calls the parser property, so it performs a full parser lookup each time.
    ''' </summary>
    Public ReadOnly Property HasParser() As Boolean
      Get
        Return Not (parser Is Nothing)
      End Get
    End Property
    Public Property ParserControlData() As ParserControl
      Get
        Return _parserControlData
      End Get
      Set(ByVal value As ParserControl)
        _parserControlData = value
      End Set
    End Property
    ''' <summary>
    ''' MyVoices has one slot per enLanguageArea value, 0..5.
    ''' </summary>
    Private MyVoices(enLanguageArea.max) As Voice, MySingleVoice As Voice
    ''' <summary>
    ''' Holds at most 10 recent pieces (trimmed, non-empty original text); the oldest is removed
    ''' first.
    ''' </summary>
    Friend LastMessages As New ArrayList
    ''' <summary>
    ''' When True, spoken pieces are not added to LastMessages.
    ''' </summary>
    Friend DontRememberMessage As Boolean = False
    Private _parserControlData As ParserControl
    ''' <summary>
    ''' Uses the same voice choice as MainVoice and the same ParserLanguage fallback as the parser
    ''' property.
    ''' </summary>
    Private ReadOnly Property simpleParser() As SpeechParser.SimpleParser
      Get
        Dim v As Voice = MySingleVoice
        If settings.AutoVoiceSel Then v = MyVoices(0)
        Dim lang As Integer = v.DesignData.ParserLanguage
        If lang = 0 Then lang = v.DesignData.Language
        Return SpeechParser.SimpleParser.GetParser(lang)
      End Get
    End Property


    ''' <summary>
    ''' This speaker's link to the Manager; its StartAud, PauseAud, StopAud and note_delete events
    ''' drive the queue.
    ''' </summary>
    Private WithEvents ifc As clsAudioIfc
    ''' <summary>
    ''' Channel number of the utterance being spoken, 0 when idle.
    ''' </summary>
    Private is_speaking_num As Integer
    ''' <summary>
    ''' Pending utterances in request order; the one being spoken stays in the list until it ends.
    ''' </summary>
    Private dataList As ArrayList
    ''' <summary>
    ''' Exact num match first; otherwise the first entry still at 0 is bound to this number, which
    ''' covers a start arriving before request returned.
    ''' </summary>
    Private Function get_data(ByVal num As Integer) As clsSpData
      For Each d As clsSpData In dataList
        If d.num = num Then Return d
      Next
      For Each d As clsSpData In dataList
        If d.num = 0 Then d.num = num : Return d
      Next
      Return Nothing
    End Function

#Region "Parsing utility"
    ''' <summary>
    ''' Called after each piece ends. If another piece was sent it returns 0, so no end is reported;
    ''' once the text is used up the entry is removed, is_speaking_num is cleared before the channel
    ''' is released, and 1 tells the caller the whole utterance has ended.
    ''' </summary>
    Private Function EndOfSpeech() As Boolean
      If is_speaking_num Then
        Dim d As clsSpData = get_data(is_speaking_num)
        If Not send_next_textpiece(d) Then
          Dim num As Integer = is_speaking_num : is_speaking_num = 0 : dataList.Remove(d) : ifc.released(num, True)
          Return 1
        End If
      End If
      Return 0
    End Function

    Private LastSpokenString As String
    ''' <summary>
    ''' Returns False once pos_next reaches the end. The piece is the whole rest for continuous or
    ''' block reading and for spelling; otherwise it runs to the sentence end, capped at 1000
    ''' characters, e.g. 2500 characters with no sentence end give pieces 0..1000, 1000..2000 and
    ''' 2000..2500.
    ''' </summary>
    Private Function send_next_textpiece(ByVal d As clsSpData) As Boolean
      If d.pos_next >= d.text.Length Then Return 0
      Dim l As Integer
      If (d.notify IsNot Nothing AndAlso (d.notify.SpeechMode = SpeechNotifications.enSpeechMode.ContinousRead OrElse d.notify.SpeechMode = SpeechNotifications.enSpeechMode.BlockRead)) OrElse d.spellIndex >= 0 Then
        l = d.text.Length
      Else
        l = get_sentence_end(d.text, d.pos_next)
        If l - d.pos_next > 1000 Then
          l = d.pos_next + 1000
        End If
      End If
      Dim LanArea As enLanguageArea = enLanguageArea.Neutral
      ' Automatic selection may shorten the piece at the first change of language area; for
      ' spelling the full end is restored, so only the voice choice is affected.
      If settings.AutoVoiceSel And Not d.UseMainVoice Then
        Dim lo As Integer = l
        LanArea = GetLanguage(d.text, d.pos_next, l)
        If d.spellIndex >= 0 Then l = lo
      End If
      ' clsTextShift is Shared, so sending a piece on any speaker resets the one mapping table the
      ' parser fills through clsTextShift.add.
      Dim text As String = d.text.Substring(d.pos_next, l - d.pos_next)
      clsTextShift.init()
      clsTextShift.TextLength = text.Length
      d.pos_akt = d.pos_next
      d.pos_next = l
      d.Speaker = Me
      ' The single voice is used for Temp speakers, in single-voice mode, and when the area slot
      ' is empty or its voice has no engine.
      If SpeakerType = enSpeakerType.Temp OrElse Not settings.AutoVoiceSel OrElse MyVoices(LanArea) Is Nothing OrElse Not MyVoices(LanArea).IsAvailable Then
        d.Voice = MySingleVoice
      Else
        d.Voice = MyVoices(LanArea)
      End If
      Dim NewText As String
      ' A voice gets either a full parser or, when none exists for its language, a simple parser
      ' in MakeAvailable.
      Dim p As SpeechParser.Parser = d.Voice.Parser
      If p IsNot Nothing Then
        NewText = p.Parse(text, d.parserControlData, ParserControlData, d.spellIndex, d.brlCuID, AddressOf clsTextShift.add)
      Else
        NewText = d.Voice.SimpleParser.Parse(text, d.parserControlData, ParserControlData, d.spellIndex, d.brlCuID, AddressOf clsTextShift.add)
      End If
      ' An empty parse result is replaced by a space, so the engine is always handed some text.
      If NewText = "" Then NewText = " "
      ' Kept because word-marker indices from the engine refer to this parsed text, not to the
      ' original.
      LastSpokenString = NewText
      d.Voice.speak(NewText, d, SpeakerType)

      ' Only the trimmed original text of the piece is remembered, never the parsed form.
      text = text.Trim
      If Not DontRememberMessage AndAlso text <> "" Then
        LastMessages.Add(New clsLastMessage(text, Me))
        If LastMessages.Count > 10 Then LastMessages.RemoveAt(0)
      End If
      Return 1
    End Function

    ''' <summary>
    ''' Returns the index just past the first sentence from start. A double carriage return bounds
    ''' the search, ending after both characters; otherwise the first '.', '!' or '?' followed by a
    ''' word break ends it, or one followed by an apostrophe, double quote or closing parenthesis
    ''' and then a word break. Trailing word breaks are then included; without any end mark the
    ''' string length is returned.
    ''' </summary>
    Friend Shared Function get_sentence_end(ByRef s As String, ByVal start As Integer) As Integer
      Dim d, l As Integer
      Dim ch As Char
      l = s.Length
      d = s.IndexOf(vbCr & vbCr, start)
      If d >= 0 Then l = d + 2

      d = start
      Do While d < l
        d = s.IndexOfAny(".!?".ToCharArray, d)
        If d < 0 Then Exit Do
        If d + 1 >= l Then Exit Do
        ch = s.Chars(d + 1)
        ' The end is placed after the character following the mark, so the break belongs to this
        ' sentence.
        If Strings.is_word_break(ch) Then l = d + 2 : Exit Do
        If ch = "'" Or ch = """" Or ch = ")" Then
          If d + 2 >= s.Length Then Exit Do
          ch = s.Chars(d + 2)
          If Strings.is_word_break(ch) Then l = d + 3 : Exit Do
        End If
        d += 1
      Loop

      'skip behind 3/32
      Do While l < s.Length AndAlso Strings.is_word_break(s.Chars(l))
        l += 1
      Loop

      Return l
    End Function

    ''' <summary>
    ''' Advances past word-break characters to the next other character, but never beyond the last
    ''' character.
    ''' </summary>
    Private Function AlignSpeechmarker(ByVal Marker As Integer, ByVal text As String) As Integer
      While Marker < text.Length - 1 AndAlso Strings.is_word_break(text.Chars(Marker))
        Marker += 1
      End While
      Return Marker
    End Function
    ''' <summary>
    ''' The first non-neutral character fixes the area; at the first character of a different
    ''' non-neutral area, pend is moved there so the piece stops before it. Example "abc αβγ": area
    ''' Western, pend becomes 4. Only neutral characters give Neutral.
    ''' </summary>
    Private Function GetLanguage(ByVal txt As String, ByVal start As Integer, ByRef pend As Integer) As enLanguageArea
      Dim la, lla As enLanguageArea
      Dim low As enLanguageArea = enLanguageArea.Neutral
      For i As Integer = start To pend - 1
        la = GetCharLanguage(txt(i))
        If la <> enLanguageArea.Neutral AndAlso low <> enLanguageArea.Neutral AndAlso la <> low Then
          pend = i
          Exit For
        ElseIf la <> enLanguageArea.Neutral Then
          low = la
        End If
      Next
      lla = low
      Return lla
    End Function
    ''' <summary>
    ''' Whitespace, punctuation, the listed symbols and the first numeric ranges are neutral, so
    ''' digits never split a piece; the remaining ranges are tested in order and the first match
    ''' wins, and anything unmatched is neutral.
    ''' </summary>
    Private Function GetCharLanguage(ByVal ch As Char) As enLanguageArea
      Dim cpoint As Integer = AscW(ch)
      If Char.IsWhiteSpace(ch) OrElse Char.IsPunctuation(ch) Then Return enLanguageArea.Neutral
      If ch = "<" OrElse ch = ">" OrElse ch = "&" OrElse ch = """" Then Return enLanguageArea.Neutral

      If cpoint = 247 Then Return enLanguageArea.Neutral
      If cpoint >= 33 AndAlso cpoint <= 64 Then Return enLanguageArea.Neutral
      If cpoint >= 91 AndAlso cpoint <= 96 Then Return enLanguageArea.Neutral
      If cpoint >= 123 AndAlso cpoint <= 191 Then Return enLanguageArea.Neutral

      If cpoint >= 1025 AndAlso cpoint <= 1257 Then Return enLanguageArea.Russian
      If cpoint >= 1548 AndAlso cpoint <= 1790 Then Return enLanguageArea.Arabic
      If cpoint >= 64336 AndAlso cpoint <= 64610 Then Return enLanguageArea.Arabic
      If cpoint >= 65010 AndAlso cpoint <= 65276 Then Return enLanguageArea.Arabic
      If cpoint >= 7936 AndAlso cpoint <= 8191 Then Return enLanguageArea.Greek
      If cpoint >= 880 AndAlso cpoint <= 1023 Then Return enLanguageArea.Greek
      If cpoint >= 11392 AndAlso cpoint <= 11519 Then Return enLanguageArea.Greek
      If cpoint >= 1456 AndAlso cpoint <= 1524 Then Return enLanguageArea.Hebrew
      If cpoint >= 64285 AndAlso cpoint <= 64335 Then Return enLanguageArea.Hebrew
      If cpoint >= 0 AndAlso cpoint <= 591 Then Return enLanguageArea.Western
      If cpoint >= 7680 AndAlso cpoint <= 7935 Then Return enLanguageArea.Western
      If cpoint >= 11360 AndAlso cpoint <= 11391 Then Return enLanguageArea.Western
      If cpoint >= 42784 AndAlso cpoint <= 43007 Then Return enLanguageArea.Western
      Return enLanguageArea.Neutral
    End Function
    ''' <summary>
    ''' Runs at the end of every piece; only when EndOfSpeech finished the whole utterance are the
    ''' -1 marker and the EndOfSpeech callback sent.
    ''' </summary>
    Private Sub spk_OnSpeechEnd(ByVal d As clsSpData)
      If EndOfSpeech() Then
        ProcessMarker(d, -1)
        If d.notify IsNot Nothing AndAlso d.notify.StatusCallback IsNot Nothing Then : d.notify.StatusCallback(SpeechNotifications.NotificationTypes.EndOfSpeech, d.notify.cookie)
        End If
      End If
    End Sub
    ''' <summary>
    ''' StartOfSpeech is reported only for the first piece (pos_akt 0); every piece still sends a
    ''' marker at its start.
    ''' </summary>
    Private Sub spk_OnSpeechStart(ByVal d As clsSpData)
      If d.notify IsNot Nothing AndAlso d.notify.StatusCallback IsNot Nothing AndAlso d.pos_akt = 0 Then : d.notify.StatusCallback(SpeechNotifications.NotificationTypes.StartOfSpeech, d.notify.cookie)
      End If
      ProcessMarker(d, 0)
    End Sub
    Private Sub spk_OnWordMarker(ByVal Index As Integer, ByVal d As clsSpData)
      ProcessMarker(d, Index)
    End Sub
    ''' <summary>
    ''' Index 0 maps to the piece start and -1 to the end. Other indices point into the parsed text:
    ''' they are aligned, mapped back through clsTextShift, dropped if outside the piece, then
    ''' offset by pos_akt. Example: piece at 40, a parsed change add(10,5,1), marker 20 maps to 16
    ''' and is sent as 56.
    ''' </summary>
    Private Sub ProcessMarker(ByVal d As clsSpData, ByVal index As Integer)
      If d.notify IsNot Nothing AndAlso d.notify.MarkerCallback IsNot Nothing Then
        If index = 0 Then
          SendMarker(d.pos_akt, d)
        ElseIf index = -1 Then
          SendMarker(-1, d)
        Else
          Dim newpos, oldpos As Integer
          newpos = AlignSpeechmarker(index, Me.LastSpokenString)
          oldpos = clsTextShift.get_oldpos(newpos)
          If oldpos >= 0 And oldpos < clsTextShift.TextLength Then
            oldpos += d.pos_akt
            oldpos = AlignSpeechmarker(oldpos, d.text)
            SendMarker(oldpos, d)
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Last marker sent; SendMarker drops an exact repeat of the same index for the same utterance.
    ''' </summary>
    Dim ai As Integer, aj As clsSpData
    Private Sub SendMarker(ByVal index As Integer, ByVal d As clsSpData)
      If d Is aj AndAlso index = ai Then Exit Sub
      d.notify.MarkerCallback(index, d.notify.cookie)
      aj = d : ai = index

    End Sub
    ''' <summary>
    ''' An unknown number is released at once. Otherwise entries queued before this one are removed
    ''' from dataList without a discard callback, and speaking starts with the first piece.
    ''' </summary>
    Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
      Dim d As clsSpData = get_data(num)
      If d Is Nothing Then
        ifc.released(num, True)
      Else
        Dim l As Integer = dataList.IndexOf(d)
        dataList.RemoveRange(0, l)
        is_speaking_num = d.num
        send_next_textpiece(d)
      End If
    End Sub
    ''' <summary>
    ''' Pause and stop are handled alike: setting pos_next to the end makes the next piece end
    ''' finish and release the utterance, so a paused utterance is not resumed. Only the current
    ''' non-zero channel is affected; a missing voice is tolerated.
    ''' </summary>
    Private Sub ifc_StopAndPauseAud(ByVal num As Integer) Handles ifc.PauseAud, ifc.StopAud
      If num = is_speaking_num AndAlso num Then
        Dim d As clsSpData = get_data(is_speaking_num)
        If d IsNot Nothing Then
          d.pos_next = d.text.Length
          Try ''AC_NULL
            d.Voice.ShutUp()
          Catch
          End Try
        End If
      End If
    End Sub
    ''' <summary>
    ''' Volume requests from the manager are not applied to speech.
    ''' </summary>
    Private Sub ifc_SetVolume(ByVal num As Integer, ByVal vol As Integer) Handles ifc.SetVolume
    End Sub
    ''' <summary>
    ''' The manager dropped a queued request: the caller gets SpeechDiscarded and the entry is
    ''' removed. Exit For is needed because removing from an ArrayList during For Each would make
    ''' the next step of the loop throw.
    ''' </summary>
    Private Sub ifc_note_delete(ByVal num As Integer) Handles ifc.note_delete
      For Each d As clsSpData In dataList
        If d.num = num Then
          If d.notify IsNot Nothing AndAlso d.notify.StatusCallback IsNot Nothing Then : d.notify.StatusCallback(SpeechNotifications.NotificationTypes.SpeechDiscarded, d.notify.cookie)
          End If
          dataList.Remove(d) : Exit For
        End If
      Next
    End Sub

#End Region
#Region "Settings"
    ''' <summary>
    ''' The settings dialog is told whether this is the system speaker.
    ''' </summary>
    Public Sub ShowSettings() 'Change the Settings
      Globals.ProntoMenu.SpeakerSettings.Show(SpeakerType = enSpeakerType.System)
    End Sub

    ''' <summary>
    ''' Temp speakers neither read nor write settings.
    ''' </summary>
    Friend Sub ReadSettings()
      If SpeakerType = enSpeakerType.System Then
        FormReader.ReadUserData(settings, XML_File, "SystemVoice")
      ElseIf SpeakerType = enSpeakerType.Content Then
        FormReader.ReadUserData(settings, XML_File, "ReadingVoice")
      End If
    End Sub
    ''' <summary>
    ''' Verbosity 1 means All and any other value Reading; NumberOption 1 means digits and any other
    ''' value words.
    ''' </summary>
    Friend Sub SetParserControlData()
      If settings.Verbosity = 1 Then
        ParserControlData.verbosity = enVerbosity.All
      Else
        ParserControlData.verbosity = enVerbosity.Reading
      End If
      If settings.NumberOption = 1 Then
        ParserControlData.numbersOption = enNumbersOption.digits
      Else
        ParserControlData.numbersOption = enNumbersOption.words
      End If
    End Sub
    ''' <summary>
    ''' Copies the live state into settings and returns that same instance. AutoVoices always gets
    ''' max commas, e.g. only the Western slot set gives ",Anna,,,,", and empty names read back as
    ''' the fallback in SetVoices. SingleVoice is left unchanged when there is no single voice.
    ''' </summary>
    Friend Function GetSettings() As clsSettings
      If MySingleVoice IsNot Nothing Then settings.SingleVoice = MySingleVoice.DesignData.Name
      settings.AutoVoices = ""
      For i As enLanguageArea = 0 To enLanguageArea.max
        If MyVoices(i) IsNot Nothing Then settings.AutoVoices &= MyVoices(i).DesignData.Name
        If i < enLanguageArea.max Then settings.AutoVoices &= ","
      Next
      If ParserControlData.verbosity = enVerbosity.All Then
        settings.Verbosity = 1
      Else
        settings.Verbosity = 0

      End If
      If ParserControlData.numbersOption = enNumbersOption.digits Then
        settings.NumberOption = 1
      Else
        settings.NumberOption = 0
      End If

      Return settings
    End Function
    Friend Sub SaveSettings()
      GetSettings()
      If SpeakerType = enSpeakerType.System Then
        FormReader.WriteUserData(settings, XML_File, "SystemVoice")
      ElseIf SpeakerType = enSpeakerType.Content Then
        FormReader.WriteUserData(settings, XML_File, "ReadingVoice")
      End If
    End Sub


#Region "Class clsSettings"
    ''' <summary>
    ''' Indexes MyVoices and the AutoVoices list; the Neutral slot also serves as the main voice in
    ''' automatic selection.
    ''' </summary>
    Friend Enum enLanguageArea
      Neutral = 0
      Western = 1
      Greek = 2
      Russian = 3
      Arabic = 4
      Hebrew = 5
      max = 5
    End Enum

    ''' <summary>
    ''' Persisted speaker settings; clone copies all five fields into a new instance.
    ''' </summary>
    Friend Class clsSettings
      Public AutoVoiceSel As Boolean = False
      Public SingleVoice As String = ""
      Public AutoVoices As String = ""
      Public Verbosity As Integer = 0
      Public NumberOption As Integer = 0
      Public Function clone() As clsSettings
        Dim s As New clsSettings
        s.AutoVoiceSel = AutoVoiceSel
        s.SingleVoice = SingleVoice
        s.AutoVoices = AutoVoices
        s.Verbosity = Verbosity
        s.NumberOption = NumberOption

        Return s
      End Function
    End Class

#End Region
#End Region
    Friend settings As clsSettings

#Region "Voice"
    ''' <summary>
    ''' One installed voice: its XML design data, license flag, one parameter set per speaker type
    ''' and an engine created on demand with its parser. Engine events are forwarded to the speaker
    ''' stored in the clsSpData they carry.
    ''' </summary>
    Friend Class Voice
      Implements IComparable
      Public DesignData As VoiceData
      ''' <summary>
      ''' Three entries, indexed by enSpeakerType.
      ''' </summary>
      Private Parameters(2) As VoicePar
      ''' <summary>
      ''' Nothing means no engine; IsAvailable tests exactly this.
      ''' </summary>
      Private WithEvents MySpk As clsMySpeaker = Nothing
      Public ReadOnly IsLicensed As Boolean
      Private MyParser As SpeechParser.Parser = Nothing
      Private MySimpleParser As SpeechParser.SimpleParser = Nothing

      Public Function IsAvailable() As Boolean
        Return Not (MySpk Is Nothing)
      End Function
      ''' <summary>
      ''' Unlicensed voices stay unavailable and a failed engine init is discarded. A simple parser
      ''' is fetched only when no full parser exists for the language.
      ''' </summary>
      Public Sub MakeAvailable()
        If IsAvailable() Then Return
        If IsLicensed Then
          MySpk = New clsMySpeaker(DesignData)
          If MySpk.IsOK Then
            Dim lang As Integer = DesignData.ParserLanguage
            If lang = 0 Then lang = DesignData.Language
            MyParser = SpeechParser.Parser.GetParser(lang, DesignData.Language, DesignData.Path, False)
            If MyParser Is Nothing Then
              MySimpleParser = SpeechParser.SimpleParser.GetParser(lang)
            End If
          Else
            MySpk = Nothing
          End If
        End If
      End Sub
      ''' <summary>
      ''' Without an engine the end is reported to the speaker at once, so its queue moves on
      ''' instead of waiting for an event that will not come; otherwise the parameters of the
      ''' caller's speaker type are used.
      ''' </summary>
      Public Sub speak(ByVal txt As String, ByVal d As clsSpData, ByVal ParameterSource As enSpeakerType)
        If MySpk Is Nothing Then
          Try
            d.Speaker.spk_OnSpeechEnd(d)
          Catch
          End Try
        Else
          d.Voice = Me
          MySpk.speak(txt, d, Parameters(ParameterSource))
        End If
      End Sub
      Public Sub ShutUp()
        If IsAvailable() Then MySpk.ShutUp()
      End Sub
      ''' <summary>
      ''' The engine is disposed only when none of the three speakers references this voice; the
      ''' parsers are kept.
      ''' </summary>
      Public Sub KillIfUnused()
        If MySpk Is Nothing Then Return
        If UsedBySpk(Audio.SpeakerSystem) OrElse UsedBySpk(Audio.SpeakerContent) OrElse UsedBySpk(Audio.SpeakerTemp) Then Return
        MySpk.KillVoice()
        MySpk = Nothing
      End Sub
      Public Sub ActivateIfUsed()
        If MySpk IsNot Nothing Then Return
        If UsedBySpk(Audio.SpeakerSystem) OrElse UsedBySpk(Audio.SpeakerContent) OrElse UsedBySpk(Audio.SpeakerTemp) Then
          MakeAvailable()
        End If
      End Sub
      ''' <summary>
      ''' Speakers in automatic selection count only their area slots, others only their single
      ''' voice.
      ''' </summary>
      Private Function UsedBySpk(ByVal spk As clsSpeaker) As Boolean
        If spk Is Nothing Then Return False
        If spk.settings.AutoVoiceSel Then
          For i As enLanguageArea = 0 To enLanguageArea.max
            If spk.MyVoices(i) Is Me Then Return True
          Next
        ElseIf spk.MySingleVoice Is Me Then
          Return True
        End If
        Return False
      End Function
      ''' <summary>
      ''' Per speaker type, clamped to 0..100; a change reaches the engine at the next piece through
      ''' SetSpeakerSettings and is stored only by WriteParameters.
      ''' </summary>
      Default Public Property volume(ByVal SpkType As enSpeakerType) As Integer
        Get
          Return Parameters(SpkType).volume
        End Get
        Set(ByVal value As Integer)
          If value > 100 Then value = 100
          If value < 0 Then value = 0
          Parameters(SpkType).volume = value
        End Set
      End Property
      Public Property rate(ByVal SpkType As enSpeakerType) As Integer
        Get
          Return Parameters(SpkType).rate
        End Get
        Set(ByVal Value As Integer)
          If Value > 100 Then Value = 100
          If Value < 0 Then Value = 0
          Parameters(SpkType).rate = Value
        End Set
      End Property
      Public Property pitch(ByVal SpkType As enSpeakerType) As Integer
        Get
          Return Parameters(SpkType).pitch
        End Get
        Set(ByVal Value As Integer)
          If Value > 100 Then Value = 100
          If Value < 0 Then Value = 0
          Parameters(SpkType).pitch = Value
        End Set
      End Property
      ''' <summary>
      ''' False while the voice has no engine.
      ''' </summary>
      Public ReadOnly Property HasVolume() As Boolean
        Get
          If MySpk IsNot Nothing Then
            Return MySpk.plspk.HasVolume(ProntoLib.MultiSpeakerPreset.cfg_Voice)
          Else
            Return False
          End If
        End Get
      End Property
      Public ReadOnly Property HasPitch() As Boolean
        Get
          If MySpk IsNot Nothing Then
            Return MySpk.plspk.HasPitch(ProntoLib.MultiSpeakerPreset.cfg_Voice)
          Else
            Return False
          End If
        End Get
      End Property
      Public ReadOnly Property HasRate() As Boolean
        Get
          If MySpk IsNot Nothing Then
            Return MySpk.plspk.HasRate(ProntoLib.MultiSpeakerPreset.cfg_Voice)
          Else
            Return False
          End If
        End Get
      End Property
      ''' <summary>
      ''' Sections are named from the voice name and speaker type; Temp is skipped, so its
      ''' parameters keep the XML defaults or values copied in.
      ''' </summary>
      Public Sub ReadParameters()
        For i As enSpeakerType = enSpeakerType.System To enSpeakerType.max
          If i <> enSpeakerType.Temp Then
            FormReader.ReadUserData(Parameters(i), XML_File, DesignData.Name & "_" & i.ToString())
          End If
        Next
      End Sub
      Public Sub WriteParameters()
        For i As enSpeakerType = enSpeakerType.System To enSpeakerType.max
          If i <> enSpeakerType.Temp Then
            FormReader.WriteUserData(Parameters(i), XML_File, DesignData.Name & "_" & i.ToString())
          End If
        Next
      End Sub
      ''' <summary>
      ''' Overwrites all three values of one speaker type's set with another's.
      ''' </summary>
      Public Sub CopyParameters(ByVal src As enSpeakerType, ByVal dest As enSpeakerType)
        Parameters(src).CopyTo(Parameters(dest))
      End Sub
      Public ReadOnly Property Parser() As SpeechParser.Parser
        Get
          Return MyParser
        End Get
      End Property
      Public ReadOnly Property SimpleParser() As SpeechParser.SimpleParser
        Get
          Return MySimpleParser
        End Get
      End Property
      ''' <summary>
      ''' Parameter sets start from the XML defaults, are overlaid with saved values and written
      ''' back, so the file has an entry for every voice found.
      ''' </summary>
      Public Sub New(ByVal DesignDataPath As String)
        DesignData = New VoiceData
        DesignData.XMLPath = DesignDataPath
        FormReader.ReadXMLData(DesignData, DesignDataPath, "")
        IsLicensed = TestLicense()
        For i As enSpeakerType = enSpeakerType.System To enSpeakerType.max
          Parameters(i) = New VoicePar(DesignData)
        Next
        ReadParameters()
        WriteParameters()
      End Sub
      ''' <summary>
      ''' A voice whose Name kept the default "xxx" is unlicensed; when no license info is returned
      ''' the voice counts as licensed.
      ''' </summary>
      Private Function TestLicense() As Boolean
        If DesignData.Name = "xxx" Then Return False
        Dim info As ProntoLib.Utilities.LicenseInfo = ProntoLib.Speaker.GetLicenseInfo(DesignData.Engine, DesignData.LangFile, DesignData.Licensename)
        Dim result As Boolean = True
        If info IsNot Nothing Then result = ProntoLib.Utilities.VerifyLicense(info)
        Return result
      End Function
      ''' <summary>
      ''' Licensed voices sort before unlicensed ones; otherwise VoiceData ordering applies.
      ''' </summary>
      Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim other As Voice = CType(obj, Voice)
        If IsLicensed <> other.IsLicensed Then
          If IsLicensed Then
            Return -1
          Else
            Return 1
          End If
        Else
          Return DesignData.CompareTo(other.DesignData)
        End If
      End Function
      Public Overrides Function ToString() As String
        Return DesignData.Name
      End Function
      ''' <summary>
      ''' Exceptions are swallowed, e.g. when the data carries no speaker.
      ''' </summary>
      Private Sub MySpk_OnSpeechEnd(ByVal SpData As clsSpData) Handles MySpk.OnSpeechEnd
        Try
          SpData.Speaker.spk_OnSpeechEnd(SpData)
        Catch
        End Try
      End Sub
      Private Sub MySpk_OnSpeechStart(ByVal SpData As clsSpData) Handles MySpk.OnSpeechStart
        Try
          SpData.Speaker.spk_OnSpeechStart(SpData)
        Catch
        End Try
      End Sub
      Private Sub MySpk_OnWordMarker(ByVal Index As Integer, ByVal SpData As clsSpData) Handles MySpk.OnWordMarker
        Try
          SpData.Speaker.spk_OnWordMarker(Index, SpData)
        Catch
        End Try
      End Sub

      ''' <summary>
      ''' Same fields and ordering rule as VoiceData.
      ''' </summary>
      Friend Class clsDesignData
        Implements IComparable
        Public Name As String = "xxx"
        Public Licensename As String = ""
        Public Language As Integer = &H409
        Public ParserLanguage As Integer = 0
        Public Volume As Integer = 100
        Public Rate As Integer = 30
        Public Pitch As Integer = 45
        Public Engine As String = "xxx"
        Public LangFile As String = "xxx"
        Public Voice As String = "xxx"
        Public Path As String = "xxx"
        Public CodePage As Integer = 0
        Public MultiInstance As Boolean = True
        Friend XMLPath As String = ""
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
          Dim DesignData As clsDesignData = CType(obj, clsDesignData)
          If Language <> DesignData.Language Then
            If Language = Config.DeviceLanguage Then Return -1
            If DesignData.Language = Config.DeviceLanguage Then Return 1
            Return Language.CompareTo(DesignData.Language)
          Else
            Return Name.CompareTo(DesignData.Name)
          End If
        End Function
      End Class
    End Class
#End Region

    ''' <summary>
    ''' Voice description read from the voice XML; the field defaults apply when the XML lacks a
    ''' value.
    ''' </summary>
    Friend Class VoiceData
      Implements IComparable
      Public Name As String = "xxx"
      Public Licensename As String = ""
      Public Language As Integer = &H409
      Public ParserLanguage As Integer = 0
      Public Volume As Integer = 100
      Public Rate As Integer = 30
      Public Pitch As Integer = 45
      Public Engine As String = "xxx"
      Public LangFile As String = "xxx"
      Public Voice As String = "xxx"
      Public Path As String = "xxx"
      Public CodePage As Integer = 0
      Public MultiInstance As Boolean = True

      Friend XMLPath As String = ""
      ''' <summary>
      ''' Voices in the device language come first, others by language number, equal languages by
      ''' name. Example with device language 7: 7 sorts before 3, and 3 before 9.
      ''' </summary>
      Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim DesignData As VoiceData = CType(obj, VoiceData)
        If Language <> DesignData.Language Then
          If Language = Config.DeviceLanguage Then Return -1
          If DesignData.Language = Config.DeviceLanguage Then Return 1
          Return Language.CompareTo(DesignData.Language)
        Else
          Return Name.CompareTo(DesignData.Name)
        End If
      End Function
    End Class
    ''' <summary>
    ''' Volume, rate and pitch for one speaker type, starting from the XML values.
    ''' </summary>
    Friend Class VoicePar
      Public volume, rate, pitch As Integer
      Public Sub New(ByVal VData As VoiceData)
        volume = VData.Volume
        rate = VData.Rate
        pitch = VData.Pitch
      End Sub
      Public Sub CopyTo(ByVal dest As VoicePar)
        dest.volume = volume
        dest.rate = rate
        dest.pitch = pitch
      End Sub
    End Class

    ''' <summary>
    ''' Remembered message; a text of only CR LF is stored as empty.
    ''' </summary>
    Friend Class clsLastMessage
      Implements IComparable
      Public txt As String
      Public time As Long
      Public speaker As clsSpeaker
      Public Sub New(ByVal text As String, ByVal spk As clsSpeaker)
        txt = text : If txt = vbCrLf Then txt = ""
        speaker = spk
        ' Negative ticks make an ascending sort put the newest message first.
        time = -System.DateTime.Now.Ticks
      End Sub
      Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return time.CompareTo(CType(obj, clsLastMessage).time)
      End Function
      Public Overrides Function ToString() As String
        Return txt
      End Function
    End Class

#Region "MySpeaker"
    ''' <summary>
    ''' Wraps one native engine with a status machine free, speech_requested, speaking,
    ''' shutup_requested and back to free; a timer stands in for engine events that do not arrive.
    ''' Only one utterance runs at a time, and speak is ignored unless the state is free.
    ''' </summary>
    Friend Class clsMySpeaker
      Friend WithEvents plspk As ProntoLib.Speaker
      Private DesignData As clsSpeaker.VoiceData
      Friend IsOK As Boolean = False
      Private Enum enSpkStatus
        free
        speech_requested
        speaking
        shutup_requested
      End Enum
      ''' <summary>
      ''' Only four transitions do anything; any other assignment, such as free to speaking, is
      ''' ignored. Each arms the timer: 5000 ms to wait for a start or a shut-up, an estimate of the
      ''' text length while speaking, and 100 ms throughout when the engine failed to initialise.
      ''' </summary>
      Private Property spk_stat() As enSpkStatus
        Get
          Return _spkstat
        End Get
        Set(ByVal value As enSpkStatus)
          Dim oldstat As enSpkStatus = _spkstat
          If oldstat = enSpkStatus.free And value = enSpkStatus.speech_requested Then
            timeout.Enabled = False
            _spkstat = enSpkStatus.speech_requested
            If IsOK Then
              timeout.Interval = 5000
            Else
              timeout.Interval = 100
            End If
            timeout.Enabled = True
          ElseIf oldstat = enSpkStatus.speech_requested And value = enSpkStatus.speaking Then
            timeout.Enabled = False
            _spkstat = enSpkStatus.speaking
            RaiseEvent OnSpeechStart(LastSpData)
            ' A ShutUp that arrived before the engine started is carried out as soon as the start
            ' arrives.
            If WaitingForShutup Then
              _spkstat = enSpkStatus.shutup_requested
              plspk.ShutUp()
              If IsOK Then
                timeout.Interval = 5000
              Else
                timeout.Interval = 100
              End If
            ElseIf IsOK Then
              timeout.Interval = EstimateTimeout(LastText)
            Else
              timeout.Interval = 100
            End If
            timeout.Enabled = True
          ElseIf oldstat = enSpkStatus.speaking And value = enSpkStatus.shutup_requested Then
            timeout.Enabled = False
            _spkstat = enSpkStatus.shutup_requested
            plspk.ShutUp()
            If IsOK Then
              timeout.Interval = 5000
            Else
              timeout.Interval = 100
            End If
            timeout.Enabled = True
          ElseIf (oldstat = enSpkStatus.speaking Or oldstat = enSpkStatus.shutup_requested) And value = enSpkStatus.free Then
            timeout.Enabled = False
            _spkstat = enSpkStatus.free
            ' The state is free before OnSpeechEnd is raised, so a handler that sends the next
            ' piece gets past the free check in speak.
            RaiseEvent OnSpeechEnd(LastSpData)
          End If
        End Set
      End Property
      Private WithEvents timeout As Timer
      Private _spkstat As enSpkStatus = enSpkStatus.free
      Private WaitingForShutup As Boolean = False
      Private LastSpData As clsSpData
      Private LastText As String = ""

      Public Event OnSpeechStart(ByVal SpData As clsSpeaker.clsSpData)
      Public Event OnSpeechEnd(ByVal SpData As clsSpeaker.clsSpData)
      Public Event OnWordMarker(ByVal Index As Integer, ByVal SpData As clsSpeaker.clsSpData)

      ''' <summary>
      ''' IsOK is set only when Init returns 1. The cached values start at -1 so the first
      ''' SetSpeakerSettings pushes volume, rate and pitch to the engine.
      ''' </summary>
      Public Sub New(ByVal SpDevData As clsSpeaker.VoiceData)
        DesignData = SpDevData
        IsOK = False
        plspk = New ProntoLib.Speaker()
        Try ''AC_NULL
          Dim result As Integer = plspk.Init(SpDevData.XMLPath)
          If result = 1 Then IsOK = True
        Catch
        End Try
        timeout = New Timer
        timeout.Enabled = False
        spk_stat = enSpkStatus.free
        SpkVolume = -1
        SpkRate = -1
        SpkPitch = -1
      End Sub
      ''' <summary>
      ''' The state is set before the engine call so a start event finds speech_requested; d travels
      ''' to the engine as cookie and comes back with its events.
      ''' </summary>
      Friend Sub speak(ByVal txt As String, ByVal d As clsSpeaker.clsSpData, ByVal par As clsSpeaker.VoicePar)
        If spk_stat <> enSpkStatus.free Then Return
        LastText = txt
        LastSpData = d
        WaitingForShutup = False
        spk_stat = enSpkStatus.speech_requested
        Dim SpeechMode As clsSpeaker.SpeechNotifications.enSpeechMode = clsSpeaker.SpeechNotifications.enSpeechMode.Normal
        If d IsNot Nothing AndAlso d.notify IsNot Nothing Then SpeechMode = d.notify.SpeechMode
        SetSpeakerSettings(SpeechMode, par)
        plspk.Speak(txt, d)
      End Sub
      ''' <summary>
      ''' Before the start it is only remembered; while speaking the shut-up transition stops the
      ''' engine.
      ''' </summary>
      Public Sub ShutUp()
        Select Case spk_stat
          Case enSpkStatus.free, enSpkStatus.shutup_requested
            Return
          Case enSpkStatus.speech_requested
            WaitingForShutup = True
          Case enSpkStatus.speaking
            spk_stat = enSpkStatus.shutup_requested
        End Select
      End Sub
      ''' <summary>
      ''' If an utterance is in progress, OnSpeechEnd is raised so the owning speaker's queue can
      ''' finish.
      ''' </summary>
      Public Sub KillVoice()
        Try ''AC_NULL
          IsOK = False
          plspk.Dispose()
        Catch
        End Try
        If spk_stat <> enSpkStatus.free Then
          RaiseEvent OnSpeechEnd(LastSpData)
        End If
      End Sub

      ''' <summary>
      ''' Engine events without a cookie are ignored.
      ''' </summary>
      Private Sub spk_OnSpeechStart(ByVal Cookie As Object) Handles plspk.OnSpeechStart
        If Cookie Is Nothing Then
          'Abort?
          Return
        End If
        spk_stat = enSpkStatus.speaking
      End Sub
      Private Sub spk_OnSpeechEnd(ByVal Cookie As Object) Handles plspk.OnSpeechEnd
        If Cookie Is Nothing Then
          'Abort?
          Return
        End If
        spk_stat = enSpkStatus.free
      End Sub
      Private Sub spk_OnWordMarker(ByVal Index As Integer, ByVal Cookie As Object) Handles plspk.OnWordMarker
        If Cookie Is Nothing Then
          'Abort?
          Return
        End If
        ' Markers are passed on only while speaking or shutting up.
        If spk_stat = enSpkStatus.speaking Or spk_stat = enSpkStatus.shutup_requested Then
          RaiseEvent OnWordMarker(Index, CType(Cookie, clsSpData))
        End If
      End Sub

      ''' <summary>
      ''' Last values sent to the engine; only changes are sent again.
      ''' </summary>
      Private SpkVolume, SpkRate, SpkPitch As Integer
      ''' <summary>
      ''' Volume depends on the engine name: the first case leaves the engine volume untouched, the
      ''' second scales it, e.g. 80 becomes 75. In continuous reading a positive shift moves rate
      ''' toward 100 by fifths of the gap, a negative one toward 0, e.g. rate 50 with shift 2 gives
      ''' 70, with shift -1 gives 40; results are clamped into 0..100.
      ''' </summary>
      Private Sub SetSpeakerSettings(ByVal SpeechMode As clsSpeaker.SpeechNotifications.enSpeechMode, ByVal par As clsSpeaker.VoicePar)
        If par.volume <> SpkVolume Then
          SpkVolume = par.volume
          Select Case DesignData.Engine
            Case "BABEL_NLPE" 'lh TTS 110% max volume
            Case "ELOQUENCE_SVR", "ELO_SRV" '94% volume max for lhs tts in reaction to kurzweil tts bug
              plspk.Volume(ProntoLib.MultiSpeakerPreset.cfg_Voice) = (SpkVolume * 94) \ 100
            Case Else
              plspk.Volume(ProntoLib.MultiSpeakerPreset.cfg_Voice) = SpkVolume
          End Select
        End If
        Dim Rate As Integer = par.rate
        If SpeechMode = clsSpeaker.SpeechNotifications.enSpeechMode.ContinousRead Then
          Dim rateshift As Integer = Audio.AudioSettings.ReadingVoice_RateShiftContRead
          If rateshift > 0 Then
            Rate += rateshift * (100 - Rate) \ 5
          ElseIf rateshift < 0 Then
            Rate += rateshift * Rate \ 5
          End If
          If Rate > 100 Then Rate = 100
          If Rate < 0 Then Rate = 0
        End If
        If Rate <> SpkRate Then
          SpkRate = Rate
          plspk.Rate(ProntoLib.MultiSpeakerPreset.cfg_Voice) = SpkRate
        End If
        If SpeechMode = clsSpeaker.SpeechNotifications.enSpeechMode.AutoHelp Then
          ' In automatic help the help pitch shift is added and the result clamped into 0..100.
          Dim newpitch As Integer = par.pitch + HelpSettings.AutomaticHelpSettings.PitchShift
          If newpitch > 100 Then newpitch = 100
          If newpitch < 0 Then newpitch = 0
          If newpitch <> SpkPitch Then
            SpkPitch = newpitch
            plspk.Pitch(ProntoLib.MultiSpeakerPreset.cfg_Voice) = newpitch
          End If
        Else
          If par.pitch <> SpkPitch Then
            SpkPitch = par.pitch
            plspk.Pitch(ProntoLib.MultiSpeakerPreset.cfg_Voice) = SpkPitch
          End If
        End If
      End Sub
      ''' <summary>
      ''' 5000 ms plus 500 ms per character plus 1000 ms per non-letter, e.g. "Hi there" gives 5000
      ''' + 4000 + 1000 = 10000 ms.
      ''' </summary>
      Private Function EstimateTimeout(ByVal txt As String) As Integer
        Dim timeout As Integer = 5000 + txt.Length * 500, c As Char
        For Each c In txt
          If Not Char.IsLetter(c) Then
            timeout += 1000
          End If
        Next
        Return timeout
      End Function
      ''' <summary>
      ''' Acts as the missing engine event: a start that never came moves to speaking (raising start
      ''' and arming the speaking estimate), and an overrun in speaking or shutting up moves to
      ''' free, raising the end.
      ''' </summary>
      Private Sub timeout_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timeout.Tick
        timeout.Enabled = False
        If spk_stat = enSpkStatus.speech_requested Then
          spk_stat = enSpkStatus.speaking
        ElseIf spk_stat = enSpkStatus.speaking Then
          spk_stat = enSpkStatus.free
        ElseIf spk_stat = enSpkStatus.shutup_requested Then
          spk_stat = enSpkStatus.free
        End If
      End Sub
    End Class
#End Region
#Region "clsTextShift"
    ''' <summary>
    ''' Records where the parser changed lengths inside the current piece, so engine marker
    ''' positions in parsed text can be mapped back. It is Shared, so there is one table for all
    ''' speakers.
    ''' </summary>
    Private Class clsTextShift
      Private Class clsTsdata
        Public newpos As Integer
        Public newlength As Integer
        Public oldlength As Integer
        Public Sub New(ByVal newpos As Integer, ByVal newlength As Integer, ByVal oldlength As Integer)
          Me.newpos = newpos
          Me.newlength = newlength
          Me.oldlength = oldlength
        End Sub
      End Class
      Private Shared lst As New List(Of clsTsdata)
      Public Shared TextLength As Integer
      Public Shared Sub add(ByVal newpos As Integer, ByVal newlength As Integer, ByVal oldlength As Integer)
        ' Equal lengths cause no shift, so they are not recorded.
        If newlength = oldlength Then Return
        lst.Add(New clsTsdata(newpos, newlength, oldlength))
      End Sub
      Public Shared Sub init()
        lst.Clear()
      End Sub
      ''' <summary>
      ''' Subtracts the growth of every change starting before newpos; a position inside a changed
      ''' region maps to that region's start, e.g. with add(10,5,1) position 12 maps to 10 and 20
      ''' maps to 16.
      ''' </summary>
      Public Shared Function get_oldpos(ByVal newpos As Integer) As Integer
        Dim offset As Integer = 0
        For Each d As clsTsdata In lst
          If newpos > d.newpos Then
            If newpos < d.newpos + d.newlength Then
              offset += (newpos - d.newpos)
            Else
              offset += d.newlength - d.oldlength
            End If
          End If
        Next
        Return newpos - offset
      End Function
    End Class
#End Region

  End Class
#End Region
#End Region
#Region "SoundPlayer"
  ''' <summary>
  ''' Plays sound files through its own clsAudioIfc at the priority given; the manager starts,
  ''' pauses and stops each file, and a paused file is resumed rather than replayed when started
  ''' again.
  ''' </summary>
  Public Class SoundPlayer
    Public Event OnStatusChanged(ByVal status As enSPStatus)
    Public Event OnTimecode(ByVal ElapsedSeconds As Integer, ByVal TotalSeconds As Integer)

    Private WithEvents ifc As clsAudioIfc
    Private dataList As ArrayList
    Private is_playing_num As Integer
    Private pri As enPriority
    Public Sub New(Optional ByVal priority As enPriority = enPriority.BACKGROUND)
      sp = New Pronto.ProntoLib2.SoundPlayer
      ifc = New clsAudioIfc
      dataList = New ArrayList
      is_playing_num = 0
      pri = priority
    End Sub
    ''' <summary>
    ''' num is 0 until request returns; get_data binds it if StartAud arrives first.
    ''' </summary>
    Public Sub play(ByVal fname As String, Optional ByVal unerasable As Boolean = False)
      Dim data As New clsSPData(fname, 0)
      dataList.Add(data)
      data.num = ifc.request(pri, unerasable, False, data)
    End Sub
    ''' <summary>
    ''' stop, pause and resume go straight to the player without the manager; the player's
    ''' completion event still releases the channel.
    ''' </summary>
    Public Sub [stop]()
      sp.Stop()
    End Sub
    Public Sub pause()
      sp.pause()
    End Sub
    Public Sub [resume]()
      sp.Resume()
    End Sub
    Private WithEvents sp As Pronto.ProntoLib2.SoundPlayer
    Public Function status() As enSPStatus
      Return _status
    End Function
    Private _status As enSPStatus
    Public Enum enSPStatus
      free
      playing
      paused
    End Enum

    ''' <summary>
    ''' Clamped into 0..100 and rounded by Convert.ToInt32, which rounds halves to even, e.g. 50.5
    ''' becomes 50.
    ''' </summary>
    Public Property volume() As Double
      Get
        Return sp.Volume
      End Get
      Set(ByVal Value As Double)
        If Value > 100 Then Value = 100
        If Value < 0 Then Value = 0
        sp.Volume = Convert.ToInt32(Value)
      End Set
    End Property


    Private Function get_data(ByVal num As Integer) As clsSPData
      For Each d As clsSPData In dataList
        If d.num = num Then Return d
      Next
      For Each d As clsSPData In dataList
        If d.num = 0 Then d.num = num : Return d
      Next
      Return Nothing
    End Function
    Private Class clsSPData
      Public num As Integer, fname As String, paused As Boolean
      Public Sub New(ByVal fname As String, ByVal num As Integer)
        Me.fname = fname : Me.num = num : paused = False
      End Sub
    End Class
    ''' <summary>
    ''' Same queue handling as the speaker: unknown numbers are released, earlier entries dropped, a
    ''' paused entry resumed, otherwise the file is played.
    ''' </summary>
    Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
      Dim d As clsSPData = get_data(num)
      If d Is Nothing Then
        ifc.released(num, True)
      Else
        Dim l As Integer = dataList.IndexOf(d)
        dataList.RemoveRange(0, l)
        is_playing_num = d.num
        If d.paused Then
          sp.Resume() : d.paused = False
        Else
          sp.Play(d.fname)
        End If
      End If
    End Sub
    ''' <summary>
    ''' A pause for an entry not playing hands the channel back with complete False.
    ''' </summary>
    Private Sub ifc_PauseAud(ByVal num As Integer) Handles ifc.PauseAud
      Dim d As clsSPData = get_data(num)
      If d Is Nothing Then
        ifc.released(num, True)
      Else
        If num = is_playing_num Then
          sp.pause()
          d.paused = True
        Else
          ifc.released(num, False)
        End If
      End If
    End Sub
    ''' <summary>
    ''' Stopping the current file leaves the release to sp_OnPlayComplete; other entries hand the
    ''' channel back with complete False.
    ''' </summary>
    Private Sub ifc_StopAudio(ByVal num As Integer) Handles ifc.StopAud
      Dim d As clsSPData = get_data(num)
      If d Is Nothing Then
        ifc.released(num, True)
      Else
        If num = is_playing_num Then
          sp.Stop()
        Else
          ifc.released(num, False)
        End If
      End If
    End Sub
    Private Sub ifc_SetVolume(ByVal num As Integer, ByVal vol As Integer) Handles ifc.SetVolume
    End Sub
    ''' <summary>
    ''' Reports False for SpeakVolumeChanges while playing, and True from sp_OnPaused.
    ''' </summary>
    Private Sub sp_OnPlayBegin() Handles sp.OnPlayBegin
      _status = enSPStatus.playing
      Manager.SetSpeakVolumeChanges(is_playing_num, False)
      RaiseEvent OnStatusChanged(_status)
    End Sub
    Private Sub sp_OnPaused() Handles sp.OnPaused
      If is_playing_num Then
        Dim d As clsSPData = get_data(is_playing_num)
        If d IsNot Nothing Then
          d.paused = True
          Manager.SetSpeakVolumeChanges(is_playing_num, True)
        End If
      End If
      _status = enSPStatus.paused
      RaiseEvent OnStatusChanged(_status)
    End Sub
    Private Sub sp_OnResume() Handles sp.OnResume
      _status = enSPStatus.playing
      Manager.SetSpeakVolumeChanges(is_playing_num, False)
      RaiseEvent OnStatusChanged(_status)
    End Sub

    ''' <summary>
    ''' Removes the finished entry, clears the current number and raises free before releasing the
    ''' channel; a completion without a current number only reports free.
    ''' </summary>
    Private Sub sp_OnPlayComplete() Handles sp.OnPlayComplete
      Dim num As Integer = is_playing_num
      If num Then
        Dim d As clsSPData = get_data(num)
        If d IsNot Nothing Then dataList.Remove(d)
        is_playing_num = 0
        _status = enSPStatus.free
        RaiseEvent OnStatusChanged(_status)
        ifc.released(num, True)
      Else
        _status = enSPStatus.free
        RaiseEvent OnStatusChanged(_status)
      End If
    End Sub
    Private Sub sp_OnPlayProgress(ByVal ElapsedTime As Integer, ByVal MaxTime As Integer) Handles sp.OnPlaybackProgress
      RaiseEvent OnTimecode(ElapsedTime, MaxTime)
    End Sub

  End Class
#End Region
#Region "MP3Player"
  ''' <summary>
  ''' Same queue pattern as SoundPlayer for MP3 files, plus balance, volume, equalizer, info and
  ''' error events. Player state numbers 0, 1 and 2 are handled as playing, paused and stopped.
  ''' </summary>
  Public Class MP3Player
    Public Event OnStatusChanged(ByVal status As enMP3Status)
    Public Event OnTimecode(ByVal ElapsedSeconds As Integer, ByVal TotalSeconds As Integer)
    Public Event OnInfoAvailable(ByVal Info As Info)
    Public Event OnPlayerError(ByVal err As enMP3PlayerError)
    Public Enum enMP3PlayerError
      CannotStartPlayback
    End Enum
    Public Class Info
      Public Bitrate, Channels, Duration, Frequency As Integer
    End Class
    Private WithEvents ifc As clsAudioIfc
    Private dataList As ArrayList
    Private is_playing_num As Integer
    Private pri As enPriority
    Friend Sub init()
    End Sub
    Public Enum MP3Technology
      DIRECTSHOW
      XAUDIO
    End Enum
    Public Sub New(ByVal technology As MP3Technology, Optional ByVal priority As enPriority = enPriority.BACKGROUND)
      mp3 = New ProntoLib2.Mp3playerEx(technology.ToString)
      ifc = New clsAudioIfc
      dataList = New ArrayList
      is_playing_num = 0
      pri = priority
      ' Mixer's event is Shared, so the delegate it holds keeps this player referenced.
      AddHandler Mixer.OnMP3VolumeChanged, AddressOf Mixer_OnMP3VolumeChanged
    End Sub
    Public Sub play(ByVal fname As String, Optional ByVal unerasable As Boolean = False)
      Dim data As New clsMP3Data(fname, 0)
      dataList.Add(data)
      data.num = ifc.request(pri, unerasable, False, data)
    End Sub
    Public Sub [stop]()
      mp3.Stop()
    End Sub
    Public Sub pause()
      mp3.Pause()
    End Sub
    Public Sub [resume]()
      mp3.Resume()
    End Sub
    Public Sub seek(ByVal sec As Integer)
      mp3.SeekToTime(sec)
    End Sub
    Public Function status() As enMP3Status
      Return _status
    End Function

    ''' <summary>
    ''' Clamped to the range the player reports and stored in AudioSettings, so the next
    ''' SaveSettings persists it.
    ''' </summary>
    Public Property balance() As Integer
      Get
        Return mp3.Balance
      End Get

      Set(ByVal Value As Integer)
        Dim r As ProntoLib.Mp3PlayerEx.Range = mp3.BalanceRange
        If Value > r.nMax Then Value = r.nMax
        If Value < r.nMin Then Value = r.nMin
        AudioSettings.MP3Balance = Value
        mp3.Balance = Value
      End Set
    End Property

    ''' <summary>
    ''' Clamped to the player's range and stored in AudioSettings directly, so
    ''' Mixer.OnMP3VolumeChanged is not raised.
    ''' </summary>
    Public Property volume() As Integer
      Get
        Return mp3.Volume
      End Get

      Set(ByVal Value As Integer)
        Dim r As ProntoLib.Mp3PlayerEx.Range = mp3.VolumeRange
        If Value > r.nMax Then Value = r.nMax
        If Value < r.nMin Then Value = r.nMin
        AudioSettings.MP3Volume = Value
        mp3.Volume = Value
      End Set
    End Property

    Public Property EqualizerEnabled() As Boolean
      Get
        Return mp3.Eq
      End Get
      Set(ByVal value As Boolean)
        mp3.Eq = value
      End Set
    End Property

    Public Sub SetEqualizerBands(ByVal v() As Integer)
      mp3.SetEqBands(v)
    End Sub

    Private WithEvents mp3 As ProntoLib2.Mp3playerEx
    Private _status As enMP3Status
    Public Enum enMP3Status
      free
      playing
      paused
    End Enum
    Private Function get_data(ByVal num As Integer) As clsMP3Data
      For Each d As clsMP3Data In dataList
        If d.num = num Then Return d
      Next
      For Each d As clsMP3Data In dataList
        If d.num = 0 Then d.num = num : Return d
      Next
      Return Nothing
    End Function
    Private Class clsMP3Data
      Public num As Integer, fname As String, paused As Boolean
      Public Sub New(ByVal fname As String, ByVal num As Integer)
        Me.fname = fname : Me.num = num : paused = False
      End Sub
    End Class
    Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
      Dim d As clsMP3Data = get_data(num)
      If d Is Nothing Then
        ifc.released(num, True)
      Else
        Dim l As Integer = dataList.IndexOf(d)
        dataList.RemoveRange(0, l)
        is_playing_num = d.num
        If d.paused Then
          mp3.Resume() : d.paused = False
        Else
          mp3.Play(d.fname)
        End If
      End If
    End Sub
    Private Sub ifc_PauseAud(ByVal num As Integer) Handles ifc.PauseAud
      Dim d As clsMP3Data = get_data(num)
      If d Is Nothing Then
        ifc.released(num, True)
      Else
        If num = is_playing_num Then
          mp3.Pause()
          d.paused = True
        Else
          ifc.released(num, False)
        End If
      End If
    End Sub
    Private Sub ifc_StopAudio(ByVal num As Integer) Handles ifc.StopAud
      Dim d As clsMP3Data = get_data(num)
      If d Is Nothing Then
        ifc.released(num, True)
      Else
        If num = is_playing_num Then
          mp3.Stop()
        Else
          ifc.released(num, False)
        End If
      End If
    End Sub
    Private Sub ifc_SetVolume(ByVal num As Integer, ByVal vol As Integer) Handles ifc.SetVolume
    End Sub
    Private Sub Mixer_OnMP3VolumeChanged(ByVal volume As Integer)
    End Sub

    Private Sub mp3_OnPlayerError(ByVal err As ProntoLib.Mp3PlayerEx.PlayerError) Handles mp3.OnPlayerError
      RaiseEvent OnPlayerError(err)
    End Sub

    ''' <summary>
    ''' Playing and paused update the status and the manager flag; stopped removes the entry,
    ''' reports free and then releases the channel, as in SoundPlayer.
    ''' </summary>
    Private Sub mp3_OnStateChanged(ByVal nState As ProntoLib.Mp3PlayerEx.PlayerState) Handles mp3.OnStateChanged
      Select Case nState
        Case 0 ''playing
          _status = enMP3Status.playing
          Manager.SetSpeakVolumeChanges(is_playing_num, False)
          RaiseEvent OnStatusChanged(_status)
        Case 1 ''paused
          If is_playing_num Then
            Dim d As clsMP3Data = get_data(is_playing_num)
            If d IsNot Nothing Then
              d.paused = True
              Manager.SetSpeakVolumeChanges(is_playing_num, True)
            End If
          End If
          _status = enMP3Status.paused
          RaiseEvent OnStatusChanged(_status)
        Case 2 ''stopped
          Dim num As Integer = is_playing_num
          If num Then
            Dim d As clsMP3Data = get_data(num)
            If d IsNot Nothing Then dataList.Remove(d)
            is_playing_num = 0
            _status = enMP3Status.free
            RaiseEvent OnStatusChanged(_status)
            ifc.released(num, True)
          Else
            _status = enMP3Status.free
            RaiseEvent OnStatusChanged(_status)
          End If
      End Select
    End Sub
    ''' <summary>
    ''' Copies the player's info into the public Info class before raising the event.
    ''' </summary>
    Private Sub mp3_OnInfoAvailable(ByVal oInfo As ProntoLib.Mp3PlayerEx.Info) Handles mp3.OnInfoAvailable
      Dim q As New Info
      q.Bitrate = oInfo.nBitrate
      q.Channels = oInfo.nChannels
      q.Duration = oInfo.nDuration
      q.Frequency = oInfo.nFrequency
      RaiseEvent OnInfoAvailable(q)
    End Sub
    Private Sub mp3_OnTimeCode(ByVal nSecs As Integer, ByVal nTime As Integer) Handles mp3.OnTimeCode
      RaiseEvent OnTimecode(nSecs, nTime)
    End Sub

  End Class
#End Region
#Region "ExternalSound"
  ''' <summary>
  ''' Lets outside code take part in arbitration without holding data: TurnOn requests one
  ''' unerasable channel with no cookie, TurnOff releases it, and manager commands are forwarded as
  ''' events.
  ''' </summary>
  Public Class ExternalSound
    Public Event StartRequested()
    Public Event StopRequested()
    Public Event PauseRequested()
    Public Event SetVolumeRequested(ByVal vol As Integer)

    Private WithEvents ifc As clsAudioIfc
    Private is_on As Boolean
    Private pri As enPriority
    Private channel As Integer
    Public Sub New(Optional ByVal priority As enPriority = enPriority.BACKGROUND)
      ifc = New clsAudioIfc
      is_on = False
      pri = priority
      channel = 0
    End Sub
    Public Sub TurnOn()
      ' is_on keeps a second TurnOn from requesting another channel.
      If Not is_on Then
        is_on = True
        channel = ifc.request(pri, True, False, Nothing)
      End If
    End Sub
    Public Sub TurnOff()
      If is_on Then
        ifc.released(channel, True)
        is_on = False
      End If
    End Sub
    Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
      RaiseEvent StartRequested()
    End Sub
    Private Sub ifc_PauseAud(ByVal num As Integer) Handles ifc.PauseAud
      RaiseEvent PauseRequested()
    End Sub
    Private Sub ifc_StopAudio(ByVal num As Integer) Handles ifc.StopAud
      RaiseEvent StopRequested()
    End Sub
    Private Sub ifc_SetVolume(ByVal num As Integer, ByVal vol As Integer) Handles ifc.SetVolume
      RaiseEvent SetVolumeRequested(vol)
    End Sub
  End Class
#End Region
#Region "clsAudioIfc"
  ''' <summary>
  ''' Two-way link between one producer and Manager: request and released go out to the manager,
  ''' while start, pause, _stop, SetVol and note_del are called by the manager and raise events for
  ''' the owner only.
  ''' </summary>
  Public Class clsAudioIfc
    Public Event StartAud(ByVal num As Integer)
    Public Event PauseAud(ByVal num As Integer)
    Public Event StopAud(ByVal num As Integer)
    Public Event SetVolume(ByVal num As Integer, ByVal vol As Integer)
    Public Event note_delete(ByVal num As Integer)

    ''' <summary>
    ''' The returned channel number is the one every later event and released call carries.
    ''' </summary>
    Public Function request(ByVal priority As enPriority, ByVal unerasable As Boolean, ByVal SpeakVolumeChanges As Boolean, Optional ByVal cookie As Object = Nothing) As Integer
      Return Manager.request(Me, priority, unerasable, SpeakVolumeChanges, cookie)
    End Function
    ''' <summary>
    ''' complete False is used when a producer gives the channel back without finishing, as the
    ''' players do for pause or stop of an entry not playing.
    ''' </summary>
    Public Sub released(ByVal num As Integer, ByVal complete As Boolean)
      Manager.released(num, complete)
    End Sub
    Friend Sub start(ByVal num As Integer)
      RaiseEvent StartAud(num)
    End Sub
    Friend Sub pause(ByVal num As Integer)
      RaiseEvent PauseAud(num)
    End Sub
    Friend Sub _stop(ByVal num As Integer)
      RaiseEvent StopAud(num)
    End Sub
    Friend Sub SetVol(ByVal num As Integer, ByVal vol As Integer)
      RaiseEvent SetVolume(num, vol)
    End Sub
    Friend Sub note_del(ByVal num As Integer)
      RaiseEvent note_delete(num)
    End Sub
  End Class
#End Region
#Region "Beep, Busy, Say"
  Public Enum enBeep
    ok
    err
    switchon
    switchoff
    calalarm
    timalarm
    timer
    chargeing
    busy
    finished
    CapsLock
    CapslockOn
    CapslockOff
    CapslockOnWarning
  End Enum
#End Region

  ''' <summary>
  ''' Kills requests at NORMAL priority, the priority speak uses.
  ''' </summary>
  Public Shared Sub ShutUp()
    Manager.kill(enPriority.NORMAL, False)
  End Sub

#Region "BassTreble"
  ''' <summary>
  ''' Stored values are clamped into -5..5 first, which keeps the enhancement level within 0..100;
  ''' e.g. BassBoost 3 gives level 80 and bass tone 30, and -5 gives level 0 and -50.
  ''' </summary>
  Friend Shared Sub SetCodec_BassTreble()
    Limit(AudioSettings.BassBoost, -5, 5)
    Limit(AudioSettings.TrebleBoost, -5, 5)
    ProntoLib.SoundChip.AdvancedAudio.SoundProcessingMode = ProntoLib.SoundChip.AdvancedAudio.SOUND_PROCESSING_MODE.TONE_CONTROL_MODE
    ProntoLib.SoundChip.AdvancedAudio.BassEnhancementEnabled = AudioSettings.BassTurboBoost ''TurboBass = 5dB at 160 Hz
    ProntoLib.SoundChip.AdvancedAudio.BassEnhancementLevel = CByte((AudioSettings.BassBoost + 5) * 10) ''SmartBass boost, 0-100, 100 is max for Increase of Speaker, limits and avoides distortion
    ProntoLib.SoundChip.AdvancedAudio.ToneControlBass = CShort(AudioSettings.BassBoost * 10)
    ProntoLib.SoundChip.AdvancedAudio.ToneControlTrebble = CShort(AudioSettings.TrebleBoost * 10)
  End Sub
  Private Shared Sub Limit(ByRef value As Integer, ByVal min As Integer, ByVal max As Integer)
    If value < min Then value = min
    If value > max Then value = max
  End Sub
#End Region

#Region "pa, bp, Showsettings, End of speech"
  ''' <summary>
  ''' A 100 ms pause with the same unerasable flag is queued before every beep.
  ''' </summary>
  Public Shared Sub beep(ByVal typ As enBeep, Optional ByVal unerasable As Boolean = False)
    pa.pause(100, Nothing, unerasable, Nothing)
    bp.beep(typ, unerasable)
  End Sub
  Public Shared Sub play_wav_or_mp3(ByVal filepath As String, Optional ByVal unerasable As Boolean = False)
    bp.play(filepath, unerasable)
  End Sub

  ''' <summary>
  ''' priority and SoundFileName are not used; the busy indication is left to Braille.Busy.
  ''' </summary>
  Public Shared Sub BusyBeep_Start(ByVal priority As Threading.ThreadPriority, Optional ByVal SoundFileName As String = "Progress.wav", Optional ByVal IsStartUp As Boolean = False)
    Braille.Busy.start("", IsStartUp)
  End Sub
  Public Shared Sub BusyBeep_Stop(Optional ByVal IsStartUp As Boolean = False)
    Braille.Busy.stop(IsStartUp)
  End Sub
  ''' <summary>
  ''' Pauses queued here are never unerasable; finished is called with CallbackCookie.
  ''' </summary>
  Public Shared Sub pause(ByVal time As Integer, Optional ByVal finished As Callback = Nothing, Optional ByVal CallbackCookie As Object = Nothing)
    pa.pause(time, finished, False, CallbackCookie)
  End Sub
#End Region
  Public Delegate Sub Callback(ByVal cookie As Object)

  ''' <summary>
  ''' Speech uses NORMAL, players and ExternalSound default to BACKGROUND, and ShutUp kills NORMAL.
  ''' </summary>
  Public Enum enPriority
    BACKGROUND = 0
    NORMAL = 5
    HIGHEST = 10
  End Enum
End Class

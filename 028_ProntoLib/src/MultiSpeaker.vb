''' <summary>
''' Speaks mixed-script text by cutting it into runs and giving each run to the Speaker kept for
''' that run's script, while callers see one utterance. Speak splits the text into TextData chunks
''' in speechQueue and starts the head chunk. The head stays queued while its Speaker talks, and
''' each end-of-speech event from a sub-speaker dequeues it and starts the next. Every sub-speaker
''' event comes through SpeakerData into OnSpeakerEvent, which forwards one start, word markers
''' shifted to whole-text offsets, and one end. The voices begin as plain Speaker objects per
''' preset; SetSubSpeaker and SetSubSpeakers replace them with Speakers loaded from files, and the
''' per-preset properties read or write the matching Speaker.
''' </summary>
Friend Class MultiSpeaker
    Implements IDisposable

    ''' <summary>
    ''' SOS is set by the start-of-speech handler, WMK by the word-marker handler (with an index in
    ''' EventData) and EOS by the end-of-speech handler; callers receive these numeric values in
    ''' Type.
    ''' </summary>
    Public Enum EventType As Integer
        SOS = 0
        WMK = 1
        EOS = 2
    End Enum

    ''' <summary>
    ''' Used both by each SpeakerData event and by the combined event. EventData matters only for
    ''' WMK, and InternalCookie carries the cookie the sub-speaker reported, which ProcessQueue
    ''' starts every chunk with as Nothing.
    ''' </summary>
    Public Class SpeakerDataEventArgs
        Inherits EventArgs
        Public Type As MultiSpeaker.EventType
        Public EventData As Integer
        Public InternalCookie As Object
    End Class

    ''' <summary>
    ''' Combined event for callers; every RaiseEvent of it passes this MultiSpeaker as sender, never
    ''' the sub-speaker.
    ''' </summary>
    Public Event OnMultiSpeakerEvent(ByVal sender As Object, ByVal eventArgs As MultiSpeaker.SpeakerDataEventArgs)

    ''' <summary>
    ''' Pairs one Speaker with the preset it serves and folds its three callbacks into one
    ''' OnSpeakerEvent with typed arguments, so MultiSpeaker needs a single handler for every voice
    ''' and every event kind.
    ''' </summary>
    Private Class SpeakerData
        Private Sub internalSpeaker_OnSpeechEnd(ByVal Cookie As Object) Handles internalSpeaker.OnSpeechEnd
            Dim args As New MultiSpeaker.SpeakerDataEventArgs
            args.Type = MultiSpeaker.EventType.EOS
            args.InternalCookie = Cookie

            RaiseEvent OnSpeakerEvent(Me, args)
        End Sub
        Private Sub internalSpeaker_OnSpeechStart(ByVal Cookie As Object) Handles internalSpeaker.OnSpeechStart
            Dim args As New MultiSpeaker.SpeakerDataEventArgs
            args.Type = MultiSpeaker.EventType.SOS
            args.InternalCookie = Cookie

            RaiseEvent OnSpeakerEvent(Me, args)
        End Sub
        ''' <summary>
        ''' Index is reported against the chunk text this Speaker was given, the only text it sees;
        ''' OnSpeakerEvent later adds that chunk's BaseOffset.
        ''' </summary>
        Private Sub internalSpeaker_OnWordMarker(ByVal Index As Integer, ByVal Cookie As Object) Handles internalSpeaker.OnWordMarker
            Dim args As New MultiSpeaker.SpeakerDataEventArgs
            args.Type = MultiSpeaker.EventType.WMK
            args.EventData = Index
            args.InternalCookie = Cookie

            RaiseEvent OnSpeakerEvent(Me, args)
        End Sub

        Private internalMultiSpeakerPresetID As MultiSpeakerPreset
        ''' <summary>
        ''' Assigning through Me.internalSpeaker binds the Handles methods above to the given
        ''' Speaker, because WithEvents hooks handlers when the field is assigned.
        ''' </summary>
        Public Sub New(ByVal MultiSpeakerPresetID As MultiSpeakerPreset, ByVal internalSpeaker As Speaker)
            internalMultiSpeakerPresetID = MultiSpeakerPresetID
            Me.internalSpeaker = internalSpeaker
        End Sub

        ReadOnly Property MultiSpeakerPresetID As MultiSpeakerPreset
            Get
                Return internalMultiSpeakerPresetID
            End Get
        End Property

        ''' <summary>
        ''' WithEvents makes the three Handles methods fire for whatever Speaker is stored here; the
        ''' field is set only in the constructor.
        ''' </summary>
        Private WithEvents internalSpeaker As Speaker
        ReadOnly Property Speaker As Speaker
            Get
                Return internalSpeaker
            End Get
        End Property

        Public Delegate Sub OnSpeakerEventEventHandler(ByVal sp As MultiSpeaker.SpeakerData, ByVal eventArgs As MultiSpeaker.SpeakerDataEventArgs)
        ''' <summary>
        ''' Raised with the SpeakerData itself as sender, so the receiver can tell which voice
        ''' spoke.
        ''' </summary>
        Public Event OnSpeakerEvent As MultiSpeaker.SpeakerData.OnSpeakerEventEventHandler
    End Class

    ''' <summary>
    ''' One SpeakerData per preset; the constructor fills ARABIC, GREEK, HEBREW, RUSSIAN and
    ''' WESTERN, and ProcessQueue's lookup fails for any preset not stored here.
    ''' </summary>
    Private voices As New Dictionary(Of MultiSpeakerPreset, MultiSpeaker.SpeakerData)

    ''' <summary>
    ''' One run of text that a single voice speaks. BaseOffset is the index in the Speak text where
    ''' the run starts, and MultiSpeakerPreset stays NOT_SET while the run holds only neutral
    ''' characters.
    ''' </summary>
    Private Class TextData
        Public TextChunk As New Text.StringBuilder
        Public BaseOffset As Integer = 0
        Public MultiSpeakerPreset As MultiSpeakerPreset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET
    End Class
    ''' <summary>
    ''' Pending runs in speaking order. The head is the run being spoken and is removed only on its
    ''' EOS or in ProcessQueue's failure path, so Count &gt; 0 also means an earlier Speak is still
    ''' in progress.
    ''' </summary>
    Private speechQueue As New Queue(Of MultiSpeaker.TextData)
    ''' <summary>
    ''' True from the first forwarded SOS until the forwarded EOS; it keeps the SOS of every later
    ''' chunk in the same utterance from reaching callers.
    ''' </summary>
    Private speaking As Boolean
    ''' <summary>
    ''' Last forwarded whole-text marker offset, with -1 meaning none yet.
    ''' </summary>
    Private lastWordMarkerValue As Integer = -1

    ''' <summary>
    ''' Creates a Speaker per preset without calling Init on it and subscribes to each; they stay
    ''' until SetSubSpeaker replaces them with Speakers loaded from files.
    ''' </summary>
    Public Sub New()
        Dim sp As Speaker
        Dim spData As MultiSpeaker.SpeakerData

        sp = New Speaker
        spData = New MultiSpeaker.SpeakerData(MultiSpeakerPreset.ARABIC, sp)
        AddHandler spData.OnSpeakerEvent, AddressOf OnSpeakerEvent
        voices(MultiSpeakerPreset.ARABIC) = spData
        sp = New Speaker
        spData = New MultiSpeaker.SpeakerData(MultiSpeakerPreset.GREEK, sp)
        AddHandler spData.OnSpeakerEvent, AddressOf OnSpeakerEvent
        voices(MultiSpeakerPreset.GREEK) = spData
        sp = New Speaker
        spData = New MultiSpeaker.SpeakerData(MultiSpeakerPreset.HEBREW, sp)
        AddHandler spData.OnSpeakerEvent, AddressOf OnSpeakerEvent
        voices(MultiSpeakerPreset.HEBREW) = spData
        sp = New Speaker
        spData = New MultiSpeaker.SpeakerData(MultiSpeakerPreset.RUSSIAN, sp)
        AddHandler spData.OnSpeakerEvent, AddressOf OnSpeakerEvent
        voices(MultiSpeakerPreset.RUSSIAN) = spData
        sp = New Speaker
        spData = New MultiSpeaker.SpeakerData(MultiSpeakerPreset.WESTERN, sp)
        AddHandler spData.OnSpeakerEvent, AddressOf OnSpeakerEvent
        voices(MultiSpeakerPreset.WESTERN) = spData

        speaking = False

        crtSpeakerData = Nothing
    End Sub

    ''' <summary>
    ''' Loads a voice file for each entry, with the key as preset and the value as file path, in the
    ''' dictionary's enumeration order. It stops at the first failing entry and returns its error;
    ''' entries loaded before the failure keep their new voices. An empty dictionary returns
    ''' NoError.
    ''' </summary>
    Public Function SetSubSpeakers(ByVal voicesFiles As Dictionary(Of Integer, String)) As Speaker.TTSError
        Dim ret As Speaker.TTSError = Speaker.TTSError.NoError


        For Each vfpair As KeyValuePair(Of Integer, String) In voicesFiles
            Try
                ret = SetSubSpeaker(vfpair.Value, vfpair.Key)
            Catch ex As SpeakerException
                ret = ex.ErrorCode
            End Try
            If ret <> Speaker.TTSError.NoError Then
                Exit For
            End If
        Next


        ' On full success the WESTERN voice becomes current; ProcessQueue sets crtSpeakerData
        ' again for every chunk it starts.
        If ret = Speaker.TTSError.NoError Then
            Try
                crtSpeakerData = voices(MultiSpeakerPreset.WESTERN)
            Catch ex As Exception
                crtSpeakerData = Nothing
            End Try
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Loads one voice file into a new Speaker and installs it for the preset. Init runs before
    ''' anything is removed, so a failed Init disposes only the new Speaker and leaves the old voice
    ''' in place. On success the old voice is unsubscribed and disposed, then the new one is stored.
    ''' </summary>
    Public Function SetSubSpeaker(ByVal xmlFile As String, ByVal preset As MultiSpeakerPreset) As Speaker.TTSError
        Dim ret As Speaker.TTSError = Speaker.TTSError.NoError

        If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
            Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
        End If

        Dim newSpeaker As New Speaker
        ret = newSpeaker.Init(xmlFile)
        If ret = Speaker.TTSError.NoError Then
            Dim spD As MultiSpeaker.SpeakerData = Nothing
            If voices.TryGetValue(preset, spD) Then
                ' Unsubscribing before Dispose keeps the discarded Speaker from feeding events
                ' into the queue logic.
                RemoveHandler spD.OnSpeakerEvent, AddressOf OnSpeakerEvent

                spD.Speaker.Dispose()
                spD = Nothing
            End If

            spD = New MultiSpeaker.SpeakerData(preset, newSpeaker)
            ' Voices loaded here forward their events, like the speakers created in the
            ' constructor.
            AddHandler spD.OnSpeakerEvent, AddressOf OnSpeakerEvent
            voices(preset) = spD
        Else
            newSpeaker.Dispose()
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Starts speaking text, returning False without queuing anything while an earlier Speak still
    ''' has chunks queued. Empty text produces no chunks and also returns False; otherwise the first
    ''' chunk goes to ProcessQueue and the result is True.
    ''' </summary>
    Public Function Speak(ByVal text As String) As Boolean
        Dim ret As Boolean

        If speechQueue.Count > 0 Then
            ret = False
        Else
            ret = False
            ' Reset before chunking so duplicate-marker filtering does not compare against the
            ' previous utterance.
            lastWordMarkerValue = -1
            ProcessText(text)
            If speechQueue.Count > 0 Then
                ret = True
                ProcessQueue()
            End If
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Stops speech and always returns True. The queue is cleared before the current voice is
    ''' silenced, so any EOS the handler sees afterward has nothing to dequeue or start and is
    ''' simply forwarded.
    ''' </summary>
    Public Function ShutUp() As Boolean
        speechQueue.Clear()
        If crtSpeakerData IsNot Nothing Then
            crtSpeakerData.Speaker.ShutUp()
        End If
        crtSpeakerData = Nothing
        speaking = False

        Return True
    End Function

    Private crtSpeakerData As MultiSpeaker.SpeakerData
    ''' <summary>
    ''' Shared handler for every voice. The sp argument is not consulted; the queue head decides
    ''' what an event means.
    ''' </summary>
    Private Sub OnSpeakerEvent(ByVal sp As MultiSpeaker.SpeakerData, ByVal evArgs As MultiSpeaker.SpeakerDataEventArgs)
        Select Case evArgs.Type
            ' Each chunk's voice raises its own SOS; only the first one per utterance is
            ' forwarded.
            Case MultiSpeaker.EventType.SOS
                If Not speaking Then
                    RaiseEvent OnMultiSpeakerEvent(Me, evArgs)
                    speaking = True
                End If

            ' The finished chunk is the head, so it is dequeued and the next one started; only the
            ' end of the last chunk is forwarded. For "abc Привет" the WESTERN voice's EOS starts
            ' the RUSSIAN chunk, and only the RUSSIAN voice's EOS reaches callers.
            Case MultiSpeaker.EventType.EOS
                If speechQueue.Count > 0 Then
                    speechQueue.Dequeue()
                End If
                If speechQueue.Count > 0 Then
                    ProcessQueue()
                Else
                    RaiseEvent OnMultiSpeakerEvent(Me, evArgs)
                    speaking = False
                End If

            Case MultiSpeaker.EventType.WMK
                ' The last forwarded value is reset by each Speak call. A marker equal to the last
                ' forwarded value within the same Speak call is dropped.
                Dim crtTextData As MultiSpeaker.TextData
                If speechQueue.Count > 0 Then
                    crtTextData = speechQueue.Peek()
                    If crtTextData IsNot Nothing Then
                        ' Turns the chunk-relative index into an offset in the whole Speak text,
                        ' changing evArgs in place. In the "abc Привет" example the RUSSIAN chunk
                        ' has BaseOffset 4, so its marker 0 is forwarded as 4.
                        evArgs.EventData += crtTextData.BaseOffset
                        If lastWordMarkerValue <> evArgs.EventData Then
                            lastWordMarkerValue = evArgs.EventData
                            RaiseEvent OnMultiSpeakerEvent(Me, evArgs)
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Walks the text once, giving each character a preset, and cuts a new chunk only where a
    ''' scripted character follows a chunk already tied to a different script. Neutral characters
    ''' join whatever chunk is open, so spaces between scripts end the earlier chunk and leading
    ''' neutral characters join the first scripted run. For "abc Привет" it enqueues "abc " with
    ''' BaseOffset 0 and WESTERN, then "Привет" with BaseOffset 4 and RUSSIAN.
    ''' </summary>
    Private Sub ProcessText(ByVal text As String)
        Dim crtTextData As New MultiSpeaker.TextData

        For currentOffset As Integer = 0 To text.Length - 1
            Dim currentCharMultiSpeakerPreset As MultiSpeakerPreset
            currentCharMultiSpeakerPreset = GetCharMultiSpeakerPreset(text(currentOffset))

            ' All three tests are needed: a neutral character never splits, and the first scripted
            ' character of a chunk only tags it instead of starting another.
            If currentCharMultiSpeakerPreset <> MultiSpeakerPreset.NOT_SET AndAlso _
                crtTextData.MultiSpeakerPreset <> MultiSpeakerPreset.NOT_SET AndAlso _
                currentCharMultiSpeakerPreset <> crtTextData.MultiSpeakerPreset Then
                speechQueue.Enqueue(crtTextData)
                crtTextData = New MultiSpeaker.TextData
                crtTextData.BaseOffset = currentOffset
            End If

            If currentCharMultiSpeakerPreset <> MultiSpeakerPreset.NOT_SET Then
                crtTextData.MultiSpeakerPreset = currentCharMultiSpeakerPreset
            End If
            crtTextData.TextChunk.Append(text(currentOffset))
        Next

        ' Text made only of neutral characters still becomes one chunk with NOT_SET, which
        ' ProcessQueue resolves; only empty text adds nothing.
        If crtTextData.TextChunk.Length > 0 Then
            speechQueue.Enqueue(crtTextData)
        End If
    End Sub
    ''' <summary>
    ''' Classifies one UTF-16 code unit. Neutral cases are tested first, so whitespace or
    ''' punctuation that falls inside a script range still returns NOT_SET. The script ranges below
    ''' do not overlap, and anything outside them falls back to WESTERN, including 'a' (code 97) and
    ''' each half of a surrogate pair. For 'П', code 1055 lies in 1025..1257, giving RUSSIAN.
    ''' </summary>
    Private Function GetCharMultiSpeakerPreset(ByVal ch As Char) As MultiSpeakerPreset
        Dim charCode As Integer = AscW(ch)

        If Char.IsWhiteSpace(ch) OrElse Char.IsPunctuation(ch) Then
            Return MultiSpeakerPreset.NOT_SET
        End If

        If ch = "<" OrElse ch = ">" OrElse ch = "&" OrElse ch = """" Then
            Return MultiSpeakerPreset.NOT_SET
        End If

        'on Nokia, these characters are ignored
        If charCode = 247 Then
            Return MultiSpeakerPreset.NOT_SET
        End If
        ' Codes in 33..64, 91..96 and 123..191 are neutral, so such characters never start or
        ' split a chunk.
        If 33 <= charCode AndAlso charCode <= 64 Then
            Return MultiSpeakerPreset.NOT_SET
        End If
        If 91 <= charCode AndAlso charCode <= 96 Then
            Return MultiSpeakerPreset.NOT_SET
        End If

        If 123 <= charCode AndAlso charCode <= 191 Then
            Return MultiSpeakerPreset.NOT_SET
        End If


        'RUSSIAN
        If 1025 <= charCode AndAlso charCode <= 1257 Then
            Return MultiSpeakerPreset.RUSSIAN
        End If

        'ARABIC
        If 1548 <= charCode AndAlso charCode <= 1790 Then
            Return MultiSpeakerPreset.ARABIC
        End If
        If 64336 <= charCode AndAlso charCode <= 64610 Then
            Return MultiSpeakerPreset.ARABIC
        End If
        If 65010 <= charCode AndAlso charCode <= 65276 Then
            Return MultiSpeakerPreset.ARABIC
        End If

        'greek
        If 7936 <= charCode AndAlso charCode <= 8191 Then
            Return MultiSpeakerPreset.GREEK
        End If
        If 880 <= charCode AndAlso charCode <= 1023 Then
            Return MultiSpeakerPreset.GREEK
        End If


        'HEBREW
        If 1424 <= charCode AndAlso charCode <= 1535 Then
            Return MultiSpeakerPreset.HEBREW
        End If
        If 64285 <= charCode AndAlso charCode <= 64335 Then
            Return MultiSpeakerPreset.HEBREW
        End If

        Return MultiSpeakerPreset.WESTERN
    End Function
    Private Sub ProcessQueue()
        If speechQueue.Count = 0 Then
            Exit Sub
        End If

        Dim crtTextData As MultiSpeaker.TextData = speechQueue.Peek()
        If crtTextData Is Nothing Then
            Exit Sub
        End If

        ' A Static local in an instance method gives each MultiSpeaker its own copy, starting at
        ' WESTERN; it lets an all-neutral chunk reuse the voice that spoke last, even from an
        ' earlier Speak call.
        Static lastMultiSpeakerPreset As MultiSpeakerPreset = Global.ProntoLib.MultiSpeakerPreset.WESTERN

        Try
            ' The resolved preset is written back into the chunk.
            If crtTextData.MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET Then
                crtTextData.MultiSpeakerPreset = lastMultiSpeakerPreset
            End If
            ' The Dictionary indexer throws KeyNotFoundException for a preset with no voice, which
            ' reaches the Catch below just like a failing Speak call.
            crtSpeakerData = voices(crtTextData.MultiSpeakerPreset)
            If crtSpeakerData IsNot Nothing Then
                lastMultiSpeakerPreset = crtTextData.MultiSpeakerPreset
                ' The chunk is left at the head of the queue; it is removed when this voice's EOS
                ' reaches OnSpeakerEvent.
                crtSpeakerData.Speaker.Speak(crtTextData.TextChunk.ToString, Nothing)
            End If
        Catch ex As Exception
            ' The failing chunk is dropped and the next one is started, or callers get the end.
            speechQueue.Dequeue()
            If speechQueue.Count > 0 Then
                ' Each further failure recurses once more, so the depth is at most the number of
                ' queued chunks.
                ProcessQueue()
            Else
                ' This EOS is built here with no cookie and EventData 0, because no voice reported
                ' it.
                Dim args As New MultiSpeaker.SpeakerDataEventArgs
                args.Type = MultiSpeaker.EventType.EOS
                RaiseEvent OnMultiSpeakerEvent(Me, args)
                speaking = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Disposes every voice's Speaker on the first call only; later calls do nothing. The disposing
    ''' argument does not change what happens.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            For Each sp As MultiSpeaker.SpeakerData In voices.Values
                sp.Speaker.Dispose()
            Next
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean = False
    ''' <summary>
    ''' Releases the voices through the overload above, then GC.SuppressFinalize tells the runtime
    ''' not to finalize this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Default property, so obj(preset) reads HasVolume. Like the other Has properties, it throws
    ''' SpeakerException for NOT_SET and returns False when the preset has no voice, with AndAlso
    ''' keeping spd.Speaker untouched then.
    ''' </summary>
    Default Public Overloads ReadOnly Property HasVolume(ByVal preset As MultiSpeakerPreset) As Boolean
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            Return (Me.voices.TryGetValue(preset, spd) AndAlso spd.Speaker.HasVolume)
        End Get
    End Property
    Public Overloads ReadOnly Property HasRate(ByVal preset As MultiSpeakerPreset) As Boolean
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            Return (Me.voices.TryGetValue(preset, spd) AndAlso spd.Speaker.HasRate)
        End Get
    End Property
    Public Overloads ReadOnly Property HasPitch(ByVal preset As MultiSpeakerPreset) As Boolean
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            Return (Me.voices.TryGetValue(preset, spd) AndAlso spd.Speaker.HasPitch)
        End Get
    End Property
    Public Overloads ReadOnly Property HasIntonation(ByVal preset As MultiSpeakerPreset) As Boolean
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            Return (Me.voices.TryGetValue(preset, spd) AndAlso spd.Speaker.HasIntonation)
        End Get
    End Property
    Public Overloads ReadOnly Property HasBreathiness(ByVal preset As MultiSpeakerPreset) As Boolean
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            Return (Me.voices.TryGetValue(preset, spd) AndAlso spd.Speaker.HasBreathiness)
        End Get
    End Property
    Public Overloads ReadOnly Property HasHeadSize(ByVal preset As MultiSpeakerPreset) As Boolean
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            Return (Me.voices.TryGetValue(preset, spd) AndAlso spd.Speaker.HasHeadSize)
        End Get
    End Property
    Public Overloads ReadOnly Property HasRoughness(ByVal preset As MultiSpeakerPreset) As Boolean
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            Return (Me.voices.TryGetValue(preset, spd) AndAlso spd.Speaker.HasRoughness)
        End Get
    End Property

    ''' <summary>
    ''' In every get and set below, NOT_SET throws. For a preset with no voice, the getter returns 0
    ''' and the setter does nothing.
    ''' </summary>
    Public Overloads Property Volume(ByVal preset As MultiSpeakerPreset) As Integer
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                Return spd.Speaker.Volume
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                spd.Speaker.Volume = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Each preset keeps its own Rate, so a change for one voice does not affect chunks spoken by
    ''' the others.
    ''' </summary>
    Public Overloads Property Rate(ByVal preset As MultiSpeakerPreset) As Integer
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                Return spd.Speaker.Rate
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                spd.Speaker.Rate = Value
            End If
        End Set
    End Property
    Public Overloads Property Pitch(ByVal preset As MultiSpeakerPreset) As Integer
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                Return spd.Speaker.Pitch
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                spd.Speaker.Pitch = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Intonation, Breathiness, HeadSize and Roughness declare the preset Optional with the default
    ''' NOT_SET, so leaving the argument out throws just like passing NOT_SET.
    ''' </summary>
    Public Overloads Property Intonation(Optional ByVal preset As MultiSpeakerPreset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                Return spd.Speaker.Intonation
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                spd.Speaker.Intonation = Value
            End If
        End Set
    End Property
    Public Overloads Property Breathiness(Optional ByVal preset As MultiSpeakerPreset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                Return spd.Speaker.Breathiness
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                spd.Speaker.Breathiness = Value
            End If
        End Set
    End Property
    Public Overloads Property HeadSize(Optional ByVal preset As MultiSpeakerPreset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                Return spd.Speaker.HeadSize
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                spd.Speaker.HeadSize = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Values pass straight through to the voice's Speaker with no range check here, so any limits
    ''' are the Speaker's.
    ''' </summary>
    Public Overloads Property Roughness(Optional ByVal preset As MultiSpeakerPreset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                Return spd.Speaker.Roughness
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If preset = Global.ProntoLib.MultiSpeakerPreset.NOT_SET Then
                Throw New SpeakerException("invalid preset-id", Speaker.TTSError.InvalidMultiSpeakerPreset)
            End If
            Dim spd As MultiSpeaker.SpeakerData = Nothing
            If Me.voices.TryGetValue(preset, spd) Then
                spd.Speaker.Roughness = Value
            End If
        End Set
    End Property
End Class

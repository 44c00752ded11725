' Speaks the document aloud in sentence-sized chunks, each chunk's end marker fetching the next,
' while word markers move the cursor and optionally refresh the braille display. COR_start fixes
' the range and the saved cursor and, unless a chunk is already being spoken, calls _COR_continue;
' that method picks the next span, hands it to the speech engine or to PseudoSpeech when muted,
' and advances _COR_NextStartPos. COR_stop sets the next start to -1 so the chain ends at the next
' callback. At the end of the range, block mode restores the saved cursor, while continuous mode
' arms a 1.5 s timer that jumps to the end of text.
Partial Friend Class clsRichEdit_SR

#Region "Manage the continuous reading Engine"
    ''' <summary>
    ''' _COR_ActStartPos is the absolute start of the chunk being spoken; marker offsets are added
    ''' to it. _COR_NextStartPos is where the next chunk begins, and -1 means reading must end.
    ''' _COR_EndPos is the exclusive end of the range to read.
    ''' </summary>
    Private _COR_OriginalCursorPosition, _COR_ActStartPos, _COR_NextStartPos, _COR_EndPos As Integer
    Private _cor_IsReading As Boolean = False
    Private COR_BlockMode As Boolean = False
    Private WithEvents _COR_timer As New System.Windows.Forms.Timer

    Private ReadOnly Property COR_IsReading() As Boolean
        Get
            Return _cor_IsReading
        End Get
    End Property

    Private Function COR_BrlMode() As Boolean
        Return COR_IsReading OrElse _COR_timer.Enabled
    End Function

    ''' <summary>
    ''' An endposition below start or past the text end (the default -1, for example) means reading
    ''' runs to the end of text.
    ''' </summary>
    Private Sub COR_start(ByVal start As Integer, ByVal SaveCurPos As Boolean, Optional ByVal endposition As Integer = -1, Optional ByVal blockmode As Boolean = False)
        ' When a Key is pressed: eg the next Sentence/Word is read, Continuous-Reading gets more possible
        COR_BlockMode = blockmode
        flag_COR_stop = False

        If SaveCurPos Then _COR_OriginalCursorPosition = cursor
        cursor = start
        _COR_NextStartPos = start
        If endposition < start Or endposition > length Then
            _COR_EndPos = length
        Else
            _COR_EndPos = endposition
        End If
        _COR_timer.Enabled = False
        ' While a chunk is speaking, only the range is reset here; that chunk's end marker calls
        ' _COR_continue, which then resumes at the new start, so a second chain is not begun.
        If COR_IsReading Then Exit Sub 'do nothing and die silent
        _COR_continue() 'read next section
    End Sub

    ''' <summary>
    ''' Cancel Auto-repeat and stop Speech
    ''' </summary>
    ''' <param name="SetCursor">When cancel was since a keypress the cursor
    ''' should stay on the currently spoken section, otherwise it
    ''' is moved to the point in time, when the continuous reading was started.</param>
    ''' <remarks></remarks>
    Public Sub COR_stop(ByVal SetCursor As Boolean)
        If COR_IsReading Then
            _COR_NextStartPos = -1
            Audio.Manager.kill(Audio.enPriority.NORMAL, True)
            PseudoSpeech.stop_speaking()
            _COR_timer.Enabled = False
            If Not SetCursor Then cursor = _COR_OriginalCursorPosition
            ShowText()
            ' If speech was killed before it began, no end marker will ever arrive to clear
            ' _cor_IsReading; with the next start at -1 this call clears it directly.
            If Not _COR_SpeechStarted Then _COR_continue()
        ElseIf _COR_timer.Enabled Then
            _COR_timer.Enabled = False
            If Not SetCursor Then cursor = _COR_OriginalCursorPosition
            ShowText()
        End If
    End Sub

    Public Sub COR_stop_timer()
        _COR_timer.Enabled = False
    End Sub

    ''' <summary>
    ''' Each call speaks one chunk and records where the next begins; it is re-entered from the
    ''' end-of-speech marker (-1) in _COR_SpeechMarkerCallback.
    ''' </summary>
    Private Sub _COR_continue()
        ' This private sub should not be called directly, except in _COR_start!
        AutoPowerOff.ResetCounter()
        If _COR_NextStartPos < 0 Then
            _cor_IsReading = False
            Exit Sub
        End If

        If _COR_NextStartPos >= _COR_EndPos Then 'end of file reached ??
            _cor_IsReading = False
            If COR_BlockMode Then
                cursor = _COR_OriginalCursorPosition
                _COR_timer.Enabled = False
                ShowText()
            Else
                _COR_timer.Interval = 1500
                _COR_timer.Enabled = True
            End If
            Exit Sub
        End If

        Dim startpos As Integer = _COR_NextStartPos
        Dim endpos As Integer = RichTextBox.Find_Sentence_Start(startpos, False, BrlTranslator)
        ' Forces at least one character of progress, so a sentence search that returns the start
        ' itself cannot loop forever.
        If endpos <= startpos Then endpos = startpos + 1

        ' For spans over 500 characters, steps line by line past lines whose limits coincide and
        ' ends the chunk after the first non-empty line, if that line ends before the sentence
        ' does.
        If endpos - startpos > 500 Then
            Dim i As Integer = startpos
            Dim j, k As Integer
            Do
                RichTextBox.LineLimits(i, j, k)
                i = k + 1
            Loop While k - j = 0 AndAlso k + 1 < endpos
            If k + 1 < endpos Then endpos = k + 1
        End If

        ' Hard cap of COR_Blocklimit characters: start 2000 with the sentence ending at 4000 on
        ' one long line gives a chunk from 2000 to 3000.
        If endpos - startpos > COR_Blocklimit Then endpos = startpos + COR_Blocklimit
        If endpos > _COR_EndPos Then endpos = _COR_EndPos
        Dim txt As String = RichTextBox.GetText(startpos, endpos - startpos)

        If IsBrailleFile And Not BrlTranslator Is Nothing Then txt = BrlTranslator.Decontract(txt)

        Dim NotifyCB As New Audio.clsSpeaker.SpeechNotifications(AddressOf _COR_SpeechStatusCallback, AddressOf _COR_SpeechMarkerCallback, Nothing)
        If COR_BlockMode Then
            NotifyCB.SpeechMode = Audio.clsSpeaker.SpeechNotifications.enSpeechMode.BlockRead
        Else
            NotifyCB.SpeechMode = Audio.clsSpeaker.SpeechNotifications.enSpeechMode.ContinousRead
        End If
        If Audio.clsSpeaker.common.mute Then
            PseudoSpeech.speak(txt, NotifyCB)
        Else
            Audio.SpeakerContent.speak(txt, NotifyCB)
        End If
        ' The state is recorded only after the text is queued, and the next chunk starts at endpos
        ' whatever the cursor does in the meantime.
        _cor_IsReading = True
        _COR_ActStartPos = startpos
        _COR_NextStartPos = endpos
    End Sub

    ''' <summary>
    ''' Fires only after continuous (non-block) reading reached the end of its range; any key
    ''' handled by putKey disables it first through COR_stop_timer.
    ''' </summary>
    Private Sub _COR_timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _COR_timer.Tick
        _COR_timer.Enabled = False
        to_end()
        ShowText()
    End Sub

    Private _COR_SpeechStarted As Boolean
    ''' <summary>
    ''' _COR_SpeechStarted lets COR_stop tell whether an end notification is still to come.
    ''' </summary>
    Private Sub _COR_SpeechStatusCallback(ByVal type As Audio.clsSpeaker.SpeechNotifications.NotificationTypes, ByVal cookie As Object)
        Select Case type
            Case Audio.clsSpeaker.SpeechNotifications.NotificationTypes.StartOfSpeech
                _COR_SpeechStarted = True
            Case Audio.clsSpeaker.SpeechNotifications.NotificationTypes.EndOfSpeech, Audio.clsSpeaker.SpeechNotifications.NotificationTypes.SpeechDiscarded
                _COR_SpeechStarted = False
        End Select
    End Sub
    Private Sub _COR_SpeechMarkerCallback(ByVal pos As Integer, ByVal cookie As Object)
        If RichTextBox Is Nothing Then
            ' nop
        ElseIf pos = -1 Then
            If COR_IsReading Then
                _COR_continue()
            End If
        Else
            ' Word markers that arrive after COR_stop are ignored, so the cursor stays where the
            ' stop left it.
            If _COR_NextStartPos = -1 Then Exit Sub
            _COR_timer.Enabled = False
            ' pos is an offset into the spoken chunk text: a chunk starting at 1200 with marker 15
            ' puts the cursor at 1215.
            cursor = pos + _COR_ActStartPos
            ' And binds tighter than OrElse: braille is refreshed when the setting is on outside
            ' block mode, or whenever speech is muted.
            If EditorSettings.BrlShowDuringContReading And Not COR_BlockMode OrElse Audio.clsSpeaker.common.mute Then
                ShowText()
            End If
        End If
    End Sub
#End Region
End Class

' Models the braille display window for the editor. clsBrlData takes a text slice around the
' cursor and fills WordList with clsWordInfo pieces, each either a single break character or a
' word (optionally contracted, split to fit the display), growing outward from the cursor until
' about one display width is covered on each side. clsShownWords then selects the pieces visible
' from a start position, concatenates their display text, and maps between cell indexes and
' absolute text positions for the cursor, markers and routing keys. All positions are absolute
' text offsets; rstart holds a piece's cell offset, negative when its beginning is scrolled off.
Imports Pronto.BrailleCoding
Partial Class clsRichEdit_SR
    Private Class clsBrlData
        Private WordList As ArrayList
        Public ShownWords As clsShownWords
        Private cursor As Integer
        Private CellCount As Integer
        Private WholeWordsOnly As Boolean
        Private CursorVisible As Boolean
        Private ReadContracted As Boolean
        Private TypeContracted As Boolean
        ''' <summary>
        ''' The cursor shows only when visible and not read-only; contraction flags also require the
        ''' translator to support them, and contracted reading forces whole words.
        ''' </summary>
        Public Sub New(ByVal txt As String, ByVal p_txt As Integer, ByVal curpos As Integer, ByVal WholeWordsOnly As Boolean, ByVal cursor_visible As Boolean, ByVal IsReadOnly As Boolean, ByVal CellCnt As Integer, ByVal TypeContracted As Boolean, ByVal readContraced As Boolean)
            With Me
                .cursor = curpos
                .CellCount = CellCnt
                .CursorVisible = cursor_visible And Not IsReadOnly
                .ReadContracted = readContraced And clsGrade2Translator.CanContract
                .TypeContracted = TypeContracted And clsGrade2Translator.CanDecontract
                .WholeWordsOnly = WholeWordsOnly Or .ReadContracted
            End With
            WordList = New ArrayList
            FillWordList(txt, p_txt)
        End Sub
        ''' <summary>
        ''' The result is stored in ShownWords; the return value is always Nothing.
        ''' </summary>
        Public Function InitShownWords(ByVal StartPos As Integer) As ArrayList
            ShownWords = New clsShownWords(WordList, StartPos, WholeWordsOnly, CellCount, cursor)
            Return Nothing
        End Function
        Public Function GetCursorMode() As Braille.clsBrlOutDev.enCursorMode
            Dim mode As Braille.clsBrlOutDev.enCursorMode = Braille.clsBrlOutDev.enCursorMode.edit
            Dim wi As clsWordInfo = GetWordInfo(WordList, cursor)
            ' Grade-2 input mode is reported when typing contracted with the cursor on a break or
            ' outside every piece; a hidden cursor overrides either mode with read.
            If TypeContracted AndAlso (wi Is Nothing OrElse Strings.is_word_break(wi.orig_txt.Chars(wi.RelPosition(cursor)))) Then
                mode = Braille.clsBrlOutDev.enCursorMode.input_grade2
            Else
                mode = Braille.clsBrlOutDev.enCursorMode.edit
            End If
            If Not CursorVisible Then mode = Braille.clsBrlOutDev.enCursorMode.read
            Return mode
        End Function

        ''' <summary>
        ''' Tries to find a suitable Startposition for the Given String - its CurPos and maybe show Whole Words Only
        ''' </summary>
        ''' <param name="oldStartPos">Current Startposition</param>
        ''' <param name="length">Length of the text</param>
        ''' <returns>New Startposition for the Given String, suited for the CurPos of the text</returns>
        Public Function FindStartPos(ByVal oldStartPos As Integer, ByVal length As Integer) As Integer
            ' When the cursor is left of the window, display widths are summed backwards from the
            ' cursor's piece while they fit, and the earliest fitting piece becomes the start.
            ' With 10 cells and widths 4, 1, 3, 1, 5 going back, the sums are 4, 5, 8, 9, 14, so
            ' the start is the piece reaching 9.
            If cursor < oldStartPos Then
                Dim cc As Integer = 0
                Dim wi As clsWordInfo = GetWordInfo(WordList, cursor)
                If wi Is Nothing Then Return cursor
                Dim wi_idx As Integer = WordList.IndexOf(wi)
                Dim newStartPos As Integer = -1
                Dim lastn As Integer = -1
                Do
                    wi = CType(WordList(wi_idx), clsWordInfo)
                    cc += wi.stxt.Length
                    If cc > CellCount Then Exit Do
                    newStartPos = wi.pstart
                    lastn = wi_idx
                    wi_idx -= 1
                Loop While wi_idx >= 0
                ' If that earliest piece is a break followed by a word, the window starts at the
                ' word, so it does not open on a blank.
                If lastn >= 0 AndAlso WordList.Count > lastn + 1 Then
                    wi = CType(WordList(lastn), clsWordInfo)
                    If Strings.is_word_break(wi.orig_txt.Chars(0)) Then
                        wi = CType(WordList(lastn + 1), clsWordInfo)
                        If Not Strings.is_word_break(wi.orig_txt.Chars(0)) Then
                            newStartPos = wi.pstart
                        End If
                    End If
                End If
                Return newStartPos
            ElseIf WholeWordsOnly Then
                Dim wi As clsWordInfo
                ' At the end of text no piece contains the cursor, so the character before it
                ' selects the word.
                If cursor = length AndAlso cursor > 0 Then
                    wi = GetWordInfo(WordList, cursor - 1)
                Else
                    wi = GetWordInfo(WordList, cursor)
                End If
                If wi Is Nothing Then Return cursor
                Return wi.pstart
            End If
            Return cursor
        End Function
        'Changes start Position to start of actually shown word
        'if the current word should be completely shown
        Public Sub AdjustStartposToWordstart(ByRef StartPos As Integer)
            ' A start outside every piece snaps to the first piece if it lies before it, otherwise
            ' to the last piece; an empty list leaves it unchanged.
            Dim wi As clsWordInfo = GetWordInfo(WordList, StartPos)
            If wi Is Nothing Then
                If WordList.Count > 0 Then
                    wi = CType(WordList(0), clsWordInfo)
                    If StartPos < wi.pstart Then
                        StartPos = wi.pstart
                    Else
                        wi = CType(WordList(WordList.Count - 1), clsWordInfo)
                        StartPos = wi.pstart
                    End If
                Else
                    Exit Sub
                End If
            End If
            ' A piece wider than the display cannot be shown whole, so the start rounds down to a
            ' multiple of CellCount: 40 cells and start 1234 give 1200.
            If wi.stxt.Length > CellCount Then
                StartPos -= StartPos Mod CellCount
            Else
                StartPos = wi.pstart
            End If
        End Sub

        ''' <summary>
        ''' Builds backwards from the cursor, inserting pieces at the front, until the width before
        ''' the cursor reaches CellCount - 1 or the slice runs out, then forwards after the last
        ''' piece until the width after the cursor reaches the same.
        ''' </summary>
        Private Sub FillWordList(ByVal txt As String, ByVal p_txt As Integer)
            Dim preText As Boolean = False
            Dim wi As clsWordInfo
            Dim PosToStartInsert As Integer
            If ReadContracted AndAlso clsGrade2Translator.CanContract() Then
                txt = clsGrade2Translator.ParseBeforeContract(txt)
            End If
            PosToStartInsert = cursor
            Do
                wi = New clsWordInfo(txt, p_txt, PosToStartInsert, cursor, CursorVisible, ReadContracted)
                If wi.stxt = "" Then
                    'We're at line-start. Fill the rest of the Array after the 
                    'current sentence with contracted words
                    Exit Do
                Else
                    ' Pieces wider than the display are split into display-sized parts, in order,
                    ' before they are inserted.
                    WordList.InsertRange(0, wi.split(CellCount))
                End If
                PosToStartInsert = wi.pstart - 1
            Loop While ContrLengthPreceedingCur() < CellCount - 1

            If WordList.Count > 0 Then
                wi = CType(WordList(WordList.Count - 1), clsWordInfo)
                PosToStartInsert = wi.pstart + wi.orig_txt.Length
                Do While ContrLengthPostCur() < CellCount - 1
                    wi = New clsWordInfo(txt, p_txt, PosToStartInsert, cursor, CursorVisible, ReadContracted)

                    If wi.stxt = "" Then
                        Exit Do
                    Else
                        WordList.AddRange(wi.split(CellCount))
                    End If
                    PosToStartInsert = wi.pstart + wi.orig_txt.Length
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Returns the first piece whose original text covers AbsPos, or Nothing.
        ''' </summary>
        Private Function GetWordInfo(ByVal Wordlist As ArrayList, ByVal AbsPos As Integer) As clsWordInfo
            Dim wi As clsWordInfo
            For Each wi In Wordlist
                If wi.RelPosition(AbsPos) >= 0 Then Return wi
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Sums the display widths of the pieces before the cursor's piece plus the cursor's
        ''' character offset within it; 0 when no piece holds the cursor.
        ''' </summary>
        Private Function ContrLengthPreceedingCur() As Integer
            Dim n As Integer = 0
            Dim wi As clsWordInfo
            For Each wi In WordList
                If wi.RelPosition(cursor) >= 0 Then
                    Return n + cursor - wi.pstart
                Else
                    n += wi.stxt.Length
                End If
            Next
            Return 0
        End Function
        ''' <summary>
        ''' Counts the cells left in the cursor's piece after the cursor plus the widths of all
        ''' later pieces; 0 when no piece holds the cursor.
        ''' </summary>
        Private Function ContrLengthPostCur() As Integer
            Dim n As Integer = -1
            Dim wi As clsWordInfo
            For Each wi In WordList
                If n > -1 Then
                    n += wi.stxt.Length
                ElseIf wi.RelPosition(cursor) >= 0 Then
                    n = wi.stxt.Length - (cursor - wi.pstart) - 1
                End If
            Next
            If n < 0 Then n = 0
            Return n
        End Function

        Private Class clsWordInfo
            Public orig_txt As String
            Public pstart As Integer
            Public stxt As String
            Public isContracted As Boolean
            ''' <summary>
            ''' An AbsPos outside the slice gives an empty stxt, which FillWordList treats as the
            ''' end. A break character becomes its own piece. A word has its non-breaking spaces
            ''' shown as spaces and is contracted unless the visible cursor is inside it, so the
            ''' word being edited stays in print.
            ''' </summary>
            Public Sub New(ByVal SourceText As String, ByVal p_sourceText As Integer, ByVal AbsPos As Integer, ByVal cursor As Integer, ByVal CursorVisible As Boolean, ByVal ReadContracted As Boolean)
                Dim length As Integer
                Dim rpos As Integer = AbsPos - p_sourceText
                If rpos < 0 Or rpos >= SourceText.Length Then
                    stxt = ""
                Else
                    Dim ch As Char = SourceText.Chars(rpos)
                    If Strings.is_word_break(ch) Then
                        orig_txt = CStr(ch)
                        stxt = CStr(ch)
                        isContracted = False
                        pstart = AbsPos
                    Else
                        orig_txt = Strings.get_word_only(SourceText, rpos, pstart, length)
                        pstart += p_sourceText
                        stxt = orig_txt.Replace(ChrW(160), " "c)
                        isContracted = False
                        If Not ReadContracted OrElse (CursorVisible AndAlso cursor >= Me.pstart AndAlso cursor < Me.pstart + Me.orig_txt.Length) Then
                            'Nop
                        Else
                            ' If contraction throws, the piece keeps its print text and stays
                            ' marked uncontracted.
                            Try
                                stxt = clsGrade2Translator.Contract(Me.orig_txt)
                                isContracted = True
                            Catch ex As Exception
                                'Can't contract
                            End Try
                        End If
                    End If
                End If
            End Sub
            Private Sub New()
            End Sub
            ''' <summary>
            ''' Splits into ceiling(stxt length / CellCount) parts and divides the original text
            ''' evenly among them, using CellCount when no contraction changed the length. stxt 25,
            ''' original 30 and 10 cells give 3 parts of 10, 10, 5 cells covering 10, 10 and the
            ''' remaining 10 characters.
            ''' </summary>
            Public Function split(ByVal CellCount As Integer) As ArrayList
                Dim dpos, opos As Integer
                Dim n As Integer = (stxt.Length - 1) \ CellCount + 1
                Dim olen As Integer = orig_txt.Length \ n
                Dim partList As ArrayList = New ArrayList
                dpos = 0
                If stxt.Length = orig_txt.Length Then olen = CellCount
                opos = 0
                Do While dpos < stxt.Length
                    Dim wipart As New clsWordInfo
                    With wipart
                        .pstart = pstart + opos
                        .isContracted = isContracted
                        If stxt.Length - dpos <= CellCount Then
                            .stxt = stxt.Substring(dpos)
                            .orig_txt = orig_txt.Substring(opos)
                        Else
                            .stxt = stxt.Substring(dpos, CellCount)

                            .orig_txt = orig_txt.Substring(opos, olen)
                        End If
                    End With
                    dpos += CellCount
                    opos += olen
                    partList.Add(wipart)
                Loop
                Return partList
            End Function
            ''' <summary>
            ''' Offset of AbsPosition within the piece's original text, or -1 when outside it.
            ''' </summary>
            Public Function RelPosition(ByVal AbsPosition As Integer) As Integer
                If AbsPosition >= pstart And AbsPosition < pstart + orig_txt.Length Then
                    Return AbsPosition - pstart
                Else
                    Return -1
                End If
            End Function
            ''' <summary>
            ''' Contracted text can be shorter than the original, so the offset is capped at the
            ''' last cell of the piece.
            ''' </summary>
            Public Function RelPositionContracted(ByVal AbsPosition As Integer) As Integer
                Dim pos As Integer = RelPosition(AbsPosition)
                If pos >= stxt.Length Then pos = stxt.Length - 1
                Return pos
            End Function
        End Class


        Public Class clsShownWords
            Private ShownWords As ArrayList
            Private CellCount As Integer
            Private CurPos As Integer
            Public Sub New(ByVal WordList As ArrayList, ByVal StartPos As Integer, ByVal wholewordsonly As Boolean, ByVal cell_count As Integer, ByVal CurPos As Integer)
                ShownWords = New ArrayList
                CellCount = cell_count
                Me.CurPos = CurPos
                InitShownWords(WordList, StartPos, wholewordsonly, cell_count)
            End Sub

            ''' <summary>
            ''' Only the first piece can have a negative rstart; its visible tail starts the string,
            ''' and the joined text is cut to the display width.
            ''' </summary>
            Public Function GetBraille() As String
                Dim shown_txt As String = ""
                For Each swi As clsShownWordInfo In ShownWords
                    If swi.rstart < 0 Then
                        shown_txt = swi.wi.stxt.Substring(-swi.rstart)
                    Else
                        shown_txt &= swi.wi.stxt
                    End If
                Next
                If shown_txt.Length > CellCount Then shown_txt = shown_txt.Substring(0, CellCount)
                Return shown_txt
            End Function
            Public Function GetRelCur() As Integer
                Return GetRelPos(CurPos)
            End Function
            ''' <summary>
            ''' Maps a text position to a cell. Inside the window it returns the cell; -1 means left
            ''' of the window and -2 right of it, also for positions in no shown piece, judged
            ''' against the first piece's start.
            ''' </summary>
            Private Function GetRelPos(ByVal p As Integer) As Integer
                Dim found As Boolean = False
                Dim pos As Integer
                Dim res As Integer
                For Each swi As clsShownWordInfo In ShownWords
                    res = swi.wi.RelPositionContracted(p)
                    If res >= 0 Then
                        pos = swi.rstart + res
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    If pos < 0 Then
                        pos = -1
                    ElseIf pos >= CellCount Then
                        pos = -2
                    End If
                Else
                    If ShownWords.Count > 0 AndAlso p > CType(ShownWords(0), clsShownWordInfo).wi.pstart Then
                        pos = -2
                    Else
                        pos = -1
                    End If
                End If
                Return pos
            End Function
            ''' <summary>
            ''' Combines the cell positions of the marker's first and last characters: ss -1 with se
            ''' -2 marks the whole window, and ss 5 with se -2 and pieces ending at cell 30 of 40
            ''' gives start 5 and length 25. Invalid markers or both ends on one side give start -1
            ''' and length 0.
            ''' </summary>
            Public Sub GetRelMarkers(ByVal markers As clsMarkers, ByRef MarkerStart As Integer, ByRef MarkerLength As Integer)
                Dim ss, se As Integer
                If markers.status = clsMarkers.enStatus.invalid Then
                    ss = -1 : se = -1
                Else
                    ss = GetRelPos(markers.start)
                    se = GetRelPos(markers.behind - 1)
                End If
                If ss = -1 And se = -2 Then
                    'whole text is marked
                    MarkerStart = 0
                    MarkerLength = GetRelPosBehindEnd()
                ElseIf ss = -1 And se >= 0 Then
                    MarkerStart = 0
                    MarkerLength = se + 1
                ElseIf ss >= 0 And se >= 0 Then
                    MarkerStart = ss
                    MarkerLength = se - ss + 1
                ElseIf ss >= 0 And se = -2 Then
                    MarkerStart = ss
                    MarkerLength = GetRelPosBehindEnd() - ss
                Else
                    MarkerStart = -1
                    MarkerLength = 0
                End If
            End Sub
            ''' <summary>
            ''' Exclusive cell end of the shown text, at most CellCount; -1 with nothing shown.
            ''' </summary>
            Private Function GetRelPosBehindEnd() As Integer
                If ShownWords.Count <= 0 Then Return -1
                Dim swi As clsShownWordInfo = CType(ShownWords(ShownWords.Count - 1), clsShownWordInfo)
                If swi.rend <= CellCount Then
                    Return swi.rend
                Else
                    Return CellCount
                End If
            End Function
            ''' <summary>
            ''' Last text position shown; when the final piece is cut by the display edge, one
            ''' character per cell is assumed to find the position at the last cell.
            ''' </summary>
            Public Function GetEndPos() As Integer
                If ShownWords.Count <= 0 Then
                    Return 0
                End If
                Dim swi As clsShownWordInfo = CType(ShownWords(ShownWords.Count - 1), clsShownWordInfo)
                If swi.rend <= CellCount Then
                    Return swi.wi.pstart + swi.wi.orig_txt.Length - 1
                Else
                    Return swi.wi.pstart + (CellCount - swi.rstart) - 1
                End If
            End Function
            ''' <summary>
            ''' A cell on a contracted piece maps to that piece's start, otherwise to the matching
            ''' character; a cell past all pieces maps to the last shown position.
            ''' </summary>
            Public Function GetAbsPos(ByVal relPos As Integer, ByRef IsContracted As Boolean) As Integer
                Dim AbsPos As Integer = -1
                For Each swi As clsShownWordInfo In ShownWords
                    If relPos >= swi.rstart AndAlso relPos < swi.rend Then
                        IsContracted = swi.wi.isContracted
                        If swi.wi.isContracted Then
                            AbsPos = swi.wi.pstart
                        Else
                            AbsPos = swi.wi.pstart + (relPos - swi.rstart)
                        End If
                        Exit For
                    End If
                Next
                If AbsPos < 0 Then
                    AbsPos = GetEndPos()
                End If
                Return AbsPos
            End Function

            ''' <summary>
            ''' Skips pieces that end before StartPos and stops once the display is full. The first
            ''' shown piece may be cut, with rstart set to minus the cut length; if StartPos is not
            ''' inside it, showing starts at its beginning.
            ''' </summary>
            Private Sub InitShownWords(ByVal WordList As ArrayList, ByVal StartPos As Integer, ByVal WholeWordsOnly As Boolean, ByVal CellCount As Integer)
                ShownWords.Clear()
                Dim shown_text As String = ""
                Dim piece_start As Integer
                Dim swi As clsShownWordInfo
                For Each wi As clsWordInfo In WordList
                    If wi.pstart + wi.orig_txt.Length <= StartPos Then
                        'skip word
                    ElseIf shown_text.Length >= CellCount Then
                        'end reached
                        Exit For
                    Else
                        swi = New clsShownWordInfo(wi)
                        If ShownWords.Count = 0 Then
                            'Cut initial part, if needed
                            piece_start = wi.RelPositionContracted(StartPos)
                            If piece_start < 0 Then
                                StartPos = wi.pstart
                                piece_start = 0
                            End If
                            swi.rstart = -piece_start
                            shown_text = wi.stxt.Substring(piece_start)
                        Else
                            swi.rstart = shown_text.Length
                            shown_text &= wi.stxt
                        End If
                        ShownWords.Add(swi)
                    End If
                Next
                ' In whole-word mode an overflowing last piece is dropped, unless it is the only
                ' one shown.
                If shown_text.Length > CellCount AndAlso WholeWordsOnly Then
                    'the shown text is too long and thus the
                    'last word is cut, remove last word
                    If ShownWords.Count > 1 Then
                        ShownWords.RemoveAt(ShownWords.Count - 1)
                    End If
                End If

            End Sub
            Private Class clsShownWordInfo
                Public wi As clsWordInfo
                Public rstart As Integer
                ''' <summary>
                ''' Exclusive cell end of this piece in the window.
                ''' </summary>
                Public ReadOnly Property rend() As Integer
                    Get
                        Return rstart + wi.stxt.Length
                    End Get
                End Property
                Public Sub New(ByVal wi As clsWordInfo)
                    Me.wi = wi
                    rstart = -1
                End Sub
            End Class
        End Class
    End Class

    ''' <summary>
    ''' Stands in for speech when muted: the text is split into word starts, and a timer fires once
    ''' per word with the word's offset as a marker, then sends -1 and EndOfSpeech. The timer and
    ''' list are shared, so only one such utterance runs at a time.
    ''' </summary>
    Private Class PseudoSpeech


        Private Shared WithEvents Timer As New System.Windows.Forms.Timer
        Private Shared WordStarts As New ArrayList
        Private Shared Notify As Audio.clsSpeaker.SpeechNotifications
        Public Shared Sub speak(ByVal txt As String, ByVal NotifyObj As Audio.clsSpeaker.SpeechNotifications)
            Notify = NotifyObj
            Dim i As Integer
            With WordStarts
                .Clear()
                Dim blank As Boolean = True
                For i = 0 To txt.Length - 1
                    If Strings.is_word_break(txt.Chars(i)) Then
                        blank = True
                    ElseIf blank Then
                        .Add(i)
                        blank = False
                    End If
                Next
                ' txt.Length is added as a sentinel so the last word's length can be measured too.
                .Add(txt.Length)
            End With
            If Not Notify Is Nothing AndAlso Not Notify.StatusCallback Is Nothing Then
                Notify.StatusCallback.Invoke(Audio.clsSpeaker.SpeechNotifications.NotificationTypes.StartOfSpeech, Notify.cookie)
            End If
            Timer.Interval = 100
            Timer.Enabled = True
        End Sub

        ''' <summary>
        ''' Clearing the list makes the next tick, 100 ms later, send the end marker -1, which lets
        ''' continuous reading see a stop set by COR_stop.
        ''' </summary>
        Public Shared Sub stop_speaking()
            If Timer.Enabled Then
                WordStarts.Clear()
                Timer.Interval = 100
            End If
        End Sub


        Private Shared Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
            AutoPowerOff.ResetCounter()
            Dim x As Integer
            With WordStarts
                If .Count <= 1 Then
                    Timer.Enabled = False
                    .Clear()
                    If Not Notify Is Nothing AndAlso Not Notify.MarkerCallback Is Nothing Then
                        Notify.MarkerCallback.Invoke(-1, Notify.cookie)
                    End If
                    If Not Notify Is Nothing AndAlso Not Notify.StatusCallback Is Nothing Then
                        Notify.StatusCallback.Invoke(Audio.clsSpeaker.SpeechNotifications.NotificationTypes.EndOfSpeech, Notify.cookie)
                    End If
                Else
                    If Not Notify Is Nothing AndAlso Not Notify.MarkerCallback Is Nothing Then
                        Notify.MarkerCallback.Invoke(CInt(.Item(0)), Notify.cookie)
                    End If
                    x = CInt(.Item(1)) - CInt(.Item(0))
                    ' Delay grows with the word's length and shrinks with the rate shift: shift 0
                    ' and a 6-character word plus gap give 50 + 6 * 70 = 470 ms; per-character
                    ' cost runs from 120 ms at -5 to 20 ms at +5.
                    Timer.Interval = 50 + x * (120 - 10 * (Audio.AudioSettings.ReadingVoice_RateShiftContRead + 5))
                    .RemoveAt(0)
                End If
            End With
        End Sub
    End Class
End Class

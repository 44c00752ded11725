''' <summary>
''' Wraps a RichEdit control as a text editor driven by braille keys and a PC keyboard, with spoken
''' feedback and a refreshable braille display. It keeps its own cursor (curpos), a bookmark and
''' block markers, and putKey routes every key through one chain of branches into navigation,
''' marking, editing and deletion routines that report through Audio.SpeakerSystem (messages) and
''' Audio.SpeakerContent (document text). Braille output is pulled: ShowText asks BrlOutIfc to
''' update, which calls back GetDots, and that method renders the window around the cursor with
''' clsBrlData. Every edit to the text must be followed by update_rel_pointers so that the markers
''' and the bookmark shift with it. BRF, Word and PowerPoint files pass through a temporary
''' converted file before loading or after saving.
''' </summary>
Friend Class clsRichEdit_SR

    ''' <summary>
    ''' Selects the span for word, sentence, line, paragraph and page deletion: left runs from the
    ''' unit start to the cursor, right from the cursor to the unit end, and actual covers the whole
    ''' unit containing the cursor.
    ''' </summary>
    Public Enum enDir
        left
        right
        actual
    End Enum
    ''' <summary>
    ''' EchoLevel fills this enum by casting Keyboard.settings.KeyboardEcho, so the numeric order of
    ''' the members must stay in step with that setting.
    ''' </summary>
    Public Enum enKbdEcho
        off
        word
        charact
        w_and_char
    End Enum
    Public WithEvents RichTextBox As RichEdit
    Private curpos As Integer
    ''' <summary>
    ''' -1 means no bookmark; init sets that, and update_rel_pointer sets it when a deletion shifts
    ''' it below zero.
    ''' </summary>
    Private bookmark As Integer
    Private _readonly As Boolean = False
    Private _BrlTranslator As BrailleCoding.BrailleCodeObject
    ''' <summary>
    ''' When set, the text holds braille characters: BrlTranslator returns the BRF translator, and
    ''' text is decontracted before it is spoken.
    ''' </summary>
    Public IsBrailleFile As Boolean = False
    Public ReadOnly Property original_state() As Boolean
        Get
            Return RichTextBox.original_state
        End Get
    End Property
    Public Sub SetBookmark()
        bookmark = cursor
    End Sub
    Public Function JumpToBookmark() As Boolean
        ' The bookmark may be -1 or may lie past a text that has since been shortened, so it is
        ' range-checked before use.
        If bookmark >= 0 AndAlso bookmark <= RichTextBox.TextLength Then
            cursor = bookmark
            BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateCommon
            word_actual()
            Return True
        Else
            Return False
        End If
    End Function
    Public Function JumpToPosition(ByVal pos As Integer) As Boolean
        cursor = pos
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateCommon
        ' Both spell levels are cleared so that the word spoken after the jump uses the plain
        ' level.
        SpellLevelChar = 0
        SpellLevelWord = 0
        If pos <= 0 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        ElseIf pos >= RichTextBox.TextLength Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        Else
            word_actual()
        End If
        Return True
    End Function
    Public Property ReadOnlyFlag() As Boolean
        Get
            Return _readonly
        End Get
        Set(ByVal value As Boolean)
            _readonly = value
            ' The control is made read-only both by this flag and whenever the braille cursor is
            ' hidden, so no editing can happen while the cursor position cannot be shown.
            RichTextBox.ReadOnlyFlag = _readonly Or Not CursorVisible
        End Set
    End Property
    ''' <summary>
    ''' Showing or hiding the cursor also shows or hides the markers, and the control's read-only
    ''' state is recomputed from the new value.
    ''' </summary>
    Private Property CursorVisible() As Boolean
        Get
            Return BrlOutIfc.cursor_visible
        End Get
        Set(ByVal value As Boolean)
            BrlOutIfc.cursor_visible = value
            BrlOutIfc.markers_visible = value
            RichTextBox.ReadOnlyFlag = _readonly Or Not CursorVisible
        End Set
    End Property

    Public Property BrlTranslator() As BrailleCoding.BrailleCodeObject
        Get
            ' Order of choice: braille files use the BRF translator, then an explicitly set
            ' translator, and otherwise the default reading translator for the system LCID with
            ' unicode braille.
            If IsBrailleFile Then
                Return BRF.CurrentTranslator
            ElseIf IsNothing(_BrlTranslator) Then
                Return BrailleCoding.BrailleServices.FindSpecificDefault(BrailleCoding.enBraillePurposes.forReading, BrailleCoding.enTranslationDirection.dontCare, _
                  New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.SystemLCID, BrailleCoding.enBrailleCodes.unicode))
            Else
                Return _BrlTranslator
            End If
        End Get
        Set(ByVal value As BrailleCoding.BrailleCodeObject)
            _BrlTranslator = value
            If IsNothing(value) Then
                ' The control's context follows the translator; clearing the translator switches
                ' it to print.
                RichTextBox.Context = BrailleCoding.enContext.print
            Else
                RichTextBox.Context = _BrlTranslator.Context
            End If
        End Set
    End Property
    ''' <summary>
    ''' Print files are always speakable. Braille files are speakable only when the BRF settings
    ''' allow speech and a translator with braille context exists.
    ''' </summary>
    Public Function CannotSpeak() As Boolean
        If IsBrailleFile AndAlso Not BRF.BRFSettings.SpeakText Then
            Return True
        ElseIf Not IsBrailleFile Then
            Return False
        Else
            Return IsNothing(BrlTranslator) OrElse BrlTranslator.Context <> BrailleCoding.enContext.braille
        End If
    End Function
    ''' <summary>
    ''' Returns the text unchanged when there is no translator or its context is print, and an empty
    ''' string when it cannot decontract, so callers that speak only non-empty text then stay
    ''' silent.
    ''' </summary>
    Public Function DecontractContent(ByVal txt As String) As String
        If IsNothing(BrlTranslator) Then
            Return txt
        ElseIf BrlTranslator.Context = BrailleCoding.enContext.print Then
            Return txt
        Else
            If BrlTranslator.CanDecontract Then
                Return BrlTranslator.Decontract(txt)
            Else
                Return ""
            End If
        End If
    End Function
    Private ReadOnly Property BrlWholeWordsOnly() As Boolean
        Get
            Return EditorSettings.BrlShowWholeWords
        End Get
    End Property
    Private ReadOnly Property BrlShowFormattingChars() As Boolean
        Get
            Return EditorSettings.BrlShowFormattingChars
        End Get
    End Property
    Private ReadOnly Property ReadContracted() As Boolean
        Get
            ' Contracted reading and typing are both off for braille files and whenever the master
            ' computer-braille switch is on.
            Return EditorSettings.ReadContracted AndAlso Not IsBrailleFile AndAlso Not Braille.BrailleSettings.MasterswitchComputerbraille
        End Get
    End Property
    Private ReadOnly Property TypeContracted() As Boolean
        Get
            Return EditorSettings.TypeContracted AndAlso Not IsBrailleFile AndAlso Not Braille.BrailleSettings.MasterswitchComputerbraille
        End Get
    End Property
    Private WithEvents markers As clsMarkers
    Private ReadOnly Property EchoLevel() As enKbdEcho
        Get
            Return CType(Pronto.Keyboard.settings.KeyboardEcho, enKbdEcho)
        End Get
    End Property

    Public Event TextChanged()
    Public Event AskIfDelete(ByVal unit As enTextUnit, ByVal dir As enDir, ByRef DoItImmediate As Boolean)
    Public Event Grade2InputWord(ByVal txt As String, ByVal ptxt As Integer, ByVal cur As Integer, ByVal NewTxt As String)

    ''' <summary>
    ''' Clamps to 0..TextLength, so cursor += 1 at the end of text leaves it unchanged; char_right
    ''' and others detect the text edges by this.
    ''' </summary>
    Public Property cursor() As Integer
        Get
            Return curpos
        End Get
        Set(ByVal value As Integer)
            If value > RichTextBox.TextLength Then
                value = RichTextBox.TextLength
            End If
            If value < 0 Then
                value = 0
            End If
            If curpos <> value Then
                curpos = value
            End If
        End Set
    End Property

    Public ReadOnly Property length() As Integer
        Get
            Return RichTextBox.TextLength
        End Get
    End Property

    ''' <summary>
    ''' markers must exist before init, which clears them, and RichTextBox must exist before
    ''' ShowText, because GetDots reads it.
    ''' </summary>
    Public Sub New(ByVal parent As System.Windows.Forms.Form, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
        markers = New clsMarkers
        init()
        RichTextBox = New RichEdit(parent, left, top, width, height)
        ShowText()
    End Sub

    Private SpellLevelChar As Integer = 0
    Private SpellLevelWord As Integer = 0
    Private B0_pressed As Boolean = False
    Private ColumnForLineJumps As Integer = 0
#Region " 'Load from file' class "
    ''' <summary>
    ''' Maximum characters per spoken chunk and per text slice fetched for braille; say_unit and
    ''' SpeakSentence hand longer units to block-mode continuous reading instead.
    ''' </summary>
    Private Const COR_Blocklimit As Integer = 1000


    Public Enum Doc2TxtRetCode
        Doc2Txt_NoError = 0
        Doc2Txt_InvalidCmdLine = 1
        Doc2Txt_UnsupportedPlatform = 2
        Doc2Txt_FailedToOpen = 3
        Doc2Txt_FailedToSave = 4
    End Enum
#End Region

#Region "Braille"
    Private BrlOutIfc As New clsBrlOut(Me)

    ''' <summary>
    ''' Adapter that forwards the braille interface's GetDots request to the owning editor.
    ''' </summary>
    Private Class clsBrlOut
        Inherits Pronto.Braille.clsBrlOutIfc
        Private parent As clsRichEdit_SR
        Sub New(ByVal parent As clsRichEdit_SR)
            Me.parent = parent
            MyBase.cursor_visible = True
        End Sub

        Public Overrides Function GetDots(ByVal BrlDev As Pronto.Braille.clsBrlOutDev, ByRef NewCursorPos As Integer, ByRef NewCursorMode As Pronto.Braille.clsBrlOutDev.enCursorMode, ByRef MarkerStart As Integer, ByRef MarkerLength As Integer) As Byte()
            Return parent.GetDots(BrlDev, NewCursorPos, NewCursorMode, MarkerStart, MarkerLength)
        End Function
    End Class
    ''' <summary>
    ''' Fetches the text around the cursor, builds a clsBrlData window model, picks the window
    ''' start, moves the start if the cursor falls outside the window, and returns dots plus the
    ''' cursor cell, cursor mode and marker range through the ByRef arguments.
    ''' </summary>
    Private Function GetDots(ByVal BrlDev As Pronto.Braille.clsBrlOutDev, ByRef NewCursorPos As Integer, ByRef NewCursorMode As Pronto.Braille.clsBrlOutDev.enCursorMode, ByRef MarkerStart As Integer, ByRef MarkerLength As Integer) As Byte()

        Dim startpos As Integer = BrlOutIfc.StartPos(BrlDev.BrlDevNum)
        Dim CursorVisible As Boolean = Me.CursorVisible
        Dim MasterSwitch_ShowWholeWords As Boolean = BrlWholeWordsOnly
        Dim MasterSwitch_ShowFormattigChars As Boolean = BrlShowFormattingChars

        If RichTextBox Is Nothing Then Return Pronto.Braille.Tables.str2dots("", BrlDev.CellCnt)

        ' During continuous reading, or while the end-of-text timer runs, the cursor is hidden,
        ' whole words are shown and formatting characters are replaced.
        If COR_BrlMode() Then
            CursorVisible = False ' disable cursor
            MasterSwitch_ShowWholeWords = True
            MasterSwitch_ShowFormattigChars = False
        End If

        Dim txt, txt_out As String
        Dim p_txt As Integer

        txt = GetTextAroundCursor(cursor, p_txt)
        Dim d As New clsBrlData(txt, p_txt, cursor, MasterSwitch_ShowWholeWords, CursorVisible, ReadOnlyFlag, BrlDev.CellCnt, TypeContracted, ReadContracted)
        ' In whole-word or contracted mode the stored start snaps to a word start; otherwise
        ' BrlOutIfc proposes a start from the last command, clamped to the fetched slice: p_txt
        ' 100 with a 41-character slice keeps the start within 100..140.
        If MasterSwitch_ShowWholeWords Or ReadContracted Then
            d.AdjustStartposToWordstart(startpos)
        Else
            Dim maxstartpos As Integer = length
            ' In read-only mode the window start may not go past the last character.
            If (ReadOnlyFlag AndAlso maxstartpos > 0) Then
                maxstartpos -= 1
            End If
            startpos = BrlOutIfc.GetNewStartPos(BrlDev, p_txt, maxstartpos, cursor, BrlOutIfc.LastCmd)
            If startpos < p_txt Then
                startpos = p_txt
            End If
            If (startpos > (p_txt + txt.Length - 1)) Then
                startpos = p_txt + txt.Length - 1
            End If
        End If

        d.InitShownWords(startpos)

        ' A negative relative cursor means the cursor lies left or right of the window, so
        ' FindStartPos chooses a start that shows it and the window is rebuilt.
        If d.ShownWords.GetRelCur < 0 Then ' not visible ?
            startpos = d.FindStartPos(startpos, length)
            d.InitShownWords(startpos)
        End If

        txt_out = d.ShownWords.GetBraille
        NewCursorPos = d.ShownWords.GetRelCur
        d.ShownWords.GetRelMarkers(markers, MarkerStart, MarkerLength)
        If COR_BrlMode() Then
            NewCursorMode = Braille.clsBrlOutDev.enCursorMode.invisible
        Else
            NewCursorMode = d.GetCursorMode
        End If
        If Not MasterSwitch_ShowFormattigChars Then
            txt_out = substitute_formatting_chars(txt_out)
        End If

        d = Nothing    '  dispose

        BrlOutIfc.StartPos(BrlDev.BrlDevNum) = startpos
        ' Repeated line up or line down keeps the column stored by the first jump; any other
        ' command stores the window's column inside its line.
        If Not (BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.LineUp OrElse BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.LineDown) Then
            BrlDev.StartColumnForLineJumps = startpos - p_txt
        End If
        Return Braille.Tables.str2dots(txt_out, BrlDev.CellCnt)
    End Function
    ''' <summary>
    ''' Each character in Strings.word_break_chars becomes a space, so tabs, line breaks and similar
    ''' characters show as blank cells.
    ''' </summary>
    Private Function substitute_formatting_chars(ByVal s As String) As String
        Dim c As Char
        For Each c In Strings.word_break_chars.ToCharArray
            s = s.Replace(CStr(c), " ")
        Next
        Return s
    End Function

    Private Function GetTextAroundCursor(ByVal cur As Integer, ByRef p_txt As Integer) As String
        Dim line_start, line_end, len As Integer
        GetLineLimits(cur, line_start, line_end)
        If cur - line_start > COR_Blocklimit Then
            line_start = cur - COR_Blocklimit
        End If
        If line_end - cur > COR_Blocklimit Then
            line_end = cur + COR_Blocklimit
        End If
        ' The last line has no character at line_end = length, so its span is taken without the +1
        ' used for the other lines.
        If line_end = length Then
            len = line_end - line_start
        Else
            len = line_end - line_start + 1
        End If
        Dim txt As String
        If len > 0 Then
            txt = RichTextBox.GetText(line_start, len)
        Else
            txt = ""
        End If
        If line_end = length Then
            txt &= " "
        End If
        p_txt = line_start
        Return txt
    End Function

    Public Sub ShowText()
        BrlOutIfc.updateBrl(False)
    End Sub

    ''' <summary>
    ''' Moves the cursor just before the current window start; in whole-word or contracted mode
    ''' clsBrlData picks a start whose window ends there, and otherwise the start steps back one
    ''' display width but not past the line start: start 120, 40 cells, line start 100 gives 100.
    ''' </summary>
    Private Sub JumpWindowLeft(ByVal BrlDev As Pronto.Braille.clsBrlOutDev)
        Dim startpos, newstartpos, line_start, line_end As Integer
        startpos = BrlOutIfc.StartPos(BrlDev.BrlDevNum)
        If ReadContracted Then CursorVisible = False ' disable cursor
        If startpos <= 0 Then
            cursor = 0
        Else
            cursor = startpos - 1
            If BrlWholeWordsOnly Or ReadContracted Then
                Dim p_txt As Integer
                Dim txt As String = GetTextAroundCursor(cursor, p_txt)
                Dim d As New clsBrlData(txt, p_txt, cursor, BrlWholeWordsOnly, CursorVisible, ReadOnlyFlag, BrlDev.CellCnt, TypeContracted, ReadContracted)
                newstartpos = d.FindStartPos(startpos, length)
                cursor = newstartpos
                BrlOutIfc.StartPos(BrlDev.BrlDevNum) = newstartpos
            Else
                GetLineLimits(cursor, line_start, line_end)
                newstartpos = startpos - BrlDev.CellCnt
                If newstartpos < line_start Then newstartpos = line_start
                cursor = newstartpos
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places the cursor on the first position after the last shown character; the window start
    ''' moves there unless clamping kept the cursor at endpos, which happens at the end of text.
    ''' </summary>
    Private Sub JumpWindowRight(ByVal BrlDev As Pronto.Braille.clsBrlOutDev)
        Dim startpos, p_txt, endpos As Integer
        startpos = BrlOutIfc.StartPos(BrlDev.BrlDevNum)
        Dim txt As String = GetTextAroundCursor(cursor, p_txt)
        Dim d As New clsBrlData(txt, p_txt, cursor, BrlWholeWordsOnly, CursorVisible, ReadOnlyFlag, BrlDev.CellCnt, TypeContracted, ReadContracted)
        d.InitShownWords(startpos)
        endpos = d.ShownWords.GetEndPos
        cursor = endpos + 1
        If cursor > endpos Then
            BrlOutIfc.StartPos(BrlDev.BrlDevNum) = cursor
        End If
        If ReadContracted Then CursorVisible = False ' disable cursor
    End Sub

    ''' <summary>
    ''' Routing key: rebuilds the window at the device's stored start, maps the pressed cell to a
    ''' text position and moves the cursor there. It returns True unless the cell lies on a
    ''' contracted word, which maps to that word's start and is spoken as a word instead of a
    ''' character.
    ''' </summary>
    Private Function JumpPx(ByVal ie As Keyboard.clsDeviceKeys, Optional ByVal quiet As Boolean = False) As Boolean
        Dim pd As Keyboard.clsDeviceKeys.clsPDkeys = ie.get_PDkeys()
        Dim pxResult As Integer = CInt(pd.Plist(0))
        Dim p_txt As Integer
        Dim txt As String = GetTextAroundCursor(cursor, p_txt)
        Dim d As New clsBrlData(txt, p_txt, cursor, BrlWholeWordsOnly, CursorVisible, ReadOnlyFlag, pd.BrlDev.CellCnt, TypeContracted, ReadContracted)
        d.InitShownWords(BrlOutIfc.StartPos(pd.BrlDev.BrlDevNum))
        Dim isWord As Boolean
        cursor = d.ShownWords.GetAbsPos(pxResult, isWord)
        JumpPx = Not isWord

        If Not quiet Then
            If isWord Then
                word_actual()
            Else
                char_actual()
            End If
        End If
        CursorVisible = True
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
    End Function
    ''' <summary>
    ''' Deletes only when the routing position is a single character, not a contracted word.
    ''' </summary>
    Private Sub DelPx(ByVal ie As Keyboard.clsDeviceKeys)
        If JumpPx(ie, True) Then
            B0_pressed = True
            del_act_char()
        End If
    End Sub
    ''' <summary>
    ''' Marks only when the routing position is a single character, not a contracted word.
    ''' </summary>
    Private Sub MarkPx(ByVal ie As Keyboard.clsDeviceKeys)
        If JumpPx(ie, True) Then
            mark_char(cursor)
        End If
    End Sub
#End Region
#Region "Grade2"
    ''' <summary>
    ''' Converts the whole text in sentence-sized chunks from the start: each chunk is split at word
    ''' breaks, each word is contracted or decontracted, the breaks are kept, and the chunk is
    ''' replaced in place while ptxt advances by the replacement's length. Returns 1 when read-only
    ''' or a replacement fails, otherwise 0.
    ''' </summary>
    Public Function Grade2ConvertFile(ByVal decontract As Boolean) As Integer
        Dim txt_size As Integer = 5000
        If ReadOnlyFlag Then Return 1
        cursor = 0
        Dim p2, p3 As Integer
        Dim ptxt As Integer = 0
        Dim txt, line, newline As String
        Dim ch As Char
        Dim ende As Boolean = False
        line = ""
        newline = ""

        Do 'sentence by sentence
            p2 = ptxt
            p3 = RichTextBox.Find_Sentence_Start(p2, False, BrlTranslator)
            Dim i, j As Integer

            ' Chunks longer than 500 characters end at the end of their first line when that comes
            ' earlier.
            If p3 - p2 > 500 Then
                RichTextBox.LineLimits(p2, i, j)
                If j + 1 < p3 Then
                    p3 = j + 1
                End If
            End If

            If p3 - p2 > COR_Blocklimit Then
                p3 = p2 + COR_Blocklimit
            End If

            txt = RichTextBox.GetText(p2, p3 - p2)
            ' At the end of text a single space is fed through the loop to flush the last pending
            ' word; txt is then emptied so the final replacement selects nothing and only appends.
            If txt = "" Then
                ende = True
                txt = " "
            End If
            If Not decontract Then
                txt = clsGrade2Translator.ParseBeforeContract(txt)
            End If
            For Each ch In txt
                If Strings.is_word_break(ch) Then
                    If line.Length > 0 Then
                        If decontract Then
                            If IsBrailleFile Then
                                newline &= BrlTranslator.Decontract(line).content
                            Else
                                newline &= clsGrade2Translator.Decontract(line)
                            End If
                        Else
                            newline &= clsGrade2Translator.Contract(line)
                        End If
                        line = ""
                    End If
                    If Not ende Then
                        newline &= ch
                    Else
                        txt = ""
                    End If
                Else
                    ' A word not closed by a break at the chunk end stays in line; its characters
                    ' are removed with this chunk and come back, converted, at the start of the
                    ' next chunk's replacement.
                    line &= ch
                End If
            Next

            RichTextBox.SetSel(ptxt, ptxt + txt.Length)
            If RichTextBox.Replace_Sel_Text(newline) = RichEdError.ok Then
                ptxt += newline.Length
                cursor = ptxt
                BrlOutIfc.updateBrl(False)
                newline = ""
            Else
                Return 1
            End If

        Loop Until ende

        cursor = 0
        Return 0
    End Function
#End Region
#Region "Editing (Buttons / Menu)"
    ''' <summary>
    ''' Inserts at curpos and shifts the markers and bookmark, but leaves the cursor where it was;
    ''' an empty string does nothing.
    ''' </summary>
    Public Sub insert(ByVal str As String)
        If str = String.Empty Then
            'do nothing
        Else
            RichTextBox.SetSel(curpos, curpos)
            Select Case RichTextBox.Replace_Sel_Text(str)
                Case RichEdError.ok
                    update_rel_pointers(curpos, str.Length)
                Case RichEdError.isReadOnly
                    Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The echo reads cursor - 1 because insert_char has already moved the cursor past the new
    ''' character.
    ''' </summary>
    Public Sub insert_line_feed()
        insert_char(Chr(13))
        speak_with_keyboard_echo(cursor - 1)
    End Sub
    Public Sub insert_paragraph_separator()
        insert_char(Chr(13))
        speak_with_keyboard_echo(cursor - 1)
        insert_char(Chr(13))
        speak_with_keyboard_echo(cursor - 1)
    End Sub
    Public Sub insert_page_separator()
        insert_char(Chr(12))
        speak_with_keyboard_echo(cursor - 1)
    End Sub
    Public Sub insert_tab()
        insert_char(Chr(9))
        speak_with_keyboard_echo(cursor - 1)
    End Sub

    ''' <summary>
    ''' Copies the marked block to the clipboard through the translator, then deletes it. A cursor
    ''' inside the block moves to its start, a cursor after it shifts back: block 10..19 with the
    ''' cursor at 25 leaves it at 15. Returns 1 only for invalid markers.
    ''' </summary>
    Public Function cut() As Integer
        If markers.status = clsMarkers.enStatus.invalid Then
            Audio.SpeakerSystem.speak(Editor.str.Sp_NoValidMarkers)
            Return 1
        End If
        RichTextBox.SetSel(markers.start, markers.behind)
        RichTextBox.copy_sel_text(BrlTranslator)
        Select Case RichTextBox.Replace_Sel_Text("")
            Case RichEdError.ok
                If cursor >= markers.start And cursor < markers.behind Then
                    cursor = markers.start
                Else
                    update_rel_pointer(cursor, markers.start, -markers.length)
                End If
                update_rel_pointers(markers.start, -markers.length)
                markers.clear()
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockCut)
            Case RichEdError.isReadOnly
                Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Copies the marked block through the translator and leaves the text unchanged; returns 1 when
    ''' no valid block is marked.
    ''' </summary>
    Public Function copy() As Integer
        If markers.status = clsMarkers.enStatus.invalid Then
            Audio.SpeakerSystem.speak(Editor.str.Sp_NoValidMarkers)
            Return 1
        End If
        RichTextBox.SetSel(markers.start, markers.behind)
        RichTextBox.copy_sel_text(BrlTranslator)
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockCopied)
        Return 0
    End Function

    Public Function append() As Integer
        If markers.status = clsMarkers.enStatus.invalid Then
            Audio.SpeakerSystem.speak(Editor.str.Sp_NoValidMarkers)
            Return 1
        End If
        RichTextBox.SetSel(markers.start, markers.behind)
        RichTextBox.append_sel_text(BrlTranslator)
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockAppended)
        Return 0
    End Function

    ''' <summary>
    ''' The pasted length is taken from the change in TextLength, since translation can make it
    ''' differ from the clipboard text; the markers and bookmark shift by that amount and the cursor
    ''' moves after the pasted text.
    ''' </summary>
    Public Sub paste()
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest)
        RichTextBox.SetSel(cursor, cursor)
        Dim savelen As Integer = RichTextBox.TextLength
        Dim pasting_result As RichEdError = RichTextBox.paste_at_sel(BrlTranslator)
        Select Case pasting_result
            Case RichEdError.ok
                savelen = RichTextBox.TextLength - savelen
                update_rel_pointers(cursor, savelen)
                cursor += savelen
                Audio.BusyBeep_Stop()
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockInserted)
            Case RichEdError.isReadOnly
                Audio.BusyBeep_Stop()
                Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
            Case Else
                Audio.BusyBeep_Stop()
        End Select
        Audio.BusyBeep_Stop()
    End Sub
    Public Sub delete()
        del_marked_block_dlg()
    End Sub
    ''' <summary>
    ''' Read-only files are ignored silently; the markers and bookmark shift by the net change, so
    ''' replacing 5 characters with 8 shifts everything at or after start by 3.
    ''' </summary>
    Public Sub replace(ByVal start As Integer, ByVal old_length As Integer, ByVal new_txt As String)
        If ReadOnlyFlag Then Exit Sub
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest)
        RichTextBox.SetSel(start, start + old_length)
        Select Case RichTextBox.Replace_Sel_Text(new_txt)
            Case RichEdError.ok
                update_rel_pointers(start, new_txt.Length - old_length)
            Case RichEdError.isReadOnly
                '###message is already displayed
        End Select
        Audio.BusyBeep_Stop()
    End Sub
    ''' <summary>
    ''' A forward search begins one past the cursor so that repeating it finds the next match; a
    ''' backward search covers 0 to the cursor. Returns the match position, or a negative value when
    ''' nothing was found.
    ''' </summary>
    Public Function find(ByVal s_data As clsDlgSearchData) As Integer
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest)
        Dim result, start, behind As Integer
        If s_data.back Then
            start = 0
            behind = cursor
        Else
            behind = -1
            If cursor < length Then
                start = cursor + 1
            Else
                start = cursor
            End If
        End If
        result = RichTextBox.Find(s_data.SearchFor, start, behind, s_data.back, s_data.capitals, s_data.word)
        If result >= 0 Then cursor = result
        Audio.BusyBeep_Stop()
        If result >= 0 Then
            word_actual()
        Else
            Audio.SpeakerSystem.speak(Editor.str.Sp_NotFound)
        End If
        Return result
    End Function

    ''' <summary>
    ''' A BRF target is first saved as text under fname plus "u", then BRF.saveFile writes the final
    ''' file from it and the intermediate file is deleted; the result is that of
    ''' RichTextBox.Save_File.
    ''' </summary>
    Public Function save_file(ByVal fname As String, ByVal filetype As clsEditorFileType, ByVal brfSettings As BrailleCoding.BRFparameters, ByVal selection_only As Boolean, ByVal parstring As String, Optional ByVal SaveToTempFile As Boolean = False) As Integer

        Dim tempfilename As String = fname
        If filetype = enEditorFileType.BRF Then tempfilename &= "u"

        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest)
        Dim result As Integer = RichTextBox.Save_File(tempfilename, filetype, selection_only, parstring, SaveToTempFile)

        If result = 0 AndAlso filetype = enEditorFileType.BRF Then
            If IsNothing(brfSettings) Then brfSettings = New BrailleCoding.BRFparameters
            BRF.saveFile(tempfilename, fname, brfSettings, BrlTranslator, Nothing)
        End If

        If tempfilename <> fname Then System.IO.File.Delete(tempfilename)
        Audio.BusyBeep_Stop()
        Return result
    End Function

    ''' <summary>
    ''' Saves the text to the temp file and runs the BRF save with a cursor details object and no
    ''' output name, to learn the page, line and column of the cursor in BRF layout. Returns True
    ''' when the save succeeded.
    ''' </summary>
    Public Function BRFqueryCursor(ByVal brfSettings As BrailleCoding.BRFparameters, ByRef pageNum As Integer, ByRef lineNum As Integer, ByRef column As Integer) As Boolean
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest)
        Dim crsr As BrailleCoding.brfCursorDetails = New BrailleCoding.brfCursorDetails(cursor)

        Dim ft As clsEditorFileType = New clsEditorFileType(Pronto.enEditorFileType.BRF)

        Dim result As Integer = RichTextBox.Save_File(tempFile(), ft, False, Nothing, False)

        If result = 0 Then
            If IsNothing(brfSettings) Then brfSettings = New BrailleCoding.BRFparameters
            BRF.saveFile(tempFile(), Nothing, brfSettings, BrlTranslator, crsr)

            pageNum = crsr.page
            lineNum = crsr.line
            column = crsr.column
        End If

        System.IO.File.Delete(tempFile())

        Audio.BusyBeep_Stop()
        Return result = 0
    End Function

    Private Function tempFile() As String
        Return "\___TempWP.tmp"
    End Function

    ''' <summary>
    ''' Result codes set here: 0 success, 4 conversion error or exception, 5 from doc2txt exit code
    ''' 3, 6 missing or wrong password, 7 other reader failure, and 2 for the space cases at the
    ''' end. Other values come from RichTextBox.Read_File.
    ''' </summary>
    Public Function read_file(ByVal fname As String, ByVal filetype As clsEditorFileType, ByRef brfSettings As BrailleCoding.BRFparameters, ByVal insert_in_current_text As Boolean, ByRef parstring As String, Optional ByVal password As String = "") As Integer

        Dim rlt As Integer = 0

        cursor = 0
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest)

        Dim ReaderFileName As String = fname

        If filetype = enEditorFileType.BRF Then
            ReaderFileName = tempFile()
            If Not BRF.readFile(fname, ReaderFileName, brfSettings, BrlTranslator) Then
                ' If the BRF conversion fails, the original file is loaded directly.
                System.IO.File.Delete(ReaderFileName)
                ReaderFileName = fname
            End If

        ElseIf filetype = enEditorFileType.Doc OrElse filetype = enEditorFileType.Docx Then

            ReaderFileName = tempFile()
            rlt = -1

            Try
                If Pronto.Config.UI_Style = Pronto.Config.enUI_Style.conversational Then
                    Pronto.StandardDialogs.MsgBox.ShowMessage(Editor.str.OpeningWaitMsg, "", Pronto.StandardDialogs.MsgBox.enMessageType.hint_speechonly)
                End If
                Dim filename_for_arguments As String = replaceXMLentities(fname)
                ' doc2txt takes its arguments as XML, so the file name is escaped. The call
                ' blocks, polling every 100 ms.
                ' The argument is quoted so that it reaches doc2txt as one argument with its backslashes.
                Dim doc2txt As Process = Process.Start(Strings.Pathes.Local & "\doc2txt.exe", """<doc2txt><open>" & filename_for_arguments & "</open><save>" & ReaderFileName & "</save></doc2txt>""")
                While Not doc2txt.HasExited
                    System.Threading.Thread.Sleep(100)
                End While
                If doc2txt.ExitCode = 3 Then 'UNSUPPORTED PLATFORM
                    rlt = 5
                ElseIf doc2txt.ExitCode = 0 Then 'SUCCESS
                    rlt = 0
                Else
                    rlt = 4
                End If
            Catch ex As Exception
                rlt = 4
            End Try

        ElseIf filetype = enEditorFileType.ppt OrElse filetype = enEditorFileType.pptx _
                OrElse filetype = enEditorFileType.pps OrElse filetype = enEditorFileType.ppsx Then

            ReaderFileName = tempFile()
            rlt = -1

            Try
                Dim filename_for_reader As String = replaceXMLentities(fname)
                Dim reader_result As String = DocReader.toTextfile(filename_for_reader, ReaderFileName, password)
                ' DocReader reports success and password problems as strings; any other string
                ' counts as failure 7.
                If reader_result = "ok" Then
                    rlt = 0
                ElseIf reader_result = "NEEDS_PASSWORD" OrElse reader_result = "BAD_PASSWORD" Then
                    rlt = 6
                Else
                    rlt = 7
                End If
            Catch ex As Exception
                rlt = 4
            End Try
        End If

        ' Text is loaded only after a successful conversion; the temp file is deleted in all
        ' cases, since ReaderFileName differs from fname whenever one was used.
        If rlt = 0 Then
            rlt = RichTextBox.Read_File(ReaderFileName, filetype, insert_in_current_text, parstring)
        End If

        If ReaderFileName <> fname Then System.IO.File.Delete(ReaderFileName)
        Audio.BusyBeep_Stop()

        If rlt = 0 Then
            ' An empty result from a file over 100000 bytes is reported as code 2, the same code
            ' used for the space error below.
            Dim ReadFileLength As Integer = Convert.ToInt32(New IO.FileInfo(fname).Length)
            Dim InsertedLength As Integer = RichTextBox.TextLength
            If InsertedLength = 0 AndAlso ReadFileLength > 100000 Then
                rlt = 2
            End If
        ElseIf rlt = &H80030070 Then 'NOT ENOUGH FREE SPACE
            rlt = 2
        End If

        Return rlt

    End Function

    ''' <summary>
    ''' Unescapes any entities already present, then escapes all five, so names are never escaped
    ''' twice: "a&amp;amp;b&amp;c" becomes "a&amp;b&amp;c" and then "a&amp;amp;b&amp;amp;c".
    ''' </summary>
    Private Function replaceXMLentities(ByVal str As String) As String
        str = str.Replace("&amp;", "&")
        str = str.Replace("&lt;", "<")
        str = str.Replace("&gt;", ">")
        str = str.Replace("&quot;", Chr(34))
        str = str.Replace("&apos;", "'")
        str = str.Replace("&", "&amp;")
        str = str.Replace("<", "&lt;")
        str = str.Replace(">", "&gt;")
        str = str.Replace(Chr(34), "&quot;")
        str = str.Replace("'", "&apos;")
        Return str
    End Function

    ''' <summary>
    ''' Performs a deletion once it is confirmed; it is public so an AskIfDelete handler that
    ''' cleared DoItImmediate can complete the deletion later.
    ''' </summary>
    Public Sub DeleteUnit(ByVal unit As enTextUnit, ByVal dir As enDir)
        Select Case unit
            Case enTextUnit.sentence : del_sentence(dir)
            Case enTextUnit.line : del_line(dir)
            Case enTextUnit.paragraph : del_paragraph(dir)
            Case enTextUnit.page : del_page(dir)
            Case enTextUnit.block : del_marked_block()
        End Select
        ShowText()
    End Sub

    Public Sub mark_char()
        mark_char(cursor)
    End Sub
    Public Sub mark_all()
        ' The end passed is the last index, the same inclusive form LineLimits returns and
        ' mark_line passes.
        markers.SetTo(0, RichTextBox.TextLength - 1)
    End Sub
#End Region
#Region "sensitive control manager (COR-Engine support, package mode support)"

    ''' <summary>
    ''' Saves the cursor, so a stop without SetCursor returns the cursor here.
    ''' </summary>
    Friend Sub ReadFromCursor()
        If COR_IsReading Then Exit Sub
        COR_start(cursor, True)
    End Sub

    Friend Function HasMarkedText() As Boolean
        Return markers.length > 0
    End Function
    Friend Function GetMarker(ByRef start As Integer, ByRef length As Integer) As Boolean
        start = markers.start
        length = markers.length
        Return length > 0
    End Function
    ''' <summary>
    ''' Marked text from a braille file is decontracted before it is returned.
    ''' </summary>
    Friend Function GetMarkedText() As String
        Dim txt As String = ""
        If markers.length > 0 Then
            txt = RichTextBox.GetText(markers.start, markers.length)
            If IsBrailleFile Then
                txt = BrlTranslator.Decontract(txt)
            End If
        End If
        Return txt
    End Function
    Friend Function GetCurrentWord() As String
        Dim wordstart As Integer = 0
        Return get_word(cursor, True, wordstart)
    End Function
#End Region
#Region "Navigation (Buttons / Menu)"
    Friend Sub sentence_actual()
        SpeakSentence(cursor)
    End Sub
    ''' <summary>
    ''' Speaks only when B0_pressed; a cursor at length means no further sentence exists.
    ''' </summary>
    Friend Sub sentence_right()
        cursor = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator)
        If B0_pressed Then
            If cursor = length Then
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
                CursorVisible = True
            Else
                SpeakSentence(cursor)
            End If
        End If
    End Sub

    Friend Sub sentence_left()
        Dim old_pos As Integer = cursor
        cursor = RichTextBox.Find_Sentence_Start(cursor, True, BrlTranslator)
        If B0_pressed Then
            If cursor = old_pos Then
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
            Else
                SpeakSentence(cursor)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The parameter hides the cursor property. startpos is the next sentence start and endpos the
    ''' start of the sentence containing the position; a sentence over COR_Blocklimit is read by
    ''' block-mode continuous reading, which puts the cursor back when it ends.
    ''' </summary>
    Private Sub SpeakSentence(ByVal cursor As Integer)
        If CannotSpeak() Then Exit Sub
        Dim startpos As Integer = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator)
        Dim endpos As Integer = RichTextBox.Find_Sentence_Start(startpos, True, BrlTranslator)
        If startpos - endpos > COR_Blocklimit Then
            COR_start(endpos, True, startpos, True)
        ElseIf startpos > endpos Then
            Dim txt As String = RichTextBox.GetText(endpos, startpos - endpos)
            If IsBrailleFile Then txt = DecontractContent(txt)
            If txt <> "" Then
                Audio.SpeakerContent.speak(txt)
            End If
        End If
    End Sub

#End Region
#Region "Keypress-State machine"
    Private flag_COR_stop As Boolean = False
    ''' <summary>
    ''' Handles one key event: notes whether reading was running, stops block reading, sets
    ''' B0_pressed, runs one branch of the main chain, then resets spell levels, inserts any typed
    ''' character, stops continuous reading unless the command restarted it, and remembers the
    ''' column for line jumps. Returns False for keys it does not know.
    ''' </summary>
    Public Function putKey(ByVal ie_data As Keyboard.clsDeviceKeys, ByVal qu_keydata As System.Windows.Forms.Keys, ByVal qu_char As Char) As Boolean

        Dim ret As Boolean = True
        Dim ch As Char = Chr(0)
        Dim space_flag As Boolean = False

        Dim spell_char, move_word_flag As Boolean
        spell_char = True
        move_word_flag = True
        Dim keep_COR_going As Boolean = True

        ' Captures whether reading was active; COR_start clears this flag, so commands that
        ' restart reading are not stopped at the end of this method.
        flag_COR_stop = COR_IsReading
        If flag_COR_stop And COR_BlockMode Then
            COR_stop(False)
        End If

        Dim cmd As String = ie_data.DeviceKeyString
        ' Replacing "B90" with "B9" makes both forms match the Bio_cmd patterns; branches that
        ' compare cmd instead tell the two apart.
        Dim Bio_cmd As String = cmd.Replace("B90", "B9")

        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateCommon
        PseudoSpeech.stop_speaking()
        ' B0_pressed is set for PC keyboard keys and for braille-key chords including R; most
        ' navigation routines speak only when it is set.
        If (qu_keydata <> Nothing) OrElse ((ie_data.brl_keys_only AndAlso ((ie_data.device_keys And NT_keys.R) = NT_keys.R))) Then
            'quertype (or dot 4-5-6-8 = R) only command
            B0_pressed = True
        Else
            B0_pressed = False
        End If

        ' "main" if-elseif structure
        If COR_IsReading AndAlso ie_data.device_keys <> NT_keys.None AndAlso (ie_data.device_keys And Not NT_keys.fingers) = 0 Then
            ' During reading, a chord of finger keys only restarts reading at the cursor, which
            ' the markers keep on the word being spoken; the original cursor is not saved again.
            COR_start(cursor, False)
        ElseIf ie_data.brl_keys_only AndAlso (ie_data.device_keys = NT_keys.dot7) AndAlso Keyboard.settings.B7_IsBackspace Then
            del_char_left()
        ElseIf ie_data.brl_keys_only AndAlso (ie_data.device_keys = NT_keys.dot8) AndAlso Keyboard.settings.B8_IsCarriageReturn Then
            insert_line_feed()

        ElseIf brl_char_input(ie_data, ch, space_flag, ret) Then
            'nop
        ElseIf qu_char_input(qu_keydata, qu_char, ch, space_flag, ret) Then
            'nop


            ' ******************************************************************** Brailletasten
        ElseIf COR_IsReading AndAlso Not COR_BlockMode AndAlso (cmd = "W2") Then 'COR_IsReading
            ' While continuous reading runs, these W keys jump and change the speech rate;
            ' otherwise the same keys navigate by character or line further down.
            jump_left()
        ElseIf COR_IsReading AndAlso Not COR_BlockMode AndAlso cmd = "W4" Then 'COR_IsReading
            jump_right()
        ElseIf COR_IsReading AndAlso Not COR_BlockMode AndAlso cmd = "W3" Then 'COR_IsReading
            speak_faster()
        ElseIf COR_IsReading AndAlso Not COR_BlockMode AndAlso cmd = "W1" Then 'COR_IsReading
            speak_slower()
        ElseIf Bio_cmd = "B91" Then          '********************************zeichen links, dont speak character
            char_left(False)
            spell_char = False
        ElseIf Bio_cmd = "B94" Then          '********************************zeichen rechts, dont speak character
            char_right(False)
            spell_char = False
        ElseIf (cmd = "W2" OrElse qu_keydata = Keys.Left) Then   '################## zeichen links, keyb, cursor links, keyb
            char_left(True)
            spell_char = False
        ElseIf (cmd = "W4" OrElse qu_keydata = Keys.Right) Then  '################## zeichen rechts, keyb, cursor rechts, keyb
            char_right(True)
            spell_char = False

        ElseIf cmd = "B9014" Then
            switch_spell_level_char()   '***************************************
            spell_char = False          '       zeichen buchstabieren
            char_actual()               '***************************************
        ElseIf qu_keydata = (Keys.Control Or Keys.OemPeriod) Then
            switch_spell_level_char()                '###############################################
            spell_char = False                   '###              zeichen buchstabieren
            char_actual()                        '###############################################

        ElseIf (Bio_cmd = "B92") OrElse (qu_keydata = (Keys.Control Or Keys.Left)) Then
            word_left()                          '**************************** wort links
            move_word_flag = False
        ElseIf (Bio_cmd = "B95") OrElse (qu_keydata = (Keys.Control Or Keys.Right)) Then
            word_right()                         '**************************** wort rechts
            move_word_flag = False
        ElseIf cmd = "B9025" Then
            switch_spell_level_word()   '***************************************
            move_word_flag = False      '         wort buchstabieren
            word_actual()               '***************************************
        ElseIf qu_keydata = (Keys.Control Or Keys.Oemcomma) Then
            switch_spell_level_word()                '###############################################
            move_word_flag = False               '###              wort buchstabieren
            word_actual()                        '###############################################

        ElseIf Bio_cmd = "B93" Then
            sentence_left()                      '************************ satz links
        ElseIf Bio_cmd = "B96" Then
            sentence_right()                     '************************ satz rechts
        ElseIf cmd = "B9036" Then
            sentence_actual()                    '************************ satz aktuell

            ' ***************************************************************** Block-Lesen
        ElseIf (Bio_cmd = "B9123456") Then
            COR_start(0, True)
        ElseIf (Bio_cmd = "B9123") OrElse (qu_keydata = (Keys.Control Or Keys.Home)) Then
            to_start()                           '########### zum dateianfang
        ElseIf (Bio_cmd = "B9456") OrElse (qu_keydata = (Keys.Control Or Keys.End)) Then
            to_end()                             '########### zum dateiende
        ElseIf (Bio_cmd = "B9") OrElse (cmd = "W5") Then
            ' Does nothing while continuous reading runs; otherwise starts reading from the cursor
            ' and saves it.
            If COR_IsReading And Not COR_BlockMode Then
            Else
                COR_start(cursor, True)              '*** weiterlesen ab aktueller cursorposition 
            End If
            ' ********************************************************************************** Löschen

        ElseIf (Bio_cmd = "B917") OrElse (qu_keydata = Keys.Back) Then
            del_char_left()                      '************************** zeichen loeschen rueckwaertz + cursor..
        ElseIf (Bio_cmd = "B9147") OrElse (qu_keydata = Keys.Delete) Then
            del_act_char()                       '************************* zeichen loeschen vorwaerz ohne cursor
        ElseIf Bio_cmd = "B947" Then
            del_char_right()                     '************************* zeichen loeschen vorwaerz ohne cursor

        ElseIf Bio_cmd = "B9257" Then            '********************************** wort loeschen aktuell
            del_word(enDir.actual)
        ElseIf Bio_cmd = "B927" Then             '********************************** wort loeschen links
            del_word(enDir.left)
        ElseIf Bio_cmd = "B957" Then             '********************************** wort loeschen rechts
            del_word(enDir.right)

        ElseIf Bio_cmd = "B9367" Then            '********************************** satz loeschen aktuell dlg
            keep_COR_going = False
            del_sentence_dlg(enDir.actual)
        ElseIf Bio_cmd = "B937" Then             '********************************** satz loeschen links dlg
            keep_COR_going = False
            del_sentence_dlg(enDir.left)
        ElseIf Bio_cmd = "B967" Then             '********************************** satz loeschen rechts dlg
            keep_COR_going = False
            del_sentence_dlg(enDir.right)

            '************************************************************************* markieren (Bio all-commands)
        ElseIf cmd = "B914" Then         '****************zeichen
            mark_char(cursor)                         '*** einzelnes Zeichen (aktuell) markieren, toggable 
        ElseIf cmd = "B925" Then            '**************** wort
            mark_word()                           '*** wort markieren
        ElseIf cmd = "B936" Then            '**************** satz
            mark_sentence()                       '*** satz (aktuell) markieren
        ElseIf cmd = "B91245" Then             '**************** zeile
            mark_line()                           '*** zeile markieren
        ElseIf cmd = "B91346" Then             '**************** absatz
            mark_paragraph()                      '*** absatz markieren
        ElseIf cmd = "B92356" Then             '**************** seite
            mark_page()                           '*** seite markieren

            '*************************************************************************** markierten text loeschen
        ElseIf Bio_cmd = "B97" Then              '******* markierten text loeschen dlg
            keep_COR_going = False
            del_marked_block_dlg()

        ElseIf (Bio_cmd = "B978") OrElse (cmd = "D4") OrElse (qu_keydata = Keys.Escape) Then
            ' escape clears markers; flag_COR_stop is reset so reading is not stopped a second
            ' time below with the cursor kept.
            escape()                         '*** edit beenden / schließen
            COR_stop(False)
            flag_COR_stop = False
            ' ********************************************************************** kombinationen (Bio all-commands) ****
        ElseIf qu_keydata = (Keys.Shift Or Keys.Right) Then
            move_word_flag = False
            move_cursor_and_mark_char_right()
        ElseIf qu_keydata = (Keys.Shift Or Keys.Left) Then
            move_word_flag = False
            move_cursor_and_mark_char_left()
        ElseIf qu_keydata = (Keys.Control Or Keys.Shift Or Keys.Right) Then
            move_cursor_and_mark_word_right()
        ElseIf qu_keydata = (Keys.Control Or Keys.Shift Or Keys.Left) Then
            move_cursor_and_mark_word_left()
        ElseIf qu_keydata = (Keys.Shift Or Keys.Home) Then
            move_cursor_to_linestart_and_mark()
        ElseIf qu_keydata = (Keys.Shift Or Keys.End) Then
            move_cursor_to_lineend_and_mark()
        ElseIf qu_keydata = (Keys.Control Or Keys.Shift Or Keys.Home) Then
            move_cursor_to_textstart_and_mark()
        ElseIf qu_keydata = (Keys.Control Or Keys.Shift Or Keys.End) Then
            move_cursor_to_textend_and_mark()
        ElseIf qu_keydata = (Keys.Shift Or Keys.Up) Then
            move_cursor_lineup_and_mark()
        ElseIf qu_keydata = (Keys.Shift Or Keys.Down) Then
            move_cursor_linedown_and_mark()

            ' ********************************************************************** Pick (Bio all-commands) *************
        ElseIf cmd = "P1" Then
            If COR_IsReading Then
            Else
                ' Routing keys are ignored while reading, because the markers keep moving the
                ' cursor.
                JumpPx(ie_data)
            End If
        ElseIf cmd = "B7P1" Then
            DelPx(ie_data)
        ElseIf cmd = "B9P1" Then
            MarkPx(ie_data)

            '############################################################################ navigations-commands Start (Bio all-commands) *************************************
        ElseIf (Bio_cmd = "B91237") OrElse (cmd = "D12") OrElse (qu_keydata = Keys.Home) Then
            line_first_pos()                      '********************************* zeilenanfang

        ElseIf (cmd = Keyboard.Commands.Scoll_Left) Then
            JumpWindowLeft(ie_data.get_PDkeys().BrlDev)

        ElseIf (cmd = Keyboard.Commands.Scoll_Right) Then
            JumpWindowRight(ie_data.get_PDkeys().BrlDev)

        ElseIf (Bio_cmd = "B94568") OrElse (cmd = "D23") OrElse (qu_keydata = Keys.End) Then
            line_last_pos()                       '********************************* zeilenende
        ElseIf (Bio_cmd = "B948") OrElse (qu_keydata = Keys.Tab) Then
            insert_tab()                          '********************************* tabulator in text einfügen
        ElseIf (Bio_cmd = "B9458") OrElse (qu_keydata = Keys.Enter) Then
            insert_line_feed()                     '* zeilenvorschubzeichen in text einfügen
        ElseIf Bio_cmd = "B9468" Then
            insert_paragraph_separator()            '*****textaufzettelung in text einfügen
        ElseIf Bio_cmd = "B9568" Then
            insert_page_separator()                 '************ seitenwechselzeichen in text einfügen
        ElseIf Bio_cmd = "B912" Then
            line_left()                           '***** zeile links
        ElseIf Bio_cmd = "B945" Then
            line_right()
        ElseIf (cmd = "W1") OrElse (qu_keydata = Keys.Up) Then
            line_up(True, False)                            '********* zeilenhoch (gedrueckt und gehalten, geht zur naechsten zeile)
        ElseIf (cmd = "W3") OrElse (qu_keydata = Keys.Down) Then
            line_down(True, False)                          '***** zeile runter (gedrueckt und gehalten, geht zur naechsten zeile)
        ElseIf cmd = "D1" Then
            line_up(False, False)                           '***************** zeilenhoch quetsch
        ElseIf cmd = "D3" Then
            line_down(False, False)                         '***************** zeile runter quetsch
        ElseIf cmd = "B901245" Then
            line_actual(False)                              '******************************** zeile aktuell
        ElseIf Bio_cmd = "B9127" Then            '***************************************** zeile loeschen links dlg
            keep_COR_going = False
            del_line_dlg(enDir.left)
        ElseIf Bio_cmd = "B9457" Then            '***************************************** zeile loeschen rechts dlg
            keep_COR_going = False
            del_line_dlg(enDir.right)
        ElseIf Bio_cmd = "B912457" Then           '**************************************** zeile loeschen aktuell dlg
            keep_COR_going = False
            del_line_dlg(enDir.actual)
        ElseIf Bio_cmd = "B913" OrElse (qu_keydata = (Keys.Control Or Keys.Up)) Then
            paragraph_left()                           '***************************************** absatz links
        ElseIf Bio_cmd = "B946" OrElse (qu_keydata = (Keys.Control Or Keys.Down)) Then
            paragraph_right()                          '***************************************** absatz rechts
        ElseIf cmd = "B901346" Then                '******************************************* absatz aktuell
            paragraph_actual()
        ElseIf Bio_cmd = "B9137" Then          '********************************************** absatz loeschen links dlg
            keep_COR_going = False
            del_paragraph_dlg(enDir.left)
        ElseIf Bio_cmd = "B9467" Then          '********************************************** absatz loeschen rechts dlg
            keep_COR_going = False
            del_paragraph_dlg(enDir.right)
        ElseIf Bio_cmd = "B913467" Then         '********************************************* absatz loeschen aktuell dlg
            keep_COR_going = False
            del_paragraph_dlg(enDir.actual)

        ElseIf Bio_cmd = "B923" OrElse qu_keydata = Keys.PageUp Then
            page_left()                     '******** seite links
        ElseIf Bio_cmd = "B956" OrElse qu_keydata = Keys.PageDown Then
            page_right()                    '******** seite rechts
        ElseIf cmd = "B902356" Then             '******** seite aktuell
            page_actual()
        ElseIf Bio_cmd = "B9237" Then        '************************************************* seite loeschen links dlg
            keep_COR_going = False
            del_page_dlg(enDir.left)
        ElseIf Bio_cmd = "B9567" Then        '************************************************* seite loeschen rechte dlg
            keep_COR_going = False
            del_page_dlg(enDir.right)
        ElseIf Bio_cmd = "B923567" Then      '************************************************* seite loeschen aktuell dlg
            keep_COR_going = False
            del_page_dlg(enDir.actual)

            '############################################################################ Navigations-Commands Ende
            '########################################################################################## unknown code
        Else
            ret = False
            keep_COR_going = False
        End If
        ' end of "main" if-elseif structure


        ' Resets, Actions after actions
        If qu_keydata <> (Keys.Control Or Keys.ControlKey) Then
            ' The spell levels grow only across repeated spell commands; any other key resets
            ' them, except Control pressed alone, so it can be held between repeats.
            If spell_char Then SpellLevelChar = 0
            If move_word_flag Then SpellLevelWord = 0
        End If

        ' Flag "space_flag" immer wenn text eingegeben werden soll
        If ret Then
            ' A character or a space request from the input helpers is inserted only when the file
            ' is editable and the braille cursor is visible.
            If ch <> Chr(0) OrElse space_flag Then
                If Not FileIsProtected() Then
                    If ch <> Chr(0) Then
                        ' Contracted typing applies only to print files with a translator that can
                        ' both contract and decontract; otherwise InputMode 1 overwrites and other
                        ' modes insert.
                        If Not IsBrailleFile AndAlso TypeContracted AndAlso clsGrade2Translator.CanDecontract() AndAlso clsGrade2Translator.CanContract() Then
                            If insert_char_contracted(ch, space_flag) Then
                                speak_with_keyboard_echo(cursor - 1)
                            End If
                        Else
                            If EditorSettings.InputMode = 1 Then
                                overwrite_char(ch)
                            Else
                                insert_char(ch)
                            End If
                            speak_with_keyboard_echo(cursor - 1)
                        End If
                    End If
                    ' space_flag asks for a space after the character, or for a lone space
                    ' when ch is Chr(0). insert_char_contracted clears it when the space was
                    ' already sent with the word.
                    If space_flag Then
                        If EditorSettings.InputMode = 1 Then
                            overwrite_char(" "c)
                        Else
                            insert_char(" "c)
                        End If
                        speak_with_keyboard_echo(cursor - 1)
                    End If
                End If
            End If
        End If

        ' Reading that was running before the key and was not restarted by it stops here, leaving
        ' the cursor on the last spoken word.
        If flag_COR_stop And COR_IsReading And Not COR_BlockMode Then
            COR_stop(True)
        End If

        ' Any key cancels the pending jump to the end of text.
        COR_stop_timer()

        'LineUp/Down can be used when/if the target-line does not exist
        'So any other command resets the line-change
        If BrlOutIfc.LastCmd <> Braille.clsBrlOutIfc.enLastCmd.LineUp AndAlso BrlOutIfc.LastCmd <> Braille.clsBrlOutIfc.enLastCmd.LineDown AndAlso RichTextBox IsNot Nothing Then
            Dim line_first, line_last As Integer
            RichTextBox.LineLimits(cursor, line_first, line_last)
            ' line_up and line_down aim for this column.
            ColumnForLineJumps = cursor - line_first
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Consumes braille-key-only input without the L key. R adds a space; without SpeedInput a
    ''' chord that combines a character with R is rejected (ret False), while R alone sets only the
    ''' space request.
    ''' </summary>
    Private Function brl_char_input(ByVal ie_data As Keyboard.clsDeviceKeys, ByRef ch_in As Char, ByRef spc_in As Boolean, ByRef ret As Boolean) As Boolean
        If ie_data.brl_keys_only And (ie_data.device_keys And NT_keys.L) = 0 Then
            Dim ch As Char
            If IsBrailleFile Then
                ch = ie_data.unicode_brl_char
            Else
                ch = ie_data.brl_char(BrlTranslator)
            End If
            If Not Keyboard.settings.SpeedInput And ch <> " " And (ie_data.device_keys And NT_keys.R) <> 0 Then
                ret = False
            Else
                If ch <> " " Then ch_in = ch
                If (ie_data.device_keys And NT_keys.R) <> 0 Then spc_in = True
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Takes a printable key without Control; a typed space becomes a space request with no
    ''' character.
    ''' </summary>
    Private Function qu_char_input(ByVal qu_keydata As System.Windows.Forms.Keys, ByVal qu_char As Char, ByRef ch_in As Char, ByRef spc_in As Boolean, ByRef ret As Boolean) As Boolean
        If qu_char <> Chr(0) AndAlso (qu_keydata And Keys.Control) = Keys.None Then
            ch_in = qu_char
            If ch_in = " " Then
                spc_in = True
                ch_in = Chr(0)
            End If
            Return True
        End If
        Return False
    End Function
#End Region
#Region "Object related Subs (Resize etc...)"

    Public Sub BringToFront()
        RichTextBox.BringToFront()
    End Sub
#End Region
#Region "Navigation (Braile/Quertype, internal, KeyboardEcho) "

    '###########################cursor routines############################
    '################################################################
    '########    Navigations-Routinen, auch für Braille-OutPut, Tastatur-Echo
    '################################################################

    Private Sub char_right(ByVal SpeakCharAlways As Boolean)
        ' Because the cursor clamps, cursor = length after the step means the end was reached, and
        ' that is announced instead of a character.
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        CursorVisible = True ' enable cursor
        cursor += 1
        If B0_pressed Or SpeakCharAlways Then
            If cursor = length Then
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
            Else
                spell_char(cursor, SpellLevelChar, True)
            End If
        End If
    End Sub

    Private Sub char_left(ByVal SpeakCharAlways As Boolean)
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        CursorVisible = True ' enable cursor
        Dim save_cur As Integer = cursor
        cursor -= 1
        If B0_pressed Or SpeakCharAlways Then
            ' An unchanged cursor shows the clamp at 0, that is, the beginning of the text.
            If cursor = save_cur Then
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
            Else
                spell_char(cursor, SpellLevelChar, True)
            End If
        End If
    End Sub

    Private Sub char_actual()
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        If cursor = length Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        Else
            spell_char(cursor, SpellLevelChar, True)
        End If
    End Sub

    Private Sub word_right()
        ' The cursor is hidden in contracted reading, where a position inside a contracted word
        ' cannot be shown.
        If ReadContracted Then CursorVisible = False ' disable cursor
        cursor = RichTextBox.Find_Word_Start(cursor, False, False)
        If B0_pressed Then
            If cursor = length Then
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
                CursorVisible = True ' enable cursor
            Else
                spell_word(cursor, SpellLevelWord, True)
            End If
        End If
    End Sub

    Private Sub word_left()
        If ReadContracted Then CursorVisible = False ' disable cursor
        Dim old_pos As Integer = cursor
        cursor = RichTextBox.Find_Word_Start(cursor, True, False)
        If B0_pressed Then
            If cursor = old_pos Then
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
            Else
                spell_word(cursor, SpellLevelWord, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Speaks the word at the cursor at the current word spell level, including marked-state
    ''' information.
    ''' </summary>
    Private Sub word_actual()
        spell_word(cursor, SpellLevelWord)
    End Sub

    Private Sub line_up(ByVal SpeakLine As Boolean, ByVal quiet As Boolean)
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.LineUp
        Dim start1, behind1, start2, behind2, pos As Integer
        RichTextBox.LineLimits(cursor, start1, behind1)
        If start1 = 0 Then
            If Not quiet Then Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        Else
            RichTextBox.LineLimits(start1 - 1, start2, behind2)
            pos = start2 + ColumnForLineJumps
            If pos > behind2 Then
                pos = behind2
            End If
            If pos < 0 Then
                pos = 0
            End If
            cursor = pos
            If Not quiet Then line_actual(SpeakLine)
        End If
    End Sub

    Private Sub line_down(ByVal SpeakLine As Boolean, ByVal quiet As Boolean)
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.LineDown
        Dim start1, behind1, start2, behind2, pos As Integer
        RichTextBox.LineLimits(cursor, start1, behind1)
        ' On the last line the lookup past its end returns the same line, which is how the end of
        ' text is detected.
        RichTextBox.LineLimits(behind1 + 1, start2, behind2)
        If start2 = start1 Then
            If Not quiet Then Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
            CursorVisible = True ' enable cursor
        Else
            pos = start2 + ColumnForLineJumps
            If pos > behind2 Then
                pos = behind2
            End If
            cursor = pos
            If Not quiet Then line_actual(SpeakLine)
        End If
    End Sub

    Private Sub line_left()
        Dim start1, behind1 As Integer
        If cursor = 0 Then
            'at beginning of file
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        Else
            RichTextBox.LineLimits(cursor - 1, start1, behind1)
            cursor = start1
            line_actual(False)
        End If
    End Sub

    Private Sub line_right()
        Dim start1, behind1 As Integer
        RichTextBox.LineLimits(cursor, start1, behind1)
        cursor = behind1 + 1
        If cursor >= length Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
            CursorVisible = True ' enable cursor
        Else
            line_actual(False)
        End If
    End Sub

    Friend Sub line_actual()
        line_actual(True)
    End Sub
    ''' <summary>
    ''' With SpeakAlways False the line is spoken only when B0_pressed. A line whose start is at
    ''' length or whose end is not after its start is reported as a blank line, or as a blank page.
    ''' </summary>
    Private Sub line_actual(ByVal SpeakAlways As Boolean)
        'always speak, Or speak in private mode only
        Dim start1, behind1 As Integer
        If B0_pressed Or SpeakAlways Then
            RichTextBox.LineLimits(cursor, start1, behind1)
            If start1 = length Or behind1 <= start1 Then
                If RichTextBox.is_empty_page(cursor) Then
                    Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlankPage)
                Else
                    Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlankLine)
                End If
            Else
                ' LineLimits gives an inclusive end, hence behind1 + 1 for say_unit's exclusive
                ' end.
                say_unit(start1, behind1 + 1, SpeakAlways)
            End If
        End If
    End Sub

    Private Sub line_first_pos()
        Dim start1, behind1 As Integer
        RichTextBox.LineLimits(cursor, start1, behind1)
        cursor = start1
        If B0_pressed Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfLine)
            line_actual()
        End If
    End Sub

    Private Sub line_last_pos()
        Dim start1, behind1 As Integer
        RichTextBox.LineLimits(cursor, start1, behind1)
        cursor = behind1
        If B0_pressed Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfLine)
            line_actual()
        End If
    End Sub

    Private Sub paragraph_left()
        Dim start1, behind1 As Integer
        If cursor = 0 Then
            'at beginning of file
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        Else
            RichTextBox.ParagraphLimits(cursor - 1, start1, behind1)
            cursor = start1
            paragraph_actual()
        End If
    End Sub

    Private Sub paragraph_right()
        Dim start1, behind1 As Integer
        RichTextBox.ParagraphLimits(cursor, start1, behind1)
        ' The paragraph end is inclusive, so the next paragraph starts at behind1 + 1.
        cursor = behind1 + 1
        If cursor = length Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
            CursorVisible = True ' enable cursor
        Else
            paragraph_actual()
        End If
    End Sub

    Private Sub paragraph_actual()
        Dim start1, behind1 As Integer
        If Not B0_pressed Then Exit Sub
        RichTextBox.ParagraphLimits(cursor, start1, behind1)
        If start1 = length Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        ElseIf RichTextBox.is_empty_page(cursor) Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlankPage)
        ElseIf behind1 - start1 = 1 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlankParagraph)
        Else
            say_unit(start1, behind1 + 1, False)
        End If
    End Sub

    Private Sub page_left()
        Dim start1, behind1 As Integer
        If cursor = 0 Then
            'at beginning of file
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        Else
            RichTextBox.PageLimits(cursor - 1, start1, behind1)
            cursor = start1
            page_actual()
        End If
    End Sub

    Private Sub page_right()
        Dim start1, behind1 As Integer
        RichTextBox.PageLimits(cursor, start1, behind1)
        cursor = behind1 + 1
        If cursor = length Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
            CursorVisible = True ' enable cursor
        Else
            page_actual()
        End If
    End Sub

    Private Sub page_actual()
        Dim start1, behind1 As Integer
        If Not B0_pressed Then Exit Sub
        RichTextBox.PageLimits(cursor, start1, behind1)
        ' A page of at most one position is reported as blank.
        If behind1 - start1 <= 1 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlankPage)
        Else
            say_unit(start1, behind1 + 1, False)
        End If
    End Sub

    ''' <summary>
    ''' Also called by the continuous-reading timer when reading reaches the end of text.
    ''' </summary>
    Private Sub to_end()
        cursor = length
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        CursorVisible = True ' enable cursor
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.End
    End Sub

    Private Sub to_start()
        cursor = 0
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Begin
    End Sub

#End Region
#Region "Editing (Braille/Quertype, internal, Pasting)"

    ''' <summary>
    ''' Inserts at curpos and shifts the pointers before advancing the cursor, so markers at the
    ''' insertion point move along with the text.
    ''' </summary>
    Private Sub insert_char(ByVal c As Char)
        Select Case RichTextBox.Insert_Text(curpos, c.ToString)
            Case RichEdError.ok
                update_rel_pointers(cursor, 1)
                cursor += 1
            Case RichEdError.isReadOnly
                Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
        End Select
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
    End Sub
    ''' <summary>
    ''' The markers and bookmark shift by one, exactly as for an insertion.
    ''' </summary>
    Private Sub overwrite_char(ByVal c As Char)
        Select Case RichTextBox.Overwrite_Text(curpos, c.ToString)
            Case RichEdError.ok
                update_rel_pointers(cursor, 1)
                cursor += 1
            Case RichEdError.isReadOnly
                Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
        End Select
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
    End Sub
    ''' <summary>
    ''' Returns whether the caller should echo the character. Inside a word the character is
    ''' inserted plainly. At a word end the word is contracted, the character appended and the
    ''' result decontracted, or, when only whole words may be decontracted, Grade2InputWord is
    ''' raised and False returned so the handler does the edit.
    ''' </summary>
    Private Function insert_char_contracted(ByVal c As Char, ByRef spc As Boolean) As Boolean
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
        Dim ptxt As Integer
        Dim txt As String = GetTextpiece(cursor, ptxt)
        Dim endpos As Integer = length


        ' GetTextpiece returns text from the start of the word before the cursor, so
        ' txt.Chars(cursor - ptxt) is the character under the cursor.
        If cursor <> length AndAlso cursor - ptxt < txt.Length _
        AndAlso Not Strings.is_word_break(txt.Chars(cursor - ptxt)) Then

            insert_char(c)
            Return True
        Else 'current word is replaced
            Dim ostr As String

            If ptxt <> cursor Then 'not word beginning or end
                ostr = txt.Substring(0, cursor - ptxt)
                If clsGrade2Translator.DecontractWholeWordsOnly Then
                    If spc Then
                        ' The pending space goes with the word in the event, and spc is cleared so
                        ' putKey does not insert it a second time.
                        RaiseEvent Grade2InputWord(ostr, ptxt, cursor, c & " ")
                        spc = False
                    Else
                        RaiseEvent Grade2InputWord(ostr, ptxt, cursor, c)
                    End If
                    Return False
                Else
                    Dim nstr As String = clsGrade2Translator.Contract(ostr)
                    nstr &= c
                    nstr = clsGrade2Translator.Decontract(nstr)
                    '###replace word
                    RichTextBox.SetSel(ptxt, cursor)
                    ' The replacement does not move the cursor; the final step moves it by the
                    ' growth of the text.
                    Select Case RichTextBox.Replace_Sel_Text(nstr)
                        Case RichEdError.ok
                            update_rel_pointers(curpos, nstr.Length - ostr.Length)
                        Case RichEdError.isReadOnly
                            Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
                    End Select

                End If
            Else
                If clsGrade2Translator.DecontractWholeWordsOnly Then
                    If spc Then
                        RaiseEvent Grade2InputWord("", cursor, cursor, c & " ")
                        spc = False
                    Else
                        RaiseEvent Grade2InputWord("", cursor, cursor, c)
                    End If
                    Return False
                Else
                    ostr = clsGrade2Translator.Decontract(c)
                    insert(ostr)
                End If
            End If
        End If
        ' Moves the cursor by the net growth of the text: replacing 2 characters with 3 moves a
        ' cursor at 12 to 13.
        cursor += length - endpos
        Return True
    End Function
    ''' <summary>
    ''' The status of the markers after SetTo decides whether a block or a single character is
    ''' announced.
    ''' </summary>
    Private Sub mark_char(ByVal pos As Integer)
        If pos <= RichTextBox.TextLength Then
            markers.SetTo(pos, -100)
            If markers.status = clsMarkers.enStatus.block Then
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockMarked)
            Else
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_CharMarked)
            End If
        End If
    End Sub

    Private Sub mark_word()
        Dim start1, behind1 As Integer
        ' behind1 is one before the next word start; the loop steps it back over separators so
        ' trailing spaces are left out of the mark.
        behind1 = RichTextBox.Find_Word_Start(cursor, False, False) - 1
        start1 = RichTextBox.Find_Word_Start(behind1, True, False)
        While behind1 > 0 AndAlso RichTextBox.is_word_sep(behind1 - 1)
            behind1 -= 1
        End While
        markers.SetTo(start1, behind1)
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_WordMarked)
    End Sub

    Private Sub mark_sentence()
        Dim start1, behind1 As Integer
        behind1 = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator) - 1
        start1 = RichTextBox.Find_Sentence_Start(behind1, True, BrlTranslator)
        markers.SetTo(start1, behind1)
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_SentenceMarked)
    End Sub

    Private Sub mark_line()
        Dim start1, behind1 As Integer
        RichTextBox.LineLimits(cursor, start1, behind1)
        markers.SetTo(start1, behind1)
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_LineMarked)
    End Sub

    Private Sub mark_paragraph()
        Dim start1, behind1 As Integer
        RichTextBox.ParagraphLimits(cursor, start1, behind1)
        markers.SetTo(start1, behind1)
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_ParagraphMarked)
    End Sub

    Private Sub mark_page()
        Dim start1, behind1 As Integer
        RichTextBox.PageLimits(cursor, start1, behind1)
        markers.SetTo(start1, behind1)
        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_PageMarked)
    End Sub

    ''' <summary>
    ''' Inserts a copy of the marked text at the cursor and moves the cursor past it; markers at or
    ''' after the cursor shift along with the text.
    ''' </summary>
    Public Sub insert_marked_block()
        Dim txt As String
        If markers.status = clsMarkers.enStatus.invalid Then
            Audio.SpeakerSystem.speak(Editor.str.Sp_NoValidMarkers)
            Exit Sub
        End If
        If FileIsProtected() Then Exit Sub
        txt = RichTextBox.GetText(markers.start, markers.length)
        Select Case RichTextBox.Insert_Text(cursor, txt)
            Case RichEdError.ok
                update_rel_pointers(cursor, txt.Length)
                cursor += txt.Length
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockInserted)
            Case RichEdError.isReadOnly
                Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
        End Select
    End Sub

    Public Sub move_marked_block()
        If FileIsProtected() Then Exit Sub
        If markers.status = clsMarkers.enStatus.invalid Then
            Audio.SpeakerSystem.speak(Editor.str.Sp_NoValidMarkers)
            Exit Sub
        End If
        ' The insertion shifts the markers when it lands before the block, so del_marked_block
        ' still removes the original text.
        insert_marked_block()
        del_marked_block()
    End Sub
#End Region
#Region "Markieren und eingeben (KeyboardEcho, Quertype, Braille)"
    ''' <summary>
    ''' Qwert_MoveOrSet grows or shrinks the selection between the old and the new cursor; the
    ''' change in marker length decides whether the character passed over is announced as marked or
    ''' unmarked.
    ''' </summary>
    Private Sub move_cursor_and_mark_char_right()
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len As Integer
        prev_len = markers.length
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        CursorVisible = True ' enable cursor
        prev_cur = cursor
        cursor += 1
        If cursor > prev_cur Then
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            If ChangeCleared Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
            If markers.length > prev_len Then
                spell_char(prev_cur, SpellLevelChar, False)
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_Marked)
            ElseIf markers.length = prev_len Then
                'do nothing
            ElseIf markers.length = 0 Then
                If Not ChangeCleared Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
            Else
                spell_char(prev_cur, SpellLevelChar, False)
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_UnMarked)
            End If
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        End If
    End Sub

    ''' <summary>
    ''' Moving left, the character passed over is the one at the new cursor, so that is the one
    ''' spelled.
    ''' </summary>
    Private Sub move_cursor_and_mark_char_left()
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len As Integer

        prev_len = markers.length
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        CursorVisible = True ' enable cursor
        prev_cur = cursor
        cursor -= 1
        If cursor < prev_cur Then
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            If ChangeCleared Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
            If markers.length > prev_len Then
                spell_char(cursor, SpellLevelChar, False)
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_Marked)
            ElseIf markers.length = prev_len Then
                'do nothing
            ElseIf markers.length = 0 Then
                If Not ChangeCleared Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
            Else
                spell_char(cursor, SpellLevelChar, False)
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_UnMarked)
            End If
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        End If
    End Sub

    ''' <summary>
    ''' Moves to the next word start and extends or shrinks the marking to it; an unchanged position
    ''' is the end of text.
    ''' </summary>
    Private Sub move_cursor_and_mark_word_right()
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len, next_pos As Integer
        prev_len = markers.length
        prev_cur = cursor
        If ReadContracted Then CursorVisible = False ' disable cursor
        next_pos = RichTextBox.Find_Word_Start(cursor, False, False)
        If next_pos > cursor Then
            cursor = next_pos
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            Speak_UnmarkedAndMarkedText(prev_cur, cursor, prev_len, markers.length, ChangeCleared, False)
        Else
            CursorVisible = True ' enable cursor
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        End If
    End Sub

    Private Sub move_cursor_and_mark_word_left()
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len, next_pos As Integer
        prev_cur = cursor
        prev_len = markers.length
        If ReadContracted Then CursorVisible = False ' disable cursor
        next_pos = RichTextBox.Find_Word_Start(cursor, True, False)
        If next_pos < cursor Then
            cursor = next_pos
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            Speak_UnmarkedAndMarkedText(prev_cur, cursor, prev_len, markers.length, ChangeCleared, False)
        Else
            CursorVisible = True ' enable cursor
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        End If
    End Sub

    Private Sub move_cursor_to_linestart_and_mark()
        Dim line_start, line_end As Integer
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len As Integer
        prev_cur = cursor
        prev_len = markers.length
        RichTextBox.LineLimits(cursor, line_start, line_end)
        cursor = line_start
        If cursor <> prev_cur Then
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            Speak_UnmarkedAndMarkedText(prev_cur, cursor, prev_len, markers.length, ChangeCleared, True)
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfLine)
        End If
    End Sub

    Private Sub move_cursor_to_lineend_and_mark()
        Dim line_start, line_end As Integer
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len As Integer
        prev_cur = cursor
        prev_len = markers.length
        RichTextBox.LineLimits(cursor, line_start, line_end)
        cursor = line_end
        If cursor <> prev_cur Then
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            Speak_UnmarkedAndMarkedText(prev_cur, cursor, prev_len, markers.length, ChangeCleared, True)
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfLine)
        End If
    End Sub

    Private Sub move_cursor_to_textstart_and_mark()
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len As Integer
        prev_cur = cursor
        prev_len = markers.length
        cursor = 0
        If cursor <> prev_cur Then
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            If ChangeCleared Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
            If markers.length = 0 Then
                If Not ChangeCleared Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
            Else
                ' The spoken count is the marker length, which equals the end position because the
                ' block starts at 0.
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_FilestartToPosition_X_IsMarked.Replace("_X_", markers.length.ToString))
            End If
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        End If
    End Sub

    Private Sub move_cursor_to_textend_and_mark()
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len As Integer
        prev_cur = cursor
        prev_len = markers.length
        cursor = length
        If cursor <> prev_cur Then
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            If ChangeCleared Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
            If markers.length = 0 Then
                If Not ChangeCleared Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
            Else
                ' length minus the marker length is where the marked block starts.
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_Position_X_ToFileendIsMarked.Replace("_X_", (length - markers.length).ToString))
            End If
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        End If
    End Sub

    Private Sub move_cursor_lineup_and_mark()
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len As Integer
        prev_cur = cursor
        prev_len = markers.length
        line_up(False, True)
        ' On the first line line_up cannot move, so the marking is extended to the start of text
        ' instead.
        If cursor = prev_cur AndAlso cursor > 0 Then
            cursor = 0
        End If
        If cursor <> prev_cur Then
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            Speak_UnmarkedAndMarkedText(prev_cur, cursor, prev_len, markers.length, ChangeCleared, True)
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        End If
    End Sub

    Private Sub move_cursor_linedown_and_mark()
        Dim ChangeCleared As Boolean
        Dim prev_cur, prev_len As Integer
        prev_cur = cursor
        prev_len = markers.length
        line_down(False, True)
        ' On the last line line_down cannot move, so the marking is extended to the end of text
        ' instead.
        If cursor = prev_cur AndAlso cursor < length Then
            cursor = length
        End If
        If cursor <> prev_cur Then
            markers.Qwert_MoveOrSet(prev_cur, cursor, prev_len, ChangeCleared)
            Speak_UnmarkedAndMarkedText(prev_cur, cursor, prev_len, markers.length, ChangeCleared, True)
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        End If
    End Sub

    ''' <summary>
    ''' If the length change equals the cursor move, the text passed over was just marked or
    ''' unmarked. Otherwise the marking crossed its anchor, and the old block is unmarked while the
    ''' new one is marked: a block 10..14 anchored at 15, with the cursor moving from 10 to 20,
    ''' unmarks 10..14 and marks 15..19.
    ''' </summary>
    Private Sub Speak_UnmarkedAndMarkedText(ByVal oldcur As Integer, ByVal newcur As Integer, ByVal oldlen As Integer, ByVal newlen As Integer, ByVal ClearedMarking As Boolean, ByVal longtext As Boolean)
        Dim txt_unmarked, txt_marked As String
        txt_unmarked = ""
        txt_marked = ""

        If ClearedMarking Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
        If markers.length = 0 Then
            If Not ClearedMarking Then Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
        ElseIf newcur > oldcur Then
            If newlen > oldlen AndAlso newlen - oldlen = newcur - oldcur Then
                txt_marked = RichTextBox.GetText(oldcur, newcur - oldcur)
            ElseIf newlen < oldlen AndAlso oldlen - newlen = newcur - oldcur Then
                txt_unmarked = RichTextBox.GetText(oldcur, newcur - oldcur)
            Else
                txt_unmarked = RichTextBox.GetText(oldcur, oldlen)
                txt_marked = RichTextBox.GetText(oldcur + oldlen, newlen)
            End If
        Else
            If newlen > oldlen AndAlso newlen - oldlen = oldcur - newcur Then
                txt_marked = RichTextBox.GetText(newcur, oldcur - newcur)
            ElseIf newlen < oldlen AndAlso oldlen - newlen = oldcur - newcur Then
                txt_unmarked = RichTextBox.GetText(newcur, oldcur - newcur)
            Else
                txt_unmarked = RichTextBox.GetText(oldcur - oldlen, oldlen)
                txt_marked = RichTextBox.GetText(newcur, newlen)
            End If
        End If

        If IsBrailleFile Then
            txt_unmarked = DecontractContent(txt_unmarked)
            txt_marked = DecontractContent(txt_marked)
        End If
        If longtext Then
            If txt_unmarked <> "" Then Speak_CombinedMessage(Strings.RichtextboxControl.Sp_Text_X_Unmarked, txt_unmarked)
            If txt_marked <> "" Then Speak_CombinedMessage(Strings.RichtextboxControl.Sp_Text_X_Marked, txt_marked)
        Else 'normal behaviour
            If txt_unmarked <> "" Then
                Audio.SpeakerContent.speak(txt_unmarked)
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_UnMarked)
            End If
            If txt_marked <> "" Then
                Audio.SpeakerContent.speak(txt_marked)
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_Marked)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Speaks the message text before and after the "_X_" placeholder with the content in between,
    ''' using the system voice for the message and the content voice for the text.
    ''' </summary>
    Private Sub Speak_CombinedMessage(ByVal msg As String, ByVal txt As String)
        Dim i As Integer = msg.IndexOf("_X_")
        Audio.SpeakerSystem.speak(msg.Substring(0, i))
        Audio.SpeakerContent.speak(txt)
        Audio.SpeakerSystem.speak(msg.Substring(i + 3))
    End Sub
#End Region
#Region "Deletion (Braille/Quertype, internal) (ohne Markierungen)"

    ''' <summary>
    ''' DeleteEcho 0 spells the character before it is deleted; other values speak the character
    ''' that moves under the cursor afterwards. A braille file that cannot be spoken is edited
    ''' silently.
    ''' </summary>
    Private Sub del_act_char()
        '########################################################################################
        '## Zeichen aktuell Löschen
        '########################################################################################

        Dim char1 As String
        If FileIsProtected() Then Exit Sub
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
        If cursor < length Then
            If IsBrailleFile AndAlso CannotSpeak() Then
                del_text(cursor, cursor + 1)
            Else
                char1 = RichTextBox.GetText(cursor, 1)
                If Keyboard.settings.DeleteEcho = 0 Then
                    If char1.Length > 0 Then
                        spell_char(cursor, 0, False)
                        Audio.SpeakerSystem.speak(Strings.TextboxControl.Sp_Deleted)
                    Else
                        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_NothingDeleted)
                    End If
                End If
                del_text(cursor, cursor + 1)
                Select Case Keyboard.settings.DeleteEcho
                    Case 0
                    Case 1
                        char_actual()
                    Case Else
                        char_actual()
                End Select
            End If
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
            Exit Sub
        End If
    End Sub

    Private Sub del_char_right()
        '########################################################################################
        '## Zeichen rechts Löschen
        '########################################################################################
        del_act_char()
    End Sub

    ''' <summary>
    ''' DeleteEcho 1 announces the character now left of the cursor, or the beginning of the file
    ''' when none remains.
    ''' </summary>
    Private Sub del_char_left()
        '########################################################################################
        '## Zeichen links Löschen ( + cursor zurück )
        '########################################################################################

        Dim char1 As String
        If FileIsProtected() Then Exit Sub
        BrlOutIfc.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
        If cursor >= 1 Then
            If IsBrailleFile AndAlso CannotSpeak() Then
                del_text(cursor - 1, cursor)
            Else
                char1 = RichTextBox.GetText(cursor - 1, 1)
                If Keyboard.settings.DeleteEcho = 0 Then
                    If char1.Length > 0 Then
                        spell_char(cursor - 1, 0, False)
                        Audio.SpeakerSystem.speak(Strings.TextboxControl.Sp_Deleted)
                    Else
                        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_NothingDeleted)
                    End If
                End If
                del_text(cursor - 1, cursor)
                Select Case Keyboard.settings.DeleteEcho
                    Case 0
                    Case 1
                        If cursor >= 1 Then
                            spell_char(cursor - 1, 0, False)
                            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_DeletedNext)
                        Else
                            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
                        End If
                    Case Else
                        char_actual()
                End Select
            End If
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Clamps behind to the text end, shifts the pointers by the negative length, puts the cursor
    ''' at start, and returns the number of characters deleted; it returns 0 when nothing was
    ''' deleted.
    ''' </summary>
    Private Function del_text(ByVal start As Integer, ByVal behind As Integer) As Integer
        If FileIsProtected() Then Return 0
        If behind <= start Then Return 0
        If behind > length Then behind = length
        RichTextBox.SetSel(start, behind)
        Select Case RichTextBox.Replace_Sel_Text("")
            Case RichEdError.ok
                update_rel_pointers(start, start - behind)
                cursor = start
                Return behind - start
            Case RichEdError.isReadOnly
                Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
        End Select
        Return 0
    End Function

#End Region
#Region "Deletion(KeyboardEcho, Quertype, Braille)Words"
    ' ###########################################################
    ' wortweiser löschen  alle Geräte
    ' ###########################################################
    Private Sub del_word(ByVal dir As enDir)
        ' The deleted text is captured before deletion for the echo; DeleteEcho 1 then speaks the
        ' next word in the same direction, and 2 speaks the word now at the cursor.
        Dim start1, behind1 As Integer
        get_word_pos(cursor, dir, start1, behind1)
        Dim delstr As String = RichTextBox.GetText(start1, behind1 - start1)
        If IsBrailleFile Then
            If CannotSpeak() Then
                del_text(start1, behind1)
                Exit Sub
            End If
            delstr = DecontractContent(delstr)
        End If
        If del_text(start1, behind1) <= 0 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_NothingDeleted)
        Else
            Select Case Keyboard.settings.DeleteEcho
                Case 0
                    Audio.SpeakerContent.speak(delstr, ParserControl.Words, -1, Nothing)
                    Audio.SpeakerSystem.speak(Strings.TextboxControl.Sp_Deleted)
                Case 1
                    get_word_pos(cursor, dir, start1, behind1)
                    If start1 >= behind1 Then
                        If dir = enDir.left Then
                            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
                        Else
                            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
                        End If
                    Else
                        delstr = RichTextBox.GetText(start1, behind1 - start1)
                        If IsBrailleFile Then delstr = BrlTranslator.Decontract(delstr)
                        Audio.SpeakerContent.speak(delstr, ParserControl.Words, -1, Nothing)
                        Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_DeletedNext)
                    End If
                Case 2
                    word_actual()
            End Select
        End If
    End Sub

#End Region
#Region "Deletion(KeyboardEcho, Quertype, Braille) Über AskForDeletion (Not Menu/Buttons)"

    ''' <summary>
    ''' Refuses the deletion with a spoken edge message when there is nothing in that direction or
    ''' the text is empty.
    ''' </summary>
    Private Function del_possible(ByVal dir As enDir) As Boolean
        Dim result As Boolean = False
        If FileIsProtected() Then Return False
        If dir = enDir.left And cursor = 0 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BegOfFile)
        ElseIf dir = enDir.right And cursor >= length Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        ElseIf length <= 0 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_EndOfFile)
        Else
            result = True
        End If
        Return result
    End Function
#End Region
#Region "Deletion(KeyboardEcho, Quertype, Braille) Sätze"
    ' ###########################################################
    ' sätzeweiser löschen  keyboard echo + quertype
    ' ########################################################### 
    Private Sub del_sentence_dlg(ByVal dir As enDir)
        ' Handlers of AskIfDelete may clear DoItImmediate to take over, for example to ask first;
        ' the deletion then happens through DeleteUnit.
        If del_possible(dir) Then
            Dim DoItImmediate As Boolean = True
            RaiseEvent AskIfDelete(enTextUnit.sentence, dir, DoItImmediate)
            If DoItImmediate Then DeleteUnit(enTextUnit.sentence, dir)
        End If
    End Sub
    Private Sub del_sentence(ByVal dir As enDir)
        Dim start1, behind1 As Integer
        Select Case dir
            Case enDir.left
                behind1 = cursor
                start1 = RichTextBox.Find_Sentence_Start(cursor, True, BrlTranslator)
            Case enDir.right
                start1 = cursor
                behind1 = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator)
            Case enDir.actual
                behind1 = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator)
                start1 = RichTextBox.Find_Sentence_Start(behind1, True, BrlTranslator)
        End Select
        If del_text(start1, behind1) > 0 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_SentenceDeleted)
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_NothingDeleted)
        End If
    End Sub

#End Region
#Region "Deletion(KeyboardEcho, Quertype, Braille) Zeilen"
    ' ###########################################################
    ' zeilenweiser löschen kombi
    ' ###########################################################   
    Private Sub del_line_dlg(ByVal dir As enDir)
        If del_possible(dir) Then
            Dim DoItImmediate As Boolean = True
            RaiseEvent AskIfDelete(enTextUnit.line, dir, DoItImmediate)
            If DoItImmediate Then DeleteUnit(enTextUnit.line, dir)
        End If
    End Sub
    ''' <summary>
    ''' Left runs from the start of the line containing cursor - 1 to the cursor, right from the
    ''' cursor to behind1 + 1 so the line break goes too, and actual removes the whole line
    ''' including its break.
    ''' </summary>
    Private Sub del_line(ByVal dir As enDir)
        Dim start1, behind1, pos1, pos2 As Integer
        If dir = enDir.left Then
            RichTextBox.LineLimits(cursor - 1, start1, behind1)
            pos1 = cursor
            pos2 = start1
        Else
            RichTextBox.LineLimits(cursor, start1, behind1)
            Select Case dir
                Case enDir.right
                    pos2 = cursor
                    pos1 = behind1 + 1
                Case enDir.actual
                    pos1 = behind1 + 1
                    pos2 = start1
            End Select
        End If
        If del_text(pos2, pos1) > 0 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_LineDeleted)
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_NothingDeleted)
        End If
    End Sub
#End Region
#Region "Deletion(KeyboardEcho, Quertype, Braille) Absätze"
    ' ###########################################################
    ' absätzeweiser löschen kombi
    ' ########################################################### 
    Private Sub del_paragraph_dlg(ByVal dir As enDir)
        If del_possible(dir) Then
            Dim DoItImmediate As Boolean = True
            RaiseEvent AskIfDelete(enTextUnit.paragraph, dir, DoItImmediate)
            If DoItImmediate Then DeleteUnit(enTextUnit.paragraph, dir)
        End If
    End Sub
    ''' <summary>
    ''' Same spans as del_line, built from paragraph limits.
    ''' </summary>
    Private Sub del_paragraph(ByVal dir As enDir)
        Dim start1, behind1, pos1, pos2 As Integer
        If dir = enDir.left Then
            RichTextBox.ParagraphLimits(cursor - 1, start1, behind1)
        Else
            RichTextBox.ParagraphLimits(cursor, start1, behind1)
        End If
        Select Case dir
            Case enDir.left
                pos1 = cursor
                pos2 = start1
            Case enDir.right
                pos2 = cursor
                pos1 = behind1 + 1
            Case enDir.actual
                pos1 = behind1 + 1
                pos2 = start1
        End Select
        If del_text(pos2, pos1) > 0 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_ParagraphDeleted)
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_NothingDeleted)
        End If
    End Sub
#End Region
#Region "Deletion(KeyboardEcho, Quertype, Braille) Seiten"
    ' ###########################################################
    ' seiten-weiser löschen   kombi
    ' ########################################################### 
    Private Sub del_page_dlg(ByVal dir As enDir)
        If del_possible(dir) Then
            Dim DoItImmediate As Boolean = True
            RaiseEvent AskIfDelete(enTextUnit.page, dir, DoItImmediate)
            If DoItImmediate Then DeleteUnit(enTextUnit.page, dir)
        End If
    End Sub
    ''' <summary>
    ''' Same spans as del_line, built from page limits.
    ''' </summary>
    Private Sub del_page(ByVal dir As enDir)
        Dim start1, behind1, pos1, pos2 As Integer
        If dir = enDir.left Then
            RichTextBox.PageLimits(cursor - 1, start1, behind1)
        Else
            RichTextBox.PageLimits(cursor, start1, behind1)
        End If
        Select Case dir
            Case enDir.left
                pos1 = cursor
                pos2 = start1
            Case enDir.right
                pos2 = cursor
                pos1 = behind1 + 1
            Case enDir.actual
                pos1 = behind1 + 1
                pos2 = start1
        End Select
        If del_text(pos2, pos1) > 0 Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_PageDeleted)
        Else
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_NothingDeleted)
        End If
    End Sub
#End Region
#Region "Deletion(KeyboardEcho, Quertype, Braille) Markieren"

    Private Sub del_marked_block_dlg()
        If markers.status = clsMarkers.enStatus.invalid Then
            Audio.SpeakerSystem.speak(Editor.str.Sp_NoValidMarkers)
            Exit Sub
        End If
        If FileIsProtected() Then Exit Sub
        Dim DoItImmediate As Boolean = True
        RaiseEvent AskIfDelete(enTextUnit.block, enDir.actual, DoItImmediate)
        If DoItImmediate Then DeleteUnit(enTextUnit.block, enDir.actual)
    End Sub

    Private Sub del_marked_block()
        ' A cursor inside the block moves to its start; a cursor after it shifts back by the block
        ' length.
        RichTextBox.SetSel(markers.start, markers.behind)
        Select Case RichTextBox.Replace_Sel_Text("")
            Case RichEdError.ok
                If cursor >= markers.start And cursor < markers.behind Then
                    cursor = markers.start
                Else
                    update_rel_pointer(cursor, markers.start, -markers.length)
                End If
                update_rel_pointers(markers.start, -markers.length)
                markers.clear()
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockDeleted)
            Case RichEdError.isReadOnly
                Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
        End Select
    End Sub

#End Region
#Region "Pointer operations, ..."
    Private Sub init()
        curpos = 0         ' cursor pos
        markers.clear()
        bookmark = -1      ' cursor pos
    End Sub
    'update bookmark position after insertion/deletion of text
    Private Sub update_rel_pointer(ByRef pointer As Integer, ByVal start As Integer, ByVal delta As Integer)
        ' Pointers at or after start move by delta: deleting 10..19 (delta -10) moves a bookmark
        ' at 25 to 15. Only a result below 0 is invalidated.
        If pointer >= start Then pointer += delta
        If pointer < 0 Then pointer = -1 'invalidate pointer
    End Sub
    'update all pointers after insertion/deletion of text
    Private Sub update_rel_pointers(ByVal start As Integer, ByVal delta As Integer)
        ' Every edit must call this so the markers and the bookmark keep pointing at the same
        ' text.
        markers.shift(start, delta)
        update_rel_pointer(bookmark, start, delta)
    End Sub

    Private Sub escape()
        ' Escape only clears markers; with none set it just beeps.
        If markers.status <> clsMarkers.enStatus.invalid Then
            'clear marker
            markers.clear()
            Audio.SpeakerSystem.speak(Editor.str.Sp_MarkersCleared)
        Else
            Audio.beep(Audio.enBeep.err)
        End If
    End Sub

    Private Sub GetLineLimits(ByVal pos As Integer, ByRef first As Integer, ByRef last As Integer)
        RichTextBox.LineLimits(pos, first, last)
    End Sub

    ' Function to break long lines into small pieces,
    ' needed also for braille-output
    Private Function GetTextpiece(ByVal StartPos As Integer, ByRef p_txt As Integer) As String
        ' Returns text from the start of the word at StartPos, looking back at most 100 characters
        ' and not before the line start, up to the line end capped at COR_Blocklimit past
        ' StartPos; p_txt receives that word start.
        Dim lline_start, lline_end As Integer
        Dim bline_end, word_LWSP As Integer
        GetLineLimits(StartPos, lline_start, lline_end)
        If StartPos - lline_start > 100 Then word_LWSP = StartPos - 100 Else word_LWSP = lline_start
        If lline_end - StartPos > COR_Blocklimit Then bline_end = StartPos + COR_Blocklimit Else bline_end = lline_end
        If lline_end - lline_start > COR_Blocklimit Then lline_end = lline_start + COR_Blocklimit
        p_txt = word_LWSP
        Dim txt As String = RichTextBox.GetText(word_LWSP, bline_end - word_LWSP)
        Dim word_break As Integer
        ' Scans left from StartPos to the nearest word break; the returned text starts right after
        ' it.
        For word_break = StartPos To p_txt + 1 Step -1
            If Strings.is_word_break(txt.Chars(word_break - 1 - p_txt)) Then Exit For
        Next
        Dim pretext As Integer = StartPos - word_break
        txt = txt.Substring(word_break - p_txt)
        p_txt = word_break
        Return txt
    End Function

    ''' <summary>
    ''' Read-only is announced by speech; a hidden braille cursor only beeps.
    ''' </summary>
    Private Function FileIsProtected() As Boolean
        If ReadOnlyFlag Then
            Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly)
            Return True
        ElseIf Not CursorVisible Then
            Audio.beep(Audio.enBeep.err)
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#Region "Accessory functions"
    Private Sub get_word_pos(ByVal pos As Integer, ByVal dir As enDir, ByRef start As Integer, ByRef behind As Integer)
        Select Case dir
            Case enDir.left
                behind = pos
                start = RichTextBox.Find_Word_Start(pos, True, False)
            Case enDir.right
                start = pos
                behind = RichTextBox.Find_Word_Start(pos, False, False)
            Case enDir.actual
                behind = RichTextBox.Find_Word_Start(pos, False, False)
                start = RichTextBox.Find_Word_Start(behind, True, False)
        End Select
    End Sub
#End Region
#Region "Navigation (Braille/Quertype, without keyboardecho)"
    ''' <summary>
    ''' Level 1 spells, 2 uses expanded spelling and 3 dots. When speech is not possible, level 0
    ''' stays silent and every other level is forced to dots. The whole word is passed with pre, the
    ''' character's offset in it.
    ''' </summary>
    Private Sub spell_char(ByVal pos As Integer, ByVal level As Integer, ByVal SpeakHighlighting As Boolean)
        If CannotSpeak() Then
            If level = 0 Then
                Exit Sub
            Else
                level = 3
            End If
        End If
        Dim char1 As String = RichTextBox.GetText(pos, 1)
        If char1.Length > 0 Then
            Dim start As Integer
            Dim word1 As String = get_word(pos, False, start)
            Dim pre As Integer = pos - start
            Dim parserlev As ParserControl
            parserlev = ParserControl.Spell        'Spell 1
            If level = 2 Then parserlev = ParserControl.SpellExpanded   'SpellExpanded
            If level = 3 Then parserlev = ParserControl.SpellDots       'Spell1234
            Dim brltransid As BrailleCoding.BrailleCultureID = Nothing
            If Not BrlTranslator Is Nothing Then
                brltransid = BrlTranslator.BrlCuID
            End If
            Audio.SpeakerContent.speak(word1, parserlev, pre, brltransid)
            If SpeakHighlighting AndAlso (markers.start <= pos AndAlso markers.behind > pos) Then
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_Marked)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Level 2 spells the word, other levels speak it whole. When speech is not possible, level 0
    ''' is silent and other levels spell. Marked or partially marked is judged from the word's first
    ''' and last characters, and is checked even when the word is empty.
    ''' </summary>
    Private Sub spell_word(ByVal pos As Integer, ByVal SpellLevel As Integer, Optional ByVal SpeakHighlighting As Boolean = True)
        If CannotSpeak() Then
            If SpellLevel = 0 Then
                Exit Sub
            Else
                SpellLevel = 2
            End If
        End If
        Dim spell As Boolean = (SpellLevel = 2)
        Dim start As Integer
        Dim word As String
        word = get_word(pos, Not spell, start)
        If spell Then  ' word mit leerzeichen buchstabieren
            Dim word_wo_space As String = word.TrimEnd(" "c)
            ' A single trailing space is dropped unless pos is on it: "cat " starting at 10 spells
            ' "cat", but with pos 13 the space is kept.
            If word_wo_space.Length <> word.Length - 1 OrElse pos - start >= word_wo_space.Length Then
                word_wo_space = word
            End If
            If Not BrlTranslator Is Nothing Then
                Audio.SpeakerContent.speak(word_wo_space, ParserControl.Spell, -1, BrlTranslator.BrlCuID)
            Else
                Audio.SpeakerContent.speak(word_wo_space, ParserControl.Spell, -1, Nothing)
            End If
        ElseIf word <> "" Then
            Audio.SpeakerContent.speak(word, ParserControl.Words, -1, Nothing)
        End If
        If word.Length > 0 AndAlso Not SpeakHighlighting Then Exit Sub
        Dim SpeakBeginMarked As Boolean = (markers.start <= start AndAlso markers.behind > start)
        Dim SpeakEndMarked As Boolean = (markers.start <= start + word.Length - 1 AndAlso markers.behind > start + word.Length - 1)
        If SpeakBeginMarked And SpeakEndMarked Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_Marked)
        ElseIf SpeakBeginMarked Or SpeakEndMarked Then
            Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_PartiallyMarked)
        End If
    End Sub

    ''' <summary>
    ''' Character spelling cycles 1, 2, 3, 1; putKey resets it to 0 after other keys.
    ''' </summary>
    Private Sub switch_spell_level_char()
        SpellLevelChar += 1
        If SpellLevelChar > 3 Then SpellLevelChar = 1
    End Sub
    ''' <summary>
    ''' Word spelling cycles 1, 2, 1; putKey resets it to 0 after other keys.
    ''' </summary>
    Private Sub switch_spell_level_word()
        SpellLevelWord += 1
        If SpellLevelWord > 2 Then SpellLevelWord = 1
    End Sub

    ''' <summary>
    ''' Finds the word containing pos from the next word start and back again, capped at
    ''' Short.MaxValue characters. With no word, returns "" and sets start to pos; asPrint
    ''' decontracts braille-file text.
    ''' </summary>
    Private Function get_word(ByVal pos As Integer, ByVal asPrint As Boolean, ByRef start As Integer) As String
        Dim behind, start1 As Integer
        behind = RichTextBox.Find_Word_Start(pos, False, False)
        start1 = RichTextBox.Find_Word_Start(behind, True, False)
        If behind > start1 Then
            'to avoid memory-consuming find-algorithm
            'cut words longer than 32767 characters
            If behind - start1 > Short.MaxValue Then behind = start1 + Short.MaxValue
            Dim str As String = RichTextBox.GetText(start1, behind - start1)
            If asPrint Then
                If IsBrailleFile Then str = DecontractContent(str)
            End If
            start = start1
            get_word = str
        Else
            start = pos
            get_word = ""
        End If
    End Function

    ''' <summary>
    ''' Units longer than COR_Blocklimit go to block-mode continuous reading, which restores the
    ''' cursor when it finishes.
    ''' </summary>
    Private Sub say_unit(ByVal start As Integer, ByVal behind As Integer, ByVal SpeakAlways As Boolean)
        'always speak, Or speak in private mode only
        If CannotSpeak() Then Exit Sub
        Dim str As String
        If behind > length Then behind = length
        If (B0_pressed Or SpeakAlways) And (behind > start) Then
            If behind - start > COR_Blocklimit Then
                COR_start(start, True, behind, True)
            Else
                str = RichTextBox.GetText(start, behind - start)
                If IsBrailleFile Then str = DecontractContent(str)
                Audio.SpeakerContent.speak(str)
            End If
        End If
    End Sub
#End Region
#Region "Keyboard Echo"
    Friend Sub speak_as_keyboard_echo(ByVal txt As String)
        If Audio.clsSpeaker.common.mute Then Exit Sub
        If CannotSpeak() Then Exit Sub
        If EchoLevel = enKbdEcho.off Then Exit Sub
        Audio.SpeakerContent.speak(txt)
    End Sub

    ''' <summary>
    ''' pos is the character just typed. Word echo speaks the completed word when the typed
    ''' character is a separator and the one before it is not; character echo then skips a space
    ''' that follows a spoken word.
    ''' </summary>
    Friend Sub speak_with_keyboard_echo(ByVal pos As Integer)
        If CannotSpeak() Then Exit Sub
        Dim spoken_word As String = ""
        Dim something_spoken As Boolean = False
        If Audio.clsSpeaker.common.mute Then Exit Sub
        If EchoLevel = enKbdEcho.word Or EchoLevel = enKbdEcho.w_and_char Then
            If Not CannotSpeak() AndAlso RichTextBox.is_word_sep(pos) AndAlso pos >= 1 AndAlso Not RichTextBox.is_word_sep(pos - 1) Then
                Dim wordstart As Integer
                spoken_word = get_word(pos - 1, True, wordstart).TrimEnd()
                If spoken_word <> "" Then
                    Audio.SpeakerContent.speak(spoken_word, ParserControl.Words, -1, Nothing)
                    something_spoken = True
                End If
            End If
        End If
        If EchoLevel = enKbdEcho.charact Or EchoLevel = enKbdEcho.w_and_char Then
            If something_spoken AndAlso RichTextBox.GetText(pos, 1) = " " Then ' eine leerstelle nach einem Wort nicht sprechen
                Exit Sub
            End If
            spell_char(pos, 0, False)
        End If
    End Sub
#End Region

    Private Sub RichTextBox_TextChanged() Handles RichTextBox.TextChanged
        RaiseEvent TextChanged()
    End Sub

#Region "Browse text by pressing minus/plus and pronouncing as much as you want"

    ''' <summary>
    ''' The first search reaches the start of the current word, the second the previous one; reading
    ''' restarts there without saving the cursor.
    ''' </summary>
    Private Sub jump_left()
        Dim curPos As Integer = cursor
        curPos = RichTextBox.Find_Word_Start(curPos, True, False)
        curPos = RichTextBox.Find_Word_Start(curPos, True, False)
        COR_start(curPos, False)
    End Sub

    ''' <summary>
    ''' The first search reaches the next word start, the second the one after it; reading restarts
    ''' there without saving the cursor.
    ''' </summary>
    Private Sub jump_right()
        Dim curPos As Integer = cursor
        curPos = RichTextBox.Find_Word_Start(curPos, False, False)
        curPos = RichTextBox.Find_Word_Start(curPos, False, False)
        COR_start(curPos, False)
    End Sub
    Private Sub speak_faster()
        ' The rate shift stays within -5..5 and is saved; COR_start only resets where the next
        ' chunk begins, so the new rate applies from that chunk, which starts at the cursor
        ' position at the key press.
        Audio.AudioSettings.ReadingVoice_RateShiftContRead += 1
        If Audio.AudioSettings.ReadingVoice_RateShiftContRead > 5 Then Audio.AudioSettings.ReadingVoice_RateShiftContRead = 5
        Audio.SaveSettings()
        COR_start(cursor, False)
    End Sub
    Private Sub speak_slower()
        Audio.AudioSettings.ReadingVoice_RateShiftContRead -= 1
        If Audio.AudioSettings.ReadingVoice_RateShiftContRead < -5 Then Audio.AudioSettings.ReadingVoice_RateShiftContRead = -5
        Audio.SaveSettings()
        COR_start(cursor, False)
    End Sub
#End Region

End Class

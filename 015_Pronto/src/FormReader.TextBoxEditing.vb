' Handles keyboard editing and navigation inside a text box for combined speech and braille
' output. Commands cover deleting a character, word or marked block, moving by character, word or
' line, jumping to the start or end, and copying or pasting through the clipboard. Each command
' first adjusts the text box selection. It then reports through MessageToSpeak or
' SetContentToSpeak, calls modified() after any edit, and calls BO.bind_vcursor() so the braille
' cursor follows the caret. Vertical moves get line numbers, starts and lengths from BO.TB_Text
' and aim for the column stored in ColumnForLineJumps. The nested myBrlOutIfc converts between the
' text caret and a braille cursor whose first line is offset by a label.
Imports Pronto.ExtensionMethods

Partial Public Class FormReader


    Partial Friend Class clsTextBoxControl
        Inherits clsControl

        ''' <summary>
        ''' Deletes the char under the cursor. 
        ''' </summary>
        ''' <returns>Is modified</returns>
        Private Function del_char_act(Optional ByVal quiet As Boolean = False) As Boolean
            ' LastCmd is set before any check, so even an ignored or failed delete is recorded as
            ' an input command.
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
            ' A read-only box changes nothing and falls through to the shared tail, which returns
            ' False.
            If TB.ReadOnly Then
                'ignored
            ElseIf TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart >= TB.Text.Length Then
                ' A caret at or past the end has no character under it to delete.
                MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
            Else
                Try
                    ' Selecting one character lets the assignment to SelectedText below remove
                    ' exactly that character.
                    TB.SelectionLength = 1
                    ' When the next character is a line feed, both characters are selected so a CR
                    ' LF pair is removed together. For example, in "a" CR LF "b" with the caret at
                    ' 1, index 2 holds Lf, so two characters go and "ab" remains.
                    If TB.SelectionStart + 1 < TB.Text.Length AndAlso TB.Text(TB.SelectionStart + 1) = ControlChars.Lf Then
                        TB.SelectionLength = 2
                    End If
                    ' The spelled text is captured before deletion, so it describes the character
                    ' being removed.
                    setUnderCursorSpellText()

                    MessageToSpeak = Strings.TextboxControl.Sp_deleted
                    ' Assigning an empty string deletes the selection and leaves the caret at the
                    ' selection start.
                    TB.SelectedText = ""
                    modified()
                    BO.bind_vcursor()

                    ' In quiet mode the speech set above is cleared afterwards, so callers can
                    ' delete without any announcement.
                    If quiet Then
                        SetContentToSpeak("", Nothing)
                        MessageToSpeak = ""
                    End If
                    Return True
                Catch ex As Exception
                End Try
            End If
            ' Reached on every path that changed nothing, including swallowed exceptions, so quiet
            ' mode also silences these messages.
            If quiet Then
                SetContentToSpeak("", Nothing)
                MessageToSpeak = ""
            End If
            Return False
        End Function


        ''' <summary>
        ''' Deletes the marked block
        ''' </summary>
        ''' <returns>Is modified</returns>
        Private Function del_marked_block() As Boolean
            ' An empty or read-only box, a caret past the end or a zero-length selection all
            ' return False and leave the text as it is.
            If TB.ReadOnly OrElse TB.TextLength = 0 Then
                'ignored
            ElseIf TB.SelectionStart > TB.Text.Length Then
                'ignored
            ElseIf TB.SelectionLength <= 0 Then
            Else
                ' The selection is read before it is deleted so the speech can say what was
                ' removed.
                SetContentToSpeak(getSelectedTextInPrint, Nothing)
                MessageToSpeak = Strings.TextboxControl.Sp_deleted
                TB.SelectedText = ""
                modified()
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Deletes the word left from the cursor
        ''' </summary>
        ''' <returns>Is modified</returns>
        Private Function del_word_left() As Boolean
            If TB.ReadOnly Then
                'ignored
            ElseIf TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart <= 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_BegOfField
            Else
                Try
                    Dim posOld As Integer = TB.SelectionStart
                    ' Start of the word to the left of the caret; the deleted range runs from
                    ' there up to the old caret.
                    Dim newStart As Integer = get_left_wordstart(TB.Text, TB.SelectionStart)
                    ' Exit Try skips to the final Return False when no leftward progress is
                    ' possible, so the text stays untouched.
                    If posOld <= newStart Then Exit Try
                    TB.SelectionStart = newStart
                    ' For example, newStart 4 and posOld 7 select three characters, which are then
                    ' deleted.
                    TB.SelectionLength = posOld - newStart
                    Dim s As String = getSelectedTextInPrint()
                    TB.SelectedText = ""
                    modified()
                    SetContentToSpeak(s, ParserControl.Words)
                    MessageToSpeak = Strings.TextboxControl.Sp_deleted
                    BO.bind_vcursor()
                    Return True
                Catch ex As Exception
                End Try
            End If
            Return False
        End Function

        ''' <summary>
        ''' Deletes the word right to the cursor
        ''' </summary>
        ''' <returns>Is modified</returns>
        Private Function del_word_right() As Boolean
            If TB.ReadOnly Then
                'ignored
            ElseIf TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart >= TB.Text.Length Then
                MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
            Else
                Try
                    Dim posOld As Integer = TB.SelectionStart
                    ' Despite its name, this returns the end of the word at the caret, meaning the
                    ' first index after it.
                    Dim newStart As Integer = get_right_wordstart(TB.Text, TB.SelectionStart)
                    ' If the end does not lie beyond the caret, there is nothing to delete.
                    If newStart <= posOld Then Exit Try
                    TB.SelectionStart = posOld
                    TB.SelectionLength = newStart - posOld
                    Dim s As String = getSelectedTextInPrint()
                    TB.SelectedText = ""
                    modified()
                    SetContentToSpeak(s, ParserControl.Words)
                    MessageToSpeak = Strings.TextboxControl.Sp_deleted
                    BO.bind_vcursor()
                    Return True
                Catch ex As Exception
                End Try
            End If
            Return False
        End Function

        ''' <summary>
        ''' Deletes the word under the cursor
        ''' </summary>
        ''' <returns>Is modified</returns>
        Private Function del_word_act() As Boolean
            If TB.ReadOnly Then
                'ignored
            ElseIf TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            Else
                Try
                    Dim wordlen, wordStart, wordEnd As Integer
                    ' get_word reports the start and length of the word containing the caret.
                    get_word(TB.Text, TB.SelectionStart, wordStart, wordlen)
                    wordEnd = wordStart + wordlen
                    ' A zero-length word gives an empty range, so nothing is deleted and False is
                    ' returned.
                    If wordEnd <= wordStart Then Exit Try
                    TB.SelectionStart = wordStart
                    TB.SelectionLength = wordEnd - wordStart
                    Dim s As String = getSelectedTextInPrint()
                    TB.SelectedText = ""
                    modified()
                    SetContentToSpeak(s, ParserControl.Words)
                    MessageToSpeak = Strings.TextboxControl.Sp_deleted
                    BO.bind_vcursor()
                    Return True
                Catch ex As Exception
                End Try
            End If
            Return False
        End Function

        ''' <summary>
        ''' Calculates the start position of the word left to the cursor
        ''' </summary>
        ''' <returns>Word start</returns>
        Private Function get_left_wordstart(ByVal txt As String, ByVal pos As Integer) As Integer
            ' An empty text or a caret at the very start both give 0.
            If txt.Length = 0 Or pos = 0 Then Return 0
            ' Clamps a caret past the end onto the text length so the loop below indexes inside
            ' the string.
            If pos > txt.Length Then pos = txt.Length
            ' Steps back at least once, then keeps stepping while the character is a word break,
            ' so pos ends inside the preceding word rather than on separators.
            Do
                pos -= 1
            Loop While pos > 0 AndAlso is_word_break(txt(pos))
            ' Reaching index 0 returns 0 without calling get_word, so the first position counts as
            ' a word start.
            If pos > 0 Then
                Dim wordLen, wordStart As Integer
                ' The start of the word containing pos is the result.
                get_word(txt, pos, wordStart, wordLen)
                Return wordStart
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Calculates the end position of the word right to the cursor
        ''' </summary>
        ''' <returns>Word end</returns>
        Private Function get_right_wordstart(ByVal txt As String, ByVal pos As Integer) As Integer
            ' Empty text gives 0; a caret at or past the end gives Length - 1, not Length.
            If txt.Length = 0 Then
                Return 0
            ElseIf pos >= txt.Length Then
                Return txt.Length - 1
            End If
            Dim wordlen, wordStart As Integer
            get_word(txt, pos, wordStart, wordlen)
            ' Start plus length is the first index after the word.
            pos = wordStart + wordlen
            Return pos
        End Function

        ''' <summary>
        ''' Clears any marking and spells the character under the caret, passing level through to
        ''' setUnderCursorSpellText.
        ''' </summary>
        Private Sub char_act(Optional ByVal level As Integer = 0)
            del_marking()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart >= TB.Text.Length Then
                MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
            ElseIf TB.SelectionStart >= 0 Then
                setUnderCursorSpellText(level)
            End If
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        End Sub

        Private Sub char_left()
            del_marking()
            If TB.SelectionStart > 0 Then
                TB.SelectionStart -= 1
                ' After stepping left, landing on a line feed moves one more step, so the caret
                ' sits on the CR of a CR LF pair instead of between the two.
                If TB.Text(TB.SelectionStart) = ControlChars.Lf AndAlso TB.SelectionStart > 0 Then
                    TB.SelectionStart -= 1
                End If
                char_act()
            Else
                MessageToSpeak = Strings.TextboxControl.Sp_BegOfField
            End If
            BO.bind_vcursor()
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        End Sub

        Private Sub char_right()
            del_marking()
            ' Len returns 0 for a Nothing string, so this check does not throw on missing text.
            If TB.SelectionStart < Len(TB.Text) Then
                TB.SelectionStart += 1
                ' The bounds check keeps the Lf test from indexing past the last character;
                ' stepping onto a line feed skips it, just as char_left does.
                If TB.SelectionStart <= Len(TB.Text) - 1 Then
                    If TB.Text(TB.SelectionStart) = ControlChars.Lf Then
                        TB.SelectionStart += 1
                    End If
                End If
                char_act()
            Else
                MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
            End If
            BO.bind_vcursor()
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        End Sub

        Private Sub word_left()
            del_marking()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_BegOfField
            Else
                ' Moves the caret to the start of the previous word, then word_act speaks that
                ' word.
                TB.SelectionStart = get_left_wordstart(TB.Text, TB.SelectionStart)
                word_act()
            End If
        End Sub

        Private Sub word_right()
            del_marking()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart >= TB.Text.Length Then
                MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
            Else
                ' The caret moves to the end of the current word, which is usually the separator
                ' before the next word.
                TB.SelectionStart = get_right_wordstart(TB.Text, TB.SelectionStart)
                ' If the move reached the end of the text, the end of the field is announced
                ' instead of reading a word.
                If TB.SelectionStart >= TB.Text.Length Then
                    MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
                Else
                    word_act()
                End If
                BO.bind_vcursor()
            End If
        End Sub

        Private Sub word_act()
            del_marking()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            Else
                ' This get_word overload returns the word text at the caret.
                Dim w As String = get_word(TB.Text, TB.SelectionStart)
                If Not ProntoTextBox Is Nothing Then
                    w = ProntoTextBox.Decontract(w) 'decontraction necesary for CZ braille
                End If
                SetContentToSpeak(w, ParserControl.Words)
            End If
            BO.bind_vcursor()
        End Sub

        Private Sub SaveColumnForLineJumps()
            ' Stores the caret's column in its line. line_up and line_down read this value but
            ' never update it, so the same target column holds over successive vertical moves
            ' until this method runs again.
            ColumnForLineJumps = BO.TB_Text.Column(TB.SelectionStart)
        End Sub

        Private Sub line_up()
            del_marking()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_BegOfField
            Else
                Dim locLine As Integer = BO.TB_Text.LineNum(TB.SelectionStart)
                If locLine > 0 Then
                    Dim prevLen As Integer = BO.TB_Text.LineLength(locLine - 1)
                    Dim prevStart As Integer = BO.TB_Text.LineStart(locLine - 1)
                    ' If the saved column fits in the previous line, the caret keeps it; otherwise
                    ' it goes to the last character of that line. For example, column 10 with a
                    ' previous line starting at 20 of length 5 gives 24.
                    If ColumnForLineJumps < prevLen Then
                        TB.SelectionStart = prevStart + ColumnForLineJumps
                    Else
                        TB.SelectionStart = prevStart + prevLen - 1
                    End If
                    BO.bind_vcursor()
                    line_act()
                    BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.LineUp
                Else
                    MessageToSpeak = Strings.TextboxControl.Sp_BegOfField
                End If
            End If
        End Sub

        Private Sub line_down()
            del_marking()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart >= TB.Text.Length Then
                MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
            Else
                Dim locLine As Integer = BO.TB_Text.LineNum(TB.SelectionStart)

                'line navigation
                Dim lineStartNext As Integer = BO.TB_Text.LineStart(locLine + 1)
                ' A negative start for the following line means the caret is already on the last
                ' line.
                If lineStartNext < 0 Then
                    MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
                Else
                    'Get next line length
                    Dim textLen As Integer = BO.TB_Text.LineLength(locLine + 1)
                    Dim toPos As Integer = ColumnForLineJumps

                    'Next line is shorter
                    'bind veru to end of that line
                    If toPos >= textLen Then
                        ' For a shorter next line the caret aims at its last character. For
                        ' example, start 30, length 4 and column 8 give 34, then 33 when that lies
                        ' inside the text; a position at or past the text end is clamped to the
                        ' text length.
                        toPos = lineStartNext + textLen
                        If toPos >= TB.Text.Length Then
                            toPos = TB.Text.Length
                        Else
                            toPos -= 1
                        End If
                    Else
                        ' A long enough next line keeps the saved column.
                        toPos = lineStartNext + toPos
                    End If
                    ' A landing on a line feed steps back one, so the caret rests before the line
                    ' break rather than inside a CR LF pair.
                    If toPos >= 0 AndAlso _
                        toPos < TB.Text.Length AndAlso _
                        TB.Text(toPos) = ControlChars.Lf Then
                        toPos -= 1
                    End If

                    TB.SelectionStart = toPos
                    BO.bind_vcursor()
                    line_act()
                    BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.LineDown
                End If
            End If
            ' Runs on every path, including the ones that only set a message.
            BO.bind_vcursor()
        End Sub

        Private Sub line_act()
            del_marking()
            Dim textOfLine As String
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
                textOfLine = ""
            Else
                ' Text of the line that holds the caret.
                textOfLine = BO.TB_Text.LineText(BO.TB_Text.LineNum(TB.SelectionStart))
                ' Empty, CR-only and CR LF-only lines count as blank: BlankLine is announced and
                ' empty content is spoken.
                If Not (textOfLine = "" OrElse _
                        textOfLine = ControlChars.Cr OrElse _
                        textOfLine = ControlChars.CrLf) Then
                    If ProntoTextBox IsNot Nothing Then
                        ' Only a Controls.TextBox is decontracted; a plain text box line is spoken
                        ' as stored.
                        textOfLine = ProntoTextBox.Decontract(textOfLine)
                    End If
                Else
                    MessageToSpeak = Strings.RichtextboxControl.Sp_BlankLine
                    textOfLine = ""
                End If
            End If
            SetContentToSpeak(textOfLine)
            BO.bind_vcursor()
        End Sub
        
        Private Sub line_left()
            del_marking()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_BegOfField
            Else
                ' Looking at SelectionStart - 1 means a caret already at a line start moves to the
                ' start of the previous line; otherwise it moves to the start of its own line.
                Dim locLine As Integer = BO.TB_Text.LineNum(TB.SelectionStart - 1)
                Dim locStart As Integer = BO.TB_Text.LineStart(locLine)
                TB.SelectionStart = locStart
                BO.bind_vcursor()
                line_act()
                ' Reaching position 0 is reported as Begin, so braille output can treat it like a
                ' jump to the start.
                If TB.SelectionStart = 0 Then
                    BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Begin
                Else
                    BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.LineUp
                End If
            End If
        End Sub


        Private Sub line_right()
            del_marking()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
            ElseIf TB.SelectionStart = TB.Text.Length Then
                MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
            Else
                Dim locLine As Integer = BO.TB_Text.LineNum(TB.SelectionStart)
                Dim locNextStart As Integer = BO.TB_Text.LineStart(locLine + 1)

                ' On the last line there is no next line start, so the caret goes to the end of
                ' the text and End is recorded.
                If locNextStart < 0 Then
                    TB.SelectionStart = TB.Text.Length
                    MessageToSpeak = Strings.TextboxControl.Sp_EndOfField
                    BO.bind_vcursor()
                    BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.End
                Else
                    ' Otherwise the caret moves to the first character of the next line and that
                    ' line is read.
                    TB.SelectionStart = locNextStart
                    BO.bind_vcursor()
                    line_act()
                    BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.LineDown
                End If
            End If
        End Sub

        Private Sub wholeText()
            del_marking()
            ' The content is fetched first and replaced by an empty string when the box is empty.
            Dim s As String = getContentInPrint()
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
                s = ""
            End If
            SetContentToSpeak(s)
            BO.bind_vcursor()
        End Sub

        Private Sub jump_start()
            del_marking()
            ' The caret is moved before the empty check, so an empty field also ends at 0.
            TB.SelectionStart = 0
            Dim s As String
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
                s = ""
            Else
                ' The position label is spoken at once via SpeechOut, and the whole content
                ' follows through SetContentToSpeak.
                FormReader.SpeechOut(Strings.TextboxControl.Sp_BegOfField & ":")
                s = getContentInPrint()
            End If
            SetContentToSpeak(s)
            BO.bind_vcursor()
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Begin
        End Sub

        Private Sub jump_end()
            del_marking()
            ' Places the caret after the last character; this is the position line_right and
            ' char_right treat as the end.
            TB.SelectionStart = TB.Text.Length
            Dim s As String
            If TB.Text.Length = 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_emptyField
                s = ""
            Else
                FormReader.SpeechOut(Strings.TextboxControl.Sp_EndOfField & ":")
                s = getContentInPrint()
            End If
            SetContentToSpeak(s)
            BO.bind_vcursor()
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.End
        End Sub

        Protected Sub del_marking()
            ' Collapses the selection while keeping its start, so navigation never carries a
            ' marked block along.
            TB.SelectionLength = 0
        End Sub

        Private Sub PasteFromClipboard()
            ' A read-only box ignores the paste entirely, with no message.
            If TB.ReadOnly Then
                Exit Sub
            End If

            Dim text, head, tail As String
            Dim BCodeObject As BrailleCoding.BrailleCodeObject = Nothing
            Dim insertBinding As Boolean = False

            Try
                ' Decides which text to insert, whether to splice through ProntoTextBox
                ' (insertBinding) or TB, and whether a braille code object must be applied
                ' afterwards.
                If ProntoTextBox IsNot Nothing Then
                    'we expect enhanced source
                    text = Pronto.Tools.Clipboard.GetBraille(BCodeObject)
                    ' With no code object, or one in print context, the clipboard text is spliced
                    ' through ProntoTextBox and no code is applied.
                    If BCodeObject Is Nothing OrElse _
                        BCodeObject.Context = BrailleCoding.enContext.print _
                    Then
                        'clipboard has no enhanced data ... use normal
                        insertBinding = True
                        BCodeObject = Nothing
                    ElseIf _
                        TB.Text.Length = 0 OrElse _
                        TB.SelectionLength = TB.Text.Length _
                    Then
                        ' An empty box or a fully selected box is replaced through TB, and
                        ' BCodeObject is kept so its code is applied afterwards.
                        insertBinding = False
                    ElseIf BCodeObject Is ProntoTextBox.CurrentBrailleCodeObject Then
                        ' Data in the box's current code needs no conversion and is pasted as
                        ' plain text through TB.
                        insertBinding = False
                        BCodeObject = Nothing 'not neccessary
                    Else
                        insertBinding = True
                        ' Data in a different code is fetched again as Unicode text and spliced
                        ' through ProntoTextBox without applying its code.
                        text = Pronto.Tools.Clipboard.GetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT)
                        BCodeObject = Nothing
                    End If
                Else
                    'we expect normal text; use normal code and retain normal binding
                    insertBinding = False
                    ' For a plain text box the clipboard is read only as Unicode text.
                    text = Pronto.Tools.Clipboard.GetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT)
                End If

                If insertBinding Then
                    'we wish to retain markup
                    'no restore selection despite of restoring copy
                    With ProntoTextBox
                        ' Splices the clipboard text over the selection. For example, text
                        ' "abcdef" with selection start 2 and length 2, pasting "XY", gives head
                        ' "ab", tail "ef" and result "abXYef".
                        head = .Text.Substring(0, .SelectionStart)
                        tail = .Text.Substring(.SelectionStart + .SelectionLength)
                        .Text = head & text & tail
                        ' Conversational style puts the caret after the pasted text (4 in the
                        ' example); otherwise the pasted text stays selected (start 2, length 2).
                        If Config.UI_Style = Config.enUI_Style.conversational Then
                            .SelectionStart = head.Length + text.Length
                            .SelectionLength = 0
                        Else
                            .SelectionStart = head.Length
                            .SelectionLength = text.Length
                        End If
                    End With
                Else
                    'just paste normal text and background text attributes will be adjusted automatically
                    With TB
                        ' Same splice and caret rules as above, applied through TB.
                        head = .Text.Substring(0, .SelectionStart)
                        tail = .Text.Substring(.SelectionStart + .SelectionLength)
                        .Text = head & text & tail
                        If Config.UI_Style = Config.enUI_Style.conversational Then
                            .SelectionStart = head.Length + text.Length
                            .SelectionLength = 0
                        Else
                            .SelectionStart = head.Length
                            .SelectionLength = text.Length
                        End If
                    End With
                End If

                ' Only the empty or fully selected branch gets here with a non-Nothing code
                ' object; it is applied to the current selection.
                If BCodeObject IsNot Nothing AndAlso ProntoTextBox IsNot Nothing Then
                    ProntoTextBox.SetSelectedBrailleCode(BCodeObject, False)
                End If

                ' Any exception in the Try skips modified(), the cursor binding and the
                ' announcement, and it leaves no message.
                modified()
                BO.bind_vcursor()
                MessageToSpeak = Strings.RichtextboxControl.Sp_BlockInserted
            Catch ex As Exception
            End Try

        End Sub


        Private Sub CopyToClipboard()
            Try
                ' The whole text is copied, not the selection: as plain Unicode for a plain box or
                ' print context, and otherwise together with the current braille code object.
                If _
                    ProntoTextBox Is Nothing OrElse _
                    ProntoTextBox.CultureID.Context = BrailleCoding.enContext.print _
                Then
                    Pronto.Tools.Clipboard.SetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT, TB.Text)
                Else
                    Pronto.Tools.Clipboard.SetBraille(TB.Text, ProntoTextBox.CurrentBrailleCodeObject)
                End If
                MessageToSpeak = Strings.RichtextboxControl.Sp_BlockCopied
            Catch ex As Exception
            End Try
        End Sub

        Partial Protected Class myBrlOutIfc
            Inherits Braille.clsBrlOutIfc
            ''' <summary>
            ''' Label text shown before the content on the first braille line; its length offsets
            ''' the braille cursor there.
            ''' </summary>
            Public Label As String = ""
            Private ReadOnly TB As System.Windows.Forms.TextBox
            Private ReadOnly ProntoTextBox As Controls.TextBox
            ''' <summary>
            ''' Line index of the caret as of the last bind_vcursor call, used to notice line
            ''' changes.
            ''' </summary>
            Friend brl_cursor_line As Integer = 0

            ''' <summary>
            ''' Line helper for the same text box; it supplies line numbers, starts, lengths,
            ''' columns and line text.
            ''' </summary>
            Friend TB_Text As clsTB_Text
            Friend showBrailleBusy As Boolean = False
            Friend flag_retainCursorOnGotFocus As Boolean = False


            Public Sub New(ByVal TextBox As System.Windows.Forms.TextBox)
                Me.brl_cursor = 0
                brl_cursor_line = 0
                TB = TextBox
                ' ProntoTextBox stays Nothing for a plain Windows Forms text box.
                If TypeOf TextBox Is Controls.TextBox Then
                    ProntoTextBox = CType(TextBox, Controls.TextBox)
                Else
                    ProntoTextBox = Nothing
                End If
                TB_Text = New clsTB_Text(TextBox)
            End Sub

            Public Overrides Sub ResetCursor()
                MyBase.ResetCursor()
                brl_cursor_line = 0
                ' Moves the caret to 0 while keeping the current selection length.
                TB.Select(0, TB.SelectionLength)
            End Sub

            Public Sub bind_vcursor()
                If Not TB Is Nothing Then
                    If Not TB.Multiline Then
                        ' On a single line the braille cursor is the label length plus the caret;
                        ' for example, a 6-character label and caret 3 give 9.
                        Me.brl_cursor = Label.Length + TB.SelectionStart
                        brl_cursor_line = 0
                    Else
                        Dim old_line As Integer = brl_cursor_line
                        brl_cursor_line = TB_Text.LineNum(TB.SelectionStart)
                        Me.brl_cursor = TB_Text.Column(TB.SelectionStart)
                        If brl_cursor_line = 0 Then
                            brl_cursor += Label.Length
                        End If

                        ' Moving to another line calls ResetStartPos.
                        If brl_cursor_line <> old_line Then
                            'line of text has changed
                            ResetStartPos()
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' bind_vcursor_asynch does no binding itself; it only raises this flag.
            ''' </summary>
            Private flag_BindVcursorOnGetDots As Boolean = False
            Friend Sub bind_vcursor_asynch()
                flag_BindVcursorOnGetDots = True
            End Sub

            ''' <summary>
            ''' Inverse of bind_vcursor: converts the braille cursor back into a caret position.
            ''' </summary>
            Public Sub bind_textcursor()
                If Not TB.Multiline OrElse brl_cursor_line = 0 Then
                    Dim i As Integer = brl_cursor - Label.Length
                    ' A braille cursor on the label gives a negative offset, which is clamped to
                    ' 0; for example, label length 6 and brl_cursor 2 place the caret at 0.
                    If i < 0 Then i = 0
                    TB.SelectionStart = i
                Else
                    ' Lines after the first carry no label offset, so the caret is the line start
                    ' plus the braille column.
                    TB.SelectionStart = TB_Text.LineStart(brl_cursor_line) + brl_cursor
                End If
            End Sub
        End Class

    End Class
End Class

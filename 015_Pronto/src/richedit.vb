Friend Class RichEdit
    Implements IDisposable
    ' this class is a wrapper class for ricedit.dll. RichEdit.dll offers a rich
    ' text editprogrammable in C. Because of the difficulties using r4c.dll direct in VB,
    ' this class is added as a wrapper class to make RichEdit more easy to use

    Private Shared RE As clsRichEdIPC ' virtual COM to UTF32-COM dll

    ''' <summary>
    ''' Creates the shared RE once. Later calls keep the existing one.
    ''' </summary>
    Friend Shared Sub Init_IPC()
        ' used from PDOMIPC.RedirectFunctions
        If RE Is Nothing Then
            RE = New clsRichEdIPC()
        End If
    End Sub

    Public Shared Function SameProcess() As Boolean
        SameProcess = RE.SameProcess
    End Function

    ''' <summary>
    ''' One window of text copied from the control. pos is its start, and behind is the first
    ''' position after it.
    ''' </summary>
    Private Class clscache
        Public Const maxlength As Integer = 10000
        Public text As String = ""
        Public pos As Integer = 0
        Public Function behind() As Integer
            behind = pos + text.Length
        End Function
    End Class

    ' PrintBraille:
    WriteOnly Property Context() As Pronto.BrailleCoding.enContext
        Set(ByVal value As Pronto.BrailleCoding.enContext)
            If (value = BrailleCoding.enContext.braille OrElse Config.UI_Style = Config.enUI_Style.conversational) Then
                lineIsParagraph = True
            Else
                lineIsParagraph = False
            End If
        End Set
    End Property

    Private Disposed As Boolean = False ' klaar
    Private hRichWindow As IntPtr ' handle to the window, needed to call all functions in RichEdit.dll
    Private _length As Integer ' length of all text (characters) in the Richtext
    ''' <summary>
    ''' Line and page markers, kept sorted by position ascending by insert_markers and
    ''' delete_markers.
    ''' </summary>
    Private markers As List(Of clsMarker)

    Public Function markers_debugstring() As String
        markers_debugstring = ""

        For Each a As clsMarker In markers

            markers_debugstring &= "P: " & a.position.ToString & " T: " & a.type.ToString & ", "

        Next
    End Function

    Private cache As New clscache


    Private lineIsParagraph As Boolean


    Public ReadOnly Property TextLength() As Integer
        Get
            TextLength = _length
        End Get
    End Property

    ' this boolean is used to glob file, to see if the edit-session can be closed / reload
    ' if orig_state = false then file is already editted
    ' this property can be used to see if a file is editted since last load / save
    Public ReadOnly Property original_state() As Boolean
        Get
            original_state = orig_state
        End Get
    End Property
    Private _orig_state As Boolean

    Friend orig_state_tempfile As Boolean ' deprecated

    Private Property orig_state() As Boolean
        Get
            ' if _orig_state is on true, it means, no changes since last save / load
            orig_state = _orig_state
        End Get
        Set(ByVal value As Boolean)
            orig_state_tempfile = value
            _orig_state = value
            If Not _orig_state Then
                cache.text = ""
                RaiseEvent TextChanged()
            End If
        End Set
    End Property

    ' ReadOnlyFlag is used to flag the edit-options (insert, backspace, delete...)
    Public ReadOnlyFlag As Boolean

    Public Event TextChanged()

    ''' <summary>
    ''' RE must already exist, so Init_IPC has to run before any instance is made. With a zero
    ''' parent handle no window is created and hRichWindow stays zero.
    ''' </summary>
    Public Sub New(ByVal parent As Form, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
        Dim iHandle As IntPtr = parent.Handle
        Dim instance_cnt_before_init As Integer = RE.get_instance_cnt()
        RE.init()
        Dim instance_cnt_after_init As Integer = RE.get_instance_cnt()
        If Not iHandle.Equals(IntPtr.Zero) Then
            Me.hRichWindow = RE.CreateRichWindow(iHandle, left, top, width, height)
            ' Set some default settings
            Dim DefaultFontName As String
            Dim DefaultFontSize As Integer
            Dim CF_Flags As CFMT
            Dim CF_Mask As CFMT
            Dim CF_Size As Integer 'in tweetjes
            Dim CF_Offset As Integer = 0
            DefaultFontName = Editor.settings.DefaultFontName
            DefaultFontSize = Editor.settings.DefaultFontSize

            CF_Size = DefaultFontSize
            ' Other sizes are scaled by 20, so 10 gives 200.
            If CF_Size = 12 Then
                CF_Size = 241
            Else
                CF_Size = CF_Size * 20
            End If

            CF_Flags = CFMT.None
            CF_Mask = CFMT.FONT Or CFMT.SIZE
            Me.Set_CFMT(CF_Flags, CF_Mask, CF_Size, CF_Offset, DefaultFontName, SCF_AREA.SCF_DEFAULT)
        End If
        _length = 0
        markers = New List(Of clsMarker)
        _orig_state = True
        orig_state_tempfile = True
        ' init ReadOnlyflag
        Me.ReadOnlyFlag = False
        lineIsParagraph = (Config.UI_Style = Config.enUI_Style.conversational)

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Disposed is set first, so a second call does nothing. RE.terminate pairs with RE.init in the
    ''' constructor.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
        If Not Me.Disposed Then
            Me.Disposed = True
            If Disposing Then
            End If
            RE.DestroyRichWindow(hRichWindow)
            Dim instance_cnt_before_terminate As Integer = RE.get_instance_cnt()
            RE.terminate()
            Dim instance_cnt_after_terminate As Integer = RE.get_instance_cnt()
            hRichWindow = IntPtr.Zero
        End If
    End Sub

    Public Function Set_Limit_Text(ByVal Limit As Integer) As Integer
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If

        Set_Limit_Text = RE.set_limit_text(Me.hRichWindow, Limit)

    End Function

    ''' <summary>
    ''' Reads through a single cached window of text, since every uncached read moves the control's
    ''' selection. An out-of-range start or a non-positive length gives "", and a read past the end
    ''' is clipped. Any edit clears the cache through orig_state.
    ''' </summary>
    Public Function GetText(ByVal pos1 As Integer, ByVal length As Integer) As String

        Dim text As String = ""

        If pos1 < 0 Or pos1 >= TextLength Or length <= 0 Then
            GetText = ""
            Exit Function
        End If
        If pos1 + length > TextLength Then
            length = TextLength - pos1
        End If

        If cache.text.Length = 0 OrElse
            pos1 >= cache.pos + cache.text.Length OrElse
            pos1 + length <= cache.pos Then

            Dim fromp As Integer = pos1
            Dim cache_length As Integer = length

            ' Short reads fetch a padded window instead. For pos1 = 100 and length 10 it fetches
            ' 80..130 (20 before, 20 after) and returns the substring at offset 20.
            If cache_length < 50 Then

                fromp = fromp - 20 ' well we don't use getsel to often, because
                ' that's a little time-consuming

                If (fromp < 0) Then
                    fromp = 0
                End If

                cache_length = cache_length + (pos1 - fromp) + 20 ' add 20 extra characters
                If fromp + cache_length > TextLength Then
                    cache_length = TextLength - fromp
                End If

                cache.text = _GetText(fromp, cache_length)
                cache.pos = fromp

                text = cache.text.Substring(pos1 - cache.pos, length)
            Else
                text = _GetText(pos1, length)
                ' Longer reads replace the cache only up to maxlength characters. Larger blocks,
                ' such as those from init_markers, are returned without caching.
                If length <= clscache.maxlength Then
                    cache.text = text
                    cache.pos = pos1
                End If
            End If
        Else
            ' The request overlaps the cache, so only the missing part is fetched. With a cache
            ' over 100..150, a request for 140 with length 10 appends 150..160.
            If pos1 >= cache.pos AndAlso pos1 + length <= cache.pos + cache.text.Length Then
                ' nothing to do
            Else
                If pos1 < cache.pos Then
                    ' insert text at beginning of that cache.text
                    text = _GetText(pos1, cache.pos - pos1)
                    cache.text = text & cache.text
                    cache.pos = pos1
                End If
                If pos1 + length > cache.pos + cache.text.Length Then
                    ' add text at the end of that cache.text
                    text = _GetText(cache.pos + cache.text.Length, pos1 + length - cache.behind)
                    cache.text = cache.text & text
                End If
            End If

            If pos1 + length > cache.behind Then
                length = cache.behind - pos1
            End If

            text = cache.text.Substring(pos1 - cache.pos, length)

            ' The grown window has passed maxlength. It is dropped after this read, so the next
            ' request starts a new window.
            If cache.text.Length > clscache.maxlength Then
                cache.text = ""
            End If
        End If
        GetText = text
    End Function

    ''' <summary>
    ''' Reads text by selecting it in the control, so it moves the user's selection as a side
    ''' effect. The control may report a different selection, so the extra text is trimmed. A short
    ''' result is padded with spaces to exactly length characters.
    ''' </summary>
    Private Function _GetText(ByVal pos1 As Integer, ByVal length As Integer) As String
        ' get a string from the RichtextBox

        ' pos1 : startposition of string
        ' Length : length of string to get
        ' return: string returned.

        ' *****************************************************************
        If Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Allready disposed !")
        End If
        ' *****************************************************************
        If pos1 + length > _length Then
            length = _length - pos1
        End If
        Dim start_of_substring As Integer = pos1
        Dim end_of_substring As Integer = pos1 + length
        ' to check this, use setsel en getsel
        Dim actual_start_of_selection, actual_end_of_selection As Integer
        Me.SetSel(start_of_substring, end_of_substring) ' set selection
        Me.GetSel(actual_start_of_selection, actual_end_of_selection) ' are we sure, they are what we entered?

        Dim text As String = get_sel_text(actual_end_of_selection - actual_start_of_selection) ' get text
        ' remove not wanted text at begin
        If actual_start_of_selection < start_of_substring _
            AndAlso text.Length > start_of_substring - actual_start_of_selection Then
            text = text.Substring(start_of_substring - actual_start_of_selection)
        End If
        ' remove not wanted text at the end
        If actual_end_of_selection > end_of_substring _
            AndAlso text.Length > actual_end_of_selection - end_of_substring Then
            text = text.Substring(0, text.Length - (actual_end_of_selection - end_of_substring))
        End If
        If text.Length < length Then
            text = text.PadRight(length)
        End If
        Return text
    End Function

    Public Function Insert_Text(ByVal pos As Integer, ByVal Text As String) As RichEdError
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If

        If Me.ReadOnlyFlag Then
            ' not allowed to write in read-only mode
            Insert_Text = RichEdError.isReadOnly
        ElseIf Text.Length > 0 Then
            ' call setsel, to set cursor-position
            Me.SetSel(pos, pos)
            ' Markers are updated before the text goes in. _length is then adjusted by hand
            ' instead of being read back from the control.
            Me.insert_markers(pos, Text)
            RE.replace_sel_text(Me.hRichWindow, Text) ' insert text
            ' to aware that setsel can not be called previously we track
            ' the number of characters on another way
            _length = _length + Text.Length
            Me.orig_state = False
            Insert_Text = RichEdError.ok
        Else
            Insert_Text = RichEdError.unknown
        End If
    End Function

    ''' <summary>
    ''' Replaces up to Text.Length characters from pos; at the end of the text it only appends. For
    ''' pos 5, "abc" and a length of 6, one character is replaced and _length grows by 2.
    ''' </summary>
    Public Function Overwrite_Text(ByVal pos As Integer, ByVal Text As String) As RichEdError
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        If Me.ReadOnlyFlag Then
            ' not allowed to write in read-only mode
            Overwrite_Text = RichEdError.isReadOnly
        ElseIf Text.Length > 0 Then
            Dim to_pos As Integer
            ' call setsel, to set cursor-position
            to_pos = pos + Text.Length
            If to_pos > TextLength Then to_pos = TextLength
            If to_pos < pos Then to_pos = pos
            Me.SetSel(pos, to_pos)
            Me.delete_markers(pos, to_pos - pos)
            Me.insert_markers(pos, Text)
            RE.replace_sel_text(Me.hRichWindow, Text) ' insert text
            ' to aware that setsel can not be called previously we track
            ' the number of characters on another way
            _length = _length + (Text.Length - (to_pos - pos))
            Me.orig_state = False
            Overwrite_Text = RichEdError.ok
        Else
            Overwrite_Text = RichEdError.unknown
        End If
    End Function

    Public Sub BringToFront()
        ' this sub is used to create threading, by a function of the VB object, the VB object is brought to front
        ' after that, the dll will detect that it must be brought to front again
        ' this function is used in PEIPresentationcontrol, to bring a copy of the main application to front at begin
        ' this, to make it able to run different threadings in background at the same time as the main application
        RE.BringToFront(hRichWindow)
    End Sub

    ''' <summary>
    ''' Ends past the text are clamped to _length. Negative values are passed on unchanged.
    ''' </summary>
    Public Function SetSel(ByVal p1 As Integer, ByVal p2 As Integer) As Integer
        ' select a part of the text of the Richedit box
        '
        ' p1 is the start of the text to be selected
        ' p2 is the END of the text to be selected
        ' see also GetSel(all text text is selected)
        ' RETURNS !! p1 + p2 +1, if error

        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        If p1 > _length Then p1 = _length
        If p2 > _length Then p2 = _length
        SetSel = RE.Setsel(Me.hRichWindow, p1, p2)

    End Function

    Public Function GetSel(ByRef p1 As Integer, ByRef p2 As Integer) As Integer
        'get selected text from richtext

        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        GetSel = RE.Getsel(Me.hRichWindow, p1, p2)
    End Function

    Private Function get_sel_text(ByVal length As Integer) As String
        ' *************************************************************************
        If Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        ' *************************************************************************
        get_sel_text = RE.get_sel_text(Me.hRichWindow, length)
    End Function

    ''' <summary>
    ''' Markers of the replaced range are removed, then the new text's markers are added at the same
    ''' start. _length is read back from the control afterwards.
    ''' </summary>
    Public Function Replace_Sel_Text(ByVal Text As String) As RichEdError
        Dim p1 As Integer
        Dim p2 As Integer
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        If Me.ReadOnlyFlag Then
            Replace_Sel_Text = RichEdError.isReadOnly
            Exit Function
        End If
        Me.GetSel(p1, p2)
        Me.delete_markers(p1, p2 - p1)
        Me.insert_markers(p1, Text)
        RE.replace_sel_text(Me.hRichWindow, Text)
        _length = Me.Get_Text_Length
        Me.orig_state = False ' mark this file editted
        Replace_Sel_Text = RichEdError.ok
    End Function

    Public Sub copy_sel_text(ByVal BrlTranslator As Pronto.BrailleCoding.BrailleCodeObject)
        Dim p1, p2 As Integer
        Dim p3, p4 As Integer
        Dim text As String
        Dim braille_text As String

        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If

        If BrlTranslator Is Nothing OrElse BrlTranslator.Context = BrailleCoding.enContext.print Then
            Call Me.GetSel(p1, p2)
            text = Me.get_sel_text(p2 - p1)
            Tools.Clipboard.SetData(Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT, text)
        Else
            Call Me.GetSel(p3, p4)
            braille_text = Me.get_sel_text(p4 - p3)
            Tools.Clipboard.SetBraille(braille_text, BrlTranslator)
        End If

    End Sub

    ''' <summary>
    ''' Appends the selection to the clipboard instead of replacing it, as text or as braille
    ''' depending on the translator.
    ''' </summary>
    Public Sub append_sel_text(ByVal BrlTranslator As Pronto.BrailleCoding.BrailleCodeObject)
        Dim p1, p2 As Integer
        Dim p3, p4 As Integer
        Dim text As String
        Dim braille_text As String
        Dim existing_text As String
        Dim existing_BrlText As String

        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If

        If BrlTranslator Is Nothing OrElse BrlTranslator.Context = BrailleCoding.enContext.print Then
            Call Me.GetSel(p1, p2)
            text = Me.get_sel_text(p2 - p1)
            existing_text = Tools.Clipboard.GetData(Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT)
            Tools.Clipboard.SetData(Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT, existing_text & text)
        Else
            Call Me.GetSel(p3, p4)
            braille_text = Me.get_sel_text(p4 - p3)
            existing_BrlText = Tools.Clipboard.GetBraille(BrlTranslator)
            Tools.Clipboard.SetBraille(existing_BrlText & braille_text, BrlTranslator)
        End If

    End Sub

    Public Sub CopyToClipboard(ByVal p1 As Integer, ByVal p2 As Integer)
        ' *************************************************************************
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        ' *************************************************************************
        'Copy text to Clipboard
        ' p1 is the start of the text to be selected
        ' p2 is the END of the text to be selected
        ' RichEdit.Setsel(p1,p2) must be called first
        ' but usually, use RichEdit.Clipboard
        RE.Setsel(Me.hRichWindow, p1, p2)
        RE.copy_sel_text(Me.hRichWindow)
    End Sub

    ''' <summary>
    ''' In braille context the clipboard reports which translator its text was copied with. Print or
    ''' unknown text is contracted. Text from another code is decontracted and contracted only when
    ''' both sides allow it. Otherwise it is pasted unchanged.
    ''' </summary>
    Public Function paste_at_sel(ByVal BrlTranslator As Pronto.BrailleCoding.BrailleCodeObject) As RichEdError
        ' paste text from clipboard at the end of the text in the editor text
        Dim text As String
        Dim DestBraille As String
        Dim ClipboardTranslator As Pronto.BrailleCoding.BrailleCodeObject

        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If

        If Me.ReadOnlyFlag Then
            ' this should not occur, again check is done in edky
            paste_at_sel = RichEdError.isReadOnly
            Exit Function
        End If

        If BrlTranslator Is Nothing OrElse BrlTranslator.Context = BrailleCoding.enContext.print Then
            text = Tools.Clipboard.GetData(Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT)
            Me.Replace_Sel_Text(text)
        Else
            ClipboardTranslator = Nothing
            DestBraille = Tools.Clipboard.GetBraille(ClipboardTranslator)
            ' convert clipBoardTranslator to BrlTranlator is allowed
            If ClipboardTranslator Is Nothing OrElse ClipboardTranslator.Context = BrailleCoding.enContext.print Then
                DestBraille = BrlTranslator.Contract(DestBraille, False)
            ElseIf ClipboardTranslator.BrailleCodeName <> BrlTranslator.BrailleCodeName _
                AndAlso ClipboardTranslator.CanDecontract AndAlso BrlTranslator.CanContract Then
                DestBraille = BrlTranslator.Contract(ClipboardTranslator.Decontract(DestBraille), False)
            End If

            Me.Replace_Sel_Text(DestBraille)
        End If

        Me.orig_state = False ' mark this file editted
        paste_at_sel = RichEdError.ok
    End Function

    Public Function Find(ByVal Text As String, ByVal First As Integer, ByVal Last As Integer, ByVal Backwards As Boolean, ByVal Case_Sensitive As Boolean, ByVal Whole_Words As Boolean) As Integer
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        Find = RE.find(Me.hRichWindow, Text, First, Last, Backwards, Case_Sensitive, Whole_Words)
    End Function

    ''' <summary>
    ''' Repeats while the found position is a separator, so the result is a word character. Any
    ''' result at or before 0 returns 0, and any result at or past the end returns TextLength.
    ''' </summary>
    Public Function Find_Word_Start(ByVal Pos As Integer, ByVal Left As Boolean, ByVal Stop_At_Changes As Boolean) As Integer

        Dim pos2 As Integer
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        pos2 = Pos
        Do
            pos2 = RE.find_word_start(Me.hRichWindow, pos2, Left, Stop_At_Changes)
            If pos2 <= 0 Then Find_Word_Start = 0 : Exit Function
            If pos2 >= Me.TextLength Then Find_Word_Start = Me.TextLength : Exit Function
        Loop While Me.is_word_sep(pos2)
        Find_Word_Start = pos2

    End Function

    Public Function is_word_sep(ByVal pos As Integer) As Boolean
        ' returns true, if char at pos is a word-seperator (space, punctation)
        ' returns false, if pos points to character in word
        Dim word_break_chars() As Char = Strings.word_break_chars.ToCharArray
        Dim check_char As String
        ' A position at or past the end counts as a separator, which ends the loop in
        ' Find_Word_Start.
        If pos >= Me.TextLength Then Return True

        ' get character
        check_char = Me.GetText(pos, 1)

        ' check
        If check_char.IndexOfAny(word_break_chars) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Function Find_Sentence_Start(ByVal Pos As Integer, ByVal Left As Boolean, ByRef brlTrans As Pronto.BrailleCoding.BrailleCodeObject) As Integer
        ' this function is used to find a sentence start or sentence end
        ' if pos is a start / end, maybe to search happens going from that position (left=false, next sentence start) (left = true, previous sentence start)
        Dim fnIsSentenceEnd As BrailleCoding.BrailleCodeObject.fnIsSentenceEnd = Nothing
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        If brlTrans IsNot Nothing Then
            fnIsSentenceEnd = brlTrans.GetIsSentenceEndFunction
        End If
        ' With no translator, Nothing is passed in place of the sentence-end test.
        Find_Sentence_Start = RE.find_sentence_start(Me.hRichWindow, Pos, Left, fnIsSentenceEnd)
    End Function

    ''' <summary>
    ''' first is the character after the last line or page marker before Pos. last is the position
    ''' of the next marker, or TextLength.
    ''' </summary>
    Public Sub LineLimits(ByVal Pos As Integer, ByRef first As Integer, ByRef last As Integer)
        ' determine beginning and end of line containing corsor if cursor is at position Pos
        ' cursor position does not have to be on the line, the next line after the cursor is found
        Dim mrk As clsMarker
        Dim i, j As Integer
        Dim s As String
        Dim tcpos As Integer
        first = 0
        last = Me.TextLength
        For Each mrk In markers
            If mrk.type = enMarkerType.line Or mrk.type = enMarkerType.page Then
                If mrk.position < Pos Then
                    first = mrk.position + 1
                Else
                    last = mrk.position
                    Exit For
                End If
            End If
        Next
        ' Splits the hard line into soft lines of at most SoftLineBreakPosition characters,
        ' breaking after the last separator that fits. With a width of 40 the first soft line ends
        ' at or before i + 39. A word longer than the width is cut at the width.
        If EditorSettings.UseSoftLineBreaks Then
            tcpos = EditorSettings.SoftLineBreakPosition
            ' The extra space keeps s(last - first) in range when last is TextLength, because
            ' GetText clips there.
            s = Me.GetText(first, last - first + 1) & " "
            i = first
            Do While i <= last
                j = i + tcpos - 1 ' look for preferred position of last char in softline
                If j > last Then j = last
                Do While Not Me.IsWordSep(s(j - first))  ' search backward for word end
                    j -= 1
                    If j < i Then
                        ' word is too long to fit into line vx chrs including space
                        ' so just leave the line unbroken
                        j = i + tcpos - 1
                        If j > last Then j = last
                        Exit Do
                    End If
                Loop
                If Pos >= i And (Pos <= j Or j >= last) Then
                    ' this is the line containing pos
                    first = i
                    last = j
                    Exit Do
                End If
                i = j + 1
            Loop
        End If
    End Sub
    Private Function IsWordSep(c As Char) As Boolean
        IsWordSep = (word_break_chars().IndexOf(c) >= 0)
    End Function

    ''' <summary>
    ''' Page markers always bound a paragraph. With lineIsParagraph every line marker does too.
    ''' Otherwise only two adjacent line markers, an empty line, end a paragraph, and the second of
    ''' the pair is the boundary.
    ''' </summary>
    Public Sub ParagraphLimits(ByVal Pos As Integer, ByRef first As Integer, ByRef last As Integer)
        'Geeft grenzen van paragraaf waar de cursor in ligt terug 13-5-2002 (mrk.soort = 0) 18-10-07
        'Als er geen lege regel tussen zit, wordt in print tussen elke regel een lege zgn. virtuele regel ingevoegd
        Dim x As Integer
        Dim mrk As clsMarker
        Dim mrk_volgend As clsMarker
        first = 0
        last = Me.TextLength
        For x = 0 To markers.Count - 1
            mrk = markers(x)
            If mrk.type = enMarkerType.page Then
                If mrk.position < Pos Then
                    first = mrk.position + 1
                Else
                    last = mrk.position
                    Exit For
                End If
            ElseIf lineIsParagraph AndAlso mrk.type = enMarkerType.line Then
                If mrk.position < Pos Then
                    first = mrk.position + 1
                Else
                    last = mrk.position
                    Exit For
                End If
            ElseIf x + 1 < markers.Count Then
                mrk_volgend = markers(x + 1)
                If (mrk.type = enMarkerType.line) And (mrk_volgend.type = enMarkerType.line) Then
                    If mrk_volgend.position - mrk.position = 1 Then
                        If mrk_volgend.position < Pos Then
                            first = mrk_volgend.position + 1
                        Else
                            last = mrk_volgend.position
                            Exit For
                        End If
                        ' Skips the second marker of the empty-line pair, which has just been used
                        ' as the boundary.
                        x += 1
                    End If
                End If
            End If
        Next x

    End Sub

    Public Sub PageLimits(ByVal Pos As Integer, ByRef first As Integer, ByRef last As Integer)
        Dim mrk As clsMarker
        first = 0
        last = Me.TextLength
        For Each mrk In markers
            If mrk.type = enMarkerType.page Then
                If mrk.position < Pos Then
                    first = mrk.position + 1
                Else
                    last = mrk.position
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes a page holding one character or none as empty.
    ''' </summary>
    Public Function is_empty_page(ByVal pos As Integer) As Boolean
        ' returns true if page containing pos has no content
        Dim first, last As Integer
        Me.PageLimits(pos, first, last)
        If last - first <= 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A marker at or after pos ends the count, so a cursor on a line's own Cr still belongs to
    ''' that line. column is counted from 1 after the last marker before pos.
    ''' </summary>
    Public Sub GetPositionDetails(ByVal pos As Integer, ByRef page As Integer, ByRef line As Integer, ByRef column As Integer)
        ' find page, line and column for position pos
        ' beginning page and line offset are both 1
        Dim mrk As clsMarker
        Dim pos1 As Integer ' beginning of line / page
        page = 1
        line = 1
        column = 1
        If pos > Me.TextLength Then pos = Me.TextLength
        For Each mrk In markers
            If mrk.position >= pos Then Exit For
            If mrk.type = enMarkerType.page Then
                page += 1
                line = 1
                pos1 = mrk.position + 1
            ElseIf mrk.type = enMarkerType.line Then
                line += 1
                pos1 = mrk.position + 1
            End If
        Next
        column = pos - pos1 + 1
    End Sub

    Public Function GetPosition(ByVal page As Integer, ByVal line As Integer, ByVal column As Integer) As Integer
        ' find position for page, line and column
        ' beginning page and line offset are both 1
        Dim mrk As clsMarker
        Dim pos1 As Integer ' beginning of line / page
        Dim pos2 As Integer ' next line / page
        Dim pos3 As Integer ' end of this line (calculated from column)
        pos2 = -1
        pos1 = -1
        pos3 = Me.TextLength
        Dim page_now As Integer = 1
        Dim line_now As Integer = 1
        If page_now = page And line_now = line Then pos1 = 0
        For Each mrk In markers
            If mrk.type <> enMarkerType.line And mrk.type <> enMarkerType.page Then Continue For
            If mrk.type = enMarkerType.page Then
                page_now += 1
                line_now = 1
            ElseIf mrk.type = enMarkerType.line Then
                line_now += 1
            End If
            If page_now = page And line_now = line Then
                pos1 = mrk.position + 1
            End If
            If page_now > page Or (page_now = page And line_now > line) Then
                pos2 = mrk.position + 1
                Exit For
            End If
        Next
        If pos1 >= 0 Then
            pos3 = pos1 + column - 1
            If Not pos2 <= 0 AndAlso pos3 >= pos2 Then pos3 = pos2 - 1
            If pos3 > Me.TextLength Then pos3 = Me.TextLength
            GetPosition = pos3
        Else
            ' The requested line does not exist. This returns the position just before the first
            ' line past it, or TextLength.
            If pos2 > 0 Then
                GetPosition = pos2 - 1
            Else
                GetPosition = Me.TextLength
            End If
        End If
    End Function

    Public Function Set_CFMT(ByVal Effects As CFMT, ByVal Mask As CFMT, ByVal Size As Integer, ByVal Offset As Integer, ByVal Font As String, ByVal area As SCF_AREA) As Integer
        ' set character format of focused text

        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        Set_CFMT = RE.Set_CFMT(Me.hRichWindow, Effects, Mask, Size, Offset, Font, area)

    End Function

    ''' <summary>
    ''' ANSI, UTF-8 and big-endian files are written here from the text. Unicode and RTF are written
    ''' by the control.
    ''' </summary>
    Public Function Save_File(ByVal FName As String, ByVal filetype As clsEditorFileType, ByVal Selection As Boolean, ByVal parstring As String, Optional ByVal SaveToTempfile As Boolean = False) As Integer
        Dim erg As Integer = 0
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        If filetype.IsANSI() Then
            erg = save_file_manual(FName, System.Text.Encoding.Default)
        ElseIf filetype.IsUTF8() Then
            erg = save_file_manual(FName, System.Text.Encoding.UTF8)
        ElseIf filetype.IsUnicodeBigEndian() Then
            erg = save_file_manual(FName, System.Text.Encoding.BigEndianUnicode)
        Else
            If filetype.IsRTF Then
                Dim LoadSaveFlags As Integer = 2 'RTF
                erg = RE.save_file_ex(Me.hRichWindow, FName, LoadSaveFlags, Selection)
                If erg = 0 And parstring <> "" Then
                    insert_paramstring(FName, parstring)
                End If
            Else
                ' try to save in unicode, but add a BOM at the beginning of the file
                Dim LoadSaveFlags As Integer = 17
                Dim sel1 As Integer = 0
                Dim sel2 As Integer = 0
                If Selection Then RE.Getsel(hRichWindow, sel1, sel2)
                RE.Setsel(hRichWindow, sel1, sel1)
                RE.replace_sel_text(hRichWindow, ChrW(&HFEFF).ToString())
                If Selection Then RE.Setsel(hRichWindow, sel1, sel2 + 1)
                erg = RE.save_file_ex(Me.hRichWindow, FName, LoadSaveFlags, Selection)
                ' remove BOM
                RE.Setsel(hRichWindow, sel1, sel1 + 1)
                RE.replace_sel_text(hRichWindow, "")
            End If
        End If
        ' A temp-file save leaves orig_state alone, so the document still counts as edited.
        If SaveToTempfile Then
            orig_state_tempfile = True
        ElseIf erg = 0 Then
            orig_state = True
        End If
        Save_File = erg
    End Function

    ''' <summary>
    ''' Returns 0 on success and 1 if any step throws. Text is read in blocks of 10000 characters.
    ''' The control ends lines with Cr only, so each Cr is written as CrLf.
    ''' </summary>
    Private Function save_file_manual(ByVal filename As String, ByVal encoding As System.Text.Encoding) As Integer
        ' in ANSI, some characters cannot get saved. There in case of other character encodings use richedit.dll
        Dim erg As Integer = 1
        Dim f1 As IO.StreamWriter = Nothing
        Try
            f1 = New IO.StreamWriter(filename, False, encoding)
            Dim from As Integer = 0
            Dim num As Integer
            Dim text As String = ""
            Do While from < Me.TextLength
                num = 10000
                If from + num > Me.TextLength Then
                    num = Me.TextLength - from
                End If
                text = Me.GetText(from, num)
                text = text.Replace(vbCr, vbCrLf)

                f1.Write(text)
                from += num
            Loop
            erg = 0
        Catch ex As Exception

        End Try
        ' Also covers f1 still being Nothing when the writer could not be created.
        Try
            f1.Close()
        Catch ex As Exception
        End Try
        Return erg
    End Function

    ''' <summary>
    ''' Rebuilds the header as "{\rtf1" followed by an \info group holding parstring, then the rest
    ''' of the file after "\rtf1". Any error leaves the file as the control saved it.
    ''' </summary>
    Private Sub insert_paramstring(ByVal fname As String, ByVal parstring As String)
        'insert parameters in startup of RTF file
        'This is necessary because of a bug in the RTF saving function of the Richtext dll

        Dim i As Integer
        Dim f1 As IO.StreamReader = Nothing
        Dim f2 As IO.StreamWriter
        Dim s As String
        parstring = "{\doccomm{\PRONTO " & parstring & "}}{\doccomm PRONTO-file}"
        parstring = "{\info" & parstring & "}"

        Try
            f1 = New IO.StreamReader(fname, System.Text.Encoding.ASCII)
            s = f1.ReadToEnd
            f1.Close()

            i = s.IndexOf("\rtf1")
            If i > 0 Then
                f2 = New IO.StreamWriter(fname, False, System.Text.Encoding.ASCII)
                f2.Write("{\rtf1" & parstring)
                ' 5 is the length of "\rtf1".
                f2.Write(s.Substring(i + 5))
                f2.Close()
            End If
        Catch ex As Exception
            If Not f1 Is Nothing Then
                f1.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' UTF-8 and big-endian files are first converted to a little-endian UTF-16 temp file, which is
    ''' then read as Unicode plain text.
    ''' </summary>
    Public Function Read_File(ByVal FName As String, ByVal filetype As clsEditorFileType, ByVal Insert As Boolean, ByRef parstring As String) As Integer
        Dim erg As Integer = 0
        Dim tmpfname As String = ""
        Dim ISRtf As Boolean = filetype.IsRTF()
        Dim ISUnicode As Boolean = filetype.IsUnicode()
        Dim ISBigEndian As Boolean = filetype.IsUnicodeBigEndian()
        Dim ISUTF8 As Boolean = filetype.IsUTF8()

        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If

        Dim LoadSaveFlags As Integer
        If ISRtf Then
            LoadSaveFlags = 2 ' RTF file type
        Else
            LoadSaveFlags = 1 'Plaintext file type
            If ISUnicode Then
                LoadSaveFlags += 16
                If ISUTF8 Then
                    tmpfname = IO.Path.GetTempFileName
                    convert_UTF8(FName, tmpfname)
                ElseIf ISBigEndian Then
                    tmpfname = IO.Path.GetTempFileName
                    convert_BigEndian(FName, tmpfname)
                End If
            End If
        End If
        If tmpfname <> "" Then
            erg = RE.read_file_ex(Me.hRichWindow, tmpfname, LoadSaveFlags, Insert)
            Try
                IO.File.Delete(tmpfname)
            Catch ex As Exception
                ' may fail, doesn't matter: it is in temporary directory
            End Try
        Else
            erg = RE.read_file_ex(Me.hRichWindow, FName, LoadSaveFlags, Insert)
        End If
        ' The first character of a Unicode load is taken to be the BOM and removed. The temp files
        ' from convert_UTF8 and convert_BigEndian both start with one.
        If ISUnicode Then ' in this case, BOM is recognized and included in text
            RE.Setsel(hRichWindow, 0, 1)
            RE.replace_sel_text(hRichWindow, "")
        End If

        ' The control now holds new text, so the tracked length is read back and all markers are
        ' rebuilt from it.
        _length = Me.Get_Text_Length
        cache.text = ""
        Me.init_markers()

        ' A -16 result from an empty RTF document is taken as a successful load.
        If erg = -16 And _length = 0 And ISRtf Then erg = 0

        If ISRtf And erg = 0 Then
            ' my parstring is lost in the RTF-file
            get_paramstring(FName, parstring)
        End If

        If erg = 0 Then Me.orig_state = True

        Read_File = erg
    End Function

    ''' <summary>
    ''' Looks only at the first 1000 characters of the file. parstring stays "" if the marker group
    ''' is not found there.
    ''' </summary>
    Private Sub get_paramstring(ByVal fname As String, ByRef parstring As String)
        'get parameters from startup of RTF file
        'This is necessary because of a bug in the RTF saving function of the Richtext dll
        '*************************************************************************
        Dim ps As String ' string to be returned
        Dim s() As Char
        Dim r2 As Integer
        Dim i, j As Integer
        Dim stf As IO.StreamReader = Nothing
        ReDim s(1000)

        parstring = ""
        Try
            stf = New IO.StreamReader(fname, System.Text.Encoding.ASCII)
            r2 = stf.ReadBlock(s, 0, 1000)
            stf.Close()
        Catch ex As Exception
            If Not stf Is Nothing Then
                stf.Close()
            End If
            Exit Sub
        End Try

        ps = ""
        For i = 0 To r2 - 1
            ps &= s(i)
        Next i

        r2 = ps.IndexOf("{\info{\doccomm{\PRONTO ")
        If r2 > 0 Then
            j = ps.IndexOf("}", r2)
            ' 24 is the length of "{\info{\doccomm{\PRONTO ", the prefix written by
            ' insert_paramstring.
            If j > r2 + 24 Then
                parstring = ps.Substring(r2 + 24, j - r2 - 24)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Swaps every byte pair. A leading FE FF becomes FF FE, so the temp file keeps a little-endian
    ''' BOM.
    ''' </summary>
    Private Sub convert_BigEndian(ByVal SourceFile As String, ByVal DestFile As String)
        ' convert from BigEndian Unicode file to UCS 2 (WinCE-standard)
        Dim f1src As IO.FileStream = Nothing
        Dim rdr As IO.BinaryReader = Nothing
        Dim f1dst As IO.FileStream = Nothing
        Dim wrtr As IO.BinaryWriter = Nothing
        Try
            If IO.File.Exists(SourceFile) Then
                f1src = New IO.FileStream(SourceFile, IO.FileMode.Open, IO.FileAccess.Read)
                rdr = New IO.BinaryReader(f1src)
                If IO.File.Exists(DestFile) Then IO.File.Delete(DestFile)
                f1dst = New IO.FileStream(DestFile, IO.FileMode.Create, IO.FileAccess.Write)
                wrtr = New IO.BinaryWriter(f1dst)
                Dim b1, b2 As Byte
                Dim No As Long
                Do While No < f1src.Length
                    b1 = f1src.ReadByte()
                    b2 = f1src.ReadByte()
                    f1dst.WriteByte(b2)
                    f1dst.WriteByte(b1)
                    No += 2
                Loop
            End If
        Catch ex As Exception

        End Try
        If Not rdr Is Nothing Then rdr.Close()
        If Not f1src Is Nothing Then f1src.Close()
        If Not wrtr Is Nothing Then wrtr.Close()
        If Not f1dst Is Nothing Then f1dst.Close()
    End Sub

    Private Sub convert_UTF8(ByVal SourceFile As String, ByVal DestFile As String)
        ' convert from UTF-8 file to UCS 2 (WinCE-standard)
        Dim f1src As IO.FileStream = Nothing
        Dim rdr As IO.StreamReader = Nothing
        Dim f1dst As IO.FileStream = Nothing
        Dim wrtr As IO.StreamWriter = Nothing
        Try
            If IO.File.Exists(SourceFile) Then
                f1src = New IO.FileStream(SourceFile, IO.FileMode.Open, IO.FileAccess.Read)
                rdr = New IO.StreamReader(f1src, System.Text.Encoding.UTF8)
                If IO.File.Exists(DestFile) Then IO.File.Delete(DestFile)
                f1dst = New IO.FileStream(DestFile, IO.FileMode.Create, IO.FileAccess.Write)
                ' A StreamWriter with Encoding.Unicode writes a BOM first, which Read_File removes
                ' after loading. The UTF8 reader drops any BOM in the source.
                wrtr = New IO.StreamWriter(f1dst, System.Text.Encoding.Unicode)
                Dim c1 As Char
                Do While Not rdr.EndOfStream
                    c1 = ChrW(rdr.Read)
                    wrtr.Write(c1)
                Loop
            End If
        Catch ex As Exception

        End Try
        If Not rdr Is Nothing Then rdr.Close()
        If Not f1src Is Nothing Then f1src.Close()
        If Not wrtr Is Nothing Then wrtr.Close()
        If Not f1dst Is Nothing Then f1dst.Close()
    End Sub

    Public Function GetFreeRamKB() As Integer
        GetFreeRamKB = RE.GetFreeRamKB
    End Function

    Private Function Get_Text_Length() As Integer
        If Me.Disposed Then
            Throw New ObjectDisposedException("RichEdit", "Already disposed !")
        End If
        Get_Text_Length = RE.get_text_length(Me.hRichWindow)
    End Function

    ''' <summary>
    ''' Rebuilds the marker list from the whole text in blocks of 100000 characters. It stops after
    ''' a short block or at TextLength.
    ''' </summary>
    Private Sub init_markers()
        ' markers are initialised after text is read from file
        ' This also speeds up save_file speed, because currently save begins to store am marker then saves a part of
        ' the text, until the marker reached, than stores the marker, begins to store the next part until the next marker etc...
        ' This, by the way, explains, that the RICHED32.dll is so slow
        Dim start As Integer = 0
        Dim block As Integer = 100000
        Dim text As String
        markers.Clear()
        Do
            text = Me.GetText(start, block)
            Me.insert_markers(start, text)
            start += block
        Loop While text.Length = block And start < Me.TextLength
    End Sub

    ''' <summary>
    ''' Keeps markers sorted by position, and the loop below depends on that order. It walks back
    ''' from the end and shifts every marker at or after pos1 by the inserted length. It stops at
    ''' the first marker before pos1, so j ends as the insertion index. New markers found in the
    ''' text are then inserted at j in ascending order.
    ''' </summary>
    Private Sub insert_markers(ByVal pos1 As Integer, ByRef text As String)
        ' insert markers
        ' update position of existing markers after this text
        '*************************************************************************
        If text.Length = 0 Then Exit Sub
        ' make a list of al markerpositions in text.
        Dim i As Integer ' position in text text
        Dim makers_chars() As Char = {ControlChars.FormFeed, ControlChars.Cr, ControlChars.VerticalTab}
        Dim j As Integer ' position in markers
        Dim mrk As clsMarker
        ' update position of markers after the insertion
        For j = markers.Count To 1 Step -1
            mrk = markers(j - 1)
            If pos1 <= mrk.position Then
                mrk.position += text.Length
            Else
                Exit For
            End If
        Next
        i = 0
        Do
            ' A marker's position is the index of its control character. FormFeed makes a page
            ' marker; Cr and VerticalTab make line markers. Inserting "ab" & vbCr at 10 adds a
            ' line marker at 12.
            i = text.IndexOfAny(makers_chars, i)
            If i < 0 Then Exit Do
            Select Case text(i)
                Case ControlChars.FormFeed
                    ' the form feed char. (\f)
                    markers.Insert(j, New clsMarker(pos1 + i, enMarkerType.page, 0))
                    j += 1
                Case ControlChars.Cr, ControlChars.VerticalTab
                    ' carriage return
                    markers.Insert(j, New clsMarker(pos1 + i, enMarkerType.line, 0))
                    j += 1
            End Select
            i += 1
        Loop While i < text.Length
    End Sub

    ''' <summary>
    ''' Removes markers inside [pos1, pos1 + length) and shifts later ones back by length. Running
    ''' from the end keeps RemoveAt from skipping entries.
    ''' </summary>
    Private Sub delete_markers(ByVal pos1 As Integer, ByVal length As Integer)
        ' delete all markers in string to be deleted. and updates the position of all markers after the deleted part.
        '*************************************************************************
        Dim i As Integer
        Dim mrk As clsMarker
        If length = 0 Then Exit Sub
        For i = markers.Count - 1 To 0 Step -1
            mrk = markers(i)
            If mrk.position >= pos1 + length Then
                'The marker is positioned after the imaginary replaced text
                mrk.position -= length
            ElseIf mrk.position >= pos1 Then
                'The marker is positioned in the imaginary replaced text
                markers.RemoveAt(i)
            End If
        Next
    End Sub

End Class

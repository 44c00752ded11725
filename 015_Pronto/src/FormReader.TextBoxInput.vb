' Turns braille-device keys, PS/2 keys and ordinary key presses into navigation, deletion and
' character insertion on a Windows Forms text box shown in braille and speech. GotDeviceKeyInfo
' and GotPS2Key map commands to editing helpers; most helpers first adjust the writing culture of
' the wrapped Pronto text box, and handled commands end with GotInfo. The braille output object BO
' keeps a virtual cursor, and bind_vcursor must follow any change to the real selection. Speech is
' staged in MessageToSpeak and through SetContentToSpeak; SayOnSpeech speaks both and then clears
' them. ShowOnBrl builds the braille label from read-only or editable template settings.
Imports Pronto.Speech
Imports Pronto.Braille
Imports Pronto.BrailleCoding
Imports Pronto.ControlsSettings
Imports Pronto.BrailleCodingSettings
Imports Pronto.Controls

Partial Public Class FormReader

    Partial Friend Class clsTextBoxControl
        Inherits clsControl

        ''' <summary>
        ''' The key handlers skip SaveColumnForLineJumps only after line up and line down, so a run
        ''' of vertical moves keeps the column saved by the last other command.
        ''' </summary>
        Private ColumnForLineJumps As Integer = 0

        ''' <summary>
        ''' Does nothing without a Pronto text box or on a read-only box.
        ''' ProntoTextBox.SetWritingCulture always receives False and NormalContext here;
        ''' brailleKbdEntry only decides whether a braille code warning is spoken. Callers pass
        ''' clearsSelection True before deleting or inserting and False before plain navigation.
        ''' </summary>
        Private Sub setWritingCulture(ByVal brailleKbdEntry As Boolean, ByVal clearsSelection As Boolean)
            If ProntoTextBox Is Nothing OrElse TB.ReadOnly Then Exit Sub
            ProntoTextBox.SetWritingCulture(False, clearsSelection, enBrailleContext.NormalContext)
            ' True marks the warning check as happening during editing; the warning is spoken only
            ' when a code object comes back.
            If brailleKbdEntry AndAlso Not (GiveBrailleCodeWarning(True) Is Nothing) Then
                speakBrailleCodeWarning()
            End If
        End Sub

        ''' <summary>
        ''' Called at the start of GotDeviceKeyInfo, before any command is matched or any character
        ''' is read from the keys. When the box's input width is not six dots, the key info is left
        ''' as it is.
        ''' </summary>
        Private Sub setInputWidth(ByVal ie As Pronto.Keyboard.clsDeviceKeys)
            If ProntoTextBox Is Nothing Then Exit Sub
            If ProntoTextBox.InputDotWidth = Pronto.BrailleCoding.enDotWidths.Dots6 Then
                ie.Set6DotInput()
            End If
        End Sub

        ''' <summary>
        ''' Creates the braille code popup on first use and reuses it afterwards. Nothing happens
        ''' without a Pronto text box or when that box forbids code changes. The FormReader's
        ''' reset-blocked flag is set before the popup is shown, and brailleCultureResetBlocked
        ''' reports it.
        ''' </summary>
        Private Sub reviewBrlCuID()
            If ProntoTextBox Is Nothing OrElse Not ProntoTextBox.AllowBrailleCodeChanges Then Exit Sub
            If brailleCodeDialog Is Nothing Then
                brailleCodeDialog = New BrailleCodePopUp()
            End If
            Me.FormReader.brailleCodeResetBlocked = True
            brailleCodeDialog.Show(ProntoTextBox)
        End Sub


        ''' <summary>
        ''' Returns False when there is no owning FormReader.
        ''' </summary>
        Friend ReadOnly Property brailleCultureResetBlocked() As Boolean
            Get
                If Me.FormReader Is Nothing Then
                    Return False
                Else
                    Return Me.FormReader.brailleCodeResetBlocked
                End If
            End Get
        End Property

        Private Sub resetBrailleCodeDialog()
        End Sub

        ''' <summary>
        ''' BO is always created for the box. For a Pronto Controls.TextBox the two objects are
        ''' linked both ways through formReaderTextBox. For a plain Windows Forms text box
        ''' ProntoTextBox stays Nothing, and every Pronto-specific step in this class (braille
        ''' codes, reading voices, decontraction) is skipped.
        ''' </summary>
        Friend Sub New(ByVal TextBox As System.Windows.Forms.TextBox)
            MyBase.New()
            Me.TB = TextBox
            Me.BO = New myBrlOutIfc(TB)
            If TypeOf TB Is Controls.TextBox Then
                ProntoTextBox = CType(TextBox, Controls.TextBox)
                ProntoTextBox.formReaderTextBox = Me
            Else
                ProntoTextBox = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Asks BO whether the braille window for this device can still move right.
        ''' </summary>
        Public Function CanScrollRight(ByVal BrlDev As Braille.clsBrlOutDev) As Boolean
            Return BO.TestJumpWindowRight(BrlDev)
        End Function

        ''' <summary>
        ''' Whether the selection is shown as markers on the braille display; the value is stored
        ''' only in BO.
        ''' </summary>
        Public Property ShowSelectionAsMarking() As Boolean
            Get
                Return BO.markers_visible
            End Get
            Set(ByVal Value As Boolean)
                BO.markers_visible = Value
            End Set
        End Property

        ''' <summary>
        ''' Only KeyDown and KeyPress are attached here. RemoveHandlers detaches these two and also
        ''' the focus, text-changed and click handlers.
        ''' </summary>
        Friend Overrides Sub Init()
            MyBase.Init()
            AddHandler CType(C, System.Windows.Forms.TextBox).KeyDown, AddressOf Me.MyKeyDown
            AddHandler CType(C, System.Windows.Forms.TextBox).KeyPress, AddressOf Me.MyKeyPress
        End Sub

        Friend Sub RemoveHandlers()
            RemoveHandler CType(C, System.Windows.Forms.TextBox).KeyDown, AddressOf Me.MyKeyDown
            RemoveHandler CType(C, System.Windows.Forms.TextBox).KeyPress, AddressOf Me.MyKeyPress
            RemoveHandler C.GotFocus, AddressOf Me.MyGotFocus
            RemoveHandler C.LostFocus, AddressOf Me.MyLostFocus
            RemoveHandler C.TextChanged, AddressOf Me.MyTextChanged
            RemoveHandler C.Click, AddressOf Me.MyClick
        End Sub

        ''' <summary>
        ''' Clears the staged speech so that nothing left over from an earlier command is spoken on
        ''' focus. Unless BO is told to keep the cursor, the whole text is selected and BO's cursor
        ''' is reset. The FormReader is then asked to raise its description event.
        ''' </summary>
        Protected Overrides Sub GotFocus()
            MessageToSpeak = ""
            SetContentToSpeak("", Nothing, -1, Nothing)
            If Not TB Is Nothing Then
                If Not BO.flag_retainCursorOnGotFocus Then
                    TB.SelectAll()
                End If
            End If
            resetBrailleCodeDialog()
            If Not BO.flag_retainCursorOnGotFocus Then 'if "False" we must set BO.set_vcursor() before BO.bind_vcursor()
                BO.ResetCursor() 'this will set vcursor=cursor
            End If
            Me.FormReader.RaiseEvent_ON_NeedDescription()
        End Sub

        ''' <summary>
        ''' consumed starts True and is set to False when no branch matches. LastCmd defaults to
        ''' NavigateCommon, and the editing branches switch it to Input. Keys left unconsumed on an
        ''' editable box can still be typed as characters in the block after the command chain.
        ''' </summary>
        Friend Overrides Sub GotDeviceKeyInfo(ByVal ie As Pronto.Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            Dim key As String = ie.DeviceKeyString
            consumed = True
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateCommon
            Dim IsLineJump As Boolean = False
            With Pronto.Keyboard.Commands
                setInputWidth(ie)
                ' With speed input in conversational style, a key string longer than "B0" that
                ' starts with "B0" skips command matching. For example "B01" stays unconsumed
                ' here, then sI becomes True below, so the character and a trailing space are
                ' inserted.
                If Config.UI_Style = Config.enUI_Style.conversational AndAlso
                    Pronto.Keyboard.settings.SpeedInput AndAlso key <> "B0" AndAlso key.StartsWith("B0") Then
                    consumed = False
                ElseIf ie.IsCommand(.Char_Current) Then
                    setWritingCulture(True, False)
                    char_act(2)
                ElseIf ie.IsCommand(.Char_Prev) Then
                    setWritingCulture(True, False)
                    char_left()
                ElseIf ie.IsCommand(.Char_Next) Then
                    setWritingCulture(True, False)
                    char_right()
                ElseIf ie.IsCommand(.Word_Current) Then
                    setWritingCulture(True, False)
                    word_act()
                ElseIf ie.IsCommand(.Word_Prev) Then
                    setWritingCulture(True, False)
                    word_left()
                ElseIf ie.IsCommand(.Word_Next) Then
                    setWritingCulture(True, False)
                    word_right()
                ElseIf ie.IsCommand(.TextBox_LinePrev) And TB.Multiline Then
                    setWritingCulture(True, False)
                    IsLineJump = True 'SaveColumnForLineJumps is not to set the jump-column in this case
                    line_up()
                ElseIf ie.IsCommand(.TextBox_LineNext) And TB.Multiline Then
                    setWritingCulture(True, False)
                    IsLineJump = True 'SaveColumnForLineJumps is not to set the jump-column in this case
                    line_down()
                ElseIf ie.IsCommand(.TextBox_LineLeft) And TB.Multiline Then
                    setWritingCulture(True, False)
                    line_left()
                ElseIf ie.IsCommand(.TextBox_LineRight) And TB.Multiline Then
                    setWritingCulture(True, False)
                    line_right()
                ElseIf ie.IsCommand(.TextBox_BeginningOfText) Then
                    ' Start and end jumps do not change the writing culture.
                    jump_start()
                ElseIf ie.IsCommand(.TextBox_EndOfText) Then
                    jump_end()
                ElseIf ie.IsCommand(.SpeakWholeText) Then
                    wholeText()
                ElseIf ie.IsCommand(.Del_CharPrev) Then
                    setWritingCulture(True, True)
                    del_char_left()
                ElseIf ie.IsCommand(.Del_CharCurrent) Then
                    setWritingCulture(True, True)
                    del_char_act()
                ElseIf ie.IsCommand(.Del_WordLeft) Then
                    setWritingCulture(True, True)
                    del_word_left()
                ElseIf ie.IsCommand(.Del_WordRight) Then
                    setWritingCulture(True, True)
                    del_word_right()
                ElseIf ie.IsCommand(.Del_WordCurrent) Then
                    setWritingCulture(True, True)
                    del_word_act()
                ElseIf ie.IsCommand(.Del_MarkedBlock) Then
                    setWritingCulture(True, True)
                    If Not del_marked_block() Then del_char_act() 'delete "selectionlength" chars if there is a selection
                ElseIf ie.IsCommand(.TextBox_DelToBeginning) Then
                    ' Selects from index 0 up to the caret, stages that text and the deleted
                    ' message, then removes it. With "hello world" and the caret at 5, "hello" is
                    ' spoken and " world" remains with the caret at 0. The content is staged
                    ' before deleting because the selection is empty afterwards. On a read-only
                    ' box nothing changes, but the key still counts as consumed.
                    If Not TB.ReadOnly Then
                        setWritingCulture(True, True)
                        Dim selL As Integer = TB.SelectionStart
                        TB.SelectionStart = 0
                        TB.SelectionLength = selL
                        SetContentToSpeak(getSelectedTextInPrint(), Nothing, -1, Nothing)
                        MessageToSpeak = Strings.TextboxControl.Sp_deleted
                        TB.SelectedText = ""
                        BO.bind_vcursor()
                        modified()
                    End If
                ElseIf ie.IsCommand(.Scoll_Right) Then
                    ' The selection is saved, the marking cleared and the braille window moved.
                    ' The old selection length comes back only if the move left the caret where it
                    ' was; otherwise the selection collapses to the caret.
                    Dim selStart As Integer = TB.SelectionStart
                    Dim selLength As Integer = TB.SelectionLength
                    del_marking()
                    BO.JumpWindowRight_TB(ie.get_PDkeys().BrlDev)
                    If TB.SelectionStart = selStart Then
                        TB.SelectionLength = selLength
                    Else
                        TB.SelectionLength = 0
                    End If
                ElseIf ie.IsCommand(.Scoll_Left) Then
                    Dim selStart As Integer = TB.SelectionStart
                    Dim selLength As Integer = TB.SelectionLength
                    del_marking()
                    BO.JumpWindowLeft_TB(ie.get_PDkeys().BrlDev)
                    If TB.SelectionStart = selStart Then
                        TB.SelectionLength = selLength
                    Else
                        TB.SelectionLength = 0
                    End If
                ElseIf ie.IsCommand(.CopyToClipboard) Then
                    CopyToClipboard()
                ElseIf ie.IsCommand(.PasteFromClipboard) Then
                    setWritingCulture(True, True)
                    PasteFromClipboard()
                ElseIf ie.IsCommand(.BackSpace) OrElse (ie.IsCommand(.BackSpace_B7) And Pronto.Keyboard.settings.B7_IsBackspace) Then
                    setWritingCulture(True, True)
                    del_char_left()
                ElseIf (TB.Multiline AndAlso (ie.IsCommand(.CarriageReturn) OrElse (ie.IsCommand(.CarriageReturn_B8) And Pronto.Keyboard.settings.B8_IsCarriageReturn))) Then
                    setWritingCulture(False, True)
                    insert_char(ChrW(13))
                    insert_char(ChrW(10))
                    BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
                    BO.bind_vcursor()
                ElseIf key = "B8" Then
                    If Config.UI_Style = Config.enUI_Style.conversational OrElse Not Pronto.Keyboard.settings.B8_IsCarriageReturn Then consumed = False 'in conversational style b8 usually finishes dialogs and editings
                ElseIf key = "P1" Then
                    'move crsr to pos
                    Dim absPos As Integer
                    setWritingCulture(True, False)
                    del_marking()
                    ' AbsPosition turns the first pressed routing key into a text index. -1 sends
                    ' the caret to the start and -2 to the end, as the branches below show.
                    absPos = BO.AbsPosition(ie.get_PDkeys().BrlDev, ie.Positionkeys()(0))
                    If absPos = -1 Then 'pos outside crsr
                        TB.SelectionStart = 0
                    ElseIf absPos = -2 Then
                        TB.SelectionStart = TB.Text.Length
                    Else
                        TB.SelectionStart = absPos
                    End If
                    BO.bind_vcursor()
                    char_act(0)
                    GotInfo()
                ElseIf ie.IsCommand(.RoutingButtonDelete) Then
                    ' Only a non-negative routing position moves the caret and deletes. For -1 or
                    ' -2 nothing happens, but the key still counts as consumed.
                    If Not TB.ReadOnly Then 'because delete after jump to vcursor-pos is "unrobust".
                        'move crsr to pos and delete
                        Dim positionAbs As Integer
                        setWritingCulture(True, False)
                        del_marking()
                        positionAbs = BO.AbsPosition(ie.get_PDkeys().BrlDev, ie.Positionkeys()(0))
                        If positionAbs >= 0 Then 'otherwise pos outside crsr
                            TB.SelectionStart = positionAbs
                            del_char_act(True)
                        End If
                    End If
                ElseIf ie.IsCommand(.Review_BrlCode) AndAlso ProntoTextBox IsNot Nothing Then
                    reviewBrlCuID()
                Else
                    consumed = False
                End If
                ' Fallback typing for keys that no command consumed, on editable boxes only. Key
                ' "B0" alone, or B9/B90 in conversational style, types a space. directInput also
                ' covers chords made of finger keys only. In braille context the key's Unicode
                ' braille cell is inserted. Otherwise the character is translated with the box's
                ' current braille code, or with Nothing when there is no Pronto box. Speed input
                ' adds a space after the character.
                If Not consumed And Not TB.ReadOnly Then
                    Dim CharCoord As Boolean = key = "B0"
                    If Config.UI_Style = Config.enUI_Style.conversational AndAlso ((key = "B9") Or (key = "B90")) Then 'alternative for B0 in conversational style
                        key = "B0"
                        CharCoord = True
                    End If
                    Dim directInput As Boolean = ie.finger_keys_only() OrElse CharCoord
                    Dim sI As Boolean = Pronto.Keyboard.settings.SpeedInput AndAlso Not CharCoord AndAlso key.StartsWith("B0")
                    If directInput OrElse sI Then
                        setWritingCulture(True, True)
                        BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
                        Dim ch As Char
                        If CharCoord Then
                            ch = " "c
                        ElseIf IsBrailleContext() Then
                            ch = ie.unicode_brl_char
                        Else
                            ch = ie.brl_char(If(ProntoTextBox Is Nothing, Nothing, ProntoTextBox.CurrentBrailleCodeObject))
                        End If
                        insert_char(ch)
                        If sI Then insert_char(" "c)
                        BO.bind_vcursor()
                        consumed = True
                    End If
                End If
            End With
            ' Runs for every key except vertical line moves, including keys that end unconsumed.
            If Not IsLineJump Then SaveColumnForLineJumps()
            If consumed Then GotInfo()
        End Sub

        ''' <summary>
        ''' Already handled events are ignored. Only make codes are matched against commands; a
        ''' break code skips matching and the column save. Commands that match call GotInfo. Other
        ''' printable keys are forwarded to the Windows control to be typed natively, after the
        ''' writing culture is set. Printable means a non-zero character that is not Escape, Enter,
        ''' Backspace or Tab, with Alt and Control both down or both up.
        ''' </summary>
        Friend Overrides Sub GotPS2Key(ByVal e As Pronto.Keyboard.clsPS2Keys)
            If e.Handled Then Exit Sub
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateCommon
            Dim IsLineJump As Boolean = False
            If e.IsMakeCode Then
                e.Handled = True

                With Pronto.Keyboard.Commands
                    If e.IsCommand(.Char_Prev) Then
                        setWritingCulture(False, False)
                        char_left()
                    ElseIf e.IsCommand(.Char_Next) Then
                        setWritingCulture(False, False)
                        char_right()
                    ElseIf e.IsCommand(.Word_Prev) Then
                        setWritingCulture(False, False)
                        word_left()
                    ElseIf e.IsCommand(.Word_Next) Then
                        setWritingCulture(False, False)
                        word_right()
                    ElseIf e.IsCommand(.TextBox_LinePrev) And TB.Multiline Then
                        setWritingCulture(False, False)
                        IsLineJump = True 'SaveColumnForLineJumps is not to set the jump-column in this case
                        line_up()
                    ElseIf e.IsCommand(.TextBox_LineNext) And TB.Multiline Then
                        setWritingCulture(False, False)
                        IsLineJump = True 'SaveColumnForLineJumps is not to set the jump-column in this case
                        line_down()
                    ElseIf e.IsCommand(.TextBox_BeginningOfText) Then
                        jump_start()
                    ElseIf e.IsCommand(.TextBox_EndOfText) Then
                        jump_end()
                    ElseIf e.IsCommand(.BackSpace) Then
                        setWritingCulture(False, True)
                        del_char_left()
                    ElseIf e.IsCommand(.Delete) Then
                        setWritingCulture(False, True)
                        If Not del_marked_block() Then del_char_act() 'delete "selectionlength" chars if there is a selection
                    ElseIf e.IsCommand(.CopyToClipboard) Then
                        CopyToClipboard()
                    ElseIf e.IsCommand(.PasteFromClipboard) Then
                        setWritingCulture(False, True)
                        PasteFromClipboard()
                    ElseIf e.IsCommand(.CarriageReturn) And TB.Multiline Then
                        setWritingCulture(False, True)
                        insert_char(ChrW(13))
                        insert_char(ChrW(10))
                        BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
                        BO.bind_vcursor()
                    Else
                        e.Handled = False
                    End If
                End With
                If Not IsLineJump Then SaveColumnForLineJumps()
            End If
            If e.Handled Then
                GotInfo()
            ElseIf e.Character <> ChrW(0) And e.KeyCode <> Keys.Escape And e.KeyCode <> Keys.Enter And e.KeyCode <> Keys.Back And e.KeyCode <> Keys.Tab And e.Alt = e.Control Then
                setWritingCulture(False, True)
                e.ForwardToWinControl = True
                e.Handled = True
            End If
        End Sub

        ''' <summary>
        ''' KeyPressEventArgs has no Shift state, so the preceding KeyDown arguments are kept for
        ''' MyKeyPress to read.
        ''' </summary>
        Public Sub MyKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            LastKeyEventArgs = e
        End Sub

        ''' <summary>
        ''' The typed character goes through insert_char, so writing culture and keyboard echo
        ''' apply. Handled = True stops the text box from inserting it a second time. The virtual
        ''' cursor and jump column are then updated for the new caret.
        ''' </summary>
        Public Sub MyKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
            Keyboard.clsPS2Keys.CheckCapslockStatus(e.KeyChar, LastKeyEventArgs.Shift)
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
            insert_char(e.KeyChar)
            BO.bind_vcursor()
            SaveColumnForLineJumps()
            e.Handled = True
            GotInfo()
        End Sub

        ''' <summary>
        ''' Returns the code object to warn about, or Nothing for no warning; the result is always
        ''' Nothing when the G0Warning setting is off. It looks up the general default writing code
        ''' for the current culture's LCID. Without a Pronto text box, a warning comes only when
        ''' that default is a braille-context code, and the specific default for BrlCuID is
        ''' returned. With a Pronto text box, the decision is left to that box, using the editing
        ''' flag and the general default.
        ''' </summary>
        Private Function GiveBrailleCodeWarning(ByVal onEditing As Boolean) As BrailleCodeObject
            If Not DefaultBrailleCodes.settings.G0Warning Then Return Nothing
            Dim g As BrailleCodeObject = BrailleServices.FindGeneralDefault(enBraillePurposes.forWriting, BrlCuID.LCID)
            If ProntoTextBox Is Nothing Then
                If g IsNot Nothing AndAlso g.Context = enContext.braille Then
                    Return BrailleServices.FindSpecificDefault(enBraillePurposes.forAnything, enTranslationDirection.dontCare, BrlCuID)
                Else
                    Return Nothing
                End If
            Else
                Return ProntoTextBox.GiveTechnicalBrailleWarning(onEditing, g)
            End If
        End Function


        ''' <summary>
        ''' Works in two modes. When focus arrives or the form is activated, it stages the full
        ''' announcement: optional help sound, content, empty-field notice, label and template. When
        ''' neither is true, it only masks staged content for hidden passwords. Both modes then
        ''' speak through MySpeechOut. A warning may follow on focus, and both staged values are
        ''' cleared at the end so the next call starts empty.
        ''' </summary>
        Friend Overrides Sub SayOnSpeech(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)
            Dim SK As String
            Dim LabLCID As Integer
            Dim ContentReadingVoice As Boolean = False
            If Not ProntoTextBox Is Nothing Then ContentReadingVoice = ProntoTextBox.UseReadingVoiceForContent
            SK = ""
            Dim LabReadingVoice As Boolean = False
            LabLCID = 0
            Dim GotFocusOrActivated As Boolean = ControlGotFocus Or FormHasBeenActivated
            If GotFocusOrActivated Then
                If Not LocData Is Nothing AndAlso LocData.wave <> "" Then
                    Audio.play_wav_or_mp3(Strings.Pathes.Help & "\" & LocData.wave)
                End If
                If TB.PasswordChar <> ChrW(0) And Not Password.Settings.SpeakPassword Then
                    ' For a hidden password only the mask is spoken, with the same length as the
                    ' text after LFfilter. For example "abc" with mask '*' is spoken as "***".
                    SetContentToSpeak(New String(TB.PasswordChar, LFfilter(TB.Text).Length), Nothing, -1, Nothing)
                Else
                    SetContentToSpeak(getContentInPrint(), Nothing, -1, Nothing)
                End If
                If Not ProntoTextBox Is Nothing AndAlso ContentToSpeak = "" AndAlso ProntoTextBox.SayIfEmpty Then
                    SetContentToSpeak(Strings.TextboxControl.Sp_emptyField, ParserControl.Normal, -1, Nothing)
                End If
                Dim SST As String
                If TB.ReadOnly Then
                    ' Read-only and editable boxes use separate long speech templates.
                    SST = GetSpeechTemplate(TBReadonly_Settings.current.Speech_Long_Items, Accelerator)
                Else
                    SST = GetSpeechTemplate(TB_Settings.current.Speech_Long_Items, Accelerator)
                End If
                If LocData Is Nothing Then
                    ' The & is removed because in Windows Forms it only marks the access key
                    ' letter.
                    SK = SPCDescription.Replace("&", "")
                Else
                    SK = LocData.speech
                End If
                If Not ProntoTextBox Is Nothing Then
                    LabReadingVoice = ProntoTextBox.UseReadingVoiceForLabel
                    LabLCID = ProntoTextBox.LabelLCID
                End If
                MessageToSpeak = PrepareSpeechOut(SST, SK, LabReadingVoice, Accelerator, "")
            Else
                ' For hidden passwords during editing, the staged content is replaced by the mask
                ' character, so a typed or deleted character is never spoken. Field boundary
                ' messages leave the staged content as it is.
                If TB.PasswordChar <> ChrW(0) And Not Password.Settings.SpeakPassword Then
                    If MessageToSpeak <> Strings.TextboxControl.Sp_EndOfField AndAlso MessageToSpeak <> Strings.TextboxControl.Sp_BegOfField Then
                        If MessageToSpeak = Strings.TextboxControl.Sp_deleted Then
                            spell(TB.PasswordChar)
                        ElseIf ContentToSpeak <> "" Then
                            spell(TB.PasswordChar)
                        End If
                    End If
                End If
            End If

            MySpeechOut(MessageToSpeak, SK, LabReadingVoice, LabLCID, _
                      ContentToSpeak, ContentSpellIndex, ContentBrlCuID, ContentVerbosity, ContentReadingVoice)

            ' On focus the warning is checked in non-editing mode (False) and spoken after a
            ' half-second pause, so it follows the main announcement; read-only boxes never get
            ' it.
            If GotFocusOrActivated AndAlso Not TB.ReadOnly AndAlso Not (GiveBrailleCodeWarning(False) Is Nothing) Then
                Audio.pause(500)
                speakBrailleCodeWarning()
            End If

            If GotFocusOrActivated Then AutoHelp(LocData)
            SetContentToSpeak("", Nothing, -1, Nothing)
            MessageToSpeak = ""
        End Sub

        ''' <summary>
        ''' Read-only boxes use their own braille template and item list and hide the braille
        ''' cursor. With a Pronto text box, the culture is reset only for a focus-change message,
        ''' and the reading culture is applied unless input is in progress. The label built by
        ''' PrepareBrailleOut from the item list, localized label and line-feed-filtered text is
        ''' stored in BO.Label, and then the display is refreshed.
        ''' </summary>
        Friend Overrides Sub ShowOnBrl(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)
            Dim TBO As System.Windows.Forms.TextBox = CType(C, System.Windows.Forms.TextBox)
            Dim LabBrl As String
            If LocData Is Nothing Then LabBrl = BRLDescription Else LabBrl = LocData.braille
            Dim BrailleTemplate As String
            Dim BrailleItemList As List(Of StandardDialogs.SelectAndSortItems.PresentationItem)
            If TBO.ReadOnly Then
                BrailleTemplate = TBReadonly_Settings.current.Braille_Template
                BrailleItemList = TBReadonly_Settings.current.BrailleItems
                BO.cursor_visible = False
            Else
                BrailleTemplate = TB_Settings.current.Braille_Template
                BrailleItemList = TB_Settings.current.BrailleItems
                BO.cursor_visible = True
            End If
            If Not ProntoTextBox Is Nothing Then
                If IsFocusedElementMessage Then 'only in case of focus-change
                    ProntoTextBox.CultureReset()
                End If
                If Not ProntoTextBox.InputInProgress Then
                    ProntoTextBox.SetReadingCulture()
                End If
            End If
            ' The code indicator item is renamed to _AUX1_ in both the template string and the
            ' item list, so the two stay in step.
            BrailleTemplate = BrailleTemplate.Replace("_CODEINDICATOR_", "_AUX1_")
            ReplaceItemName(BrailleItemList, "_CODEINDICATOR_", "_AUX1_")
            Dim LabByLabel As String = Nothing 'No usage of label
            Dim LabReadingVoice As Boolean = False
            Dim LabLCID As Integer = 0
            If Not ProntoTextBox Is Nothing Then
                LabReadingVoice = ProntoTextBox.UseReadingVoiceForLabel
                LabLCID = ProntoTextBox.LabelLCID
            End If
            BO.Label = PrepareBrailleOut(BrailleItemList, LabBrl, LabReadingVoice, LabLCID, "", LabByLabel, "", "", "", 0, 0, LFfilter(TBO.Text), BO, False)
            BO.updateBrl(False)
        End Sub

        ''' <summary>
        ''' Copies the localized braille label text into the associated label; without an associated
        ''' label nothing changes.
        ''' </summary>
        Friend Overrides Sub UpdateLocalisation()
            If AssociatedLabel Is Nothing Then
            Else
                AssociatedLabel.Text = LocData.braille
            End If
        End Sub

        ''' <summary>
        ''' The retain flag makes the next GotFocus keep the current selection and cursor instead of
        ''' selecting all text. The virtual cursor is rebound asynchronously.
        ''' </summary>
        Friend Overrides Sub MasterSwitchComputerBrailleChanged()
            If Not ProntoTextBox Is Nothing Then
                ProntoTextBox.MasterSwitchComputerBrailleChanged()
            End If
            BO.flag_retainCursorOnGotFocus = True
            BO.bind_vcursor_asynch()
        End Sub

        ''' <summary>
        ''' Replaces the current selection with the character, so typing over selected text replaces
        ''' it. Returns False on a read-only box or when the Pronto box rejects the character's
        ''' writing culture. Unicode braille characters use normal context, and all other characters
        ''' use computer braille context. When the whole text is selected in braille context, as
        ''' after focus selects everything, checkBrailleOptions decides the string to insert. The
        ''' staged speech is then cleared and set again according to the keyboard echo setting.
        ''' </summary>
        Private Function insert_char(ByVal c As Char) As Boolean
            If TB.ReadOnly Then Return False
            Dim ch As String
            If Not ProntoTextBox Is Nothing Then
                Dim ctx As enBrailleContext
                If BrailleServices.isBrailleUnicode(c) Then
                    ctx = enBrailleContext.NormalContext
                Else
                    ctx = enBrailleContext.ComputerBrailleContext
                End If
                If Not ProntoTextBox.SetWritingCulture(False, True, ctx, c) Then Return False
            End If
            If Not ProntoTextBox Is Nothing AndAlso
                IsBrailleContext() AndAlso
                TB.SelectionStart = 0 AndAlso
                TB.SelectionLength = TB.Text.Length Then
                ch = ProntoTextBox.checkBrailleOptions(c)
            Else
                ch = c
            End If
            TB.SelectedText = ch
            modified()
            SetContentToSpeak("", Nothing, -1, Nothing)
            MessageToSpeak = ""
            Dim echoChar As Boolean
            Dim echoUnderCursorSpellText As Boolean
            ' off echoes nothing, charact echoes the character, word echoes the finished word on a
            ' space, and w_and_char does both. Any other value leaves both flags False.
            Select Case Keyboard.settings.KeyboardEcho
                Case clsRichEdit_SR.enKbdEcho.off
                    echoChar = False
                    echoUnderCursorSpellText = False
                Case clsRichEdit_SR.enKbdEcho.charact
                    echoChar = True
                    echoUnderCursorSpellText = False
                Case clsRichEdit_SR.enKbdEcho.word
                    echoChar = False
                    echoUnderCursorSpellText = True
                Case clsRichEdit_SR.enKbdEcho.w_and_char
                    echoChar = True
                    echoUnderCursorSpellText = True
            End Select
            ' When a space is typed with word echo on, the word just finished is spoken
            ' instead of the space. SelectionStart > 1 requires at least one character before the
            ' space. TrimEnd drops the space from the spoken word.
            If echoUnderCursorSpellText AndAlso c = " "c AndAlso TB.SelectionStart > 1 Then
                Dim w As String = Strings.get_word(TB.Text, TB.SelectionStart - 1).TrimEnd
                If Not ProntoTextBox Is Nothing Then w = ProntoTextBox.Decontract(w)
                SetContentToSpeak(w, ParserControl.Words, -1, Nothing)
            ElseIf echoChar Then
                ' Offset -1 points back at the character just inserted, because the caret now sits
                ' after it.
                setUnderCursorSpellText(0, -1)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Level 2 uses expanded spelling, and every other level uses plain spelling. The spell
        ''' index is 0, and no braille culture is passed.
        ''' </summary>
        Private Sub spell(ByVal ch As String, Optional ByVal level As Integer = 0)
            Dim verbosity As ParserControl
            'level=0: spell-function is activated, level=1: reading word to word, level=2: identic to first case, but using corresponding localized item (expand-item)
            If level = 2 Then
                verbosity = ParserControl.SpellExpanded
            Else
                verbosity = ParserControl.Spell
            End If
            SetContentToSpeak(ch, verbosity, 0, Nothing)
        End Sub

        ''' <summary>
        ''' Spells the word around the caret shifted by offset, with the spell index counted inside
        ''' the word. From the formula, wL is the word's start offset returned by get_word. For
        ''' example, with a word starting at 10, caret 13 and offset -1, p is 2, the word's third
        ''' character. When that character is the LF of a line break, p moves back onto the CR.
        ''' BrlCuID is passed so the spelling follows the current braille code.
        ''' </summary>
        Private Sub setUnderCursorSpellText(Optional ByVal level As Integer = 0, Optional ByVal offset As Integer = 0)
            With TB
                Dim wL As Integer
                Dim w As String = Strings.get_word(.Text, .SelectionStart + offset, wL, 0)
                Dim p As Integer = .SelectionStart - wL + offset
                If (p > 0) AndAlso (w.Chars(p) = ChrW(10)) Then p -= 1 'CR marker is removed
                Dim verbosity As ParserControl
                If level = 2 Then
                    verbosity = ParserControl.SpellExpanded
                Else
                    verbosity = ParserControl.Spell
                End If
                SetContentToSpeak(w, verbosity, p, BrlCuID)
            End With
        End Sub

        ''' <summary>
        ''' LastCmd becomes Input even on a read-only box. At the start of the field nothing is
        ''' deleted, the boundary message is staged, and True is still returned. A CR LF pair is
        ''' deleted as one unit. In "ab" CR LF "c" with the caret at 4, index 3 holds LF, so the
        ''' selection widens to start 2 with length 2. The character is spelled before removal
        ''' because afterwards it is gone. Any exception returns False, and no deleted message is
        ''' staged.
        ''' </summary>
        Private Function del_char_left() As Boolean
            BO.LastCmd = Braille.clsBrlOutIfc.enLastCmd.Input
            If TB.ReadOnly Then Return False
            If TB.SelectionStart <= 0 Then
                MessageToSpeak = Strings.TextboxControl.Sp_BegOfField
            Else
                Try
                    TB.SelectionStart -= 1
                    TB.SelectionLength = 1
                    If TB.SelectionStart > 0 AndAlso TB.Text.Chars(TB.SelectionStart) = ChrW(10) Then
                        TB.SelectionStart -= 1
                        TB.SelectionLength = 2
                    End If
                    setUnderCursorSpellText() 'the deleted character (respectively its marker) is to be read
                    TB.SelectedText = ""
                    modified()
                    BO.bind_vcursor()
                Catch ex As Exception
                    Return False
                End Try
                MessageToSpeak = Strings.TextboxControl.Sp_deleted
            End If
            Return True
        End Function

    End Class

End Class

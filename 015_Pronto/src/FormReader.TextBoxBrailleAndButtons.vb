' Drives braille display output and key handling for text box, button, check box and list box
' controls of the reader form. For text boxes, a nested braille output class takes one line from a
' line cache (clsTB_Text), masks it when a password character is set, converts it for the display,
' puts the label in front on the first line, and then works out the cursor offset and cursor mode.
' Its window-jump methods move across pages and lines and then rebind the text caret. Button,
' check box and list box control states each own a braille output object (BO); they reset it on
' Init and GotFocus, fill it in ShowOnBrl and scroll it on scroll keys. Device keys come in
' through GotDeviceKeyInfo and keyboard keys through GotPS2Key, which skips events already
' handled, and handled commands end with GotInfo.
Option Explicit On
Option Strict On
Imports System.Collections.Generic


Imports Pronto.ExtensionMethods
Imports Pronto.Controls
Imports Pronto.BrailleCoding
Imports Pronto.Braille
Imports Pronto.Lenses
Imports Pronto.Peaks
Imports Pronto.SharedData
Imports Pronto.Tools
Imports Pronto.EditManagement


Partial Class FormReader

    Partial Friend Class clsTextBoxControl
        Inherits clsControl

#Region "Braille output interface"

        Partial Protected Class myBrlOutIfc
            Inherits Braille.clsBrlOutIfc

            ''' <summary>
            ''' Builds the dots for the text-box line at brl_cursor_line and leaves simple_text and
            ''' StartPos set, so the base GetDots can cut out the window. It then replaces the
            ''' cursor position and cursor mode the base class produced with values based on the
            ''' text box caret (SelectionStart). Cursor offsets are counted from the window start,
            ''' so a caret outside the shown window gives a value below 0 or beyond the cell count.
            ''' </summary>
            Public Overrides Function GetDots(ByVal BrlDev As clsBrlOutDev, ByRef NewCursorPos As Integer, _
                            ByRef NewCursorMode As clsBrlOutDev.enCursorMode, _
                            ByRef MarkerStart As Integer, ByRef MarkerLength As Integer) As Byte()

                ' Cleared on every render, so the flag only matters for focus events that come
                ' before the next GetDots call.
                flag_retainCursorOnGotFocus = False
                ' The virtual cursor is bound at most once per request: the flag is cleared
                ' straight after bind_vcursor, so later renders skip it until some other code sets
                ' the flag again.
                If flag_BindVcursorOnGetDots Then
                    bind_vcursor()
                    flag_BindVcursorOnGetDots = False
                End If

                Dim line_in As String, line_out As String, dots As Byte()
                ' For a single-line box LineText returns the whole text whatever the line number;
                ' for a line past the last one it returns "".
                line_in = TB_Text.LineText(brl_cursor_line)
                Dim flag_lastLine As Integer

                'Filter linefeed
                'after last line in mutiline box a LF is inserted which is removed here.
                line_out = FormReader.LFfilter(line_in, flag_lastLine)

                Dim Pos As Integer, cnt As Integer
                'Is box masking input?
                If (TB.PasswordChar <> vbNullChar) And Not Password.Settings.ShowPassword Then
                    ' Masking keeps the length: a 5-character line becomes 5 copies of
                    ' PasswordChar, so caret offsets computed below still match the real text.
                    ' This only happens while the ShowPassword setting is off.
                    cnt = line_out.Length
                    line_out = ""
                    For i = 1 To cnt
                        line_out += TB.PasswordChar
                    Next
                End If

                ' Plain WinForms text boxes go through the generic Unicode preparation; Pronto
                ' text boxes use their own TextForBrlDisplay conversion.
                If ProntoTextBox Is Nothing Then
                    line_out = BrailleCoding.BrailleServices.PrepareUnicodeForBrailleDisplay(line_out, False, 0)
                Else
                    line_out = ProntoTextBox.TextForBrlDisplay(line_out)
                End If

                If brl_cursor_line = 0 Then
                    Me.simple_text = Label & line_out
                Else
                    Me.simple_text = line_out
                End If

                ' With ShowWholeWords the text is reformatted for the device cell count before the
                ' base class cuts it into windows.
                If ProntoTextBox IsNot Nothing AndAlso ProntoTextBox.ShowWholeWords Then
                    Me.simple_text = Braille.FormatNoWordWrap(Me.simple_text, BrlDev.CellCnt)
                End If

                ' Jumping mode snaps the window start to the largest multiple of CellCnt that does
                ' not pass brl_cursor. Example: 40 cells and brl_cursor 95: Pos goes 0, 40, 80 and
                ' stops because 120 > 95, so the window starts at 80.
                If Braille.BrailleSettings.JumpingMode Then
                    Pos = 0
                    Do While Pos + BrlDev.CellCnt <= Me.brl_cursor
                        Pos += BrlDev.CellCnt
                    Loop
                    StartPos(BrlDev.BrlDevNum) = Pos
                End If

                ' The base class produces the dots from simple_text and StartPos; the cursor
                ' outputs it fills in are overwritten below.
                dots = MyBase.GetDots(BrlDev, NewCursorPos, NewCursorMode, MarkerStart, MarkerLength)

                If Me.showBrailleBusy Then
                    ' While busy, the caret is ignored and the reported position is only the
                    ' negated window start.
                    NewCursorPos = -StartPos(BrlDev.BrlDevNum)
                Else

                    If Not TB.Multiline Then
                        ' Single-line: offset in the shown string is label length plus caret
                        ' index, minus window start. Example: label 6, SelectionStart 50, StartPos
                        ' 40 gives 16.
                        NewCursorPos = Label.Length + TB.SelectionStart - StartPos(BrlDev.BrlDevNum)
                    Else
                        NewCursorPos = TB.SelectionStart - TB_Text.LineStart(brl_cursor_line) - StartPos(BrlDev.BrlDevNum)
                        If brl_cursor_line = 0 Then NewCursorPos += Label.Length
                    End If
                End If

                If Me.showBrailleBusy Then
                    NewCursorMode = clsBrlOutDev.enCursorMode.brailleBusy
                Else
                    If Me.cursor_visible Then
                        ' Conversational style tests CultureID, and a print context (or a plain
                        ' text box) gives input_grade2, otherwise edit. Other styles test
                        ' WritingCulture with the opposite mapping: print context gives edit,
                        ' otherwise input_grade2.
                        If Config.UI_Style = Config.enUI_Style.conversational Then
                            If ProntoTextBox Is Nothing OrElse ProntoTextBox.CultureID.Context = BrailleCoding.enContext.print Then
                                NewCursorMode = clsBrlOutDev.enCursorMode.input_grade2
                            Else
                                NewCursorMode = clsBrlOutDev.enCursorMode.edit
                            End If
                        Else
                            If ProntoTextBox Is Nothing OrElse ProntoTextBox.WritingCulture.Context = BrailleCoding.enContext.print Then
                                NewCursorMode = clsBrlOutDev.enCursorMode.edit
                            Else
                                NewCursorMode = clsBrlOutDev.enCursorMode.input_grade2
                            End If
                        End If
                    Else
                        NewCursorMode = clsBrlOutDev.enCursorMode.invisible
                    End If

                End If

                Return dots
            End Function

            ''' <summary>
            ''' Single-line boxes use the base window jump and then move the text caret to follow.
            ''' Multi-line boxes first probe whether the current line has another window to the
            ''' right; if it does they use the base jump, and if not they move the caret to the
            ''' start of the next line.
            ''' </summary>
            Public Sub JumpWindowRight_TB(ByVal BrlDev As clsBrlOutDev)
                'Treat TextBox and MultilineTextBox different

                If Not TB.Multiline Then
                    'TextBox (single line):
                    Me.JumpWindowRight(BrlDev, TB.ReadOnly)
                    bind_textcursor()

                Else
                    'TextBox (multi line):
                    'flag: jump to next page in current line or to start of next line:
                    Dim JumpToNxtLine As Boolean = False
                    ' A True result here means the base jump can still move within the current
                    ' line, so JumpToNxtLine set to True below leads to the base window jump, not
                    ' to a line change.
                    If Me.TestJumpWindowRight(BrlDev) Then
                        '...to next page:
                        JumpToNxtLine = True
                    Else
                        ' LineStart returns -1 past the last line, which sends control to the base
                        ' window jump instead of a line change.
                        Dim pos As Integer = TB_Text.LineStart(Me.brl_cursor_line + 1)
                        If pos >= 0 Then
                            'jump to next line
                            Me.brl_cursor_line += 1
                            Me.brl_cursor = 0
                            ' Putting the caret on the first character of the new line and
                            ' resetting the window start makes the next GetDots show that line
                            ' from column 0 with the cursor at offset 0.
                            TB.SelectionStart = pos
                            Me.ResetStartPos()
                            Me.LastCmd = clsBrlOutIfc.enLastCmd.WindowRight
                        Else
                            JumpToNxtLine = True
                        End If
                    End If
                    If JumpToNxtLine Then
                        Me.JumpWindowRight(BrlDev, TB.ReadOnly)
                        bind_textcursor()
                    End If

                End If
            End Sub

            Public Sub JumpWindowLeft_TB(ByVal BrlDev As clsBrlOutDev)
                'Treat TextBox and MultilineTextBox different

                If Not TB.Multiline Then
                    'TextBox (single line):
                    Me.JumpWindowLeft(BrlDev)
                    bind_textcursor()

                Else
                    'TextBox (multi line):
                    If StartPos(BrlDev.BrlDevNum) > 0 Or Me.brl_cursor_line = 0 Then
                        '...jump to previous page in current line or to start of current line:
                        Me.brl_cursor = StartPos(BrlDev.BrlDevNum) - BrlDev.CellCnt
                        If Me.brl_cursor <= 0 Then
                            Me.brl_cursor = 0
                            Me.LastCmd = clsBrlOutIfc.enLastCmd.Begin
                        Else
                            Me.LastCmd = clsBrlOutIfc.enLastCmd.WindowLeft
                        End If
                    Else
                        'jump to last page in previous line:
                        Me.brl_cursor_line -= 1
                        Dim l As Integer = TB_Text.LineLength(Me.brl_cursor_line)
                        If Me.brl_cursor_line = 0 Then l += Label.Length
                        Me.brl_cursor = 0
                        Do While Me.brl_cursor + BrlDev.CellCnt < l
                            Me.brl_cursor += BrlDev.CellCnt
                        Loop
                        Me.LastCmd = clsBrlOutIfc.enLastCmd.WindowLeft
                    End If

                    ' Runs after either branch, so the text caret follows the braille window.
                    bind_textcursor()
                End If
            End Sub

            ''' <summary>
            ''' Dry run of the right jump: it calls JumpWindowRight with True as the second argument
            ''' and then restores brl_cursor and LastCmd, so the caller only gets the answer.
            ''' </summary>
            Public Function TestJumpWindowRight(ByVal BrlDev As clsBrlOutDev) As Boolean
                'test if JumpWindowRight will allow the next window
                Dim t1 As Integer = Me.brl_cursor
                Dim c1 As Braille.clsBrlOutIfc.enLastCmd = Me.LastCmd
                Dim res As Boolean = Me.JumpWindowRight(BrlDev, True)
                Me.brl_cursor = t1
                Me.LastCmd = c1
                Return res
            End Function

            Public Function AbsPosition(Brldev As Braille.clsBrlOutDev, RoutingPosition As Integer) As Integer
                Dim Tpos As Integer = -1
                Tpos = TB_Text.LineStart(Me.brl_cursor_line)
                Tpos += Me.StartPos(Brldev.BrlDevNum)
                Tpos += RoutingPosition

                If Me.brl_cursor_line = 0 Then Tpos -= Me.Label.Length
                If Tpos < 0 Then
                    'Press before start of TB
                    Return -1
                ElseIf Tpos >= Me.TB.Text.Length Then
                    'Press after end of TB
                    Return -2
                Else
                    Return Tpos
                End If
            End Function

        End Class

        ''' <summary>
        ''' Cache of a text box's lines for multi-line boxes. Each entry keeps its own CR or CRLF,
        ''' so the entry lengths add up to the text length, and sums of lengths are absolute indexes
        ''' into TB.Text. Each public query calls refresh first.
        ''' </summary>
        Friend Class clsTB_Text

            Private lines As ArrayList
            Private last_text As String
            Private TB As Global.System.Windows.Forms.TextBox
            Public Sub New(ByVal TextBox As Global.System.Windows.Forms.TextBox)
                TB = TextBox
                ' The cache starts matching an empty text with one empty line, so the first
                ' refresh of an empty box changes nothing and lines still holds [""].
                last_text = ""
                lines = New ArrayList
                lines.Add("")
            End Sub

            ''' <summary>
            ''' Compares the live text with the last text it saw and only rebuilds when they differ.
            ''' For single-line boxes only last_text is updated, because every query answers from
            ''' last_text in that case.
            ''' </summary>
            Private Sub refresh()
                'if text didn't change do nothing
                Dim new_text As String = TB.Text
                If new_text = last_text Then Exit Sub
                last_text = new_text
                If Not TB.Multiline Then Exit Sub

                'TB is multiline and text has changed:
                'refresh array of lines
                lines.Clear()
                Dim oldstart As Integer = 0, start As Integer
                Do
                    ' Splits after each CR, and takes a directly following LF with it. Example:
                    ' "ab" & vbCrLf & "cd" gives "ab"+CRLF (4 chars) and "cd". A lone LF does not
                    ' split, and text ending in CR gets a final "" entry.
                    start = new_text.IndexOf(vbCr, oldstart)
                    If start >= 0 Then
                        If start + 1 < new_text.Length AndAlso new_text(start + 1) = vbLf Then start += 1
                        lines.Add(new_text.Substring(oldstart, start - oldstart + 1))
                        oldstart = start + 1
                    Else
                        lines.Add(new_text.Substring(oldstart, new_text.Length - oldstart))
                        Exit Do
                    End If
                Loop
                If lines.Count = 0 Then lines.Add("")
            End Sub

            ''' <summary>
            ''' Get text in line
            ''' </summary>
            ''' <param name="line">0: first line</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function LineText(ByVal line As Integer) As String
                refresh()
                ' Single-line boxes return the whole text whatever line is asked for.
                If Not TB.Multiline Then Return last_text
                If line >= lines.Count Then Return ""
                'lines(i) points to a String, so declare Dim s As String = lines(i) raises an error
                Dim x As Object = lines(line)
                Dim s As String = CType(x, String)
                Return s
            End Function

            ''' <summary>
            ''' Pos (absolute) of line start
            ''' </summary>
            ''' <param name="line">0: first line; if line out of range, return -1</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function LineStart(ByVal line As Integer) As Integer
                If Not TB.Multiline Then Return 0
                refresh()
                If line >= lines.Count Then Return -1
                Dim start As Integer = 0
                For i = 0 To line - 1
                    start += (CType(lines(i), String)).Length
                Next
                Return start
            End Function

            Public Function LineLength(ByVal line As Integer) As Integer
                refresh()
                ' For multi-line boxes the length includes the line's CR/LF characters.
                If Not TB.Multiline Then Return last_text.Length
                If line >= lines.Count Then Return -1
                Return CType(lines(line), String).Length
            End Function

            ''' <summary>
            ''' find line for given pos
            ''' </summary>
            ''' <param name="pos">abs pos</param>
            ''' <returns>-1: pos out of range</returns>
            ''' <remarks></remarks>
            Public Function LineNum(ByVal pos As Integer) As Integer
                If Not TB.Multiline Then Return 0
                refresh()
                Dim i As Integer
                For i = 0 To lines.Count - 1
                    pos -= (CType(lines(i), String)).Length
                    If pos < 0 Then Return i
                Next
                'pos can be past last char in last line:
                If pos = 0 Then Return i - 1
                Return -1
            End Function

            ''' <summary>
            ''' return column in line ond knowing abs pos
            ''' </summary>
            ''' <param name="pos"></param>
            ''' <returns>-1: pos is out of range</returns>
            ''' <remarks></remarks>
            Public Function Column(ByVal pos As Integer) As Integer
                If Not TB.Multiline Then Return pos
                Dim line As Integer = LineNum(pos)
                If line < 0 Then Return -1
                Return pos - LineStart(line)
            End Function

        End Class
#End Region

    End Class

#Region "Button control"

#Region "Control state"

    '''<summary>Control state for Braille.clsControl.</summary>
    Private Class clsButtonControl
        Inherits clsControl

        ''' <summary>
        ''' The button's own braille output object; it holds the text ShowOnBrl builds and the
        ''' window position that the scroll keys move.
        ''' </summary>
        Dim BO As New Braille.clsBrlOutIfc

        Friend Overrides Function CanFocus() As Boolean
            ' In non-conversational styles a title button reports that it cannot take focus, so
            ' focus moves past it.
            If Me.IsTitleButton And Config.UI_Style <> Config.enUI_Style.conversational Then
                Return False 'Title button does not need keys; so in UImode classic, force MoveFocusNext to skip titlebutton.
            Else
                Return MyBase.CanFocus
            End If
        End Function

        ''' <summary>
        ''' Starts with a hidden cursor, an empty text and the window at its start, before ShowOnBrl
        ''' fills it.
        ''' </summary>
        Friend Overrides Sub Init()
            MyBase.Init()
            BO.cursor_visible = False
            BO.ResetCursor()
            BO.simple_text = ""
        End Sub

#Region "Keyboard and device input"

        ''' <summary>
        ''' Activate sends Enter to the button, except on a title button, where the command is left
        ''' unconsumed for other handlers. Scroll keys move the braille window. GotInfo runs only
        ''' for commands handled here.
        ''' </summary>
        Friend Overrides Sub GotDeviceKeyInfo(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            consumed = True 'we default to true, so we don't need to treat every valid command. 
            With Keyboard.Commands
                If ie.IsCommand(.Button_Activate) Then
                    If Me.IsTitleButton Then
                        consumed = False
                    Else
                        cs_send_enter_to_control()
                    End If
                ElseIf ie.IsCommand(.Scoll_Left) Then
                    BO.JumpWindowLeft(ie.get_PDkeys().BrlDev)
                ElseIf ie.IsCommand(.Scoll_Right) Then
                    BO.JumpWindowRight(ie.get_PDkeys().BrlDev, True)
                Else
                    consumed = False
                End If
            End With

            If consumed Then GotInfo()
        End Sub

        Friend Overrides Sub GotPS2Key(ByVal e As Keyboard.clsPS2Keys)
            'called only if e was not yet processed by GotDeviceKeyInfo.
            'that is: ControlState might already clear Handled.
            If e.Handled Then Exit Sub
            e.Handled = True 'we default to true, so we don't need to treat every valid command. 

            With Keyboard.Commands
                If e.IsCommand(.Button_Activate) Then
                    ' Enter is sent only on key-down (make code), so one press activates once.
                    If e.IsMakeCode Then cs_send_enter_to_control()
                Else
                    e.Handled = False
                End If

            End With
        End Sub

#End Region


        Protected Overrides Sub GotFocus()
            BO.ResetCursor()
        End Sub

#Region "Speech and Braille output"

        ''' <summary>
        ''' Speaks only when the button gains focus or the form is activated. An optional help wave
        ''' file plays first. The text comes from localisation data, or from the control text with
        ''' &amp; accelerator marks removed, and a trailing "..." is cut off (for example "Save
        ''' as..." becomes "Save as"). The result is formatted with the title-button or normal
        ''' button template, and auto help follows.
        ''' </summary>
        Friend Overrides Sub SayOnSpeech(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)
            Dim sout As String, text As String
            Dim DoSayInfo As Boolean

            DoSayInfo = ControlGotFocus Or FormHasBeenActivated
            If DoSayInfo Then
                If (LocData IsNot Nothing) AndAlso LocData.wave <> "" Then Audio.play_wav_or_mp3(Strings.Pathes.Help + "\" + LocData.wave, False)
                Dim fmat As String
                If Me.IsTitleButton Then
                    fmat = FormReader.GetSpeechTemplate(ControlsSettings.BTTitle_Settings.current.Speech_Long_Items, Me.Accelerator)
                Else
                    fmat = FormReader.GetSpeechTemplate(ControlsSettings.BT_Settings.current.Speech_Long_Items, Me.Accelerator)
                End If
                If LocData Is Nothing Then
                    text = C.Text.Replace("&", "")
                Else
                    text = LocData.speech
                End If

                If text.EndsWith("...") Then text = text.Substring(0, text.Length - 3)
                sout = FormReader.PrepareSpeechOut(fmat, text, False, Me.Accelerator, "")

                MySpeechOut(sout, "", False, 0, "", -1, Nothing, Nothing, False)
                clsControl.AutoHelp(Me.LocData)

            End If

        End Sub

        Friend Overrides Sub ShowOnBrl(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)
            Dim text As String
            ' Unlike speech, the braille text is used as it is, without removing & or a trailing
            ' "...".
            If LocData Is Nothing Then text = C.Text Else text = LocData.braille
            Dim fmat As List(Of StandardDialogs.SelectAndSortItems.PresentationItem)
            If Me.IsTitleButton Then
                fmat = ControlsSettings.BTTitle_Settings.current.BrailleItems
            Else
                fmat = ControlsSettings.BT_Settings.current.BrailleItems
            End If

            BO.simple_text = FormReader.PrepareBrailleOut(fmat, text, False, 0, "", "", "", "", "", 0, 0, "", BO, False, True)
            BO.updateBrl(False)
        End Sub

        ''' <summary>
        ''' Compares the exact full type name, so any class that inherits from
        ''' Pronto.Controls.Button gives False here.
        ''' </summary>
        Private Function IsTitleButton() As Boolean
            If C.GetType.FullName = "Pronto.Controls.Button" Then
                Return (CType(C, Pronto.Controls.Button)).IsTitleButton
            End If
            Return False
        End Function

#End Region
    End Class

    Private Class clsCheckBoxControl
        Inherits clsControl

        Dim BO As New Braille.clsBrlOutIfc

        Friend Overrides Sub Init()
            MyBase.Init()
            BO.cursor_visible = False
            BO.ResetCursor()
            BO.simple_text = ""
            ' Hooks the check box's state change event so MyCheckStateChanged runs whenever the
            ' checked state changes, whatever caused it.
            AddHandler CType(C, Global.System.Windows.Forms.CheckBox).CheckStateChanged, AddressOf MyCheckStateChanged
        End Sub

#Region "Keyboard and device input"

        Friend Overrides Sub GotDeviceKeyInfo(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            consumed = True 'we default to true, so we don't need to treat every valid command. 
            With Keyboard.Commands
                ' Toggle only acts when AutoCheck is on; Check and Uncheck below set the state
                ' whatever AutoCheck is.
                If ie.IsCommand(.CheckBox_Toggle) Then
                    Dim ck As Global.System.Windows.Forms.CheckBox = CType(Me.C, Global.System.Windows.Forms.CheckBox)
                    If ck.AutoCheck Then ck.Checked = Not ck.Checked

                ElseIf ie.IsCommand(.CheckBox_Check) Then
                    Dim ck As Global.System.Windows.Forms.CheckBox = CType(Me.C, Global.System.Windows.Forms.CheckBox)
                    ck.Checked = True

                ElseIf ie.IsCommand(.CheckBox_Uncheck) Then
                    Dim ck As Global.System.Windows.Forms.CheckBox = CType(Me.C, Global.System.Windows.Forms.CheckBox)
                    ck.Checked = False

                ElseIf ie.IsCommand(.Scoll_Left) Then
                    BO.JumpWindowLeft(ie.get_PDkeys().BrlDev)
                ElseIf ie.IsCommand(.Scoll_Right) Then
                    BO.JumpWindowRight(ie.get_PDkeys().BrlDev, True)
                Else
                    consumed = False
                End If
            End With

            If consumed Then GotInfo()
        End Sub

        Friend Overrides Sub GotPS2Key(ByVal e As Keyboard.clsPS2Keys)
            'called only if e was not yet processed by GotDeviceKeyInfo.
            'that is: ControlState might already clear Handled.
            If e.Handled Then Exit Sub

            e.Handled = True 'we default to true, so we don't need to treat every valid command. 

            With Keyboard.Commands
                If e.IsCommand(.CheckBox_Toggle) Then
                    If e.IsMakeCode Then 'toggle once on keydown, don't toggle again when key is released.
                        Dim ck As Global.System.Windows.Forms.CheckBox = CType(Me.C, Global.System.Windows.Forms.CheckBox)
                        If ck.AutoCheck Then ck.Checked = Not ck.Checked
                    End If

                ElseIf e.IsCommand(.CheckBox_Check) Then
                    ' Check and Uncheck are not limited to key-down: setting the same value again
                    ' on key release leaves the state unchanged.
                    Dim ck As Global.System.Windows.Forms.CheckBox = CType(Me.C, Global.System.Windows.Forms.CheckBox)
                    ck.Checked = True

                ElseIf e.IsCommand(.CheckBox_Uncheck) Then
                    Dim ck As Global.System.Windows.Forms.CheckBox = CType(Me.C, Global.System.Windows.Forms.CheckBox)
                    ck.Checked = False

                Else
                    e.Handled = False
                End If
            End With

        End Sub

#End Region


        Protected Overrides Sub GotFocus()
            BO.ResetCursor()
        End Sub

#Region "Speech and Braille output"

        ''' <summary>
        ''' Speaks with the long template when the box gains focus or the form is activated.
        ''' Otherwise it speaks with the short template only if the checked state differs from the
        ''' one recorded at the previous call, and stays silent if it does not.
        ''' </summary>
        Friend Overrides Sub SayOnSpeech(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)
            Dim LabelText As String
            Dim sout As String
            Dim flag_useReadingVoiceForLabel As Boolean = False
            Dim LabelLCID As Integer = 0
            Dim chbx As Global.System.Windows.Forms.CheckBox = CType(C, Global.System.Windows.Forms.CheckBox)
            Dim ProntoCb As Pronto.Controls.CheckBox = Nothing

            ' Only Pronto check boxes carry the reading-voice flag and label LCID; for other check
            ' boxes they stay False and 0.
            If TypeOf chbx Is Pronto.Controls.CheckBox Then
                ProntoCb = CType(chbx, Pronto.Controls.CheckBox)
                If ProntoCb IsNot Nothing Then
                    flag_useReadingVoiceForLabel = ProntoCb.UseReadingVoiceForLabel
                    LabelLCID = ProntoCb.LabelLCID
                End If
            End If

            Dim DoSayInfo As Boolean = ControlGotFocus Or FormHasBeenActivated

            ' A Static local keeps its value between calls on this instance and takes the current
            ' state on its first run. Example: focus while unchecked stores False; a later call
            ' after checking, without focus, sees a difference, speaks the short "checked" output
            ' and stores True; a further call with no change returns at once.
            Static chbx_checked As Boolean = chbx.Checked
            If Not DoSayInfo And chbx_checked = chbx.Checked Then Exit Sub
            chbx_checked = chbx.Checked

            Dim s As String
            If DoSayInfo Then
                s = FormReader.GetSpeechTemplate(ControlsSettings.CB_Settings.current.Speech_Long_Items, Me.Accelerator)
            Else
                s = FormReader.GetSpeechTemplate(ControlsSettings.CB_Settings.current.Speech_Short_Items, Me.Accelerator)
            End If
            Dim text As String
            If LocData Is Nothing Then
                text = chbx.Text.Replace("&", "")
            Else
                text = LocData.speech
            End If
            Dim status As String
            If chbx.Checked Then
                status = Strings.CheckboxControl.Sp_checked
            Else
                status = Strings.CheckboxControl.Sp_unchecked
            End If
            If DoSayInfo Then

                ' The help wave only plays with the full announcement, not on state-change
                ' announcements.
                If (LocData IsNot Nothing) AndAlso LocData.wave <> "" Then Audio.play_wav_or_mp3(Strings.Pathes.Help + "\" + LocData.wave, False)
            End If
            sout = FormReader.PrepareSpeechOut(s, text, flag_useReadingVoiceForLabel, Me.Accelerator, status)

            MySpeechOut(sout, text, flag_useReadingVoiceForLabel, LabelLCID, "", -1, Nothing, Nothing, False)
            If DoSayInfo Then clsControl.AutoHelp(Me.LocData)

        End Sub

        ''' <summary>
        ''' Builds the braille line from the label text and the braille checked or unchecked string,
        ''' with the label's reading voice and LCID taken from a Pronto check box when there is one.
        ''' </summary>
        Friend Overrides Sub ShowOnBrl(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)
            Dim text As String
            If LocData Is Nothing Then text = C.Text Else text = LocData.braille
            Dim status As String
            If CType(Me.C, Global.System.Windows.Forms.CheckBox).Checked Then
                status = Strings.CheckboxControl.Brl_checked
            Else
                status = Strings.CheckboxControl.Brl_unchecked
            End If
            Dim fmat As List(Of StandardDialogs.SelectAndSortItems.PresentationItem) = ControlsSettings.CB_Settings.current.BrailleItems
            'We use _AUX3_ for checked/unchecked and use the alternative output
            ReplaceItemName(fmat, "_STATUS_", "_AUX3_")
            Dim localized As Boolean = False
            Dim LabelLCID As Integer = 0
            If Not C Is Nothing AndAlso TypeOf C Is Pronto.Controls.CheckBox Then
                Dim tb As Pronto.Controls.CheckBox = CType(C, Pronto.Controls.CheckBox)
                If tb IsNot Nothing Then
                    localized = tb.UseReadingVoiceForLabel
                    LabelLCID = tb.LabelLCID
                End If
            End If
            BO.simple_text = FormReader.PrepareBrailleOut(fmat, text, localized, LabelLCID, "", "", "", status, "", 0, 0, "", BO, False, True)
            BO.updateBrl(False)
        End Sub

#End Region

    End Class

#End Region

#End Region

#Region "Listbox control"

    Partial Private Class clsListBoxControl
        Inherits clsControl

        Friend AssociatedLabel As Global.System.Windows.Forms.Label
        Protected BO As New Braille.clsBrlOutIfc
        Private Const ListStringJump_time As Integer = 1000

#Region "Initialisation"

        ''' <summary>
        ''' Besides resetting the braille object, this subscribes to selection changes so the
        ''' handlers run whenever the list selection moves, whether by key or otherwise.
        ''' </summary>
        Friend Overrides Sub Init()
            MyBase.Init()
            BO.cursor_visible = False
            BO.ResetCursor()
            BO.simple_text = ""

            AddHandler CType(C, Global.System.Windows.Forms.ListBox).SelectedIndexChanged, AddressOf MySelectedIndexChanged
            AddHandler CType(C, Global.System.Windows.Forms.ListBox).SelectedValueChanged, AddressOf MySelectedValueChanged
        End Sub

#End Region

#Region "Keyboard and device input"

        ''' <summary>
        ''' Works in three stages. Scroll keys move the braille window first. If that did not
        ''' consume the command, list navigation and copy are tried. If still unhandled, default and
        ''' cancel button commands are left for others, and a chord of finger keys only is used as a
        ''' character to jump to. GotInfo is called for handled commands except scrolls.
        ''' </summary>
        Friend Overrides Sub GotDeviceKeyInfo(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            Dim press_scroll As Boolean = False

            With Keyboard.Commands

                'Brl scroll keys - no action on release
                consumed = True
                If ie.IsCommand(.Scoll_Left) Then
                    ' The jump's result becomes consumed: when no further window exists the
                    ' command is unconsumed and goes on to the checks below.
                    consumed = BO.JumpWindowLeft(ie.get_PDkeys().BrlDev)
                    BO.updateBrl()
                    press_scroll = True
                ElseIf ie.IsCommand(.Scoll_Right) Then
                    consumed = BO.JumpWindowRight(ie.get_PDkeys().BrlDev, True)
                    BO.updateBrl()
                    press_scroll = True
                Else
                    consumed = False
                End If

                If Not consumed Then
                    consumed = True
                    ' press_scroll is cleared so that a list command handled here still triggers
                    ' GotInfo.
                    press_scroll = False

                    If ie.IsCommand(.List_Next) Then
                        step_down()
                    ElseIf ie.IsCommand(.List_Prev) Then
                        step_up()
                    ElseIf ie.IsCommand(.List_First) Then
                        jump_first()
                    ElseIf ie.IsCommand(.List_Last) Then
                        jump_last()
                    ElseIf ie.IsCommand(.CopyToClipboard) Then
                        Me.CopyToClipboard()
                    Else
                        consumed = False
                    End If
                End If

                If consumed Then Exit Sub

                If ie.IsCommand(.Button_ActivateDefaultButton) OrElse ie.IsCommand(.Button_ActivateCancelButton) Then Exit Sub
                'All other buttons will be activated

                If ie.finger_keys_only Then
                    'authomatically searching for next match
                    list_jumpChar(ie.brl_char)
                    ' After a jump the braille window starts at the beginning of the newly
                    ' selected item.
                    BO.ResetCursor()
                    consumed = True
                End If
            End With

            If consumed And Not press_scroll Then GotInfo()
        End Sub

        ''' <summary>
        ''' Navigation acts only on key-down. Any other key that maps to a valid jump character
        ''' selects the next matching entry. Keys that are neither stay unhandled so other handlers
        ''' can use them.
        ''' </summary>
        Friend Overrides Sub GotPS2Key(ByVal e As Keyboard.clsPS2Keys)
            'called only if e was not yet processed by GotDeviceKeyInfo.
            'that is: ControlState might already clear Handled.
            If Not e.Handled Then
                e.Handled = True 'we default to true, so we don't need to treat every valid command. 

                With Keyboard.Commands
                    If e.IsCommand(.List_Next) Then
                        If e.IsMakeCode Then step_down()

                    ElseIf e.IsCommand(.List_Prev) Then
                        If e.IsMakeCode Then step_up()

                    ElseIf e.IsCommand(.List_First) Then
                        If e.IsMakeCode Then jump_first()

                    ElseIf e.IsCommand(.List_Last) Then
                        If e.IsMakeCode Then jump_last()
                    ElseIf e.IsCommand(.CopyToClipboard) Then

                        If e.IsMakeCode Then CopyToClipboard()
                    Else

                        ' Placeholder; GetJumpChar overwrites it.
                        Dim c As Char = CChar(" ")

                        'We query on valid character not on changed character
                        'So up/down alternates between two equal marks in the list.
                        Dim res As Boolean = GetJumpChar(e, c)

                        If res Then
                            If e.IsMakeCode Then list_jumpChar(c)
                        Else

                            'Handle all other keys
                            e.Handled = False
                        End If
                    End If
                End With
            End If

            ' GotInfo runs once per press, on key-down of a key handled here.
            If e.Handled And e.IsMakeCode Then GotInfo()
        End Sub

        ''' <summary>
        ''' Returns True with c set to the character to search for. An unshifted key counts if it is
        ''' a character key or its Character is not in badchars. A shifted key counts if
        ''' ConvertToShiftedKey gives a character that is not in badchars. On False, c is reset to a
        ''' space.
        ''' </summary>
        Private Function GetJumpChar(ByVal e As Keyboard.clsPS2Keys, ByRef c As Char) As Boolean
            ' Characters from GetInvalidPathChars are never used as jump characters (on Windows CE they
            ' include the control characters, such as Tab and Escape; Mono on Linux lists only NUL).
            Dim badchars As String = New String(System.IO.Path.GetInvalidPathChars()) & New String(Array.ConvertAll(Of Integer, Char)(System.Linq.Enumerable.Range(1, 31).ToArray(), AddressOf ChrW))

            c = e.Character
            If Not e.Shift Then
                If e.IsCharacter Then Return True
                'unshifted numeric keys and SYMB key (oem): they are part of jumpable characters
                'Hideously excluded: brl dot+dot+..., oem5 key (tilde/root key) and all modifiers.

                If badchars.IndexOf(c) < 0 Then
                    Return True
                End If
            Else
                If Keyboard.ConvertToShiftedKey(e.Character, c) Then
                    If badchars.IndexOf(c) < 0 Then Return True
                End If
            End If
            c = CChar(" ")
            Return False
        End Function

#End Region


        ''' <summary>
        ''' On focus, asks for the form description, selects the first entry when the list has items
        ''' but none is selected (ignoring any exception from that), and puts the braille window
        ''' back at the start.
        ''' </summary>
        Protected Overrides Sub GotFocus()
            'ListBox:
            Me.FormReader.RaiseEvent_ON_NeedDescription()

            Dim lb As Global.System.Windows.Forms.ListBox = CType(C, Global.System.Windows.Forms.ListBox)
            If lb.SelectedIndex < 0 AndAlso lb.Items.Count > 0 Then
                Try
                    lb.SelectedIndex = 0
                Catch ex As Exception

                End Try
            End If
            BO.ResetCursor()
        End Sub

#Region "Utility functions"

        ''' <summary>
        ''' Only Pronto list boxes can wrap around; a plain ListBox never does.
        ''' </summary>
        Private Function cyclic() As Boolean
            If TypeOf C Is Pronto.Controls.ListBox Then Return DirectCast(C, Pronto.Controls.ListBox).Cyclic
            Return False
        End Function

        ''' <summary>
        ''' Plain list boxes fall back to ParserControl.Normal here and to False in
        ''' useReadingVoiceForContent.
        ''' </summary>
        Private Function parserControlData() As ParserControl
            If TypeOf C Is Pronto.Controls.ListBox Then Return DirectCast(C, Pronto.Controls.ListBox).ParserControlData
            Return ParserControl.Normal
        End Function

        Private Function useReadingVoiceForContent() As Boolean
            If TypeOf C Is Pronto.Controls.ListBox Then Return DirectCast(C, Pronto.Controls.ListBox).UseReadingVoiceForContent
            Return False
        End Function


        ''' <summary>Step to next message.</summary>
        Protected Sub step_down()
            Dim i As Integer
            ' Next entry of item list

            With CType(C, Global.System.Windows.Forms.ListBox)
                ' Example: with 5 items and index 4 selected, i becomes 5, which wraps to 0 in a
                ' cyclic list or beeps otherwise. With nothing selected (-1) it selects 0. An
                ' empty list beeps even when cyclic, because 0 is not below a count of 0.
                i = .SelectedIndex + 1

                If i >= .Items.Count AndAlso cyclic() Then i = 0

                If i < .Items.Count Then
                    Try
                        .SelectedIndex = i
                    Catch ex As Exception

                    End Try

                Else
                    Audio.beep(Audio.enBeep.err, False)
                End If
            End With
            ' The window is reset even after a beep, so braille output starts at the beginning of
            ' the current entry.
            BO.ResetCursor()

        End Sub

        ''' <summary>Step to previous message.</summary>
        Protected Sub step_up()
            Dim i As Integer
            ' next entry of item list

            With CType(C, Global.System.Windows.Forms.ListBox)
                ' Example: from index 0, i becomes -1, which wraps to the last item in a cyclic
                ' list or beeps otherwise. From -1 (nothing selected) i is -2, with the same
                ' result. An empty cyclic list gives -1 and beeps.
                i = .SelectedIndex - 1

                If i < 0 AndAlso cyclic() Then i = .Items.Count - 1

                If i >= 0 Then
                    Try
                        .SelectedIndex = i
                    Catch ex As Exception

                    End Try

                Else
                    Audio.beep(Audio.enBeep.err, False)
                End If
            End With
            BO.ResetCursor()

        End Sub

        ''' <summary>Jump to first message.</summary>
        Protected Sub jump_first()
            Dim i As Integer

            With CType(C, Global.System.Windows.Forms.ListBox)
                i = .SelectedIndex

                ' Beeps when the first item is already selected and also when nothing is selected
                ' (-1), because only an index above 0 moves.
                If i > 0 Then
                    Try
                        .SelectedIndex = 0
                    Catch ex As Exception

                    End Try
                Else
                    Audio.beep(Audio.enBeep.err, False)
                End If
            End With
            BO.ResetCursor()

        End Sub

        ''' <summary>Jump to last message.</summary>
        Protected Sub jump_last()
            Dim i As Integer

            With CType(C, Global.System.Windows.Forms.ListBox)
                i = .SelectedIndex

                ' With nothing selected (-1) and at least one item, the last item is selected. An
                ' empty list gives -1 < -1, which is False, so it beeps.
                If i < .Items.Count - 1 Then
                    Try
                        .SelectedIndex = .Items.Count - 1
                    Catch ex As Exception

                    End Try
                Else
                    Audio.beep(Audio.enBeep.err, False)
                End If
            End With
            BO.ResetCursor()

        End Sub

#End Region

    End Class

#End Region

End Class

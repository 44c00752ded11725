' Provides FormReader's event delegates and enums, a parser that turns a compact key-descriptor
' string into normalized key strings, and a shared queue of short braille and speech messages.
' readXml walks the descriptor string one character at a time. At each top-level comma it passes
' the collected fields to AddDevStr and AddQStr, which rebuild them in a fixed order into QKeyStr,
' DevKeyStr and DevKeyStrIe. UnobtrusiveMessage keeps all pending messages in one shared list and
' shows only its head. Show starts output only when the list was empty. Key handlers, the timer
' and DismissMessage all go through NextMessageOrClose, which advances or clears the list and,
' after the last message, redisplays the active form's focused control.
Imports Pronto.Braille

Imports Pronto.Keyboard
Imports Pronto.GestureConfiguration
Imports Pronto.Keyboard.clsCommands
Imports Pronto.BrailleCoding
Imports Pronto.StandardDialogs.MsgBox

Partial Public Class FormReader

#Region "FR Events"
    ''' <summary>
    ''' Content and label are passed ByRef, so a handler can rewrite the text before it is output;
    ''' the speech variant also lets the handler replace the ParserControl.
    ''' </summary>
    Public Delegate Sub ON_BrailleOutEventHandler(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String)
    ''' <summary>
    ''' Consumed is ByRef so a handler can mark the device key as used;
    ''' UnobtrusiveMessage.ProntoKeyInfo has the same key-and-flag shape.
    ''' </summary>
    Public Delegate Sub ON_DeviceKeyEventHandler(ByVal c As FormReader.clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean)
    Public Delegate Sub ON_EndOfKeyProcessingEventHandler()
    Public Delegate Sub ON_KeyEventHandler(ByVal C As FormReader.clsControl, ByVal e As Keyboard.clsPS2Keys)
    Public Delegate Sub ON_MenuClosedEventHandler(ByVal manually As Boolean)
    Public Delegate Sub ON_MenuItemChangedEventHandler(ByVal mi As System.Windows.Forms.MenuItem)
    Public Delegate Sub ON_MenuOpenedEventHandler()
    Public Delegate Sub ON_NeedDescriptionEventHandler(ByVal C As FormReader.clsControl)
    Public Delegate Sub ON_SpeechOutEventHandler(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl)

    ''' <summary>
    ''' NextMessageOrClose passes ControlGotFocus when it restores the active control after the last
    ''' queued message is gone.
    ''' </summary>
    Public Enum enPresentationType
        ValueChanged = 0
        ControlGotFocus = 1
        FormGotFocus = 2
    End Enum

    Friend Enum enIssuingKeyboard
        unknown = 0
        qwerty = 1
        braille = 2
    End Enum

#End Region

    Partial Public Class clsLocData
        Partial Friend Class ScItem


#Region "Private Methods"
            ''' <summary>
            ''' Parses xmlstring as comma-separated entries, not as markup. q holds the letter of
            ''' the current section, and any character that section does not accept opens a new
            ''' section. For example, "D16S2P150" fills D with bits 1 and 6, S with bit 2 and P with
            ''' 150. dflag is True between single quotes, so a comma inside quotes does not end an
            ''' entry.
            ''' </summary>
            Private Sub readXml(ByVal xmlstring As String)
                Dim q As Char
                Dim flag As String
                Dim qchar As Char
                '------------------------------------------------------------------
                Dim dflag As Boolean
                Dim bcflag As Boolean
                Dim Bccap As String
                Dim bs As Integer
                Dim Bcapadd As Integer
                Dim D As Integer
                Dim S As Integer
                Dim W As Integer
                Dim R As Boolean
                Dim P As Integer
                Dim Qstr As String
                Dim Qshft As Boolean
                Dim Qctrl As Boolean
                Dim Qalt As Boolean
                Dim Qwin As Boolean
                Dim QS1 As Boolean
                Dim QS2 As Boolean
                Dim QS3 As Boolean
                Dim QS4 As Boolean
                Dim localization As Boolean

                ' Because "0" matches no Case, the first character of every entry falls to Case
                ' Else and becomes the section letter.
                q = "0"c
                dflag = False
                bcflag = False
                flag = ""
                bs = 0
                Bccap = ""
                Bcapadd = 0
                D = 0
                W = 0
                S = 0
                R = False
                P = 0
                Qstr = ""
                Qshft = False
                Qctrl = False
                Qwin = False
                Qalt = False
                QS1 = False
                QS2 = False
                QS3 = False
                QS4 = False
                '------------------------------------------------------------------

                xmlstring = xmlstring & ","

                For Each qchar In xmlstring

                    ' The dflag test keeps quoted commas as data, so they are added to Bccap or
                    ' Qstr instead of ending the entry.
                    If CStr(qchar) = "," And dflag = False Then 'Reached end of individual string
                        '------------------------------------------------------------------
                        AddDevStr(bs, Bccap, Bcapadd, bcflag, D, W, S, R, P, flag)
                        AddQStr(Qstr, Qshft, Qctrl, Qwin, Qalt, QS1, QS2, QS3, QS4, flag)

                        ' All per-entry state is reset, including q, flag and the quote state, so
                        ' nothing leaks into the next entry.
                        bs = 0
                        Bccap = ""
                        Bcapadd = 0
                        D = 0
                        W = 0
                        S = 0
                        R = False
                        P = 0
                        Qstr = ""
                        Qshft = False
                        Qctrl = False
                        Qalt = False
                        Qwin = False
                        QS1 = False
                        QS2 = False
                        QS3 = False
                        QS4 = False
                        dflag = False
                        bcflag = False
                        q = "0"c
                        flag = ""
                        localization = False

                    Else 'Continue parsing string
                        Select Case q
                            '================================================================================================================
                            '               Bxxxxxxxxx
                            '================================================================================================================

                            Case "B"c
                                ' A quote only toggles quoted mode; it is never stored.
                                If qchar = "'"c Then
                                    dflag = Not dflag

                                ElseIf dflag = True Then    's ----------------------------------------------------- Capital
                                    ' Only the last quoted character is kept in Bccap, but every
                                    ' quoted character adds to bs. Because the code adds rather
                                    ' than ORs, a value can accumulate.
                                    Bccap = qchar
                                    ' Multiplying by 2 shifts the value returned by the table one
                                    ' bit left before it is added to the dot mask.
                                    bs = bs + 2 * Pronto.Braille.Tables.char_to_dots_using_B2U(qchar)
                                ElseIf (qchar >= "0"c) And (qchar <= "9"c) Then ' -------------------------   Dots
                                    ' Each digit sets bit n in both masks. For example, "B125"
                                    ' gives 2+4+32 = 38. Bcapadd holds only digits typed
                                    ' explicitly, so AddDevStr can write them after a quoted
                                    ' character.
                                    Call BitSet(bs, Convert.ToInt32(qchar.ToString()), True)
                                    Call BitSet(Bcapadd, Convert.ToInt32(qchar.ToString()), True)
                                ElseIf qchar = "s"c Then  '------------------------------------------------ send shift down
                                    bcflag = True
                                Else
                                    localization = True ' put invalid characters to end of character sting to help localization
                                End If
                                '================================================================================================================
                                '               Dx
                                '================================================================================================================

                            Case "D"c
                                ' D accepts 1 to 6; any other character, including 0 or 7, opens a
                                ' new section.
                                If qchar >= "1"c And qchar <= "6"c Then  '---------------------------- Display
                                    Call BitSet(D, Convert.ToInt32(qchar.ToString()), True) 'Display
                                Else
                                    localization = True ' put invalid characters to end of character sting to help localization
                                End If

                                '================================================================================================================
                                '               Wxxxx
                                '================================================================================================================

                            Case "W"c
                                ' W accepts 1 to 5; AddDevStr later writes only the lowest bit
                                ' that is set.
                                If qchar >= "1"c And qchar <= "5"c Then  '---------------------------- Wps
                                    Call BitSet(W, Convert.ToInt32(qchar.ToString()), True)
                                Else
                                    localization = True ' put invalid characters to end of character sting to help localization
                                End If

                                '================================================================================================================
                                '               Sxxxx
                                '================================================================================================================

                            Case "S"c
                                If qchar >= "1"c And qchar <= "4"c Then  '---------------------------- Spk
                                    Call BitSet(S, Convert.ToInt32(qchar.ToString()), True) 'set for speak
                                Else
                                    localization = True ' put invalid characters to end of character sting to help localization
                                End If
                                '================================================================================================================
                                '               R
                                '================================================================================================================

                            Case "R"c
                                ' R takes no arguments, so whatever character follows it opens the
                                ' next section.
                                R = True
                                localization = True ' put invalid characters to end of character sting to help localization
                                '================================================================================================================
                                '               Pxxx
                                '================================================================================================================

                            Case "P"c
                                If qchar >= "0"c And qchar <= "9"c Then ' ---------------------------   Duration
                                    ' Digits accumulate as a decimal number: "P150" gives 1, then
                                    ' 15, then 150.
                                    P = 10 * P + Convert.ToInt32(qchar.ToString())
                                Else
                                    localization = True ' put invalid characters to end of character sting to help localization
                                End If
                                '================================================================================================================
                                '               Qxxxxxxxxxxxxx
                                '================================================================================================================

                            Case "Q"c

                                ' Characters between quotes, commas included, are appended
                                ' verbatim to Qstr.
                                If qchar = "'"c Then
                                    dflag = Not dflag
                                ElseIf dflag = True Then 'within quotes
                                    Qstr = Qstr & qchar
                                ElseIf qchar = "s"c Then
                                    ' Modifier letters and the digits 1 to 4 may appear in any
                                    ' order, because AddQStr writes them back in a fixed order.
                                    Qshft = True
                                ElseIf qchar = "c"c Then
                                    Qctrl = True
                                ElseIf qchar = "w"c Then
                                    Qwin = True
                                ElseIf qchar = "a"c Then
                                    Qalt = True
                                ElseIf qchar = "1"c Then 'S1
                                    QS1 = True
                                ElseIf qchar = "2"c Then
                                    QS2 = True
                                ElseIf qchar = "3"c Then
                                    QS3 = True
                                ElseIf qchar = "4"c Then
                                    QS4 = True
                                Else
                                    localization = True ' put invalid characters to end of character sting to help localization

                                End If
                                '================================================================================================================
                                '               +xxxxxx or -xxxxxx
                                '================================================================================================================
                            Case "+"c, "-"c
                                ' The sign becomes the entry's flag and the next character opens a
                                ' section. For example, "+B12" gives flag "+" with B bits 1 and 2.
                                flag = q
                                localization = True ' put invalid characters to end of character sting to help localization
                                '================================================================================================================
                                '               DEFAULT
                                '================================================================================================================
                            Case Else
                                localization = True  ' put invalid characters to end of character sting to help localization

                        End Select
                        'start a new section with this character
                        If localization Then
                            ' The rejected character becomes the new section letter. R is set here
                            ' at once because R has no digits, which also covers an R standing
                            ' right before the comma.
                            q = qchar
                            If CStr(q) = "R" Then
                                R = True
                            End If
                            localization = False
                        End If
                    End If

                Next
            End Sub
            ' Sets the ith bit of the bytearray to value
            Private Sub BitSet(ByRef i As Integer, ByVal bitnum As Integer, ByVal value As Boolean)
                ' Bit numbers outside 0 to 14 leave i unchanged. bitval is 2 to the power bitnum,
                ' built by doubling; bitnum 3 gives 8.
                Dim bitval As Integer

                If bitnum < 0 Or bitnum > 14 Then
                    Exit Sub
                End If

                bitval = 1
                Do While bitnum > 0
                    bitval = bitval * 2
                    bitnum = bitnum - 1
                Loop

                If value = True Then 'turn the bit on
                    i = (i Or bitval)
                Else    'turn the bit off
                    i = (i And Not bitval)
                End If
            End Sub

            Private Function BitRead(ByVal i As Integer, ByVal bitnum As Integer) As Boolean
                ' Out-of-range bit numbers read as False. For example, BitRead(38, 2) tests 38 And
                ' 4, which is 4, so it returns True.
                Dim bitval As Integer

                If bitnum < 0 Or bitnum > 14 Then
                    Return False
                End If

                bitval = 1
                Do While bitnum > 0
                    bitval = bitval * 2
                    bitnum = bitnum - 1
                Loop

                Return (i And bitval) <> 0
            End Function

#End Region

            ''' <summary>
            ''' Adds nothing for an entry without a quoted Q key. Otherwise it stores the flag, the
            ''' quoted key and the modifiers in the order 1 2 3 4 s c a w. Unless the flag is "+",
            ''' it may also store a shifted, "-"-prefixed variant based on the key's base form.
            ''' </summary>
            Private Sub AddQStr(ByVal ch As String, ByVal shft As Boolean, ByVal ctrl As Boolean, _
                                ByVal win As Boolean, ByVal alt As Boolean, ByVal S1 As Boolean, _
                                ByVal S2 As Boolean, ByVal S3 As Boolean, ByVal S4 As Boolean, ByVal flag As String)

                Dim KeyString As String = ""
                Dim LowCharCase As Char
                If ch = "" Then
                    Exit Sub
                End If

                ' Input "Q'x'cs" is written as "'x'sc", because the output order does not depend
                ' on the input order.
                KeyString = "'" & ch & "'"
                If S1 Then KeyString = KeyString & "1"
                If S2 Then KeyString = KeyString & "2"
                If S3 Then KeyString = KeyString & "3"
                If S4 Then KeyString = KeyString & "4"
                If shft Then KeyString = KeyString & "s"
                If ctrl Then KeyString = KeyString & "c"
                If alt Then KeyString = KeyString & "a"
                If win Then KeyString = KeyString & "w"
                QKeyStr.Add(flag & KeyString)

                ' A "+" entry yields only the string just added. An entry with flag "" or "-" goes
                ' on to the base-key variant.
                If flag = "+" Then Exit Sub 'Add only make code

                ' Only the first character of ch is checked. When ConvertToBaseKey returns True,
                ' the variant uses LowCharCase, always includes s, and is always prefixed "-"
                ' whatever the entry's flag was.
                If Keyboard.ConvertToBaseKey(ch.Chars(0), LowCharCase) Then
                    KeyString = "'" & LowCharCase & "'"
                    If S1 Then KeyString = KeyString & "1"
                    If S2 Then KeyString = KeyString & "2"
                    If S3 Then KeyString = KeyString & "3"
                    If S4 Then KeyString = KeyString & "4"
                    KeyString = KeyString & "s"
                    If ctrl Then KeyString = KeyString & "c"
                    If alt Then KeyString = KeyString & "a"
                    If win Then KeyString = KeyString & "w"
                    QKeyStr.Add("-" & KeyString)
                End If

            End Sub

            ''' <summary>
            ''' Builds two forms of one device-key entry that share the same D, W, S, R and P
            ''' suffix. DevKeyStr gets the quoted-character form when there is one; DevKeyStrIe
            ''' always gets the plain dot form from the full mask.
            ''' </summary>
            Private Sub AddDevStr(ByVal B As Integer, ByVal Bc As String, ByVal Bcadd As Integer, _
                                  ByVal bs As Boolean, ByVal D As Integer, ByVal W As Integer, _
                                  ByVal S As Integer, ByVal R As Boolean, ByVal P As Integer, ByVal flag As String)
                Dim Bstr As String
                Dim tempstr As String
                Dim i As Integer
                Dim KeyString As String = ""

                ' In the output, s comes first, then 9, then bits 0 to 8 in ascending order, so bs
                ' = 38 gives "B125" and adding bit 9 gives "B9125".
                If B <> 0 Then
                    KeyString = KeyString & "B"
                    If bs Then KeyString = KeyString & "s"
                    If BitRead(B, 9) Then KeyString = KeyString & "9"
                    For i = 0 To 8
                        If BitRead(B, i) Then KeyString = KeyString & i.ToString
                    Next
                End If
                ' With a quoted character, Bstr holds that character plus only the explicitly
                ' typed digits. KeyString still holds the full mask, including the dots added from
                ' the character.
                If Bc = "" Then
                    Bstr = KeyString
                Else
                    Bstr = "B'" & Bc & "'"
                    If bs Then Bstr = Bstr & "s"
                    If BitRead(Bcadd, 9) Then Bstr = Bstr & "9"
                    For i = 0 To 8
                        If BitRead(Bcadd, i) Then Bstr = Bstr & i.ToString
                    Next
                End If

                ' tempstr is the suffix shared by both output strings.
                tempstr = ""
                If D <> 0 Then
                    tempstr = tempstr & "D"
                    For i = 1 To 6
                        If BitRead(D, i) Then tempstr = tempstr & i.ToString
                    Next
                End If

                If W <> 0 Then
                    tempstr = tempstr & "W"
                    ' Only the lowest W bit is written: "W35" becomes "W3".
                    For i = 1 To 5
                        If BitRead(W, i) Then
                            tempstr = tempstr & i.ToString
                            Exit For
                        End If
                    Next
                End If

                If S <> 0 Then
                    tempstr = tempstr & "S"
                    For i = 1 To 4
                        If BitRead(S, i) Then tempstr = tempstr & i.ToString
                    Next
                End If

                If R Then tempstr = tempstr & "R"
                ' A P of 0 is omitted, so "P0" produces the same string as no P at all.
                If P <> 0 Then tempstr = tempstr & "P" & P.ToString

                ' An entry with neither B bits nor suffix fields adds nothing to either list, so a
                ' Q-only entry contributes only through AddQStr.
                If tempstr <> "" Or KeyString <> "" Then
                    DevKeyStr.Add(flag & Bstr & tempstr)
                    DevKeyStrIe.Add(flag & KeyString & tempstr)
                End If

            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Shows short messages on the braille display and through speech, one at a time, from a shared
    ''' queue. While a message is shown, keys reach ProntoKeyInfo or PS2KeyInfo to scroll it,
    ''' advance or dismiss it.
    ''' </summary>
    Friend Class UnobtrusiveMessage
        ''' <summary>
        ''' One queued message, with its braille text, speech text and hint type.
        ''' </summary>
        Private Class mdata
            Public brlmsg As String
            Public speechmsg As String
            Public type As enHintType

            Public Sub New(ByVal brlmessage As String, ByVal speechmessage As String, ByVal msgtype As enHintType)
                brlmsg = brlmessage
                speechmsg = speechmessage
                type = msgtype
            End Sub
        End Class

        ''' <summary>
        ''' Index 0 is the message currently shown; the other messages wait in arrival order.
        ''' </summary>
        Private Shared MsgQueue As New List(Of mdata)
        ''' <summary>
        ''' One braille output interface is shared by all messages, so scrolling and cursor state
        ''' belong to whichever message is shown.
        ''' </summary>
        Private Shared BO As New clsBrlOutIfc
        ''' <summary>
        ''' This is a Windows Forms timer, so Tick runs on the UI thread; it auto-hides hints and
        ''' alarms.
        ''' </summary>
        Private Shared WithEvents Timer As New System.Windows.Forms.Timer()

        ''' <summary>
        ''' Determines whether [is active].
        ''' </summary>
        ''' <returns></returns>
        Friend Shared Function IsActive() As Boolean
            ' Stays True while the shown message is still at the head of the queue, not only while
            ' other messages are pending.
            Return (MsgQueue.Count > 0)
        End Function

        ''' <summary>
        ''' Handles a braille-device key while a message is shown. consumed tells the caller whether
        ''' the key was used here.
        ''' </summary>
        Friend Shared Sub ProntoKeyInfo(ByVal ie As clsDeviceKeys, ByRef consumed As Boolean)

            Dim WasWhatWeExpected As Boolean = True
            Dim DoClear As Boolean = True
            Dim IsNext As Boolean = False
            ' Any key cancels auto-hide, so a message kept on screen by scrolling stays until
            ' another key dismisses it.
            Timer.Enabled = False

            With Keyboard.Commands
                ' Scrolling left moves the braille window within the message and keeps it shown.
                If ie.IsCommand(.Scoll_Left) Then
                    BO.JumpWindowLeft(ie.get_PDkeys().BrlDev)
                    BO.updateBrl(True)
                    DoClear = False
                ElseIf ie.IsCommand(.Scoll_Right) Then
                    IsNext = True
                    ' If the window could move right, the message stays. At its end,
                    ' NextMessageOrClose(True, False) drops only the head and shows the next
                    ' message, if any.
                    DoClear = Not BO.JumpWindowRight(ie.get_PDkeys().BrlDev, True)
                    BO.updateBrl(True)
                ElseIf ie.device_keys = NT_keys.CR_0 Then
                    DoClear = False
                    Timer.Enabled = False
                ElseIf ie.DeviceKeyString() = "P1" Then
                Else
                    ' Any other key still clears the queue below, because DoClear remains True.
                    ' That call returns False after clearing, so such a key is reported as not
                    ' consumed.
                    WasWhatWeExpected = False
                End If 'IsCommand(Scroll right
            End With 'Keyboard.Commands

            ' With IsNext False, NextMessageOrClose clears the whole queue and returns False. Only
            ' a scroll-right at the end of a message can make it return True.
            If DoClear AndAlso NextMessageOrClose(IsNext, False) Then WasWhatWeExpected = True
            consumed = WasWhatWeExpected
        End Sub

        ''' <summary>
        ''' Handles a keyboard key while a message is shown, using e.Handled to report whether the
        ''' key was taken.
        ''' </summary>
        Friend Shared Sub PS2KeyInfo(ByVal e As clsPS2Keys)

            Dim WasWhatWeExpected As Boolean = False
            Dim DoClear As Boolean = True

            ' A key release is swallowed without dismissing anything, so only the press acts on
            ' the message.
            If Not e.IsMakeCode Then
                DoClear = False
                WasWhatWeExpected = True
            Else
                Timer.Enabled = False
            End If

            ' On a key press the whole queue is cleared and the call returns False, so e.Handled
            ' stays False.
            If DoClear AndAlso NextMessageOrClose(False, False) Then WasWhatWeExpected = True
            e.Handled = WasWhatWeExpected
        End Sub
        ''' <summary>
        ''' Dismisses the message.
        ''' </summary>
        Public Shared Sub DismissMessage()
            ' Clears every queued message, not only the one shown, and then redisplays the active
            ' control.
            NextMessageOrClose(False, False)
        End Sub

        ''' <summary>
        ''' Shows the specified brlmsg.
        ''' </summary>
        ''' <param name="brlmsg">The brlmsg.</param>
        ''' <param name="speechmsg">The speechmsg.</param>
        ''' <param name="msgType">Type of the MSG.</param>
        Friend Shared Sub Show(ByVal brlmsg As String, ByVal speechmsg As String, ByVal msgType As enHintType)
            ' Dispensable messages are never queued, and hints are dropped when Presentation is 0.
            If msgType = enHintType.dispensable Then Exit Sub
            If MessageSettings.settings.Presentation = 0 And msgType = enHintType.hint Then Exit Sub

            MsgQueue.Add(New mdata(brlmsg, speechmsg, msgType))
            ' Output starts only for the first queued message; later ones wait until
            ' NextMessageOrClose advances.
            If MsgQueue.Count = 1 Then
                IssueMsg()
            End If 'If MsgQueue.Count = 1
        End Sub 'Show(ByVal brlmsg As String, ByVal speechmsg As String)

        ''' <summary>
        ''' Outputs the head of the queue without removing it; removal is left to
        ''' NextMessageOrClose.
        ''' </summary>
        Private Shared Sub IssueMsg()

            If MsgQueue.Count < 1 Then Exit Sub
            Dim mdat As mdata = MsgQueue(0)
            'Speech
            If mdat.type <> enHintType.hint OrElse MessageSettings.settings.Presentation = 1 OrElse MessageSettings.settings.Presentation = 2 Then
                If mdat.speechmsg <> "" Then
                    Audio.SpeakerSystem.speak(mdat.speechmsg, Nothing, False)
                End If
            End If

            'Braille
            If mdat.type <> enHintType.hint OrElse MessageSettings.settings.Presentation = 2 OrElse MessageSettings.settings.Presentation = 3 Then
                ' Non-hints always reach braille, and hints only when Presentation is 2 or 3. A
                ' hint under Presentation 1 is only spoken, starts no blocking or timer, and stays
                ' at the head until a key or DismissMessage removes it.
                Dim b As String = ""
                Dim BrlText As String = b & mdat.brlmsg
                ' The message is contracted before display, so the displayed text may differ in
                ' length from brlmsg.
                BrlText = BrailleServices.Contract(BrlText, True, False, 0, -1)

                BO.simple_text = BrlText
                ' Resetting the cursor makes each new message start at the beginning of the
                ' display window, even after the previous one was scrolled.
                BO.ResetCursor()
                BO.updateBrl(True)

                ' StartBlocking is paired with the StopBlocking call in NextMessageOrClose, which
                ' runs only once the queue is empty.
                StartBlocking()
                ' Only hints and alarms auto-hide: hints after the configured Timeout, alarms
                ' after 10000 ms. Any other type stays until a key is pressed.
                If MessageSettings.settings.HideAfterTimeout Then
                    If mdat.type = enHintType.hint Then
                        Timer.Interval = MessageSettings.settings.Timeout
                        Timer.Enabled = True
                    ElseIf mdat.type = enHintType.alarm Then
                        Timer.Interval = 10000
                        Timer.Enabled = True
                    End If
                End If

            End If
        End Sub 'Issuemsg


        ''' <summary>
        ''' Removes the shown message. An advance or a timeout keeps the rest of the queue; any
        ''' other call discards it. Returns True only when another message was issued.
        ''' </summary>
        Private Shared Function NextMessageOrClose(ByVal IsAdvanceCmd As Boolean, ByVal IsTimeOut As Boolean) As Boolean
            Dim ready_to_clear As Boolean = False
            If MsgQueue.Count > 0 Then MsgQueue.RemoveAt(0)

            ' A plain dismissal, from a key or DismissMessage, empties the queue so that no
            ' pending message appears afterwards.
            If Not IsAdvanceCmd And Not IsTimeOut Then
                MsgQueue.Clear()
            End If

            If MsgQueue.Count > 0 Then 'there are more messages
                ' The next message is issued right away and may start its own timer.
                IssueMsg()
                ready_to_clear = True
            Else
                StopBlocking()

                ' After the last message the focused control is shown again. It is kept silent
                ' after an advance or timeout, and spoken after a plain dismissal.
                If FormReader.ActiveForm IsNot Nothing Then
                    Dim KeepSilenceOnThisItem As Boolean = False
                    If IsAdvanceCmd Or IsTimeOut Then KeepSilenceOnThisItem = True
                    FormReader.ActiveForm.ShowActiveControl(enPresentationType.ControlGotFocus, True, KeepSilenceOnThisItem, False)
                End If

                ready_to_clear = False
            End If

            Return ready_to_clear
        End Function


        ''' <summary>
        ''' The timer is one-shot: it is disabled first, then only the head is dropped, so any
        ''' queued messages are still shown in turn.
        ''' </summary>
        Private Shared Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
            Timer.Enabled = False
            NextMessageOrClose(False, True)
        End Sub

    End Class 'Unobtrusive Message

End Class 'FormReader

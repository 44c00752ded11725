' A single shared form shows interactive prompts, volatile notices and help texts on braille and
' speech. The public Shared Show, ShowVolatile, ShowMessage and ShowHelp calls create one instance
' on first use through InitObject and pass everything to init. init sets the text, speech, visible
' buttons, callback and optional timer, then shows and activates the form. Button clicks, device
' keys, PS2 keys and the timer all end in DoExit, which calls the current callback, then every
' superseded callback with Cancel, then shows any queued message or hides the form. The shared
' flags IsOccupied and IsOccupiedByMessage record whether a box is up and whether it is a volatile
' message, so a new volatile message is merged into one already visible.
Imports Pronto.ScreenManagement
Imports Pronto.ScreenManagement.ScreenManager
Imports Pronto.FormReader

Namespace StandardDialogs
Partial Public Class MsgBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Receives the answer of the box; callbacks of boxes that were replaced or deactivated before
    ''' an answer are invoked with DialogResult.Cancel by DoOldCallbacks.
    ''' </summary>
    Public Delegate Sub MsgBoxDone(ByVal DlgResult As System.Windows.Forms.DialogResult)
    Public Delegate Sub NextControl_SayOnSpeech(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)
    ''' <summary>
    ''' init maps each value to the visible buttons; YesAllNoCancel reuses BtOK relabelled as
    ''' YesAll, so an OK result then means yes to all.
    ''' </summary>
    Public Enum enButtons
        OK
        YesNo
        YesNoCancel
        YesAllNoCancel
        OKCancel
    End Enum
    Public Enum enHintType
        dispensable
        hint
        warning
        alarm
    End Enum
    ''' <summary>
    ''' ShowMessage branches on this: hint_speechonly is only spoken, hint follows the presentation
    ''' setting, warning and error get no timeout, and SKey and reply use the default 10000 ms
    ''' timeout.
    ''' </summary>
    Public Enum enMessageType
        SKey
        reply
        hint
        hint_speechonly
        warning
        [error]
    End Enum
    ''' <summary>
    ''' DoDefaultButtonClick acts on this only when the named button is visible for the current
    ''' button set; "no" makes the default-button command do nothing.
    ''' </summary>
    Public Enum enDefaultBt
        no
        BtYes
        BtOK
        BtNo
        BtCancel
    End Enum

    ''' <summary>
    ''' Braille text, speech text and parser control of a message held in WaitingMessages, which
    ''' DoExit replays through ShowVolatile when the box becomes free.
    ''' </summary>
    Private Class Message
        Public BrlMessage As String
        Public SpMessage As String
        Public SpParserCtrl As ParserControl
        Public Sub New(ByVal BrlMessage As String, ByVal SpMessage As String, ByVal SpParserCtrl As ParserControl)
            Me.BrlMessage = BrlMessage
            Me.SpMessage = SpMessage
            Me.SpParserCtrl = SpParserCtrl
        End Sub
    End Class

    ''' <summary>
    ''' Created by InitObject on first use and reused by every later call, so all boxes share one
    ''' form, one timer and one callback slot.
    ''' </summary>
    Private Shared MsgBoxObject As MsgBox
    Private Shared IsOccupied As Boolean ' true, if there is a volatile message visible
    ''' <summary>
    ''' Callbacks of boxes that were replaced or deactivated before an answer; drained oldest first
    ''' by DoOldCallbacks.
    ''' </summary>
    Private Shared OldCallbacks As ArrayList
    ''' <summary>
    ''' Renders the form to braille and speech and raises the key and output events handled below.
    ''' </summary>
    Protected WithEvents FormReader As FormReader
    Private DefaultButton As enDefaultBt
    ''' <summary>
    ''' Callback of the box now shown; it is set to Nothing before being invoked so that a reentrant
    ''' call cannot fire it twice.
    ''' </summary>
    Private MyCallBackFn As MsgBoxDone
    Private SpeechMsg As String
    Private SpeechParserCtrl As ParserControl
    ''' <summary>
    ''' Set by init so that the first speech output for TbMessage speaks SpeechMsg in place of the
    ''' normal content.
    ''' </summary>
    Private FirstTime As Boolean
    Private IsHelpBox As Boolean = False
    ''' <summary>
    ''' True while the initial speech message is still being spoken; TimeOut_Tick delays the exit
    ''' while it is set.
    ''' </summary>
    Private FirstSpeechMessagePending As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    ''' <summary>
    ''' Leaving the window counts as abandoning the box: the timer stops, both flags clear and its
    ''' callback is queued and then run with Cancel; the form itself is not hidden here.
    ''' </summary>
    Private Sub MsgBox_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs)
        StopTimeout()
        If IsOccupied Then
            IsOccupied = False
            IsOccupiedByMessage = False
            If Not MyCallBackFn Is Nothing Then
                OldCallbacks.Add(MyCallBackFn)
                MyCallBackFn = Nothing
            End If
        End If
        DoOldCallbacks()
    End Sub
    Private Shared Sub InitObject()
        If MsgBoxObject Is Nothing Then
            MsgBoxObject = New MsgBox
        End If
    End Sub

    ''' <summary>
    ''' The Deactivate handler is attached here by AddHandler rather than by a Handles clause.
    ''' </summary>
    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        BtYes.Text = Strings.Buttons.Yes
        BtNO.Text = Strings.Buttons.No
        Btcancel.Text = Strings.Buttons.Cancel
        OldCallbacks = New ArrayList
        MyCallBackFn = Nothing
        IsOccupied = False 'no volatile message
        AddHandler Deactivate, AddressOf MsgBox_Deactivate
    End Sub

    ''' summary: called by different Public Shared Sub Show()
    ''' parameters: 
    '''  msg:     the text to be shown 
    '''  SpeechMsg: the text to be spoken initially. 
    '''  buttons: which buttons shall be active
    '''  defaultbutton: if enter is pressed, this button will trigger an event (like click)
    '''  callback_fn: function, to be called, when focus is released, can be nothing
    '''  timeout:  if > 0, this messagebox will timeout after #timeout milliseconds
    ''' 
    Private Sub init(ByVal BrlMsg As String, ByVal SpeechMsg As String, ByVal buttons As enButtons, ByVal defaultbutton As enDefaultBt, ByVal callback_fn As MsgBoxDone, ByVal timeout As Integer, ByVal IsHelp As Boolean, ByVal IsMessage As Boolean, Optional ByVal parserCtrl As ParserControl = Nothing)

        ' A volatile message arriving while another is visible is appended to it: visible "Saved"
        ' plus new "Printing" gives braille "Saved Printing" and speech "Saved . Printing", and
        ' the earlier parser control replaces the new one.
        If IsOccupiedByMessage And IsMessage Then
            ' get previous message information together with the current information
            SpeechMsg = Me.SpeechMsg + " . " + SpeechMsg
            parserCtrl = Me.SpeechParserCtrl
            BrlMsg = TbMessage.Text & " " & BrlMsg
        End If
        StopTimeout()
        ' A box still open with a callback is superseded; its callback is queued and fired with
        ' Cancel by DoOldCallbacks at the end of init, which also happens to a merged message's
        ' callback.
        If IsOccupied And (Not MyCallBackFn Is Nothing) Then
            OldCallbacks.Add(MyCallBackFn)
        End If
        ' just in case the user has possibly changed the whole word setting recently
        TbMessage.ShowWholeWords = Braille.BrailleSettings.WholeWordsOnMessages
        IsOccupiedByMessage = IsMessage
        IsOccupied = True
        MyCallBackFn = callback_fn
        IsHelpBox = IsHelp
        TbMessage.Text = BrlMsg
        Me.DefaultButton = defaultbutton
        ' Only Nothing falls back to the braille text (after any merge); an empty string is kept,
        ' and FormReader_ON_SpeechOut then speaks nothing.
        If SpeechMsg Is Nothing Then
            Me.SpeechMsg = TbMessage.Text
        Else
            Me.SpeechMsg = SpeechMsg
        End If
        If parserCtrl Is Nothing Then
            SpeechParserCtrl = ParserControl.Normal
        Else
            SpeechParserCtrl = parserCtrl
        End If
        TbMessage.ParserControlData = SpeechParserCtrl
        FirstTime = True
        ' Reset every time because the YesAllNoCancel case renames this button.
        BtOK.Text = Strings.Buttons.OK
        Select Case buttons
            Case enButtons.OK
                BtYes.Visible = False
                BtOK.Visible = True
                BtNO.Visible = False
                Btcancel.Visible = False
            Case enButtons.YesNo
                BtYes.Visible = True
                BtOK.Visible = False
                BtNO.Visible = True
                Btcancel.Visible = False
            Case enButtons.YesNoCancel
                BtYes.Visible = True
                BtOK.Visible = False
                BtNO.Visible = True
                Btcancel.Visible = True
            Case enButtons.YesAllNoCancel
                BtYes.Visible = True
                BtOK.Visible = True
                BtNO.Visible = True
                Btcancel.Visible = True
                BtOK.Text = Strings.Buttons.YesAll
            Case enButtons.OKCancel
                BtYes.Visible = False
                BtOK.Visible = True
                BtNO.Visible = False
                Btcancel.Visible = True
        End Select
        ' Zero or a negative value starts no timer, so the box stays until answered.
        If timeout > 0 Then
            StartTimeOut(timeout)
        End If

        MyBase.Show()
        ' Activate, not Focus: under Mono a box that is still shown (deactivated, not hidden) or
        ' opened over a dialog stays behind it unless it is brought to the front.
        Me.Activate()
        TbMessage.Focus()
        ' Superseded callbacks run only after the new box is shown and focused.
        DoOldCallbacks()

    End Sub

    ''' <summary>
    ''' The flags are cleared before the callback runs, so the callback may open another box; then
    ''' IsOccupied is true again, no queued message is shown and the form stays visible. Exceptions
    ''' from the callback are swallowed.
    ''' </summary>
    Private Sub DoExit(ByVal result As System.Windows.Forms.DialogResult)
        StopTimeout()
        IsOccupied = False
        IsOccupiedByMessage = False
        If Not MyCallBackFn Is Nothing Then
            Dim fn As MsgBoxDone
            fn = MyCallBackFn
            MyCallBackFn = Nothing
            Try
                fn.Invoke(result)
            Catch ex As Exception

            End Try
        End If
        DoOldCallbacks() ' that was hidden by the actual dialog

        ' if there are some old messages awaiting to appear, do this
        If Not IsOccupied AndAlso WaitingMessages.Count > 0 Then
            Dim msg As Message = CType(WaitingMessages.Item(0), Message)
            WaitingMessages.RemoveAt(0)
            ShowVolatile(msg.BrlMessage, msg.SpMessage, msg.SpParserCtrl, MessageSettings.settings.CurrentTimeout)
        End If

        If Not IsOccupied Then
            Try
                Me.Hide() ' if not I couldn't select the text in the Drawing edit control. But Why?
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Each entry is removed before it is invoked, so a callback that opens another box never meets
    ''' itself again in the list; Nothing entries are just dropped.
    ''' </summary>
    Private Sub DoOldCallbacks()
        While OldCallbacks.Count > 0
            If Not OldCallbacks.Item(0) Is Nothing Then
                Dim fn As MsgBoxDone
                fn = OldCallbacks.Item(0)
                OldCallbacks.RemoveAt(0)
                fn.Invoke(DialogResult.Cancel)
            Else
                OldCallbacks.RemoveAt(0)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Disabling before setting the interval restarts the countdown from the full new interval even
    ''' if the timer was already running.
    ''' </summary>
    Private Sub StartTimeOut(ByVal maxtime As Integer)
        If TimeOut.Enabled Then
            TimeOut.Enabled = False
        End If
        TimeOut.Interval = maxtime
        TimeOut.Enabled = True
    End Sub
    Private Sub StopTimeout()
        TimeOut.Enabled = False
    End Sub

    Private Sub BtYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtYes.Click
        DoExit(System.Windows.Forms.DialogResult.Yes)
    End Sub
    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtOK.Click
        DoExit(System.Windows.Forms.DialogResult.OK)
    End Sub
    Private Sub BtNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtNO.Click
        DoExit(System.Windows.Forms.DialogResult.No)
    End Sub
    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        DoExit(System.Windows.Forms.DialogResult.Cancel)
    End Sub
    ''' <summary>
    ''' Selecting all text on focus lets the whole message be read or replaced at once.
    ''' </summary>
    Private Sub TbMessage_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TbMessage.GotFocus
        TbMessage.SelectAll()
    End Sub
    Private Sub DoDefaultButtonClick()
        Select Case DefaultButton
            Case enDefaultBt.BtYes
                If BtYes.Visible Then
                    DoExit(System.Windows.Forms.DialogResult.Yes)
                End If
            Case enDefaultBt.BtOK
                If BtOK.Visible Then
                    DoExit(System.Windows.Forms.DialogResult.OK)
                End If
            Case enDefaultBt.BtNo
                If BtNO.Visible Then
                    DoExit(System.Windows.Forms.DialogResult.No)
                End If
            Case enDefaultBt.BtCancel
                If Btcancel.Visible Then
                    DoExit(System.Windows.Forms.DialogResult.Cancel)
                End If
            Case enDefaultBt.no
                ' no default button
        End Select
    End Sub

    ''' <summary>
    ''' While a volatile message is shown, a key that maps to both Scoll_Right and MsgBox_Exit
    ''' closes it with OK only when the text box cannot scroll further right; otherwise the key goes
    ''' on to scroll.
    ''' </summary>
    Protected Sub FormReader_ON_DeviceKey(ByVal c As clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
        Dim Key As String

        Key = ie.DeviceKeyString
        ' first deal with possible commands in reaction to any text box actions
        If IsOccupiedByMessage Then
            If ie.IsCommand(Keyboard.Commands.Scoll_Right) AndAlso ie.IsCommand(Keyboard.Commands.MsgBox_Exit) Then
                If c.C Is TbMessage Then
                    Dim tb As clsTextBoxControl = CType(FormReader.ActiveControl, clsTextBoxControl)
                    If Not tb.CanScrollRight(ie.get_PDkeys().BrlDev) Then
                        Consumed = True
                        DoExit(System.Windows.Forms.DialogResult.OK)
                        Exit Sub
                    End If
                End If
            End If
            ' MsgBox_Navigate is left unconsumed for the FormReader; MsgBox_Exit closes a volatile
            ' message with OK.
            If ie.IsCommand(Keyboard.Commands.MsgBox_Navigate) Then
                'let the forms reader deal with it
            ElseIf ie.IsCommand(Keyboard.Commands.MsgBox_Exit) Then
                Consumed = True
                DoExit(System.Windows.Forms.DialogResult.OK)
                Exit Sub
            End If
        End If
        ' Any device key string containing the letter D or W stops the timeout, so the box then
        ' stays until answered.
        If Key.IndexOfAny("DW".ToCharArray) >= 0 Then
            StopTimeout()
        End If
        ' On the message text the default-button, cancel, help and "P1" keys are handled; setting
        ' Consumed back to False passes every other key on.
        If (c.C Is TbMessage) Then 'control within this message box
            Consumed = True
            With Keyboard.Commands
                If ie.IsCommand(.Button_ActivateDefaultButton) Then
                    DoDefaultButtonClick()
                ElseIf ie.IsCommand(.Button_ActivateCancelButton) Then
                    DoExit(System.Windows.Forms.DialogResult.Cancel)
                ElseIf ie.IsCommand(.Help) Then
                    ' Only a help box opened while Config.EditLocalize is set answers Help with
                    ' Yes; otherwise Help is passed on.
                    If IsHelpBox AndAlso Config.EditLocalize Then
                        DoExit(System.Windows.Forms.DialogResult.Yes)
                    Else
                        Consumed = False
                    End If
                ElseIf Key = "P1" Then
                    DoExit(System.Windows.Forms.DialogResult.Cancel)
                Else
                    Consumed = False
                End If
            End With


        Else
            Consumed = True
            If ie.IsCommand(Keyboard.Commands.Button_ActivateCancelButton) Then
                DoExit(System.Windows.Forms.DialogResult.Cancel)
            Else
                Consumed = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keys already handled elsewhere are ignored; for a volatile message MsgBox_Exit is consumed
    ''' on both press and release but closes with OK only on the make code.
    ''' </summary>
    Private Sub FormReader_ON_Key(ByVal C As clsControl, ByVal e As Keyboard.clsPS2Keys) Handles FormReader.ON_Key
        If e.Handled Then
            Exit Sub
        End If
        If IsOccupiedByMessage Then
            If e.IsCommand(Keyboard.Commands.MsgBox_Navigate) Then
                'let the forms reader deal with it
            ElseIf e.IsCommand(Keyboard.Commands.MsgBox_Exit) Then
                e.Handled = True
                If e.IsMakeCode Then
                    DoExit(System.Windows.Forms.DialogResult.OK)
                End If
                Exit Sub
            End If
        End If
        ' Handled is set first and reset to False for each key that is not acted on below.
        e.Handled = True

        With Keyboard.Commands
            If e.IsCommand(.Button_ActivateDefaultButton) Then ' Space toggles the current button
                If C.C Is TbMessage Then
                    If e.IsMakeCode Then
                        DoDefaultButtonClick()
                    End If
                Else
                    e.Handled = False
                End If
            ElseIf e.IsCommand(.Button_ActivateCancelButton) Then ' ESCAPE activates the cancel button
                ' Cancel acts on the key release, while the default button acts on the press.
                If Not e.IsMakeCode Then
                    DoExit(System.Windows.Forms.DialogResult.Cancel)
                End If
            ElseIf e.IsCommand(.Help) AndAlso (C.C Is TbMessage) Then
                If IsHelpBox AndAlso Config.EditLocalize Then
                    DoExit(System.Windows.Forms.DialogResult.Yes)
                Else
                    e.Handled = False
                End If
            Else
                e.Handled = False
            End If
        End With
    End Sub
    Private Sub FormReader_ON_BrailleOut(ByVal C As FormReader.clsControl, ByRef S As String, ByRef A As String) Handles FormReader.ON_BrailleOut
        If C.C Is TbMessage Then
            A = "" ' cursor position caret will not be shown.
        End If
    End Sub
    ''' <summary>
    ''' The first output for the message text is replaced by speaking SpeechMsg with a completion
    ''' callback; later, when focus returns from a button, the label reads the messagebox title and
    ''' the message.
    ''' </summary>
    Private Sub FormReader_ON_SpeechOut(ByVal C As clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        If C.C Is TbMessage Then
            If FirstTime Then
                FirstSpeechMessagePending = True
                content = ""
                label = ""
                FirstTime = False
                ' With an empty speech message nothing is spoken and the pending flag clears at
                ' once, so the timeout is not delayed.
                If SpeechMsg <> "" Then
                    Dim cb As New Audio.clsSpeaker.SpeechNotifications(AddressOf SpeechCallback, Nothing, Nothing)
                    Audio.SpeakerSystem.speak(SpeechMsg, ContentSpeechControl, -1, Nothing, cb, False, False)
                Else
                    FirstSpeechMessagePending = False
                End If
            ElseIf IsFocusedElementMessage Then
                ' focus changes between message box buttons and the content
                content = ""
                label = Pronto.Strings.General.Sp_Messagebox & ": " & SpeechMsg
            ElseIf content <> "" Then
                label = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both end of speech and discarded speech clear the pending flag; other notification types
    ''' leave it set.
    ''' </summary>
    Private Sub SpeechCallback(ByVal status As Pronto.Audio.clsSpeaker.SpeechNotifications.NotificationTypes, ByVal cookie As Object)
        Select Case status
            Case Audio.clsSpeaker.SpeechNotifications.NotificationTypes.EndOfSpeech, Audio.clsSpeaker.SpeechNotifications.NotificationTypes.SpeechDiscarded
                FirstSpeechMessagePending = False
        End Select
    End Sub
    ''' <summary>
    ''' While the first speech is pending the timer re-ticks every 500 ms: a 3000 ms timeout with 5
    ''' s of speech ticks at 3, 3.5, 4, 4.5 and 5 s, closing with Cancel on the first tick after the
    ''' speech ended.
    ''' </summary>
    Private Sub TimeOut_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeOut.Tick
        If FirstSpeechMessagePending Then
            ' wait longer until the first speech message has been spoken
            TimeOut.Interval = 500
        Else
            DoExit(System.Windows.Forms.DialogResult.Cancel)
        End If
    End Sub
    ''' <summary>
    ''' The same text serves as braille and speech, with the hint type passed through unchanged.
    ''' </summary>
    Public Shared Sub ShowHint(ByVal Message As String, ByVal msgType As enHintType)
        UnobtrusiveMessage.Show(Message, Message, msgType)
    End Sub
    Public Shared Sub ShowMessage(ByVal BrlMessage As String, ByVal SpeechMessage As String, ByVal MessageType As enMessageType)
        ShowMessage(BrlMessage, SpeechMessage, MessageType, Nothing)
    End Sub
    Public Shared Sub ShowMessage(ByVal BrlMessage As String, ByVal SpeechMessage As String, ByVal MessageType As enMessageType, ByVal SpeechParserControl As ParserControl)
        ' Speech-only hints are spoken unless the presentation setting is suppress, and never open
        ' the box.
        If MessageType = enMessageType.hint_speechonly Then
            If MessageSettings.settings.Presentation <> MessageSettings.Message_Settings.enPresentation.suppress Then
                Audio.SpeakerSystem.speak(SpeechMessage, SpeechParserControl, -1, Nothing, Nothing, False, False)
            End If
        ElseIf MessageType = enMessageType.hint Then
            ' Ordinary hints follow the presentation setting; BrailleOnly passes an empty speech
            ' text so nothing is spoken.
            Select Case MessageSettings.settings.Presentation
                Case MessageSettings.Message_Settings.enPresentation.suppress

                Case MessageSettings.Message_Settings.enPresentation.Speech
                    Audio.SpeakerSystem.speak(SpeechMessage, SpeechParserControl, -1, Nothing, Nothing, False, False)
                Case MessageSettings.Message_Settings.enPresentation.BrailleAndSpeech
                    ShowVolatile(BrlMessage, SpeechMessage, SpeechParserControl, MessageSettings.settings.CurrentTimeout)
                Case MessageSettings.Message_Settings.enPresentation.BrailleOnly
                    ShowVolatile(BrlMessage, "", Nothing, MessageSettings.settings.CurrentTimeout)
            End Select
        ElseIf MessageType = enMessageType.warning OrElse MessageType = enMessageType.error Then
            'timeout never
            ShowVolatile(BrlMessage, SpeechMessage, SpeechParserControl, 0)
        Else
            ' all other messages
            ShowVolatile(BrlMessage, SpeechMessage, SpeechParserControl) ' 10 seconds
        End If
    End Sub
    ''' <summary>
    ''' The one text serves as both braille and speech.
    ''' </summary>
    Public Shared Sub ShowMessage(ByVal Message As String, ByVal MessageType As enMessageType)
        ShowMessage(Message, Message, MessageType)
    End Sub
    Public Shared Sub DismissLastMessage()
        UnobtrusiveMessage.DismissMessage()
    End Sub
    ''' summary: all Pronto messages which shall only be shown volatile and not be interactive
    ''' parameters:
    '''  timeout:     how long to show that dialog
    Private Shared WaitingMessages As New ArrayList
    ''' <summary>
    ''' Volatile messages are OK-only with OK as default and are marked as messages, so they merge
    ''' with a visible message; a timeout of 0 keeps them until answered.
    ''' </summary>
    Public Shared Sub ShowVolatile(ByVal BrlMsg As String, ByVal SpeechMsg As String, ByVal SpeechParserControl As ParserControl, Optional ByVal timeout_ms As Integer = 10000, Optional ByVal callback_fn As MsgBoxDone = Nothing)
        InitObject()
        MsgBoxObject.init(BrlMsg, SpeechMsg, enButtons.OK, enDefaultBt.BtOK, callback_fn, timeout_ms, False, True, SpeechParserControl)
    End Sub
    ''' <summary>
    ''' Without a parser control init uses ParserControl.Normal, and a Nothing speech text makes the
    ''' braille text be spoken.
    ''' </summary>
    Public Shared Sub ShowVolatile(ByVal BrlMsg As String, Optional ByVal SpeechMsg As String = Nothing, Optional ByVal timeout_ms As Integer = 10000, Optional ByVal callback_fn As MsgBoxDone = Nothing)
        InitObject()
        MsgBoxObject.init(BrlMsg, SpeechMsg, enButtons.OK, enDefaultBt.BtOK, callback_fn, timeout_ms, False, True)
    End Sub

    ''' <summary>
    ''' Unlike IsOccupied this is true only for volatile messages, so interactive boxes are never
    ''' merged with later messages and get the plain key handling without MsgBox_Exit and
    ''' MsgBox_Navigate.
    ''' </summary>
    Private Shared IsOccupiedByMessage As Boolean = False ' true, if there is a volatile message visible
    ''' <summary>
    ''' Interactive box without timeout and without merging; with the default "no", the
    ''' default-button command does nothing.
    ''' </summary>
    Public Shared Sub Show(ByVal msg As String, ByVal SpeechMsg As String, ByVal buttons As enButtons, Optional ByVal defaultbutton As enDefaultBt = enDefaultBt.no, Optional ByVal callback_fn As MsgBoxDone = Nothing)
        InitObject()
        MsgBoxObject.init(msg, SpeechMsg, buttons, defaultbutton, callback_fn, 0, False, False)
    End Sub
    ''' <summary>
    ''' Same as the overload above, with the braille text also used as the speech text.
    ''' </summary>
    Public Shared Sub Show(ByVal msg As String, ByVal buttons As enButtons, Optional ByVal defaultbutton As enDefaultBt = enDefaultBt.no, Optional ByVal callback_fn As MsgBoxDone = Nothing)
        InitObject()
        MsgBoxObject.init(msg, msg, buttons, defaultbutton, callback_fn, 0, False, False)
    End Sub
    ''' <summary>A message answered with OK, its braille and speech texts given (as the e-mail client shows its messages).</summary>
    Public Shared Sub Show(ByVal msg As String, ByVal SpeechMsg As String)
        Show(msg, SpeechMsg, enButtons.OK, enDefaultBt.BtOK)
    End Sub
    ''' <summary>
    ''' The help box is OK-only with no timeout and is flagged as help, so the Help command inside
    ''' it answers Yes when Config.EditLocalize is set.
    ''' </summary>
    Friend Shared Sub ShowHelp(ByVal ld As clsLocData, ByVal callback As MsgBoxDone, Optional ByVal issuingKeyboard As enIssuingKeyboard = enIssuingKeyboard.unknown)
        InitObject()

        Dim MsgStr As String = ""
        Dim SpStr As String = ""
        MsgStr = ld.GetHelp(False, issuingKeyboard)
        SpStr = ld.GetHelp(True, issuingKeyboard)
        ' When the braille help is empty the AutoSpeech text replaces both texts, even a speech
        ' help that was not empty.
        If MsgStr = "" AndAlso ld.AutoSpeech <> "" Then
            MsgStr = ld.AutoSpeech
            SpStr = ld.AutoSpeech
        End If
        ' With neither help nor AutoSpeech the fixed no-help message is shown and spoken.
        If MsgStr = "" Then
            MsgStr = Strings.General.Msg_NoHelpAvailable
            SpStr = MsgStr
        End If

        MsgBoxObject.init(MsgStr, SpStr, enButtons.OK, enDefaultBt.BtOK, callback, 0, True, False)
    End Sub
End Class
End Namespace

' Turns the active form and the program menu into braille and speech output, and routes
' braille-device keys and PC keyboard keys to an open menu, to accelerators and help, or else to
' the active form. When a key is consumed, the key handlers raise EndOfKeyProcessing. Output is
' deferred: GotInfo sets PresentBraille/PresentSpeech on ActiveForm and arms a 25 ms timer. Once
' its countdown runs out, the timer renders either the open menu or the active control, then
' clears those flags. Text is built from presentation templates whose placeholder names are filled
' in, and braille parts are contracted by BrailleServices.Contract. The state is shared by all
' instances (ActiveForm, MyMenu, timer, WaitTime), and Init must run before GotInfo because it
' creates the timer.
Partial Public Class FormReader
    'Aktuelles Formular
    Private Shared _ActiveForm As FormReader = Nothing
    ''' <summary>
    ''' Holds the previous non-Nothing ActiveForm; the ActiveForm setter updates it, so after
    ''' ActiveForm is set to Nothing it still points at the form just left.
    ''' </summary>
    Friend Shared LastActiveForm As FormReader = Nothing
    ''' <summary>
    ''' Forms walked by UpdateMenuShortcuts to refresh each form's localized menu entries.
    ''' </summary>
    Private Shared Forms As New ArrayList()


    Private Shared JumpBackAfterHelp_MenuItem As MenuItem
    Private Shared JumpBackAfterHelp_Form As Form = Nothing

    Public Shared IsFocusedElementMessage As Boolean = False
    Friend pF As Form
    ' used at braille display events
    Private Shared MyMenu_BrlOut As Braille.clsBrlOutIfc = Nothing
    ''' <summary>
    ''' While true, ShowMenu_Sp keeps the parent menu name in the spoken text; InfoTimer_Tick resets
    ''' it after each menu presentation.
    ''' </summary>
    Public Shared FlagMenuChange As Boolean = False

    Private Shared frmEditLocalize As EditLocalize
    Private _resetBlocked As Boolean

    ' Lokale Variablen für Informationsverarbeitung
    Private Shared WaitTime As Integer

    ''' <summary>
    ''' Ticks every 25 ms while enabled; InfoTimer_Tick counts WaitTime down and switches the timer
    ''' off when it presents.
    ''' </summary>
    Private Shared WithEvents InfoTimer As System.Windows.Forms.Timer

    Private Declare Function GetForegroundWindow Lib "CoreDLL" () As IntPtr
    Private Declare Function LocalAlloc Lib "CoreDLL.DLL" (ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr
    Private Declare Function LocalFree Lib "CoreDLL.DLL" (ByVal hMem As IntPtr) As IntPtr

    ''' <summary>
    ''' Created disabled so nothing is presented until GotInfo_Shared arms it. With WaitTime raised
    ''' to 2, ticks go 2→1, 1→0, then present, so output follows about three ticks (roughly 75 ms)
    ''' after the last request.
    ''' </summary>
    Private Shared Sub InitInfoTimer()
        InfoTimer = New System.Windows.Forms.Timer
        ' in milli seconds
        InfoTimer.Interval = 25
        InfoTimer.Enabled = False
    End Sub


    ' Events
    Private Shared WithEvents MyMenu As clsMenu
    Private _ActiveControl As clsControl

    Private Controls As ArrayList
    Private DefaultButton As Button
    Private CancelButton As Button
    Private WithEvents TitleButton As Global.Pronto.Controls.Button

    ''' <summary>
    ''' Raised from PrepareBrailleOut; a handler may rewrite the braille text, which makes
    ''' PrepareBrailleOut hide its markers.
    ''' </summary>
    Public Event ON_BrailleOut As ON_BrailleOutEventHandler

    Public Event ON_SpeechOut As ON_SpeechOutEventHandler

    Public Event ON_NeedDescription As ON_NeedDescriptionEventHandler

    Public Event ON_DeviceKey As ON_DeviceKeyEventHandler

    Public Event ON_Key As ON_KeyEventHandler

    Public Event ON_EndOfKeyProcessing As ON_EndOfKeyProcessingEventHandler

    Public Event ON_MenuOpened As ON_MenuOpenedEventHandler

    Public Event ON_MenuClosed As ON_MenuClosedEventHandler

    Public Event ON_MenuItemChanged As ON_MenuItemChangedEventHandler

    ' Local objects
    Friend LocMenuList As ArrayList
    Private ActualLocData As clsLocData
    Private Shared SharedStringObjects As New List(Of clsStringObject)

    ''' <summary>
    ''' Removes every line feed from s, while keeping a caller's cursor on the same character. For
    ''' each removed LF that lay before index, index is lowered by one. Example: "ab" &amp; LF &amp;
    ''' "cd" with index 4 (the 'd') becomes "abcd" with index 3. Carriage returns are left in place.
    ''' </summary>
    Friend Shared Function LFfilter(ByVal s As String, Optional ByRef index As Integer = 0) As String
        Do
            Dim pos As Integer = s.IndexOf(vbLf)
            If pos = -1 Then
                Exit Do
            End If
            s = s.Remove(pos, 1)
            If index <> 0 AndAlso index > pos Then
                index -= 1
            End If
        Loop
        Return s
    End Function

    ''' <summary>
    ''' Builds a speech template by joining Prefix, Name and Postfix of each visible item, so
    ''' placeholder names stay in the text for later substitution. The _ACCELERATOR_ item is dropped
    ''' along with its prefix and postfix unless the accelerator is exactly one character and
    ''' SpeakAccelerator is on.
    ''' </summary>
    Private Shared Function GetSpeechTemplate(ByVal TemplateItems As List(Of StandardDialogs.SelectAndSortItems.PresentationItem), ByVal Accelerator As String) As String
        Dim template As String = ""
        For Each item As StandardDialogs.SelectAndSortItems.PresentationItem In TemplateItems
            If item.IsVisible Then
                If item.Name = "_ACCELERATOR_" And (Not (Accelerator.Length = 1) Or Not Accelerators.settings.SpeakAccelerator) Then
                    Continue For
                End If
                template = template & item.Prefix & item.Name & item.Postfix
            End If
        Next
        Return template
    End Function

    ''' <summary>
    ''' Fills a speech template and tidies its spacing. The accelerator is spelled out or removed,
    ''' and the label and status are inserted. The result is trimmed, and runs of spaces shrink to
    ''' one. If Label is Nothing or the reading voice is used for it, the _LABEL_ token is not
    ''' replaced. Example: "_ACCELERATOR_, _LABEL_ _STATUS_" with no accelerator becomes ", _LABEL_
    ''' …", and templateReplace then strips the ", ".
    ''' </summary>
    Friend Shared Function PrepareSpeechOut(ByVal Template As String, ByVal Label As String, ByVal UseReadingVoiceForLabel As Boolean, ByVal Accelerator As String, ByVal Status As String) As String
        Dim pos As Integer
        Dim result As String = Template
        ' The single accelerator character is spoken through GetSpellText, so it is spelled rather
        ' than read as a word.
        If Accelerator.Length = 1 And Accelerators.settings.SpeakAccelerator Then
            result = templateReplace(result, "_ACCELERATOR_", Audio.SpeakerSystem.GetSpellText(Accelerator(0), 1))
        Else
            result = templateReplace(result, "_ACCELERATOR_", "")
        End If
        If Label IsNot Nothing AndAlso Not UseReadingVoiceForLabel Then
            result = templateReplace(result, "_LABEL_", Label)
        End If
        result = templateReplace(result, "_STATUS_", Status)
        result = result.Trim()
        pos = 0
        ' Removes one of each pair of adjacent spaces without advancing, so "a   b" becomes "a b".
        Do While pos < result.Length - 1
            If result(pos) = " "c AndAlso result(pos + 1) = " "c Then
                result = result.Remove(pos, 1)
            Else
                pos += 1
            End If
        Loop
        Return result
    End Function

    ''' <summary>
    ''' Assembles the braille line by walking visible template items in order. Literal items (empty
    ''' Name) add only their contracted prefix. Aux, index and count items add prefix, value and
    ''' postfix, but only when the value is non-empty. Label, content and accelerator follow their
    ''' own rules. ShowAccelerator 1 shows the accelerator as its own item. ShowAccelerator 2 marks
    ''' it inside the label. MarkItem marks the content range on BO instead. When
    ''' RaiseFormreaderEvent is true, ActiveForm must not be Nothing.
    ''' </summary>
    Friend Shared Function PrepareBrailleOut(ByVal TemplateItems As List(Of StandardDialogs.SelectAndSortItems.PresentationItem), ByVal Label As String, ByVal UserReadingVoiceForLabel As Boolean, ByVal LabelLCID As Integer, ByVal Content As String, ByVal aux1 As String, ByVal aux2 As String, ByVal aux3 As String, ByVal aux4 As String, ByVal elementindex As Integer, ByVal elementcount As Integer, ByRef TB_Text As String, ByVal BO As Braille.clsBrlOutIfc, Optional ByVal MarkItem As Boolean = False, Optional ByVal RaiseFormreaderEvent As Boolean = True) As String
        Dim accelPos As Integer = -1
        Dim accel As String = Strings.get_shortcut_char(Label)
        Dim item As StandardDialogs.SelectAndSortItems.PresentationItem
        Dim markStart As Integer = -1
        Dim markEnd As Integer = -1
        Dim result As String = ""
        Dim untouched, auxText As String
        For Each item In TemplateItems
            If item.IsVisible Then
                auxText = ""
                Select Case item.Name
                    Case ""
                        result &= translate(item.Prefix)
                    Case "_AUX1_"
                        auxText = aux1
                    Case "_AUX2_"
                        auxText = aux2
                    Case "_AUX3_"
                        auxText = aux3
                    Case "_AUX4_"
                        auxText = aux4
                    Case "_ELEMENTINDEX_"
                        auxText = elementindex.ToString()
                    Case "_ELEMENTCOUNT_"
                        auxText = elementcount.ToString()
                    Case "_ACCELERATOR_"
                        If accel.Length = 1 And Accelerators.settings.ShowAccelerator = 1 Then
                            accel = Accelerators.settings.Prefix & accel & Accelerators.settings.Postfix
                            accel = BrailleCoding.BrailleServices.Contract(accel, True, False, 0, -1)
                            result &= translate(item.Prefix)
                            result &= accel
                            result &= translate(item.Postfix)
                        End If
                    Case "_LABEL_"
                        If Label <> "" Then
                            result &= translate(item.Prefix)
                            ' For accelerator mode 2, the position of the '&' in the raw label is
                            ' taken as the accelerator cell. Because this happens only when
                            ' MarkItem is off, an accelerator mark and a content mark never
                            ' coexist.
                            If accel.Length = 1 And Accelerators.settings.ShowAccelerator = 2 And Not MarkItem Then
                                accelPos = Label.IndexOf("&"c)
                            End If
                            Label = Label.Replace("&", "")
                            Label = BrailleCoding.BrailleServices.Contract(Label, True, UserReadingVoiceForLabel, LabelLCID, accelPos)
                            ' The position passed to Contract is shifted by the length already
                            ' built, turning it into an offset in the final result.
                            If accelPos >= 0 Then
                                accelPos += result.Length
                            End If
                            result &= Label
                            result &= translate(item.Postfix)
                        End If
                    Case "_CONTENT_"
                        If Content <> "" Then
                            result &= translate(item.Prefix)
                            ' The mark covers the content inclusively: with "ab" already built and
                            ' content "xyz", markStart is 2 and markEnd is 4.
                            If MarkItem Then
                                markStart = result.Length
                                markEnd = markStart + Content.Length - 1
                            End If
                            result &= Content
                            result &= translate(item.Postfix)
                        End If
                End Select
                ' An empty aux value contributes nothing, not even its prefix or postfix; index
                ' and count always produce digits.
                If auxText <> "" Then
                    result &= translate(item.Prefix)
                    result &= translate(auxText)
                    result &= translate(item.Postfix)
                End If
            End If
        Next
        ' An accelerator mark is a single cell, so start and end are the same position.
        If accelPos >= 0 Then
            markStart = accelPos
            markEnd = accelPos
        End If
        ' A copy taken before the event lets the code detect whether a handler changed the text,
        ' since mark positions only hold for the unchanged string.
        untouched = result
        If RaiseFormreaderEvent Then
            ActiveForm.RaiseEvent_ON_BrailleOut(TB_Text, result)
        End If
        ' Markers are shown only when the text is unchanged and something was marked; otherwise
        ' they are switched off so stale marks never show.
        If untouched = result And markEnd >= 0 Then
            BO.m.SetTo(markStart, markEnd)
            BO.markers_visible = True
        Else
            BO.markers_visible = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Contracts only the inner text and keeps surrounding whitespace verbatim: "  ab " becomes "
    ''' " &amp; Contract("ab") &amp; " ", so spacing between template parts survives contraction.
    ''' </summary>
    Private Shared Function translate(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return text
        End If
        Dim trimmedStart As String = text.TrimStart()
        Dim leading As String = text.Substring(0, text.Length - trimmedStart.Length)
        Dim core As String = trimmedStart.TrimEnd()
        Dim trailing As String = trimmedStart.Substring(core.Length, trimmedStart.Length - core.Length)
        Return leading & BrailleCoding.BrailleServices.Contract(core, True, False, 0, -1) & trailing
    End Function

    ''' <summary>
    ''' Contracts the literal text between placeholder names while copying the names unchanged, e.g.
    ''' "Item _LABEL_ x" yields translate("Item ") &amp; "_LABEL_" &amp; translate(" x"). When no
    ''' placeholder remains, nextPos becomes the length and the empty placeholder lets pos reach the
    ''' end, ending the loop.
    ''' </summary>
    Private Shared Function TranslateTemplate(ByVal template As String) As String
        If template = "" Then
            Return ""
        End If
        Dim result As String = ""
        Dim placeholder As String = ""
        Dim pos As Integer = 0
        Dim nextPos As Integer = 0
        Do While pos < template.Length
            nextPos = NextPlaceholder(template, pos, placeholder)
            If nextPos < 0 Then
                nextPos = template.Length
            End If
            result &= translate(template.Substring(pos, nextPos - pos))
            result &= placeholder
            pos = nextPos + placeholder.Length
        Loop
        Return result
    End Function

    ''' <summary>
    ''' Returns the earliest position at or after start where any known placeholder name occurs, and
    ''' reports which name that is through placeholdername. On a tie, the name enumerated first
    ''' wins. With no match, it returns -1 and an empty name.
    ''' </summary>
    Private Shared Function NextPlaceholder(ByVal templ As String, ByVal start As Integer, ByRef placeholdername As String) As Integer
        Dim found As Integer = -1
        placeholdername = ""
        Dim pos As Integer
        For Each placeholder As String In ControlsSettings.PlaceholderNames.GetNames()
            pos = templ.IndexOf(placeholder, start)
            If pos >= 0 AndAlso (found < 0 Or pos < found) Then
                found = pos
                placeholdername = placeholder
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' Removes leading spaces of str that the template does not also have at the same position,
    ''' then collapses double spaces. AcceleratorPos drops by one for each removal before it.
    ''' Example: "a  b" with AcceleratorPos 3 ('b') gives "a b" with AcceleratorPos 2.
    ''' </summary>
    Private Shared Function RemoveExcessiveSpaces(ByVal str As String, ByVal template As String, ByRef AcceleratorPos As Integer) As String
        Dim pos As Integer = 0
        Do While pos < str.Length - 1 AndAlso str(pos) = " "c
            If template(pos) <> " "c Then
                str = str.Remove(pos, 1)
                If pos < AcceleratorPos Then
                    AcceleratorPos -= 1
                End If
            Else
                pos += 1
            End If
        Loop
        Do While pos < str.Length - 1
            If str(pos) = " "c AndAlso str(pos + 1) = " "c Then
                str = str.Remove(pos, 1)
                If pos < AcceleratorPos Then
                    AcceleratorPos -= 1
                End If
            Else
                pos += 1
            End If
        Loop
        Return str
    End Function

    ''' <summary>
    ''' Setting a new form first remembers the current one in LastActiveForm, then logs the change
    ''' when LogActiveWindows is set.
    ''' </summary>
    Friend Shared Property ActiveForm() As FormReader
        Get
            Return _ActiveForm
        End Get
        Set(ByVal value As FormReader)
            If _ActiveForm IsNot Nothing Then
                LastActiveForm = _ActiveForm
            End If
            _ActiveForm = value

            If Config.LogActiveWindows Then
                If _ActiveForm IsNot Nothing Then
                    Tools.Logfile.write("new ActiveForm: '" & value.pF.Name & "'")
                Else
                    Tools.Logfile.write("new ActiveForm: 'nothing'")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must run before GotInfo, because GotInfo_Shared touches InfoTimer, and before menu braille
    ''' scrolling, which uses MyMenu_BrlOut.
    ''' </summary>
    Friend Shared Sub Init()
        InitInfoTimer()
        MyMenu_BrlOut = New Braille.clsBrlOutIfc
        frmEditLocalize = New EditLocalize

    End Sub

    ''' <summary>
    ''' SpkSystem chooses the system speaker, used for interface messages such as menus, rather than
    ''' the content speaker; all other arguments are passed through unchanged.
    ''' </summary>
    Private Shared Sub sSpeechOut(ByVal txt As String, ByVal SpkSystem As Boolean, ByVal control As ParserControl, Optional ByVal brlCuID As BrailleCoding.BrailleCultureID = Nothing, Optional ByVal spellIndex As Integer = -1, Optional ByVal SpeechNotifications As Audio.clsSpeaker.SpeechNotifications = Nothing, Optional ByVal UseMainVoice As Boolean = False)
        If SpkSystem Then
            Audio.SpeakerSystem.speak(txt, control, spellIndex, brlCuID, SpeechNotifications, False, UseMainVoice)
        Else
            Audio.SpeakerContent.speak(txt, control, spellIndex, brlCuID, SpeechNotifications, False, UseMainVoice)
        End If

    End Sub
    Friend Property brailleCodeResetBlocked() As Boolean
        Get
            Return _resetBlocked
        End Get
        Set(ByVal value As Boolean)
            _resetBlocked = value
        End Set
    End Property
#Region "Info"
    ''' <summary>
    ''' Requests both braille and speech presentation, deferred through the info timer.
    ''' </summary>
    Public Sub GotInfo()
        GotInfo_Shared(True, True, False)
    End Sub
    ''' <summary>
    ''' Sets presentation flags on ActiveForm and either renders at once or schedules rendering. In
    ''' the deferred path, WaitTime is raised to at least 2, so requests arriving during the
    ''' countdown restart it and a burst of changes produces one output. Without an active form,
    ''' nothing is scheduled.
    ''' </summary>
    Private Shared Sub GotInfo_Shared(ByVal brl As Boolean, ByVal speech As Boolean, ByVal immediate As Boolean)
        If ActiveForm IsNot Nothing Then
            If brl Then
                ActiveForm.PresentBraille = True
            End If
            If speech Then
                ActiveForm.PresentSpeech = True
            End If
        End If
        If immediate Then
            WaitTime = 0
            ' Calls the tick handler directly with WaitTime 0, so rendering happens synchronously
            ' and the timer is disabled as well.
            InfoTimer_Tick(Nothing, Nothing)
        Else
            If ActiveForm IsNot Nothing Then
                If Not InfoTimer.Enabled Then
                    InfoTimer.Enabled = True
                End If
                If WaitTime <= 2 Then
                    WaitTime = 2
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Counts WaitTime down one step per tick. At zero, it stops the timer and presents either the
    ''' open menu or the active form, depending on what the flags ask for.
    ''' </summary>
    Private Shared Sub InfoTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles InfoTimer.Tick
        If WaitTime = 0 Then
            InfoTimer.Enabled = False
            If ActiveForm IsNot Nothing Then
                ' An open menu takes precedence over the form's controls for both braille and
                ' speech.
                If MyMenu.IsOpened Then

                    If ActiveForm.PresentBraille Then
                        ShowMenu_Brl()
                    End If
                    If ActiveForm.PresentSpeech Then
                        ShowMenu_Sp(False, ActiveForm.ActiveControlChanged, ActiveForm.ActiveFormChanged)
                    End If

                    FlagMenuChange = False
                Else
                    ' With no active control yet, the first control is selected so there is
                    ' something to present.
                    If ActiveForm.ActiveControl Is Nothing Then
                        ActiveForm.FirstControl()
                    End If

                    If ActiveForm.PresentBraille Then
                        ActiveForm.ShowOnBrl()
                    End If
                    If ActiveForm.PresentSpeech Then
                        ActiveForm.SayOnSpeech()
                    End If
                End If
                ' All request flags are cleared after output, so the next presentation needs a new
                ' GotInfo.
                ActiveForm.ActiveControlChanged = False
                ActiveForm.ActiveFormChanged = False
                ActiveForm.PresentSpeech = False
                ActiveForm.PresentBraille = False
            End If
        Else
            WaitTime -= 1
        End If
    End Sub
#End Region
#Region "Braille"

    ''' <summary>
    ''' Handles a braille-device key in a fixed order: the open menu first, then Menu_Open and Help,
    ''' then the active form. EndOfKeyProcessing is raised only if some stage consumed the key. Keys
    ''' with no device keys set are ignored.
    ''' </summary>
    Friend Shared Sub ProntoKeyInfo(ByVal ie As Keyboard.clsDeviceKeys)
        If ActiveForm Is Nothing OrElse ie.device_keys = NT_keys.None Then
            Exit Sub
        End If
        Dim consumed As Boolean = False

        If Not consumed And MyMenu.IsOpened Then
            ' --- commands for active menu
            MenuCmds(ie, consumed)
            ' While a menu is open, the key is treated as consumed even when MenuCmds did not use
            ' it, so device keys never reach the form then.
            consumed = True
        End If

        ' consumed is assumed true and reset to false for unmatched commands; for Help, help
        ' itself decides through the ByRef argument.
        If Not consumed And ActiveForm IsNot Nothing Then
            consumed = True
            With Keyboard.Commands
                If ie.IsCommand(.Menu_Open) Then
                    MyMenu.open()

                ElseIf ie.IsCommand(.Help) Then
                    consumed = False
                    ActiveForm.help(consumed, enIssuingKeyboard.braille)

                Else
                    consumed = False

                End If
            End With
        End If

        If Not consumed And ActiveForm IsNot Nothing Then
            ActiveForm.GotDeviceKeyInfo(ie, consumed)
        End If

        If consumed AndAlso ActiveForm IsNot Nothing Then
            ActiveForm.RaiseEvent_EndOfKeyProcessing()
        End If
    End Sub
#End Region
#Region "PC Tastatur"

    ''' <summary>
    ''' Handles a PC key press or release in a fixed order: the open menu, then the menu-opening
    ''' key, accelerators on press, and Help. Only then does the key go to the active form.
    ''' EndOfKeyProcessing follows only when the key was handled.
    ''' </summary>
    Friend Shared Sub PS2KeyInfo(ByVal e As Keyboard.clsPS2Keys)
        ' A key was pressed or reseased

        ' if no form is open check "GetForegroundWindow" called for break key
        If ActiveForm Is Nothing Then
            ' Without an active form, only key releases trigger the foreground-window check, and
            ' only when Config allows it.
            If Not e.IsMakeCode AndAlso Config.CheckForegroundWindow Then
                CheckForegroundWindow()
            End If
            Exit Sub
        End If
        ' An open menu swallows every PC key, handled or not.
        If MyMenu.IsOpened Then
            ' --- commands for active menu
            MenuCmds(e)
            e.Handled = True
            Exit Sub
        End If

        ' open Pronto menus
        Static IsAltGrPressed As Boolean = False
        If e.KeyCode = Keys.Menu Then
            If e.IsMakeCode Then
                IsAltGrPressed = True
            ElseIf IsAltGrPressed Then
                MyMenu.open()
                IsAltGrPressed = False
            End If
            e.Handled = True
            Exit Sub
        Else
            IsAltGrPressed = False
        End If
        If e.IsMakeCode Then
            CheckForAccelerators(e)
        End If


        ' On press, Help is delegated to the form. On release it is only marked handled, so the
        ' release does not reach the form.
        If e.IsCommand(Keyboard.Commands.Help) Then
            If e.IsMakeCode And ActiveForm IsNot Nothing Then
                ActiveForm.help(e.Handled, enIssuingKeyboard.qwerty)
            Else
                e.Handled = True
            End If
        End If
        If e.Handled Then
            Exit Sub
        End If

        If ActiveForm IsNot Nothing Then
            ActiveForm.GotPS2Key(e)
        End If

        If e.Handled AndAlso ActiveForm IsNot Nothing Then
            ActiveForm.RaiseEvent_EndOfKeyProcessing()
        End If


    End Sub

    ''' <summary>
    ''' Maps PC key presses to menu navigation; one specific KeyData value closes the menu.
    ''' Unmatched presses try accelerators unless jump-by-character is active, then jump to an item
    ''' by the typed character. Among releases, only Escape acts, closing the menu.
    ''' </summary>
    Private Shared Sub MenuCmds(ByVal e As Keyboard.clsPS2Keys)
        With Keyboard.Commands
            If e.IsMakeCode Then
                If e.IsCommand(.Menu_ActivateItem) Then
                    MyMenu.activate()
                ElseIf e.IsCommand(.Menu_MoveToParent) Then
                    MyMenu.left()
                ElseIf e.IsCommand(.Menu_OpenChild) Then
                    MyMenu.right()
                ElseIf e.IsCommand(.Menu_Prev) Then
                    MyMenu.up()
                ElseIf e.IsCommand(.Menu_Next) Then
                    MyMenu.down()
                ElseIf e.IsCommand(.Menu_First) Then
                    MyMenu.first()
                ElseIf e.IsCommand(.Menu_Last) Then
                    MyMenu.last()
                ElseIf CInt(e.KeyData) = &H40012 Then
                    MyMenu.close()
                ElseIf e.IsCommand(.Help) Then
                    If ActiveForm IsNot Nothing Then
                        ActiveForm.help_menu(MyMenu.SelItem, enIssuingKeyboard.qwerty)
                    End If
                Else
                    If Not MyMenu.JumpCharIsActive Then
                        CheckForAccelerators(e)
                    End If
                    If Not e.Handled Then
                        MyMenu.JumpChar(e.Character, e.Handled)
                    End If
                End If
            Else
                Select Case e.KeyData
                    Case Keys.Escape
                        MyMenu.close()
                End Select
            End If
        End With
    End Sub
    ''' <summary>
    ''' Device scroll keys first move the menu's braille window. If the window cannot move, the key
    ''' falls through to the navigation commands. Unmatched keys then try accelerators, unless
    ''' jump-by-character is active. Keys made only of finger keys finally jump to an item by their
    ''' braille character.
    ''' </summary>
    Private Shared Sub MenuCmds(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        If consumed Then
            Exit Sub
        End If

        With Keyboard.Commands
            consumed = True
            If ie.IsCommand(.Scoll_Left) Then
                consumed = MyMenu_BrlOut.JumpWindowLeft(ie.get_PDkeys().BrlDev)
                MyMenu_BrlOut.updateBrl(False)
            ElseIf ie.IsCommand(.Scoll_Right) Then
                consumed = MyMenu_BrlOut.JumpWindowRight(ie.get_PDkeys().BrlDev, True)
                MyMenu_BrlOut.updateBrl(False)
            Else
                consumed = False
            End If
            If Not consumed Then
                consumed = True
                If ie.IsCommand(.Menu_Prev) Then
                    MyMenu.up()
                ElseIf ie.IsCommand(.Menu_Next) Then
                    MyMenu.down()
                ElseIf ie.IsCommand(.Menu_MoveToParent) Then
                    MyMenu.left()
                ElseIf ie.IsCommand(.Menu_First) Then
                    MyMenu.first()
                ElseIf ie.IsCommand(.Menu_Last) Then
                    MyMenu.last()
                ElseIf ie.IsCommand(.Menu_ActivateItem) = True Then
                    MyMenu.activate()
                ElseIf ie.IsCommand(.Menu_OpenChild) Then
                    MyMenu.right()
                ElseIf ie.IsCommand(.Menu_Close) Then
                    MyMenu.close()
                ElseIf ie.IsCommand(.Help) Then
                    If ActiveForm IsNot Nothing Then
                        ActiveForm.help_menu(MyMenu.SelItem, enIssuingKeyboard.braille)
                    End If
                Else
                    consumed = False
                End If
            End If
        End With
        If Not consumed AndAlso Not MyMenu.JumpCharIsActive() Then
            CheckForAccelerators(ie, consumed)
        End If
        If Not consumed AndAlso ie.finger_keys_only() Then
            MyMenu.JumpChar(ie.brl_char(Nothing), consumed)
        End If
    End Sub
    ''' <summary>
    ''' Only pure braille-key chords are tried as accelerators. The menu state is captured before
    ''' activation. If the menu form was active and the accelerator switched to another form, the
    ''' item is stored in the menu form as its last selection.
    ''' </summary>
    Private Shared Sub CheckForAccelerators(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        If ie.brl_keys_only And ActiveForm IsNot Nothing Then
            ' suche alle Eintraege fuer eine passende Tastenkombination
            Dim isMenuControl As Boolean = ActiveForm.pF Is Globals.ProntoMenu
            Dim item As MenuItem
            item = MyMenu.ActivateAccelerator(ie.brl_char(Nothing), consumed, False)
            If consumed Then
                ' wird von ActivateAccelerator aktiviert
                If isMenuControl Then
                    If ActiveForm.pF IsNot Globals.ProntoMenu Then
                        Globals.ProntoMenu.SetLastSelectedMenuItem(item)
                    End If

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Skips keys with no character and keys with Ctrl, Shift or a Windows key held, as well as
    ''' calls with no active form. Alt is passed on to ActivateAccelerator. When the menu form was
    ''' active and the accelerator moved away from it, the chosen item is remembered there as in the
    ''' device-key version.
    ''' </summary>
    Private Shared Sub CheckForAccelerators(ByVal e As Keyboard.clsPS2Keys)
        If e.Character = Convert.ToChar(0) Then
        ElseIf e.Control Or e.Shift Or e.LWin Or e.RWin Then
        ElseIf ActiveForm Is Nothing Then
        Else
            ' Accelerators nur aktivieren, falls kein Modifier gedrückt ist

            ' suche alle Eintraege fuer eine passende Tastenkombination
            Dim isMenuControl As Boolean = ActiveForm.pF Is Globals.ProntoMenu
            Dim item As MenuItem
            item = MyMenu.ActivateAccelerator(e.Character, e.Handled, e.Alt)
            If e.Handled Then
                ' wird von ActivateAccelerator aktiviert
                If isMenuControl Then
                    If ActiveForm.pF IsNot Globals.ProntoMenu Then
                        Globals.ProntoMenu.SetLastSelectedMenuItem(item)
                    End If
                End If
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Refreshes every localized menu entry of every registered form; forms without a LocMenuList
    ''' are skipped.
    ''' </summary>
    Friend Shared Sub UpdateMenuShortcuts()
        For Each _f As FormReader In Forms
            If _f.LocMenuList IsNot Nothing Then
                For Each s As clsLocData In _f.LocMenuList
                    s.update()
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does nothing until the menu object exists.
    ''' </summary>
    Public Shared Sub Menu_AllowJumpByCharInput(ByVal allow As Boolean)
        If MyMenu IsNot Nothing Then
            MyMenu.UseJumpChar = allow
        End If
    End Sub

    ''' <summary>
    ''' Forces menu speech that includes the parent menu name, regardless of change flags.
    ''' </summary>
    Friend Shared Sub Menu_SayOnSpeechMessage()
        ShowMenu_Sp(True, False, False)
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of token. When the value is empty, it also removes punctuation and
    ''' spaces directly after the first occurrence, so a separator tied to an empty field
    ''' disappears. Example: "_SHORTCUT_, _LABEL_" with "" becomes ", _LABEL_" and then "_LABEL_".
    ''' </summary>
    Private Shared Function templateReplace(ByVal template As String, ByVal token As String, ByVal value As String) As String
        Dim pos As Integer = template.IndexOf(token)
        If pos = -1 Then
            Return template
        End If
        template = template.Replace(token, value)
        If value = "" Then
            Do While pos < template.Length AndAlso "!?.,:; ".IndexOf(template(pos)) <> -1
                template = template.Remove(pos, 1)
            Loop
        End If
        Return template
    End Function

    ''' <summary>
    ''' Speaks the selected menu item when forced or when the control or form changed. It plays the
    ''' item's localized wave file if one is set, then builds a menu name, item text, shortcut and
    ''' status. It fills the long-item speech template, speaks it on the system speaker, and finally
    ''' triggers AutoHelp for the item.
    ''' </summary>
    Private Shared Sub ShowMenu_Sp(ByVal Is_SayOnSpeechMessage As Boolean, ByVal ActiveControlChanged As Boolean, ByVal ActiveFormChanged As Boolean)
        Dim count, index As Integer
        If ActiveForm Is Nothing Then
            Exit Sub
        End If
        If Not Is_SayOnSpeechMessage And Not ActiveControlChanged And Not ActiveFormChanged Then
            Exit Sub
        End If
        Dim text As String
        Dim locData As clsLocData = ActiveForm.GetLocData(MyMenu.SelItem())
        If locData IsNot Nothing AndAlso locData.wave <> "" Then
            Audio.play_wav_or_mp3(Strings.Pathes.Help & "\" & locData.wave, False)
        End If
        Dim menuName, speechText As String
        Dim control As ParserControl
        Dim shortcut, status As String
        Dim template As String = GetSpeechTemplate(ControlsSettings.Menu_Settings.current.Speech_Long_Items(), MyMenu.SelItemAccel())
        ' In conversational style, the text of the first item of the same submenu serves as the
        ' menu name, except when that first item is itself selected.
        If Config.UI_Style = Config.enUI_Style.conversational AndAlso MyMenu.SelItem().Parent.MenuItems.IndexOf(MyMenu.SelItem()) = 0 Then
            menuName = ""
        ElseIf Config.UI_Style = Config.enUI_Style.conversational Then
            Dim firstLocData As clsLocData = ActiveForm.GetLocData(MyMenu.SelItem().Parent.MenuItems(0))
            If firstLocData Is Nothing Then
                menuName = MyMenu.SelItem().Parent.MenuItems(0).Text & ": "
            Else
                menuName = firstLocData.speech & ": "
            End If
        Else
            Dim parentMenu As System.Windows.Forms.Menu = MyMenu.SelItem().Parent
            ' The parent is checked by type name, so items of a top-level menu get no menu name.
            If parentMenu.GetType().Name = "MenuItem" Then
                Dim parentLocData As clsLocData = ActiveForm.GetLocData(CType(parentMenu, MenuItem))
                If parentLocData Is Nothing Then
                    menuName = ""
                Else
                    menuName = parentLocData.speech & ": "
                End If
            Else
                menuName = ""
            End If
        End If
        ' The menu name is spoken only when speech is forced or the menu changed, not on plain
        ' moves within one menu.
        If Not (Is_SayOnSpeechMessage Or FlagMenuChange) Then
            menuName = ""
        End If
        text = ""
        shortcut = ""
        If locData Is Nothing Then
            text = MyMenu.SelItemText()
        Else
            locData.GetSpeech(text, shortcut)
        End If
        ' A trailing ellipsis is dropped so it is not read aloud.
        If text.EndsWith("...") Then
            text = text.Substring(0, text.Length - 3)
        End If
        status = ""
        If MyMenu.SelItemChecked() Then
            status &= Strings.CheckboxControl.Sp_checked
        End If
        If MyMenu.SelItemDisabled() Then
            status = status & " " & Strings.MenuControl.Sp_not_available
        End If
        If MyMenu.SelItemHasSubMenu() Then
            status = status & " " & Strings.MenuControl.Sp_has_submenu
        End If
        status = status.Trim()
        MyMenu.GetIndexAndCount(index, count)
        ' The index is incremented before speaking, so a returned 2 is announced as 3.
        index += 1
        template = templateReplace(template, "_SHORTCUT_", shortcut)
        template = templateReplace(template, "_MENUNAME_", menuName)
        template = templateReplace(template, "_ELEMENTINDEX_", index.ToString())
        template = templateReplace(template, "_ELEMENTCOUNT_", count.ToString())
        speechText = PrepareSpeechOut(template, text, False, MyMenu.SelItemAccel(), status)
        control = ParserControl.Normal
        control.allowPauses = False
        sSpeechOut(speechText, True, control, Nothing, -1, Nothing, False)
        clsControl.AutoHelp(locData)
    End Sub
End Class

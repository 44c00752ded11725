' Localises menus and help for the form reader and matches braille-device and PS/2 keys to menu
' shortcuts. It also controls which control gets the focus when a form is shown, and holds the
' base wrapper that ties each form control to speech and braille output. LocalizeMenu and
' LocalizeProntoMenu fill LocMenuList with one clsLocData per menu item, and the menu indexer,
' GetLocData, help_menu and the shortcut checks all read that list. Help runs as a chain: help or
' help_menu calls MsgBox.ShowHelp, which calls back MsgBoxDone, which may open frmEditLocalize,
' which calls back edithelp_done. These steps share ActualLocData and the JumpBackAfterHelp
' fields. For focus, SetInitialFocus records InitialControl, and MyVisibleChanged applies it each
' time the form becomes visible.
Option Strict On
Option Explicit On 
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports System.Resources
Imports System.Windows.Forms
Imports Microsoft.WindowsCE.Forms
Imports Pronto.BrailleCoding
Imports Pronto.Audio
Imports Pronto.Keyboard

Partial Public Class FormReader

    ''' <summary>
    ''' Registers a menu item and its whole submenu tree for localisation from the named XML file
    ''' and adds every entry to LocMenuList. The root's key is its field name on pF, or its text;
    ''' descendants get keys starting with one underscore per level below the root.
    ''' </summary>
    Friend Sub LocalizeAdditionalMenu(ByVal mi As MenuItem, ByVal XmlFileName As String, ByVal SectionName As String)
        Dim key As String
        Dim ld As clsLocData
        Dim name As String
        Dim xmlFile As clsXMLCfgFile = clsXMLCfgFile.GetLocalizeXmlFile(XmlFileName)
        name = GetControlName(pF, mi)
        If name = "" Then name = mi.Text
        key = name
        ld = New clsLocData(mi, xmlFile, SectionName, key, mi.Text)
        ld.update()
        LocMenuList.Add(ld)
        LocalizeMenu(mi, xmlFile, SectionName, "_", LocMenuList)
    End Sub

    ''' <summary>
    ''' Walks a submenu recursively and appends one clsLocData per item to LocList. For example, a
    ''' child field mnuOpen under a root called with prefix "_" gets key "_mnuOpen", and its own
    ''' child mnuRecent gets "__mnuRecent".
    ''' </summary>
    Private Sub LocalizeMenu(ByVal mi As MenuItem, ByVal xmlFile As clsXMLCfgFile, ByVal section As String, ByVal key_prefix As String, ByVal LocList As ArrayList)
        Dim key As String
        Dim name As String
        Dim ld As clsLocData
        ' In the conversational style, a title item with text "<name>-title" is put first. The
        ' collection only appends, so it is cleared and refilled to get that order. The title item
        ' is then localised by the loop below like any other item, keyed by its text because it
        ' has no field.
        If Config.UI_Style = Config.enUI_Style.conversational Then
            Dim titleItem As New MenuItem()
            titleItem.Text = GetControlName(pF, mi) & "-title"
            Dim items As New ArrayList()
            items.Add(titleItem)
            items.AddRange(mi.MenuItems)
            mi.MenuItems.Clear()
            For Each item As MenuItem In items
                mi.MenuItems.Add(item)
            Next
        End If
        For Each item As MenuItem In mi.MenuItems
            name = GetControlName(pF, item)
            If name = "" Then name = item.Text
            key = key_prefix & name
            ld = New clsLocData(item, xmlFile, section, key, item.Text)
            ld.update()
            LocList.Add(ld)
            ' Only items with children recurse, each level adding one more underscore to the
            ' prefix.
            If item.MenuItems.Count > 0 Then
                LocalizeMenu(item, xmlFile, section, key_prefix & "_", LocList)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Localises a top-level menu under a fixed group name instead of a field name. With GroupName
    ''' "Edit", child mnuCopy gets key "Edit_mnuCopy" and its child gets "Edit__" plus its own name.
    ''' </summary>
    Private Sub LocalizeProntoMenu(ByVal m As MenuItem, ByVal xmlFile As clsXMLCfgFile, ByVal section As String, ByVal GroupName As String, ByVal LocList As ArrayList)
        Dim ld As New clsLocData(m, xmlFile, section, GroupName, m.Text)
        ld.update()
        LocList.Add(ld)
        If m.MenuItems.Count > 0 Then
            LocalizeMenu(m, xmlFile, section, GroupName & "_", LocList)
        End If
    End Sub

    ''' <summary>
    ''' Finds the name of the instance field on the form's runtime type, public or not, that holds
    ''' this exact object by reference. Leading underscores are dropped, so a field "_btnOk" gives
    ''' "btnOk".
    ''' </summary>
    Private Function GetControlName(ByVal form As Form, ByVal o As Object) As String
        Dim fi As FieldInfo = Nothing
        Dim fields As FieldInfo() = form.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        Dim value As Object
        For Each fi In fields
            value = fi.GetValue(form)
            If value Is o Then
                Return fi.Name.TrimStart("_"c)
            End If
        Next
        ' No field holds the object, so the choice falls back on the simple type name: a menu
        ' item's text, a button's Name, or "" for any other type.
        Select Case o.GetType().Name
            Case "MenuItem"
                Return DirectCast(o, MenuItem).Text
            Case "Button"
                Return DirectCast(o, Button).Name
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Looks up the wrapper for a control by identity in Me.Controls. Get returns Nothing for an
    ''' unwrapped control, and Set does nothing in that case.
    ''' </summary>
    Default Public Property LocalisationData(ByVal Control As Control) As clsLocData
        Get
            For Each ctl As clsControl In Me.Controls
                If ctl.C Is Control Then
                    Return ctl.LocData
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal value As clsLocData)
            For Each ctl As clsControl In Me.Controls
                If ctl.C Is Control Then
                    ctl.LocData = value
                    Return
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Get returns the first LocMenuList entry for the item, or Nothing. Set removes that entry and
    ''' appends the new one at the end, which changes its place in the order the shortcut checks
    ''' scan.
    ''' </summary>
    Default Public Property LocalisationData(ByVal MenuItem As MenuItem) As clsLocData
        Get
            For Each ld As clsLocData In LocMenuList
                If ld.menuitem Is MenuItem Then
                    Return ld
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal value As clsLocData)
            Dim ld As clsLocData = Me.LocalisationData(MenuItem)
            LocMenuList.Remove(ld)
            LocMenuList.Add(value)
        End Set
    End Property

    ''' <summary>
    ''' Shows help for the focused control wrapper. This happens only when its data is localisable
    ''' and has help text or auto speech, or when localisation editing is on; only then is consumed
    ''' set.
    ''' </summary>
    Friend Sub help(ByRef consumed As Boolean, Optional ByVal issuingKeyboard As enIssuingKeyboard = enIssuingKeyboard.unknown)
        If ActiveControl Is Nothing Then Exit Sub
        Dim ld As clsLocData = ActiveControl.LocData
        If ld IsNot Nothing AndAlso ld.IsLocalisable() AndAlso (ld.help <> "" Or ld.AutoSpeech <> "" Or Config.EditLocalize) Then
            ' Control help has no form to jump back to. ActualLocData is what MsgBoxDone and
            ' edithelp_done will act on.
            JumpBackAfterHelp_Form = Nothing
            ActualLocData = ld
            StandardDialogs.MsgBox.ShowHelp(ld, AddressOf MsgBoxDone, issuingKeyboard)
            consumed = True
        End If
    End Sub

    ''' <summary>
    ''' Shows help for the first LocMenuList entry of the given item and records pF as the form to
    ''' jump back to. The menu item to jump back to is filled in later by MsgBoxDone or
    ''' edithelp_done. consumed is not touched here.
    ''' </summary>
    Friend Sub help_menu(ByVal mi As MenuItem, Optional ByVal issuingKeyboard As enIssuingKeyboard = enIssuingKeyboard.unknown)
        If LocMenuList Is Nothing Then Exit Sub
        For Each ld As clsLocData In LocMenuList
            If ld.menuitem Is mi AndAlso (ld.help <> "" Or ld.AutoSpeech <> "" Or Config.EditLocalize) Then
                JumpBackAfterHelp_Form = pF
                JumpBackAfterHelp_MenuItem = Nothing
                ActualLocData = ld
                StandardDialogs.MsgBox.ShowHelp(ld, AddressOf MsgBoxDone, issuingKeyboard)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' A Yes answer opens the localisation editor on ActualLocData. On the main menu form the
    ''' editor also gets the shared string objects. Any other answer just sets the menu item to jump
    ''' back to, which is Nothing when the help was for a control.
    ''' </summary>
    Private Sub MsgBoxDone(ByVal result As DialogResult)
        If result = DialogResult.Yes Then
            If pF IsNot Nothing AndAlso pF.GetType().Name = "ProntoMainMenu" Then
                Dim allStringObjects As New List(Of clsStringObject)
                allStringObjects.AddRange(StringObjects)
                allStringObjects.AddRange(SharedStringObjects)
                frmEditLocalize.init(ActualLocData, allStringObjects, AddressOf edithelp_done)
            Else
                frmEditLocalize.init(ActualLocData, StringObjects, AddressOf edithelp_done)
            End If
            frmEditLocalize.Show()
        Else
            JumpBackAfterHelp_MenuItem = ActualLocData.menuitem
        End If
    End Sub

    ''' <summary>
    ''' Only OK saves the edited entry and reapplies it to its item. On any result, the jump-back
    ''' item comes from ActualLocData, not from the LocData argument.
    ''' </summary>
    Private Sub edithelp_done(ByVal result As DialogResult, ByVal LocData As clsLocData)
        If result = DialogResult.OK Then
            LocData.Save()
            LocData.update()
        End If
        JumpBackAfterHelp_MenuItem = ActualLocData.menuitem
    End Sub

    ''' <summary>
    ''' Uses the first title button found among the wrappers. In the conversational style that
    ''' button is shown, enabled and focused; otherwise it is hidden and disabled, and the given
    ''' control gets the focus. The check is on the exact FullName, so subclasses of that button
    ''' type do not match.
    ''' </summary>
    Public Sub SetInitialFocus(ByVal control As Control)
        Dim focused As Boolean = False
        Dim btn As Pronto.Controls.Button
        For Each ctl As clsControl In Me.Controls
            If ctl.C.GetType().FullName = "Pronto.Controls.Button" Then
                btn = DirectCast(ctl.C, Pronto.Controls.Button)
                If btn.IsTitleButton Then
                    If Config.UI_Style = Config.enUI_Style.conversational Then
                        btn.Enabled = True
                        btn.Visible = True
                        btn.Focus()
                        focused = True
                    Else
                        btn.Enabled = False
                        btn.Visible = False
                    End If
                    Exit For
                End If
            End If
        Next
        ' btn is only read below when focused is True, and focused is only set after btn was
        ' assigned.
        If Not focused Then control.Focus()
        ' A control of a form not shown yet takes no focus (Mono); the form gives it the focus when shown.
        InitialControl = If(focused, btn, control)
    End Sub

    ''' <summary>
    ''' The control to activate when the form becomes visible. It is set by SetInitialFocus or taken
    ''' from the form's active control at its first show.
    ''' </summary>
    Private InitialControl As Control
    ''' <summary>
    ''' True once the form has been visible at least once.
    ''' </summary>
    Private WasShown As Boolean
    ''' <summary>
    ''' Under Mono a control of a hidden form takes no focus, so a dialog's Focus before its Show is
    ''' lost, and a form shown again keeps the control that had the focus last, even one now hidden
    ''' or a button. A form that is shown starts on the control given to SetInitialFocus or focused
    ''' by its Load, else on its first control; where that is a read-only box, which only shows
    ''' information, on its first control in tab order, as Windows Forms starts a form. A Focus after
    ''' the Show still moves it.
    ''' </summary>
    Private Sub MyVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Hiding the form needs no focus change.
        If Not pF.Visible Then Exit Sub
        ' Only at the first show is the active control one the form chose (in its Load).
        If Not WasShown AndAlso pF.ActiveControl IsNot Nothing Then InitialControl = pF.ActiveControl
        WasShown = True
        ' Control.CanFocus here, so the stored control must also be visible and enabled at show
        ' time or the scan below is used instead.
        If InitialControl IsNot Nothing AndAlso InitialControl.CanFocus Then pF.ActiveControl = InitialControl : Exit Sub
        ' The wrapper's CanFocus is used here, so label wrappers, which always return False, are
        ' skipped.
        For Each ctl As clsControl In Controls
            If Not ctl.CanFocus Then Continue For
            ' SelectNextControl with no start control picks the first tab stop, searching nested
            ' controls, without wrapping. If it finds none, the read-only box itself is activated
            ' on the next line.
            If TypeOf ctl.C Is TextBox AndAlso DirectCast(ctl.C, TextBox).ReadOnly AndAlso pF.SelectNextControl(Nothing, True, True, True, False) Then Exit Sub
            pF.ActiveControl = ctl.C : Exit Sub
        Next
    End Sub

    Public Sub SetDefaultButton(ByVal button As Button)
        DefaultButton = button
    End Sub

    Public Sub SetCancelButton(ByVal button As Button)
        CancelButton = button
    End Sub

    ''' <summary>
    ''' Sends the activating character to the wrapper of the given button. consumed is set only when
    ''' that button is wrapped and enabled; a disabled button still ends the search.
    ''' </summary>
    Private Sub ActivateButton(ByVal button As Button, ByRef consumed As Boolean)
        If button Is Nothing Then Exit Sub
        For Each ctl As clsControl In Me.Controls
            If ctl.C Is button Then
                If ctl.C.Enabled Then
                    ctl.cs_send_enter_to_control()
                    consumed = True
                End If
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds three forms of the key string. For example, "B90" becomes "B9" and then "Bs".
    ''' Collapsing "B90" first matters: replacing "B9" directly would leave "Bs0". The first enabled
    ''' entry that matches wins.
    ''' </summary>
    Private Sub check_menu_shortcuts(ByVal ie As clsDeviceKeys, ByRef consumed As Boolean)
        Dim keyString, keyStringB9, keyStringBs As String
        If LocMenuList Is Nothing Then Exit Sub
        keyString = ie.DeviceKeyString()
        keyStringB9 = keyString.Replace("B90", "B9")
        keyStringBs = keyStringB9.Replace("B9", "Bs").Replace("B0", "Bs")
        For Each ld As clsLocData In LocMenuList
            If ld.menuitem.Enabled AndAlso ld.sc.IsDevKeyShortcut_fast(keyString, keyStringB9, keyStringBs) Then
                Menu_ActivateOrJumpIn(ld.menuitem)
                consumed = True
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' A match marks both the press and the release as handled, but only the make code opens or
    ''' activates the item.
    ''' </summary>
    Private Sub check_menu_shortcuts(ByVal e As clsPS2Keys)
        Dim keyString As String
        If LocMenuList Is Nothing Then Exit Sub
        keyString = e.PS2KeyString()
        For Each ld As clsLocData In LocMenuList
            If ld.menuitem.Enabled AndAlso ld.sc.IsPS2KeyShortcut_fast(keyString) Then
                If e.IsMakeCode Then
                    Menu_ActivateOrJumpIn(ld.menuitem)
                End If
                e.Handled = True
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' When the menu is closed, menu events are suppressed while the item is selected and
    ''' activated. If activate returns 1 in that state, ON_MenuOpened is raised once here instead.
    ''' Suppression is always switched off again at the end.
    ''' </summary>
    Private Sub Menu_ActivateOrJumpIn(ByVal mi As MenuItem)
        If Not MyMenu.IsOpened() Then
            MyMenu.SuppressMenuEvents = True
        End If
        MyMenu.SelectMenuItem(mi)
        Dim result As Integer = MyMenu.activate()
        If result = 1 AndAlso MyMenu.SuppressMenuEvents Then
            RaiseEvent ON_MenuOpened()
        End If
        MyMenu.SuppressMenuEvents = False
    End Sub

    ''' <summary>
    ''' Collects every enabled match rather than the first, so repeated presses can cycle through
    ''' items that share a shortcut.
    ''' </summary>
    Friend Sub check_MainMenuShortcuts(ByVal ie As clsDeviceKeys, ByRef consumed As Boolean)
        Dim keyString, keyStringB9, keyStringBs As String
        Dim found As ArrayList
        If LocMenuList Is Nothing Then Exit Sub
        found = New ArrayList()
        keyString = ie.DeviceKeyString()
        keyStringB9 = keyString.Replace("B90", "B9")
        keyStringBs = keyStringB9.Replace("B9", "Bs").Replace("B0", "Bs")
        For Each ld As clsLocData In LocMenuList
            If ld.menuitem.Enabled AndAlso ld.sc.IsDevKeyShortcut_fast(keyString, keyStringB9, keyStringBs) Then
                found.Add(ld)
            End If
        Next
        If found.Count > 0 Then
            ActivateMainMenuShortCut(found)
            consumed = True
        End If
    End Sub

    ''' <summary>
    ''' Like the device-key version, the event is handled on press and release, and activation
    ''' happens only on the make code.
    ''' </summary>
    Friend Sub check_MainMenuShortcuts(ByVal e As clsPS2Keys)
        Dim found As ArrayList
        Dim keyString As String
        If LocMenuList Is Nothing Then Exit Sub
        found = New ArrayList()
        keyString = e.PS2KeyString()
        For Each ld As clsLocData In LocMenuList
            If ld.menuitem.Enabled AndAlso ld.sc.IsPS2KeyShortcut_fast(keyString) Then
                found.Add(ld)
            End If
        Next
        If found.Count > 0 Then
            e.Handled = True
            If e.IsMakeCode Then
                ActivateMainMenuShortCut(found)
            End If
        End If
    End Sub

    ''' <summary>
    ''' LastLocData is Static, so it persists across calls and advances the choice. With matches
    ''' [A,B,C], last B gives index 2 (C), last C gives 3 and wraps to 0 (A), and a last entry not
    ''' in the list gives IndexOf -1 + 1 = 0.
    ''' </summary>
    Private Sub ActivateMainMenuShortCut(ByVal LdList As ArrayList)
        Static LastLocData As clsLocData = Nothing
        Dim index As Integer = 0
        Dim ld As clsLocData
        If LdList.Count >= 1 Then
            index = LdList.IndexOf(LastLocData) + 1
            If index >= LdList.Count Then
                index = 0
            End If
            ld = DirectCast(LdList(index), clsLocData)
        Else
            ld = Nothing
        End If
        If ld IsNot Nothing Then
            ' An item with children jumps to its first child; a leaf item is treated as clicked.
            If ld.menuitem.MenuItems.Count > 0 Then
                Globals.ProntoMenu.JumpToMenuItem(ld.menuitem.MenuItems(0))
            Else
                AppManager.RaiseEvent_OnMenuItemClick(ld.menuitem)
            End If
        End If
        LastLocData = ld
    End Sub

    ''' <summary>
    ''' Same lookup as the menu indexer, but returns Nothing when LocMenuList has not been created.
    ''' </summary>
    Friend Function GetLocData(ByVal mi As MenuItem) As clsLocData
        If LocMenuList Is Nothing Then Return Nothing
        For Each ld As clsLocData In LocMenuList
            If ld.menuitem Is mi Then
                Return ld
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Base wrapper pairing a Windows Forms control with its form reader, window handle, spoken and
    ''' braille descriptions and localisation data. Subclasses supply key handling, speech and
    ''' braille output.
    ''' </summary>
    Public MustInherit Class clsControl
        Friend Index As Integer          'Control index in the Parent
        Public C As Control      'Control Object
        ''' <summary>
        ''' Set by Init. It stays 0 when the handle could not be told apart from an existing
        ''' capture, and then SetFocus does nothing.
        ''' </summary>
        Friend HWnd As Integer
        Friend FormReader As FormReader
        Public BRLDescription As String = ""
        Public SPCDescription As String = ""
        Friend LocData As clsLocData 'Properties for Localisation

        <DllImport("coredll.dll", ExactSpelling:=True, SetLastError:=True)> _
        Private Shared Function GetCapture() As Int32

        End Function
        <DllImport("coredll.dll", CharSet:=CharSet.Unicode, SetLastError:=True)> _
        Private Shared Function SendMessage(ByVal HWnd As IntPtr, ByVal Msg As Int32, _
                 ByVal wParam As Int32, ByVal lParam As Int32 _
               ) As IntPtr

        End Function

        Friend MustOverride Sub GotPS2Key(ByVal e As clsPS2Keys)
        Friend MustOverride Sub GotDeviceKeyInfo(ByVal ie As clsDeviceKeys, ByRef consumed As Boolean)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Takes the shortcut character from the localised braille text when localisation data
        ''' exists, otherwise from the control's own text.
        ''' </summary>
        Public Function Accelerator() As String
            If LocData Is Nothing Then
                Return get_shortcut_char(C.Text)
            Else
                Return get_shortcut_char(LocData.braille)
            End If
        End Function
        Friend Overridable Function CanFocus() As Boolean
            Return C.Visible And C.Enabled
        End Function
        Protected Sub GotInfo()
            FormReader.GotInfo(Me)
        End Sub
        Protected Overridable Sub GotFocus()

        End Sub
        Protected Overridable Sub LostFocus()

        End Sub
        ''' <summary>
        ''' The active control is set before the GotFocus override and GotInfo run, so both see this
        ''' wrapper as active; the application manager is told last.
        ''' </summary>
        Protected Sub MyGotFocus(ByVal sender As Object, ByVal e As EventArgs)
            FormReader.ActiveControl = Me
            GotFocus()
            GotInfo()
            AppManager.Notify_NewActiveControl(Me)
        End Sub
        Protected Sub MyLostFocus(ByVal sender As Object, ByVal e As EventArgs)
            LostFocus()
        End Sub
        Protected Sub MyTextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Text changes while a menu is open are not reported.
            If FormReader.MenuOpened Then Return
            GotInfo()
        End Sub

        Protected Sub MyClick(ByVal sender As Object, ByVal e As EventArgs)
            GotInfo()
        End Sub
        Protected Sub MyCheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            GotInfo()
        End Sub
        Protected Sub MySelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            GotInfo()
        End Sub
        Protected Sub MySelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            GotInfo()
        End Sub
        ''' <summary>
        ''' Learns the control's window handle by taking the mouse capture and asking which window
        ''' holds it, then releasing it. Afterwards it hooks the focus, text and click events.
        ''' </summary>
        Friend Overridable Sub Init()
            Dim BeforeCaptured As Integer = GetCapture()

            C.Capture = True
            HWnd = GetCapture()
            C.Capture = False

            If BeforeCaptured = HWnd Then
                'someone else has the capture - don't release it...
                HWnd = 0
            End If
            AddHandler C.GotFocus, AddressOf MyGotFocus
            AddHandler C.LostFocus, AddressOf MyLostFocus
            AddHandler C.TextChanged, AddressOf MyTextChanged
            AddHandler C.Click, AddressOf MyClick
        End Sub
        Friend Overridable Sub SayOnSpeech(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)

        End Sub
        ''' <summary>
        ''' The flag is raised only around this speech and braille output, so overrides can tell a
        ''' focused-element message from an ordinary focus report.
        ''' </summary>
        Friend Overridable Sub SayOnSpeechMessage()
            FormReader.IsFocusedElementMessage = True
            SayOnSpeech(True, False)
            ShowOnBrl(True, False)
            FormReader.IsFocusedElementMessage = False
        End Sub
        ''' <summary>
        ''' Splits Template at the first Token and speaks the text before it and the token's
        ''' content. It returns the text after the token so MySpeechOut can go on with the rest. For
        ''' "Name: _LABEL_ done" and "_LABEL_", it speaks "Name: " and the label, and returns "
        ''' done".
        ''' </summary>
        Private Function speakCulturedText(ByVal Template As String,
                                           ByVal Token As String,
                                           ByVal Content As String,
                                           ByVal spellIndex As Integer,
                                           ByVal UseReadingVoice As Boolean,
                                           ByVal ContentBrlCuID As BrailleCultureID,
                                           ByVal speechControl As ParserControl) As String

            Dim LabelIndex As Integer = Template.IndexOf(Token)
            Dim ContentByLanguage, BeforeContent, AfterContent As String
            If LabelIndex >= 0 Then
                Dim endIndex As Integer = LabelIndex + Token.Length
                BeforeContent = Template.Substring(0, LabelIndex)
                AfterContent = Template.Substring(endIndex)
                ContentByLanguage = templateReplace(Template.Substring(LabelIndex, endIndex - LabelIndex), Token, Content)
            Else
                BeforeContent = ""
                AfterContent = Template
                ContentByLanguage = Content
            End If
            If BeforeContent.Trim <> "" Then
                ' Leading text joins the content in one utterance only for plain content: no
                ' reading voice, normal verbosity, no specific type, no culture ID and no
                ' spelling. Otherwise it is spoken on its own first, so the content keeps its own
                ' voice and parser settings.
                If (Not UseReadingVoice) And speechControl.verbosity = enVerbosity.Normal And
                   speechControl.specificType = SpeechParser.enSpecificType.None And
                   ContentBrlCuID Is Nothing And spellIndex < 0 Then
                    'OK do not flush the synth's buffer
                    If Not BeforeContent.EndsWith(" ") Then BeforeContent &= " "
                    ContentByLanguage = BeforeContent & ContentByLanguage
                Else
                    sSpeechOut(BeforeContent, True, ParserControl.Normal, Nothing, -1, Nothing, False) 'flushes the synth's buffer
                End If
            End If
            sSpeechOut(ContentByLanguage, Not UseReadingVoice, speechControl, ContentBrlCuID, spellIndex, Nothing, False)
            Return AfterContent
        End Function
        ''' <summary>
        ''' Speaks a template of literal text with _LABEL_ and _CONTENT_ tokens, each part in its
        ''' own language and voice, in template order. Event handlers may first replace the content.
        ''' </summary>
        Protected Sub MySpeechOut(ByVal Template As String,
                                  Optional ByVal Label As String = "",
                                  Optional ByVal UseReadingVoiceForLabel As Boolean = False,
                                  Optional ByVal labelLCID As Integer = 0,
                                  Optional ByVal Content As String = "",
                                  Optional ByVal ContentSpellIndex As Integer = -1,
                                  Optional ByVal ContentBrlCuID As BrailleCultureID = Nothing,
                                  Optional ByVal ContentSpeechControl As ParserControl = Nothing,
                                  Optional ByVal UseReadingVoiceForContent As Boolean = False)

            Dim speechControl As ParserControl
            If ContentSpeechControl Is Nothing Then
                speechControl = ParserControl.Normal
            Else
                ' Works on the result of clone rather than on the caller's object; its verbosity
                ' may be changed below.
                speechControl = ContentSpeechControl.clone
            End If
            If FormReader.Active Then
                Dim ContentForSpeaking As String
                ' When spelling a valid index, handlers get only that character; for "abc" and
                ' index 1 they see "b".
                If speechControl.IsSpelling AndAlso
                  ContentSpellIndex >= 0 AndAlso ContentSpellIndex < Content.Length Then
                    ContentForSpeaking = Content(ContentSpellIndex)
                Else
                    ContentForSpeaking = Content
                End If
                Dim before As String = ContentForSpeaking
                FormReader.RaiseEvent_ON_SpeechOut(ContentForSpeaking, Template, speechControl)
                ' Replaced text becomes the whole content, so spelling by index is dropped.
                If ContentForSpeaking <> before Then Content = ContentForSpeaking : ContentSpellIndex = -1
            End If
            ' A lone space under full verbosity is spelled rather than spoken as text.
            If Content = " " AndAlso speechControl.verbosity = enVerbosity.All Then speechControl.verbosity = enVerbosity.Spell

            ' Makes sure the content is spoken first when the template has no content token. For
            ' example, "checked" becomes "_CONTENT_checked".
            If Template.IndexOf("_CONTENT_") < 0 Then Template = "_CONTENT_" & Template

            ' Each pass handles whichever token comes first and keeps the remainder, so "_LABEL_:
            ' _CONTENT_ items" speaks the label, then ": " with the content, and leaves " items".
            While True
                Dim labelPosition As Integer = Template.IndexOf("_LABEL_")
                Dim contentPosition As Integer = Template.IndexOf("_CONTENT_")
                If labelPosition >= 0 AndAlso (contentPosition < 0 OrElse labelPosition < contentPosition) Then
                    ' A label language of 0 means the content language when reading voice is used,
                    ' else the system language. Once resolved, it stays set for later passes.
                    If labelLCID = 0 Then
                        If UseReadingVoiceForLabel Then
                            labelLCID = BrailleServices.ContentLCID()
                        Else
                            labelLCID = BrailleServices.SystemLCID()
                        End If
                    End If
                    Dim labelBrl As New BrailleCultureID(labelLCID, enBrailleCodes.unicode)
                    Template = speakCulturedText(Template, "_LABEL_", Label, -1, UseReadingVoiceForLabel, labelBrl, ParserControl.Normal)
                ElseIf contentPosition >= 0 Then
                    Template = speakCulturedText(Template, "_CONTENT_", Content, ContentSpellIndex, UseReadingVoiceForContent, ContentBrlCuID, speechControl)
                Else
                    Exit While
                End If
            End While

            ' Literal text left after the last token is spoken with normal settings.
            If Template.Trim <> "" Then sSpeechOut(Template, True, ParserControl.Normal, Nothing, -1, Nothing, False)
        End Sub


        Friend Overridable Sub ShowOnBrl(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)

        End Sub
        Friend Sub SetFocus()
            If HWnd <> 0 Then C.Focus()
        End Sub
        ''' <summary>
        ''' Posts the Windows WM_CHAR message with the space character to the captured handle. Any
        ''' exception is ignored.
        ''' </summary>
        Friend Sub cs_send_enter_to_control()
            Try
                Dim l_hWndMenu As New IntPtr(HWnd)
                Dim l_Result As IntPtr = SendMessage(l_hWndMenu, &H102, Keys.Space, 0)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Requires LocData; it shows the localised braille string as the control's text.
        ''' </summary>
        Friend Overridable Sub UpdateLocalisation()
            C.Text = LocData.braille
        End Sub
        ''' <summary>
        ''' When automatic help is on, plays the entry's wave file from the help folder and then
        ''' speaks its auto speech. Each is preceded by the configured delay, and both happen when
        ''' both are set.
        ''' </summary>
        Friend Shared Sub AutoHelp(ByVal LocData As clsLocData)
            If LocData Is Nothing OrElse Not HelpSettings.AutomaticHelpSettings.Enabled Then Return
            If LocData.AutoWave <> "" Then
                pause(HelpSettings.AutomaticHelpSettings.DelayTime, Nothing, Nothing)
                play_wav_or_mp3(Pathes.Help & "\" & LocData.AutoWave, False)
            End If
            Dim AutoSpeech As String = LocData.AutoSpeech
            If AutoSpeech <> "" Then
                pause(HelpSettings.AutomaticHelpSettings.DelayTime, Nothing, Nothing)
                Dim sn As New clsSpeaker.SpeechNotifications(Nothing, Nothing, Nothing)
                sn.SpeechMode = clsSpeaker.SpeechNotifications.enSpeechMode.AutoHelp
                Audio.SpeakerSystem.speak(AutoSpeech, sn, False)
            End If
        End Sub
        Friend Overridable Sub MasterSwitchComputerBrailleChanged()

        End Sub
    End Class

    ''' <summary>
    ''' Labels never take the focus and ignore all keys, so focus scans pass over them.
    ''' </summary>
    Private Class clsLabelControl
        Inherits clsControl
        Public Sub New()
        End Sub
        Friend Overrides Function CanFocus() As Boolean
            Return False
        End Function
        Friend Overrides Sub GotDeviceKeyInfo(ByVal ie As clsDeviceKeys, ByRef consumed As Boolean)
            'do nothing
        End Sub
        Friend Overrides Sub GotPS2Key(ByVal e As clsPS2Keys)
            'do nothing
        End Sub
    End Class


    Partial Friend Class clsTextBoxControl
        Inherits clsControl
        Friend AssociatedLabel As Label
        ''' <summary>
        ''' The plain text box. When ProntoTextBox is Nothing, members fall back to it.
        ''' </summary>
        Private ReadOnly TB As TextBox
        Private Shared brailleCodeDialog As BrailleCodePopUp
        Protected MessageToSpeak As String
#Region "in braille"
        ''' <summary>
        ''' Passes straight through to the braille output object BO.
        ''' </summary>
        Public Property showBrailleBusy() As Boolean
            Get
                Return BO.showBrailleBusy
            End Get
            Set(ByVal value As Boolean)
                BO.showBrailleBusy = value
            End Set
        End Property
        Private ContentToSpeak As String
        Private ContentSpellIndex As Integer
        Private ContentVerbosity As ParserControl
        Private ContentBrlCuID As BrailleCultureID
        ''' <summary>
        ''' Stores the content and settings for later speech. The parser control starts from the
        ''' Pronto text box's setting or Normal. Words is applied on top of that base; any other
        ''' given control replaces it. The content goes through LFfilter with the spell index, and a
        ''' missing culture ID defaults to the print version of BrlCuID.
        ''' </summary>
        Protected Sub SetContentToSpeak(ByVal content As String,
                                        Optional ByVal verbosity As ParserControl = Nothing,
                                        Optional ByVal spellIndex As Integer = -1,
                                        Optional ByVal BrlCuID As BrailleCultureID = Nothing)
            If ProntoTextBox IsNot Nothing Then
                ContentVerbosity = ProntoTextBox.ParserControlData
            Else
                ContentVerbosity = ParserControl.Normal
            End If
            If verbosity IsNot Nothing Then
                If verbosity = ParserControl.Words Then
                    ContentVerbosity = ParserControl.Words(ContentVerbosity)
                Else
                    ContentVerbosity = verbosity
                End If
            End If
            ContentSpellIndex = spellIndex
            ContentToSpeak = FormReader.LFfilter(content, ContentSpellIndex)
            If BrlCuID Is Nothing Then
                ContentBrlCuID = Me.BrlCuID.PrintVersion
            Else
                ContentBrlCuID = BrlCuID
            End If
        End Sub

        Private ProntoTextBox As Pronto.Controls.TextBox

        Private Function getContentInPrint() As String
            If ProntoTextBox Is Nothing Then Return TB.Text
            Return ProntoTextBox.Text
        End Function
        Private Function getSelectedTextInPrint() As String
            If ProntoTextBox Is Nothing Then Return TB.SelectedText
            Return ProntoTextBox.SelectedText
        End Function
        Protected BO As myBrlOutIfc
        ''' <summary>
        ''' Only a Pronto text box can be in braille context.
        ''' </summary>
        Public Function IsBrailleContext() As Boolean
            If ProntoTextBox Is Nothing Then Return False
            Return ProntoTextBox.CultureID.Context = enContext.braille
        End Function
        Public ReadOnly Property BrlCuID() As BrailleCultureID
            Get
                ' Without a Pronto text box, the culture is the system language with unicode
                ' braille.
                If ProntoTextBox Is Nothing Then Return New BrailleCultureID(BrailleServices.SystemLCID, enBrailleCodes.unicode)
                Return ProntoTextBox.CultureID
            End Get
        End Property

        ''' <summary>
        ''' Marks both the plain and the Pronto text box as modified, so either one reports the
        ''' change.
        ''' </summary>
        Private Sub modified()
            TB.Modified = True
            If ProntoTextBox IsNot Nothing Then ProntoTextBox.ptbModified = True
        End Sub
#End Region 'in braille
        ''' <summary>
        ''' Speaks the braille code warning, with _BC_ replaced by the friendly name of the current
        ''' braille code. Without a Pronto text box, that code is the default for this box's
        ''' culture.
        ''' </summary>
        Private Sub speakBrailleCodeWarning()
            Dim tmp As String
            Dim BCO As BrailleCodeObject
            If ProntoTextBox Is Nothing Then
                BCO = BrailleServices.FindSpecificDefault(enBraillePurposes.forAnything, enTranslationDirection.dontCare, BrlCuID)
            Else
                BCO = ProntoTextBox.CurrentBrailleCodeObject
            End If
            tmp = Pronto.Strings.TextboxControl.Sp_BrailleCodeWarning.Replace("_BC_", CStr(BCO.FriendlyName))
            SpeakerSystem.speak(tmp, Nothing, False)
        End Sub
        Private LastKeyEventArgs As KeyEventArgs
    End Class

End Class

Imports System.Xml

#Disable Warning BC42105 ' Die Funktion gibt nicht für alle Codepfade einen Wert zurück
#Disable Warning BC42105

Partial Public Class FormReader
    'Variablen, die für alle Instanzen verfügbar sein sollen

    ' New in 4.2.0.14 --
    ' -----------------
    'Gibt seit dem letzen formReader.SetActive an, ob das Dialogelement gewechselt wurde
    'Wenn ja, soll z.B. kein Hinweis auf den geänderten Wert kommen
    Private ActiveControlChanged As Boolean = False
    'Gibt seit dem letzen formReader.SetActive an, ob das Dialogelement gewechselt wurde
    Private ActiveFormChanged As Boolean = False
    ' New in 4.2.0.34 --
    Private PresentBraille As Boolean = False
    Private PresentSpeech As Boolean = False
    '-----------------------

    'Fokusverwaltung:
    'Controls werden in der Reihenfolge aufgenommen, wie sie Tabulatorstops erhalten (erstes mit Punktnummer 0)
    'Wenn Ctrl+Punkt gedrückt wurde, wird eins (Ctrl+0 das erste) die Entsprechende Taste per Button_Click bzw, Mouse_Click aktiviert

    'Die Buttons, die Ausgelöst werden, wenn Enter bzw. Esc gedrückt werden

    Private StringObjects As New List(Of clsStringObject)

    Public ReadOnly Property Active As Boolean
        Get
            ' True only while this reader is the shared ActiveForm.
            If ActiveForm Is Nothing Then
                Return False
            Else
                Return ActiveForm Is Me
            End If
        End Get
    End Property

    Friend Property ActiveControl As clsControl
        Get
            Return _ActiveControl
        End Get
        Set(ByVal value As clsControl)
            ' Only a different control counts as a change. Assigning the same control again keeps
            ' the flag as it is, so a value update is not presented as a new focus.
            If value IsNot _ActiveControl Then
                _ActiveControl = value
                ActiveControlChanged = True
            End If
        End Set
    End Property

    Public Sub ShowActiveControl(ByVal PresentationType As enPresentationType, Optional ByVal PresentBraille As Boolean = True, _
            Optional ByVal PresentSpeech As Boolean = True, Optional ByVal synchron As Boolean = False)
        If Not Active Then Exit Sub
        ' ValueChanged clears both flags so that only the new value is presented. ControlGotFocus
        ' marks a new control, and FormGotFocus marks a new form as well. Any other value leaves
        ' the flags as they are.
        Select Case PresentationType
            Case enPresentationType.ValueChanged
                ActiveControlChanged = False
                ActiveFormChanged = False
            Case enPresentationType.ControlGotFocus
                ActiveControlChanged = True
                ActiveFormChanged = False
            Case enPresentationType.FormGotFocus
                ActiveControlChanged = True
                ActiveFormChanged = True
        End Select
        GotInfo_Shared(PresentBraille, PresentSpeech, synchron)
    End Sub

    Public Function GetTitleButton() As Pronto.Controls.Button
        Return TitleButton
    End Function
    Public Sub New(ByVal form As System.Windows.Forms.Form, Optional ByVal addTitleButton As Boolean = False)
        If addTitleButton AndAlso Config.UI_Style = Config.enUI_Style.conversational Then
            'create Title Button and add to Form:
            TitleButton = New Pronto.Controls.Button
            TitleButton.IsTitleButton = True
            TitleButton.Location = New System.Drawing.Point(0, 0)
            TitleButton.Name = "Title"
            TitleButton.Size = New System.Drawing.Size(274, 20)
            TitleButton.Text = form.Text
            form.Controls.Add(TitleButton)
        End If
        Controls = New ArrayList
        MyClass.AttachToForm(form)
        Forms.Add(Me)
    End Sub

    Private Sub MyActivated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Activating a form that is already active must not create or retarget the menu again, and
        ' must not present the form again.
        If ActiveForm Is Me Then Exit Sub
        ActiveForm = Me
        ActiveFormChanged = True
        ' There is one shared menu object. It is created on the first activation and then moved to
        ' each newly active form.
        If MyMenu Is Nothing Then
            MyMenu = New clsMenu(ActiveForm.pF)
        Else
            MyMenu.NewForm(ActiveForm.pF)
        End If
        AppManager.NewActiveForm(ActiveForm.pF)

        ' The menu item saved before help is selected again only when its form comes back. Both
        ' fields are then cleared, so this happens once.
        If ActiveForm IsNot Nothing AndAlso ActiveForm.pF Is JumpBackAfterHelp_Form Then
            If JumpBackAfterHelp_MenuItem IsNot Nothing Then
                MyMenu.SelectMenuItem(JumpBackAfterHelp_MenuItem)
            End If
            JumpBackAfterHelp_Form = Nothing
            JumpBackAfterHelp_MenuItem = Nothing
        End If

        GotInfo()
        WaitTime = 10

        brailleCodeResetBlocked = False
    End Sub
    Private Sub MyDeactivate(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Another form may already have become active before this Deactivate arrives, so
        ' ActiveForm is cleared only while it still points to this reader.
        If ActiveForm Is Me Then
            ActiveForm = Nothing
        End If
    End Sub
    Private Sub MyClosed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' After closing, the form's events must not reach this reader again. It also leaves Forms,
        ' so menu events can no longer find it by its form.
        RemoveHandler pF.Activated, AddressOf MyActivated
        RemoveHandler pF.Deactivate, AddressOf MyDeactivate
        RemoveHandler pF.Closed, AddressOf MyClosed
        RemoveHandler pF.GotFocus, AddressOf MyGotFocus
        RemoveHandler pF.VisibleChanged, AddressOf MyVisibleChanged
        pF = Nothing
        _ActiveControl = Nothing
        Me.Controls = Nothing
        DefaultButton = Nothing
        CancelButton = Nothing
        TitleButton = Nothing
        LocMenuList = Nothing
        StringObjects = Nothing

        ' The handlers check Active first, so clearing ActiveForm keeps them away from the fields
        ' that were set to Nothing above.
        If ActiveForm Is Me Then ActiveForm = Nothing
        If Forms.Contains(Me) Then Forms.Remove(Me)
    End Sub
    Private Sub MyGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If ActiveControl IsNot Nothing AndAlso ActiveControl.C IsNot Nothing Then
            Try
                ' When the form itself gets the focus, the focus is passed on to the last active
                ' control. A failure is ignored and the focus stays on the form.
                ActiveControl.C.Focus()
            Catch ex As System.Exception
            End Try
        End If
    End Sub
    'Geben die entsprechenden Events an pronto weiter
    Friend Sub RaiseEvent_ON_BrailleOut(ByRef txt As String, ByRef label As String)
        If Active Then RaiseEvent ON_BrailleOut(ActiveControl, txt, label)
    End Sub
    Friend Sub RaiseEvent_ON_SpeechOut(ByRef Content As String, ByRef Label As String, ByRef ContentSpeechControl As ParserControl)
        If Active Then RaiseEvent ON_SpeechOut(ActiveControl, Content, Label, ContentSpeechControl)
    End Sub
    Friend Sub RaiseEvent_EndOfKeyProcessing()
        RaiseEvent ON_EndOfKeyProcessing()
    End Sub
    Public Sub SpeechOut(ByVal Label As String, Optional ByVal SpeakerSystem As Boolean = True, _
            Optional ByVal SpeechNotifications As Audio.clsSpeaker.SpeechNotifications = Nothing, Optional ByVal UseMainVoice As Boolean = False)
        Dim txt As String = ""
        Dim ParserControl As ParserControl = Pronto.ParserControl.Normal
        If Active Then
            RaiseEvent ON_SpeechOut(ActiveControl, txt, Label, ParserControl)
        End If
        ' When the form is not active, only Label is spoken. If both parts are empty, the text is
        ' " ", which trims to "", so nothing is spoken.
        Dim FullText = txt & " " & Label
        If FullText.Trim = "" Then Exit Sub
        sSpeechOut(FullText, SpeakerSystem, ParserControl, Nothing, -1, SpeechNotifications, UseMainVoice)
    End Sub
    Public Sub SpeechOut(ByVal Label As String, ByVal Content As String, _
            Optional ByVal SpeakerSystem As Boolean = True, Optional ByVal SpeechNotifications As Audio.clsSpeaker.SpeechNotifications = Nothing)
        Dim ParserControl As ParserControl = Pronto.ParserControl.Normal
        If Active Then
            RaiseEvent ON_SpeechOut(ActiveControl, Content, Label, ParserControl)
        End If
        Dim FullText = Content & " " & Label
        If FullText.Trim = "" Then Exit Sub
        sSpeechOut(FullText, SpeakerSystem, ParserControl, Nothing, -1, SpeechNotifications, False)
    End Sub

    Private Sub ShowOnBrl()
        If Not Active Then Exit Sub
        If ActiveControl Is Nothing Then
            ' Gibt noch keine Factory für Menues?
            ' Oder gar keine Bedeutung? Warum auch immer das Raus flog: Es wird jetzt wieder
            ' unterstützt (sonst gehts nicht bei jedem Versuch, hängt mit mehreren
            ' Dokumentinstanzen zusammen: Falls einer Minimiert ist, kann es beim Wechseln hier passieren
            ' Es blieb nothing übrig)
            Exit Sub
        End If
        ActiveControl.ShowOnBrl(ActiveControlChanged, ActiveFormChanged)
    End Sub
    Private Sub SayOnSpeech()
        If Not Active Then Exit Sub
        If ActiveControl Is Nothing Then
            ' Gibt noch keine Factory für Menues? (s Oben)
            Exit Sub
        End If
        ActiveControl.SayOnSpeech(ActiveControlChanged, ActiveFormChanged)
    End Sub
    Private Sub GotPS2Key(ByVal e As Keyboard.clsPS2Keys)
        If Not Active Then Exit Sub

        ' Order of precedence: event handlers, menu shortcuts, the active control, dialog
        ' navigation, the default and cancel buttons, and then accelerator characters. Each stage
        ' ends the chain once the key is handled.
        RaiseEvent ON_Key(ActiveControl, e)
        If e.Handled Then Exit Sub

        'Menüs:
        check_menu_shortcuts(e)
        If e.Handled Then Exit Sub

        'Aktuelles Control
        If ActiveControl IsNot Nothing Then
            ActiveControl.GotPS2Key(e)
            If e.Handled Then Exit Sub
        End If

        'Bereichweise von Bereich nach Links, oben nach unten durch die Controls1
        JumpControls(e)
        If e.Handled Then Exit Sub
        'change button status

        If e.IsCommand(Keyboard.Commands.Button_ActivateDefaultButton) Then
            ' The button fires only on the make code, but the break code is marked handled as
            ' well, so the key release does not fall through to the accelerator check.
            If e.IsMakeCode Then ActivateButton(DefaultButton, e.Handled)
            e.Handled = True
        End If

        If e.IsCommand(Keyboard.Commands.Button_ActivateCancelButton) Then
            If e.IsMakeCode Then ActivateButton(CancelButton, e.Handled)
            e.Handled = True
        End If

        If e.Handled Then Exit Sub

        ' Accelerators take only plain keys, without Ctrl or Shift, that carry a character.
        If e.IsMakeCode AndAlso Not e.Control AndAlso Not e.Shift AndAlso AscW(e.Character) <> 0 Then
            check_ctrl_shortcuts(CStr(e.Character), e.Handled)
        End If
    End Sub
    Private Sub GotDeviceKeyInfo(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        If Not Active Then Exit Sub

        RaiseEvent ON_DeviceKey(ActiveControl, ie, consumed)
        If consumed Then Exit Sub

        'Menüs:
        check_menu_shortcuts(ie, consumed)
        If consumed Then Exit Sub

        'Aktuelles Control
        If ActiveControl IsNot Nothing Then
            ActiveControl.GotDeviceKeyInfo(ie, consumed)
            If consumed Then Exit Sub
        End If

        'Bereichweise von Bereich nach Links, oben nach unten durch die Controls1
        JumpControls(ie, consumed)
        If consumed Then Exit Sub

        'change button status
        If ie.IsCommand(Keyboard.Commands.Button_ActivateDefaultButton) Then
            ActivateButton(DefaultButton, consumed)
        End If
        If ie.IsCommand(Keyboard.Commands.Button_ActivateCancelButton) Then
            ActivateButton(CancelButton, consumed)
        End If

        If consumed Then Exit Sub

        'Keyboard Shortcuts
        check_ctrl_shortcuts(ie.command_char, consumed)
    End Sub
    Private Sub JumpControls(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        ' consumed starts as True and is reset when no navigation command matches, so the
        ' presentation is refreshed only after a move.
        consumed = True
        With Keyboard.Commands
            If ie.IsCommand(.Dialog_Next) Then
                NextControl()
            ElseIf ie.IsCommand(.Dialog_Prev) Then
                PrevControl()
            ElseIf Config.UI_Style = Config.enUI_Style.conversational AndAlso TypeOf Me.pF Is Pronto.StandardDialogs.MsgBox AndAlso ie.IsCommand(.List_Next) Then
                NextControl()
            ElseIf Config.UI_Style = Config.enUI_Style.conversational AndAlso TypeOf Me.pF Is Pronto.StandardDialogs.MsgBox AndAlso ie.IsCommand(.List_Prev) Then
                PrevControl()
            Else
                consumed = False
            End If
        End With
        If consumed Then GotInfo()
    End Sub
    Private Sub JumpControls(ByVal e As Keyboard.clsPS2Keys)
        'Bereichweise von Bereich nach Links, oben nach unten durch die Controls1
        e.Handled = True
        With Keyboard.Commands
            If e.IsCommand(.Dialog_Next) Then
                ' Both make and break codes of the navigation keys are marked handled, but the
                ' control changes only on make, so each press moves once.
                If e.IsMakeCode Then
                    NextControl()
                End If
            ElseIf e.IsCommand(.Dialog_Prev) Then
                If e.IsMakeCode Then
                    PrevControl()
                End If
            Else
                e.Handled = False
            End If
        End With

        If e.Handled And e.IsMakeCode Then GotInfo()
    End Sub

    Friend Sub GotInfo(ByVal C As clsControl)
        If Active Then
            ' Only a change in the active control, compared by window handle, is presented.
            ' Changes in other controls stay silent.
            If (ActiveControl IsNot Nothing) AndAlso (C.HWnd = ActiveControl.HWnd) Then
                GotInfo()
            End If
        End If
    End Sub

    Private Sub check_ctrl_shortcuts(ByVal sc As String, ByRef consumed As Boolean)
        ' Only single-character shortcuts are checked.
        If sc.Length <> 1 Then Exit Sub
        Dim c As System.Windows.Forms.Control
        Dim cc As FormReader.clsControl
        For Each cc In Me.Controls
            c = cc.C
            If c.Enabled Then
                ' The match is on the exact type name, so a control whose type has another name is
                ' skipped. Buttons and check boxes are focused and get Enter. Text and list boxes
                ' only get the focus.
                Select Case c.GetType.Name
                    Case "Button", "CheckBox"
                        If cc.Accelerator = sc Then
                            cc.SetFocus()
                            cc.cs_send_enter_to_control()
                            consumed = True
                        End If
                    Case "TextBox", "ListBox"
                        If cc.Accelerator = sc Then
                            cc.SetFocus()
                            consumed = True
                        End If
                End Select
            End If
            ' The first enabled control with a matching accelerator wins.
            If consumed Then Exit For
        Next
    End Sub

#Region "Shared Methods for Menu Handling"

    'Gibt einen String zurück, der als Übersetzung aller dafür notewendigen
    'Informationen aus dem Menü als Braille-Information dient
    Private Shared Sub ShowMenu_Brl()
        If ActiveForm Is Nothing Then Exit Sub
        Dim ItemCount As Integer
        Dim ItemIndex As Integer
        Dim LocData = ActiveForm.GetLocData(MyMenu.SelItem)
        Dim ItemText As String = ""
        Dim ItemShortcut As String = ""
        If LocData Is Nothing Then
            ItemText = MyMenu.SelItemText
            ItemShortcut = ""
        Else
            Dim NewItemText = LocData.GetBraille(ItemText, ItemShortcut, False)
            ' When the localized Braille text differs from the text the menu shows, the localized
            ' data and the shown menu text are refreshed.
            If MyMenu.SelItemText <> NewItemText Then
                LocData.update()
                MyMenu.UpdateShownMenuText()
            End If
        End If

        Dim ParentName As String

        'PRONTO - 634 - Es wird beim Springen in einem Menü manchmal Popup ausgegeben. 
        'Deshalb soll jetzt die Systemmenüausgabe nur noch in der Conversationasl-Variante erfolgen, wenn der Menüpunkt an Position 0 markiert ist. 
        'In der Classic-Variante immer weglassen
        If Config.UI_Style = Config.enUI_Style.conversational AndAlso _
         MyMenu.SelItem.Parent.MenuItems.IndexOf(MyMenu.SelItem) = 0 Then
            ParentName = ""
        ElseIf Config.UI_Style = Config.enUI_Style.conversational Then
            ' In conversational style, an item other than the first is prefixed with the text of
            ' the first item under the same parent, without "&", followed by ":".
            Dim LocData2 = ActiveForm.GetLocData(MyMenu.SelItem.Parent.MenuItems(0))
            If LocData2 Is Nothing Then
                ParentName = MyMenu.SelItem.Parent.MenuItems(0).Text & ":"
            Else
                ParentName = LocData2.braille.Replace("&", "") & ":"
            End If
        Else
            ' Classic style prefixes the localized name of the parent item, and only when the
            ' parent is a menu item and localized data exists for it.
            Dim MySelItemParent As System.Windows.Forms.Menu = MyMenu.SelItem.Parent
            If MySelItemParent.GetType().Name = "MenuItem" Then
                Dim otmp = ActiveForm.GetLocData(CType(MySelItemParent, System.Windows.Forms.MenuItem))
                If otmp Is Nothing Then ParentName = "" Else ParentName = otmp.braille.Replace("&", "") & ":"
            Else
                ParentName = ""
            End If
        End If

        ' Whatever was chosen above, the prefix is dropped unless FlagMenuChange is set.
        If FlagMenuChange Then
        Else
            ParentName = ""
        End If

        Dim ItemStatus = ""
        ' Status texts add up. For example, a checked item that is disabled shows both the checked
        ' text and the not-available text.
        If MyMenu.SelItemChecked Then ItemStatus = Strings.CheckboxControl.Brl_checked
        If MyMenu.SelItemDisabled Then ItemStatus &= Strings.MenuControl.Brl_not_available
        If MyMenu.SelItemHasSubMenu Then ItemStatus &= Strings.MenuControl.Brl_has_submenu

        'Debug - count items of main menu item
        MyMenu.GetIndexAndCount(ItemIndex, ItemCount)
        ' The position is shown counted from 1, so an index of 2 is presented as 3.
        ItemIndex += 1

        Dim SpeakerSystem = ControlsSettings.Menu_Settings.current.BrailleItems
        ' The names are changed on the template items themselves, and only for items whose name
        ' matches exactly.
        ReplaceItemName(SpeakerSystem, "_SHORTCUT_", "_AUX1_")
        ReplaceItemName(SpeakerSystem, "_MENUNAME_", "_AUX2_")
        ReplaceItemName(SpeakerSystem, "_STATUS_", "_AUX3_")

        Dim Result = PrepareBrailleOut(SpeakerSystem, _
            ItemText, False, Nothing, "", ItemShortcut, ParentName, ItemStatus, "", ItemIndex, ItemCount, "", MyMenu_BrlOut, False, False)

        MyMenu_BrlOut.simple_text = Result
        MyMenu_BrlOut.updateBrl(False)
    End Sub

    'Ändert im Array "Items" den Namen des Items "ItemName" in "NewName" um
    Private Shared Sub ReplaceItemName(ByVal TemplateItems As List(Of StandardDialogs.SelectAndSortItems.PresentationItem), ByVal ItemName As String, ByVal NewName As String)
        For Each PresentationItem In TemplateItems
            If PresentationItem.Name = ItemName Then
                PresentationItem.Name = NewName
            End If
        Next
    End Sub

    'Ein MenuItem wurde geändert
    Private Shared Sub MyMenu_OnMenuItemChanged(ByVal sender As System.Windows.Forms.Form, ByVal mi As System.Windows.Forms.MenuItem) Handles MyMenu.OnMenuItemChanged
        Dim foundForm As FormReader
        ' Only the reader whose form raised the event is notified and marked changed. The cursor
        ' reset and the output below run even if no reader matches.
        For Each FR In Forms
            foundForm = CType(FR, FormReader)
            If foundForm.pF Is sender Then
                foundForm.RaiseEvent_ON_MenuItemChanged(mi)
                foundForm.ActiveControlChanged = True
                Exit For
            End If
        Next

        MyMenu_BrlOut.ResetCursor()
        GotInfo_Shared(True, True, False)
    End Sub
    'Ein Menu wurde geschlossen, "Manually" heißt: Mittels Esc manuell vom Nutzer geschlossen
    'Falls "Manually" false ist, bedeutet dies, daß der Nutzer z.B. eine Menuepunkt selber aktiviert hat
    Private Shared Sub MyMenu_ON_MenuClosed(ByVal sender As System.Windows.Forms.Form, ByVal Manually As Boolean) Handles MyMenu.ON_MenuClosed
        Dim foundForm As FormReader
        For Each FR In Forms
            foundForm = CType(FR, FormReader)
            If foundForm.pF Is sender Then
                foundForm.RaiseEvent_ON_MenuClosed(Manually)
                GotInfo_Shared(True, False, False) ' the display shows the form again, not the closed menu
                Exit For
            End If
        Next
    End Sub
    'Das Menü wurde geöffnet (fue XML-Logging und Menü für Remote-Tests)
    Private Shared Sub MyMenu_ON_MenuOpened(ByVal sender As System.Windows.Forms.Form) Handles MyMenu.ON_MenuOpened

        Dim foundForm As FormReader
        For Each FR In Forms
            foundForm = CType(FR, FormReader)
            If foundForm.pF Is sender Then
                foundForm.RaiseEvent_ON_MenuOpened()
                foundForm.ActiveControlChanged = True
                Exit For
            End If
        Next
    End Sub
    'j 882
    Friend Shared Property SelectedMenuItem As System.Windows.Forms.MenuItem
        Get
            If MyMenu Is Nothing Then
                Return Nothing
            Else
                Return MyMenu.SelItem
            End If
        End Get
        Set(ByVal value As System.Windows.Forms.MenuItem)
            ' Setting a value has no effect before the first menu exists or when the value is
            ' Nothing. Errors while selecting are ignored.
            If MyMenu Is Nothing Then Exit Property
            Try
                If value Is Nothing Then Exit Property
                MyMenu.SelectMenuItem(value)
            Catch ex As Exception
            End Try
        End Set
    End Property
#End Region

#Region "Window Management Part of Shared Members"
    ' New in 4.2.0.41
    'searches for new windows and check if they are expected or not
    'New in 4.3.1.0
    'If we get a Notification, that one of the windows listed in 'Config.WindowsToBeClosed' gets Foreground
    'it will be closed, and the last window (pF) will be set forground again

    Friend Shared Sub CheckForegroundWindow()
        Dim ActualWindow As String = "unknown window"
        Dim hwnd As IntPtr
        Try
            hwnd = GetForegroundWindow()
            If hwnd = IntPtr.Zero Then
                ActualWindow = "Unknown window (got no handle)"
            Else
                ActualWindow = GetWindowText(hwnd)
            End If
        Catch ex As Exception

        End Try
        Dim expectedWindow As Boolean = False
        ' A blank title skips the list check, so it is logged as not listed and its window is
        ' never closed. Titles are compared without regard to case or surrounding blanks.
        If ActualWindow.Trim <> "" Then
            '1. get list of unexpected windows:
            For Each Win As String In Config.WindowsToBeClosed.Split(","c)
                If Win.ToLower.Trim = ActualWindow.ToLower.Trim Then
                    expectedWindow = True
                    Exit For
                End If
            Next
        End If
        Dim msg As String = "Unexpected window: '" & ActualWindow & "'"
        If expectedWindow Then
            msg &= " (listed)"
        Else
            msg &= " (not listed)"
        End If
        Tools.Logfile.write(msg)
        If expectedWindow Then
            'Close the window, if it has a WM_CLOSE-message-handler
            'if not, ProntoMenu cannot be closed and we cannot get back to work...
            'So: if closing does not work, make the ProntoMenu visible...
            Try
                ' The one-second pause gives the window time to close before the last form takes
                ' the focus back. Any exception in these three lines, including one from focusing
                ' the last form, ends in the Catch, which logs the failure and shows ProntoMenu.
                CloseWindow(hwnd, 1)
                System.Threading.Thread.Sleep(1000)
                LastActiveForm.pF.Focus()
            Catch ex As Exception
                Tools.Logfile.write("Could not close unexpected window: '" & ActualWindow & "'")
                Globals.ProntoMenu.Show()
            End Try
        End If
    End Sub

    Private Shared Sub CloseWindow(ByVal hwnd As IntPtr, ByVal type As Integer)
        Dim m As New Microsoft.WindowsCE.Forms.Message
        Dim hp As IntPtr
        m.HWnd = hwnd
        m.WParam = IntPtr.Zero
        m.LParam = IntPtr.Zero

        Select Case type
            Case 0 ' Destroy Window
                m.Msg = &H12
            Case 1 ' Nicely close Window
                m.Msg = &H10
            Case 2 ' Quit Window
                m.Msg = &H2
            Case 3 ' Quit Window and all Children
                m.Msg = &H112
                hp = New IntPtr(&HF060)
                m.WParam = hp
            Case 4 ' Do an ALT-F4
                ' This is not exact! It sends an ALT-F4 to message queue
                ' It is up to the target window to do something with it
                ' DWM is the default handler for ALT-F4
                m.Msg = &H104
                hp = New IntPtr(&H73) ' for F4
                m.WParam = hp
                hp = New IntPtr(&H60000000) ' ALT flag and previous key state
                m.LParam = hp
            Case 5 ' take down the ALT key?
                m.Msg = &H105
                hp = New IntPtr(&H73) ' for F4
                m.WParam = hp
                hp = New IntPtr(&H80000000) ' just the ALT flag up
                m.LParam = hp
        End Select

        ' SendMessage does not return until the target window has handled the message, so the flag
        ' stays set for that whole time.
        Keyboard.Ignore_OnKeyboard = True
        Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(m)
        Keyboard.Ignore_OnKeyboard = False
    End Sub

    Private Shared Function GetWindowText(ByVal hwnd As IntPtr) As String
        Dim hm As IntPtr
        ' &H40 asks LocalAlloc to zero the memory, so the buffer already ends in a null character
        ' even if the window writes nothing into it.
        hm = LocalAlloc(&H40, 100)
        If hm = IntPtr.Zero Then Return "allocation problem in GetWindowText"
        ' OK, we got some memory to write in:
        Dim ret As String = ""
        Dim e As Exception
        Dim m As New Microsoft.WindowsCE.Forms.Message
        Dim n As IntPtr
        m.HWnd = hwnd
        m.Msg = &HD ' GetWindowText (WM_GETTEXT)
        ' 50 UTF-16 characters at 2 bytes each fill exactly the 100 bytes allocated above, so the
        ' window cannot write past the buffer.
        n = New IntPtr(50)
        m.WParam = n
        m.LParam = hm
        Try
            Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(m)
            ret = Runtime.InteropServices.Marshal.PtrToStringUni(hm)
        Catch ex As Exception
            e = ex
            ret = "error in GetWindowText"
        End Try
        ' The Try above catches every exception, so the buffer is freed on both the success path
        ' and the error path.
        LocalFree(hm)
        Return ret

    End Function

#End Region

End Class

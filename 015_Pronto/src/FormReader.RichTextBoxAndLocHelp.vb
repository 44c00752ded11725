' Defines helper types nested in FormReader: a comparer that orders wrapped controls by screen
' position, a record tying an object to an XML file and section, an event relay around a
' clsRichEdit_SR, a control wrapper that feeds key input into that rich edit, and the part of
' clsLocData that builds braille, speech and help texts. Key events from the TextBox or from
' device and PS/2 input go to RTB.putKey, and GotInfo follows. Events raised by RTB pass through
' the clsRichTextBoxIfc Do* methods to its public events, and the interface reads or replaces RTB
' by raising events that the control wrapper answers. Help text comes from an override or the XML
' entry, and GetHelp then expands its conditional blocks and %-placeholders through ConditionTrue
' and GetPlaceholder.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Threading
Imports Keyboard.clsKeys
Imports Pronto.Main


Partial Public Class FormReader

#Region " clsControlComparer "
    ''' <summary>
    ''' Orders clsControl objects row-first: a control higher up sorts first, and Left only breaks
    ''' ties within the same Top, as long as Left stays below 10000.
    ''' </summary>
    Private Class clsControlComparer
        Implements IComparer

        ''' <summary>
        ''' Both arguments must be clsControl, since CType on any other object throws. Example: Top
        ''' 5, Left 30 gives 50030, and Top 6, Left 0 gives 60000, so the first control sorts before
        ''' the second despite its larger Left.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim ctrl As clsControl
            Dim key1, key2 As Integer

            ctrl = CType(x, clsControl)
            key1 = ctrl.C.Top * 10000 + ctrl.C.Left
            ctrl = CType(y, clsControl)
            key2 = ctrl.C.Top * 10000 + ctrl.C.Left
            If key1 < key2 Then
                Return -1
            ElseIf key1 = key2 Then
                Return 0
            Else
                Return 1
            End If
        End Function

    End Class
#End Region

#Region " clsStringObject "
    ''' <summary>
    ''' Pairs an arbitrary object with the XML file and section it came from; Changed starts False
    ''' and StringList stays Nothing until a caller assigns it.
    ''' </summary>
    Friend Class clsStringObject
        Public obj As Object
        Public XmlFileName, section As String
        Public Changed As Boolean
        Public StringList As ArrayList

        Public Sub New(ByVal obj As Object, ByVal XmlFileName As String, ByVal section As String)
            Me.obj = obj
            Me.XmlFileName = XmlFileName
            Me.section = section
            Me.Changed = False
        End Sub

        ''' <summary>
        ''' Produces the file name followed by the section in angle brackets, for example "menu.xml
        ''' &lt;Main&gt;", which is what list displays show for this object.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim t As String
            t = XmlFileName & " <" & section & ">"
            Return t
        End Function


    End Class
#End Region

#Region " clsRichTextBoxIfc "
    ''' <summary>
    ''' Holds no rich edit itself: reads and writes of RTB are answered by whichever handler
    ''' subscribes to ON_need_RTB and ON_set_RTB, and the Do* methods let the owning control raise
    ''' the public events, which only this class may raise.
    ''' </summary>
    Friend Class clsRichTextBoxIfc

        Friend Event ON_need_RTB(ByRef RTB As clsRichEdit_SR)
        Friend Event ON_set_RTB(ByVal RTB As clsRichEdit_SR)

        ''' <summary>
        ''' With no ON_need_RTB handler attached the getter returns Nothing, because the ByRef
        ''' argument is only filled in by a handler.
        ''' </summary>
        Public Property RTB() As clsRichEdit_SR
            Get
                Dim ret As clsRichEdit_SR = Nothing
                RaiseEvent ON_need_RTB(ret)
                Return ret
            End Get
            Set(ByVal value As clsRichEdit_SR)
                RaiseEvent ON_set_RTB(value)
            End Set
        End Property

        ''' <summary>
        ''' DoItImmediate is passed ByRef so subscribers can answer the question, and the answer
        ''' flows back to the rich edit that asked.
        ''' </summary>
        Public Event RTB_AskIfDelete(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir, ByRef DoItImmediate As Boolean)
        Friend Sub DoAskIfDelete(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir, ByRef DoItImmediate As Boolean)
            RaiseEvent RTB_AskIfDelete(unit, dir, DoItImmediate)
        End Sub

        Public Event Grade2InputWord(ByVal txt As String, ByVal ptxt As Integer, ByVal cur As Integer, ByVal NewTxt As String)
        Friend Sub DoGrade2InputWord(ByVal txt As String, ByVal ptxt As Integer, ByVal cur As Integer, ByVal NewTxt As String)
            RaiseEvent Grade2InputWord(txt, ptxt, cur, NewTxt)
        End Sub

        Public Event SayOnSpeechMessage()
        Friend Sub DoSayOnSpeechMessage()
            RaiseEvent SayOnSpeechMessage()
        End Sub

    End Class

#End Region

#Region " clsRichTextBoxControl "
    Partial Private Class clsRichTextBoxControl
        Inherits clsControl

        ''' <summary>
        ''' Storing ifc is what connects ifc_ON_need_RTB and ifc_ON_set_RTB below, since those are
        ''' bound with Handles ifc.
        ''' </summary>
        Friend Sub New(ByVal TB As TextBox, ByVal ParentForm As Form, ByVal ifc As clsRichTextBoxIfc)
            Me.ifc = ifc
        End Sub

        ''' <summary>
        ''' C is cast to TextBox here, so this wrapper only works around a TextBox; any other
        ''' control makes the cast throw.
        ''' </summary>
        Friend Overrides Sub Init()
            MyBase.Init()
            AddHandler CType(C, TextBox).KeyDown, AddressOf MyKeyDown
            AddHandler CType(C, TextBox).KeyUp, AddressOf MyKeyUp
            AddHandler CType(C, TextBox).KeyPress, AddressOf MyKeyPress
        End Sub

        Protected Overrides Sub GotFocus()
            FormReader.RaiseEvent_ON_NeedDescription()
        End Sub

        ''' <summary>
        ''' Device keys reach RTB.putKey with no key code and no character; its return value becomes
        ''' consumed, and GotInfo runs only when the rich edit took the key.
        ''' </summary>
        Friend Overrides Sub GotDeviceKeyInfo(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            Dim TB As TextBox = CType(C, TextBox)
            consumed = RTB.putKey(ie, Keys.None, ControlChars.NullChar)
            If consumed Then
                GotInfo()
            End If
        End Sub

        ''' <summary>
        ''' Tab, Home, End and Delete go straight to the rich edit, and only on the make code so
        ''' each keystroke is applied once. The matching break codes are still marked handled so
        ''' they are not forwarded.
        ''' </summary>
        Friend Overrides Sub GotPS2Key(ByVal e As Keyboard.clsPS2Keys)

            Select Case e.KeyData
                Case Keys.ShiftKey, Keys.ControlKey, Keys.Menu
                    ' don't set to handled
                Case Keys.Tab, Keys.Home, Keys.End, Keys.Delete
                    If e.IsMakeCode Then
                        RTB.putKey(New Keyboard.clsDeviceKeys, e.KeyData, ControlChars.NullChar)
                        GotInfo()
                    End If
                    e.Handled = True
            End Select

            ' Every other key, modifiers included, is forwarded to the TextBox, where MyKeyDown
            ' and MyKeyPress pass it on to RTB.
            If Not e.Handled Then
                e.ForwardToWinControl = True
                e.Handled = True
            End If

        End Sub

#Region " Events "
        ''' <summary>
        ''' LastKeyEventArgs is saved before the Nothing check because MyKeyPress reads its Shift
        ''' state. Marking the key handled stops the TextBox from editing itself, so RTB stays the
        ''' only owner of the text.
        ''' </summary>
        Public Sub MyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            LastKeyEventArgs = e
            If RTB.RichTextBox Is Nothing Then Exit Sub
            RTB.putKey(New Keyboard.clsDeviceKeys, e.KeyData, ControlChars.NullChar)
            e.Handled = True
            GotInfo()
        End Sub

        ''' <summary>
        ''' Key releases are swallowed so the TextBox never reacts to them.
        ''' </summary>
        Public Sub MyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Relies on MyKeyDown having run first for the same keystroke, which WinForms ensures, so
        ''' LastKeyEventArgs holds its Shift state for the caps lock check.
        ''' </summary>
        Public Sub MyKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            If RTB.RichTextBox Is Nothing Then Exit Sub
            Keyboard.clsPS2Keys.CheckCapslockStatus(e.KeyChar, LastKeyEventArgs.Shift)
            Select Case e.KeyChar
                ' These control characters were already delivered as key codes by MyKeyDown, so
                ' passing them again as characters would apply them twice.
                Case ChrW(Keys.Back), ChrW(Keys.LineFeed), ChrW(Keys.Enter), ChrW(Keys.ControlKey), ChrW(Keys.Escape)
                    ' Do nothing
                Case Else
                    ' Only printable characters are sent, with key code 0. Other control
                    ' characters are dropped, but GotInfo still runs afterwards.
                    If e.KeyChar >= Chr(32) Then
                        RTB.putKey(New Keyboard.clsDeviceKeys, 0, e.KeyChar)
                    End If
            End Select
            e.Handled = True
            GotInfo()
        End Sub
#End Region

        ''' <summary>
        ''' The flag is raised only for the duration of the relayed event so its handlers can tell
        ''' the message belongs to the focused element.
        ''' </summary>
        Friend Overrides Sub SayOnSpeechMessage()
            FormReader.IsFocusedElementMessage = True
            ifc.DoSayOnSpeechMessage()
            FormReader.IsFocusedElementMessage = False
        End Sub

        ''' <summary>
        ''' Both arguments are ignored; the rich edit always redraws its text on the braille
        ''' display.
        ''' </summary>
        Friend Overrides Sub ShowOnBrl(ByVal ControlGotFocus As Boolean, ByVal FormHasBeenActivated As Boolean)
            RTB.ShowText()
        End Sub

        ''' <summary>
        ''' Relays the rich edit's question through ifc so outside subscribers decide, with their
        ''' answer returned ByRef.
        ''' </summary>
        Private Sub RTB_AskIfDelete(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir, ByRef DoItImmediate As Boolean) Handles RTB.AskIfDelete
            ifc.DoAskIfDelete(unit, dir, DoItImmediate)
        End Sub

        Private Sub RTB_Grade2InputWord(ByVal txt As String, ByVal ptxt As Integer, ByVal cur As Integer, ByVal NewTxt As String) Handles RTB.Grade2InputWord
            ifc.DoGrade2InputWord(txt, ptxt, cur, NewTxt)
        End Sub

        ' RTB
        Private Sub ifc_ON_need_RTB(ByRef RTB As clsRichEdit_SR) Handles ifc.ON_need_RTB
            ' Answers clsRichTextBoxIfc.RTB reads by writing this control's rich edit into the
            ' ByRef argument.
            RTB = Me.RTB
        End Sub
        Private Sub ifc_ON_set_RTB(ByVal RTB As clsRichEdit_SR) Handles ifc.ON_set_RTB
            Me.RTB = RTB
        End Sub
    End Class
#End Region

#Region " clsLocData "
    Partial Public Class clsLocData
        ''' <summary>
        ''' section and key locate this item's entry in the XML file that the help and AutoSpeech
        ''' getters read.
        ''' </summary>
        Private section As String
        Friend key As String
        Friend sc As ScItem
        Friend menuitem As MenuItem
        Friend control As clsControl
        Public braille, speech, wave, shortcut, AutoWave As String
        ''' <summary>
        ''' remark holds help links, either a single path or device-tagged pieces such as
        ''' "PRONTO_18:x|PRONTO_QS:y", written by HelpMenu_SetLinks and parsed by HelpMenu_GetLink.
        ''' </summary>
        Friend remark As String

#Region " Properties "

        ''' <summary>
        ''' A text assigned through the setter wins. Otherwise the entry is read from the XML file
        ''' on every call and ReadXmlStr_HelpAndAutoSpeech splits out the help part, the second
        ''' argument.
        ''' </summary>
        Public Property help() As String
            Get
                If HasHelpText Then
                    If NewHelpText <> "" Then Return NewHelpText
                    Dim xml As clsXMLCfgFile = clsXMLCfgFile.GetXmlFile(XMLFileName)
                    Dim txt As String = xml.GetOrInitString(section, key, "")
                    Dim label, AutoSpeech As String
                    label = ""
                    AutoSpeech = ""
                    ReadXmlStr_HelpAndAutoSpeech(txt, label, AutoSpeech)
                    Return label
                Else
                    Return ""
                End If
            End Get
            Set(ByVal Value As String)
                ' Assigning "" clears HasHelpText, so the getter then returns "" without reading
                ' the XML file at all.
                If Value = "" Then
                    HasHelpText = False
                Else
                    HasHelpText = True
                End If
                NewHelpText = Value
            End Set
        End Property

        ''' <summary>
        ''' Works like help but returns the third part from ReadXmlStr_HelpAndAutoSpeech, which the
        ''' local named label receives. The thread runs at lowest priority during the XML read and
        ''' its previous priority is restored before returning.
        ''' </summary>
        Public Property AutoSpeech() As String
            Get
                If HasAutoSpeechText Then
                    If NewAutoSpeechText <> "" Then Return NewAutoSpeechText
                    Dim priority As System.Threading.ThreadPriority = Thread.CurrentThread.Priority
                    Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Lowest
                    Dim xml As clsXMLCfgFile = clsXMLCfgFile.GetXmlFile(XMLFileName)
                    Dim txt As String = xml.GetOrInitString(section, key, "")
                    Dim help, label As String
                    help = ""
                    label = ""
                    ReadXmlStr_HelpAndAutoSpeech(txt, help, label)
                    Thread.CurrentThread.Priority = priority
                    Return label
                Else
                    Return ""
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    HasAutoSpeechText = False
                Else
                    HasAutoSpeechText = True
                End If
                NewAutoSpeechText = Value
            End Set
        End Property

#Region " Helper Menu "

        ''' <summary>
        ''' Picks the first non-empty piece of remark, split on '|', that either has no colon or
        ''' starts with the device name and a colon. Example: remark
        ''' "PRONTO_18:a.htm|PRONTO_QS:b.htm" on PRONTO_QS yields "b.htm". An untagged piece wins if
        ''' it comes before the matching tagged one.
        ''' </summary>
        Friend Function HelpMenu_GetLink(Optional ByVal DeviceType As ProntoLib.DeviceInfo.ProntoDeviceTypes = ProntoLib.DeviceInfo.ProntoDeviceTypes.unknown) As String
            If DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.unknown Then DeviceType = Config.DeviceType
            Dim ss() As String = remark.Split("|"c)
            Dim link As String = ""
            For Each s As String In ss
                If s <> "" Then
                    If s.IndexOf(":") < 0 Then
                        link = s.Trim
                        Exit For
                    Else
                        If s.Trim.StartsWith(DeviceType.ToString & ":") Then
                            link = s.Substring(s.IndexOf(":"c) + 1).Trim
                            Exit For
                        End If
                    End If
                End If
            Next
            ' Strips a "flashdisk\edit\help\" prefix, 20 characters matched case-insensitively,
            ' and roots the rest under the localized "\Help\" folder. An empty link stays empty.
            If link.ToLower.StartsWith("flashdisk\edit\help\") Then link = link.Substring(20)
            If link <> "" Then link = Strings.Pathes.Localize(-1) & "\Help\" & link
            Return link
        End Function

        ''' <summary>
        ''' Builds the remark format HelpMenu_GetLink parses. Equal links are stored untagged so
        ''' every device gets them; otherwise "a","b" becomes "PRONTO_18:a|PRONTO_QS:b", one empty
        ''' side leaves a single tagged piece, and both empty give "". Items that are not help
        ''' endpoints are left untouched.
        ''' </summary>
        Friend Sub HelpMenu_SetLinks(ByVal LinkP18 As String, ByVal LinkQS As String)
            If Not HelpMenu_IsEndpoint() Then Exit Sub
            If LinkP18 = LinkQS Then
                remark = LinkP18
            Else
                remark = ""
                If LinkP18 <> "" Then
                    remark = "PRONTO_18:" & LinkP18
                End If
                If LinkQS <> "" Then
                    If remark <> "" Then remark = remark & "|"
                    remark = remark & "PRONTO_QS:" & LinkQS
                End If
            End If
        End Sub

        ''' <summary>
        ''' An endpoint is a menu item with no submenu entries whose XML file name ends with the
        ''' help file name.
        ''' </summary>
        Friend Function HelpMenu_IsEndpoint() As Boolean
            If menuitem Is Nothing Then Return False
            If menuitem.MenuItems.Count > 0 Then Return False
            If XMLFileName.EndsWith(Strings.Pathes.XMLHelpFile) Then Return True
            Return False
        End Function

#End Region

#End Region

#Region " Listboxes and Comboboxes "

        ''' <summary>
        ''' Sets IsLocalisableListBox only for a ListBox with no DataSource and at least one item,
        ''' all of them strings. The flag is cleared first so every early exit leaves it False.
        ''' </summary>
        Private Sub CheckListBox()
            IsLocalisableListBox = False
            If control Is Nothing Then Exit Sub
            If Not TypeOf control.C Is ListBox Then Exit Sub
            Dim Lb As ListBox = CType(control.C, ListBox)
            If Lb.DataSource IsNot Nothing Then Exit Sub
            If Lb.Items.Count <= 0 Then Exit Sub
            For Each x As Object In Lb.Items
                If Not TypeOf x Is String Then Exit Sub
            Next
            IsLocalisableListBox = True
        End Sub

#End Region

#Region " Shortcuts "

        ''' <summary>
        ''' A leading "-" marks a hidden key and "+" an unused one. Skipped entries are dropped and
        ''' the rest are stripped of the marks and joined by commas: {"-A","+B","C"} with
        ''' IgnoreHidden only gives "B,C".
        ''' </summary>
        Private Function DeviceKeyShortcuts(ByVal IgnoreHidden As Boolean, ByVal IgnoreUnused As Boolean) As String
            Dim s, scKeysStr As String
            scKeysStr = ""
            For Each s In sc.DevKeyStr
                If s.StartsWith("-") And IgnoreHidden Then
                ElseIf s.StartsWith("+") And IgnoreUnused Then
                Else
                    s = s.TrimStart("+-".ToCharArray)
                    If scKeysStr <> "" Then scKeysStr = scKeysStr & ","
                    scKeysStr = scKeysStr & s
                End If
            Next
            Return scKeysStr
        End Function

        ''' <summary>
        ''' Applies the same "-" and "+" filtering as DeviceKeyShortcuts, but returns the qwerty
        ''' entries as a list instead of one joined string.
        ''' </summary>
        Private Function QwertyKeyShortcuts(ByVal IgnoreHidden As Boolean, ByVal IgnoreUnused As Boolean) As ArrayList
            Dim s As String
            Dim scQKeyStr As New ArrayList
            For Each s In sc.QKeyStr
                If s.StartsWith("-") And IgnoreHidden Then
                ElseIf s.StartsWith("+") And IgnoreUnused Then
                Else
                    s = s.TrimStart("+-".ToCharArray)
                    scQKeyStr.Add(s)
                End If
            Next
            Return scQKeyStr
        End Function

#End Region

        ''' <summary>
        ''' Without the new XML format, only the plain braille text is returned and the ByRef
        ''' arguments are left unchanged. Otherwise the label and shortcut are also returned
        ''' separately, and AllShortcuts turns on all four shortcut kinds regardless of the menu
        ''' presentation settings.
        ''' </summary>
        Friend Function GetBraille(ByRef label As String, ByRef shortcut As String, Optional ByVal AllShortcuts As Boolean = False) As String
            Dim txt As String
            If Not UseNewXML Then Return braille
            Dim DeviceProperties As String = Config.DeviceProperties
            Dim ShowScDevice As Boolean = MenuPresentation.MenuPresentation_Settings.ShowScDevice
            Dim ShowScBrl As Boolean = MenuPresentation.MenuPresentation_Settings.ShowScBraille
            Dim ShowScDisplay As Boolean = MenuPresentation.MenuPresentation_Settings.ShowScDisp
            Dim ShowScQ As Boolean = MenuPresentation.MenuPresentation_Settings.ShowScQwert
            If AllShortcuts Then
                ShowScDevice = True
                ShowScBrl = True
                ShowScDisplay = True
                ShowScQ = True
            End If
            Dim ttext As String = braille
            Dim shortcut2 As String = GetShortcut(False, Me, ShowScDevice, ShowScBrl, ShowScDisplay, ShowScQ, False)
            ' A string compared with Nothing in VB matches "", so an empty shortcut adds no
            ' trailing space.
            If shortcut2 <> Nothing Then ttext &= " " & shortcut2
            label = braille
            shortcut = shortcut2
            txt = ttext
            Return txt
        End Function

        ''' <summary>
        ''' The literals go into temporary copies, so the label and shortcut outputs are discarded.
        ''' </summary>
        Friend Function GetBraille() As String
            Return GetBraille("", "")
        End Function

        ''' <summary>
        ''' Mirrors GetBraille with speech set True for GetShortcut and no option to force all
        ''' shortcut kinds.
        ''' </summary>
        Friend Function GetSpeech(ByRef label As String, ByRef shortcut As String) As String
            Dim txt As String
            If Not UseNewXML Then Return speech
            Dim ttext, shortcut2 As String
            Dim ShowScDevice As Boolean = MenuPresentation.MenuPresentation_Settings.ShowScDevice
            Dim ShowScBrl As Boolean = MenuPresentation.MenuPresentation_Settings.ShowScBraille
            Dim ShowScDisplay As Boolean = MenuPresentation.MenuPresentation_Settings.ShowScDisp
            Dim ShowScQ As Boolean = MenuPresentation.MenuPresentation_Settings.ShowScQwert
            Dim DeviceProperties As String = Config.DeviceProperties
            ttext = speech
            shortcut2 = GetShortcut(True, Me, ShowScDevice, ShowScBrl, ShowScDisplay, ShowScQ, False)
            If shortcut2 <> Nothing Then ttext &= " " & shortcut2
            label = speech
            shortcut = shortcut2
            txt = ttext
            Return txt
        End Function

        Friend Function GetSpeech() As String
            Return GetSpeech("", "")
        End Function

#Region " GetHelp, GetPlaceholder "

        ' Placeholders: %X      X = Placeholder Character
        ' Condition Chars: a ... Hotkey, s ... Shortcut
        '                  b ... Shortcut in Braille
        '                  q ... Shortcut in Qwerty
        Friend Function GetHelp(ByVal speech As Boolean, Optional ByVal issuingKeyboard As enIssuingKeyboard = enIssuingKeyboard.unknown) As String

            Dim DeviceProperties As String
            Dim ShowScDevice, ShowScBrl, ShowScDisplay, ShowScQ As Boolean
            Dim openPos, endPos, txtSaveEndPos, i, newSaveEndPos As Integer
            Dim c As Char

            ' Without the new XML format the raw help text is returned with no placeholder
            ' expansion.
            If Not UseNewXML Then Return help

            ShowScDevice = MenuPresentation.MenuPresentation_Settings.ShowScDevice
            ShowScBrl = MenuPresentation.MenuPresentation_Settings.ShowScBraille
            ShowScDisplay = MenuPresentation.MenuPresentation_Settings.ShowScDisp
            ShowScQ = MenuPresentation.MenuPresentation_Settings.ShowScQwert
            DeviceProperties = Config.DeviceProperties

            ' Only if Conversational UI_Style
            If Config.UI_Style = Config.enUI_Style.conversational Then
                If issuingKeyboard = enIssuingKeyboard.braille Then
                    ShowScBrl = True
                ElseIf issuingKeyboard = enIssuingKeyboard.qwerty Then
                    ShowScQ = True
                End If
            End If

            openPos = 0
            Dim txt As String = help
            ' Scans for '%' and rewrites txt in place. After a replacement openPos stays on the
            ' new text, so expanded or uncovered text is scanned again, and the loop ends once
            ' openPos reaches the end.
            Do While txt.Length > openPos
                openPos = txt.IndexOf("%"c, openPos)
                If openPos < 0 Then Exit Do
                If txt.Length > openPos + 1 Then
                    c = txt.Chars(openPos + 1)
                    ' A block looks like "%(cond)body%()". Example: "Open%(s) (%s)%() file"
                    ' becomes "Open (%s) file" when the condition holds, with %s expanded next,
                    ' and "Open file" when it fails. A "%()" sequence counts as cond text, not an
                    ' opener.
                    If c = "("c Then
                        Dim condOk As Boolean = True
                        txtSaveEndPos = openPos + 1
                        endPos = txt.IndexOf(")", openPos)
                        If endPos > txtSaveEndPos Then
                            condOk = ConditionTrue(txt.Substring(txtSaveEndPos + 1, endPos - txtSaveEndPos - 1), Me, DeviceProperties, ShowScDevice, ShowScBrl, ShowScDisplay, ShowScQ)
                        End If
                        ' Finds the matching "%()": every other "%(" met on the way raises ro and
                        ' every "%()" met while ro is above zero lowers it. Without a match, i is
                        ' the text length, so a failing block removes everything to the end.
                        Dim ro As Integer = 0
                        newSaveEndPos = openPos
                        Do
                            newSaveEndPos = txt.IndexOf("%(", newSaveEndPos + 1)
                            If newSaveEndPos < 0 Then
                                newSaveEndPos = txt.Length
                                i = newSaveEndPos
                                Exit Do
                            End If
                            If newSaveEndPos + 2 >= txt.Length Then
                                i = txt.Length
                                Exit Do
                            End If
                            If txt.Chars(newSaveEndPos + 2) = ")"c Then
                                If ro = 0 Then
                                    i = newSaveEndPos + 3
                                    Exit Do
                                Else
                                    ro -= 1
                                End If
                            Else
                                ro += 1
                            End If
                        Loop

                        ' On success only the closing marker and then the opener are removed, the
                        ' closer first so openPos and endPos stay valid, and the body is scanned
                        ' next so nested blocks are handled.
                        If condOk Then
                            txt = txt.Remove(newSaveEndPos, i - newSaveEndPos)
                            txt = txt.Remove(openPos, endPos + 1 - openPos)
                        Else
                            txt = txt.Remove(openPos, i - openPos)
                        End If
                    ElseIf c = "%"c Then
                        txt = txt.Remove(openPos, 1)
                        openPos += 1
                    Else
                        ' The placeholder name runs to the next delimiter or the text end, so
                        ' "%s)" names "s". Unknown names are left in place and the scan moves one
                        ' character on.
                        Dim s As String = ""
                        txtSaveEndPos = openPos + 1
                        endPos = txt.IndexOfAny(" .,;:""'+-*#~/\=()".ToCharArray, txtSaveEndPos)
                        If endPos < 0 Then endPos = txt.Length
                        If GetPlaceholder(txt.Substring(txtSaveEndPos, endPos - txtSaveEndPos), s, speech, Me, ShowScDevice, ShowScBrl, ShowScDisplay, ShowScQ) Then
                            txt = txt.Remove(openPos, endPos - openPos)
                            txt = txt.Insert(openPos, s)
                        Else
                            openPos += 1
                        End If
                    End If
                Else
                    ' A '%' as the last character is dropped with everything after it, which is
                    ' nothing.
                    txt = txt.Substring(0, openPos)
                End If
            Loop

            Return txt

        End Function

        ''' <summary>
        ''' Fills txt and returns True for the built-in names s, b, q, a and n, even when the result
        ''' is empty, so "%b" disappears when braille shortcuts are hidden. Other names are looked
        ''' up in the localization placeholders as "name:value" entries, so "x:Hello" turns "%x"
        ''' into "Hello".
        ''' </summary>
        Private Function GetPlaceholder(ByVal name As String, ByRef txt As String, ByVal speech As Boolean, ByVal LocData As clsLocData, ByVal ShowScDevice As Boolean, ByVal ShowScBrl As Boolean, ByVal ShowScDisplay As Boolean, ByVal ShowScQ As Boolean) As Boolean
            Dim pos As Integer
            Dim known As Boolean = True
            txt = ""
            Dim s As String
            Select Case name
                Case "s" ' Shortcut
                    txt &= GetShortcut(speech, LocData, ShowScDevice, ShowScBrl, ShowScDisplay, ShowScQ, True)
                Case "b" ' Shortcut Braille
                    If ShowScBrl Then txt = ScDevBrlDis(speech, LocData, ShowScDevice, ShowScBrl, ShowScDisplay, True)
                Case "q" 'Shortcut Qwert
                    If ShowScQ Then txt = ScQwert(speech, LocData, True)
                ' The hotkey is the character after the first '&' in the braille label,
                ' lowercased: "&File" gives "f". A trailing '&' gives nothing.
                Case "a" ' Hotkey
                    s = LocData.braille
                    pos = s.IndexOf("&")
                    If pos >= 0 And s.Length > pos + 1 Then txt = LocData.braille.Substring(pos + 1, 1).ToLower
                Case "n"
                    txt = LocData.speech.Replace("...", "")
                Case Else
                    known = False
            End Select

            If known Then Return True

            For Each s In Strings.Localization.Placeholders
                If s.StartsWith(name & ":") Then
                    txt = s.Substring(name.Length + 1)
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Splits cond on commas into two groups. Built-in terms (a, s, b, q, ShowBrl, ShowDev,
        ''' ShowDisp, ShowQwert) are ORed, and any other term is a device property matched as
        ''' ",term," inside Deviceprops. Both groups must hold, and a group with no terms counts as
        ''' true.
        ''' </summary>
        Private Function ConditionTrue(ByVal cond As String, ByVal LocData As clsLocData, ByVal Deviceprops As String, ByVal ShowScDevice As Boolean, ByVal ShowScBrl As Boolean, ByVal ShowScDisplay As Boolean, ByVal ShowScQ As Boolean) As Boolean
            Dim ConditionNOK, ConditionPresent, DevicePropsNOK, DevicePropsPresent As Boolean
            Dim s As String
            ConditionNOK = False
            ConditionPresent = False
            DevicePropsNOK = False
            DevicePropsPresent = False

            For Each s In cond.Split(","c)
                Select Case s
                    Case "a"
                        ConditionPresent = True
                        ' "a" holds when the braille label has a '&' hotkey and braille or qwerty
                        ' shortcuts are shown.
                        If LocData.braille.IndexOf("&") >= 0 And (ShowScBrl Or ShowScQ) Then ConditionNOK = True
                    Case "s"
                        ConditionPresent = True
                        If ShowScBrl And ScDevBrlDis(False, LocData, ShowScDevice, ShowScBrl, ShowScDisplay, True) <> "" Then ConditionNOK = True
                        If ShowScQ And ScQwert(False, LocData, True) <> "" Then ConditionNOK = True
                    Case "b"
                        ConditionPresent = True
                        If ShowScBrl And ScDevBrlDis(False, LocData, ShowScDevice, ShowScBrl, ShowScDisplay, True) <> "" Then ConditionNOK = True
                    Case "q"
                        ConditionPresent = True
                        If ShowScQ And ScQwert(False, LocData, True) <> "" Then ConditionNOK = True
                    Case "ShowBrl"
                        ConditionPresent = True
                        If ShowScBrl Then ConditionNOK = True
                    Case "ShowDev"
                        ConditionPresent = True
                        If ShowScDevice Then ConditionNOK = True
                    Case "ShowDisp"
                        ConditionPresent = True
                        If ShowScDisplay Then ConditionNOK = True
                    Case "ShowQwert"
                        ConditionPresent = True
                        If ShowScQ Then ConditionNOK = True
                    Case Else
                        DevicePropsPresent = True
                        ' The match needs commas on both sides, so Deviceprops must carry leading
                        ' and trailing commas. With ",Color,Touch,", "Color" matches but "Col"
                        ' does not.
                        If Deviceprops.IndexOf("," & s & ",") >= 0 Then DevicePropsNOK = True
                End Select
            Next
            ' CInt turns True into -1 and False into 0, so the bitwise And is non-zero only when
            ' both groups hold. Example: "q,Color" with ",Color," is true once a visible qwerty
            ' shortcut exists.
            Return (CInt(Not ConditionPresent Or ConditionNOK) And CInt(Not DevicePropsPresent Or DevicePropsNOK)) <> 0
        End Function

#End Region

    End Class
#End Region

End Class

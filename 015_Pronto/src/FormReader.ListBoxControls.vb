' Presents a Windows Forms list box to speech and braille output and turns key commands into list
' actions, with a subclass that adds file-browser behaviour. clsListBoxControl fills a speech
' template's _ELEMENTINDEX_ and _ELEMENTCOUNT_ placeholders and builds braille from the selected
' item's text, or from the item's own IBrailleString when it has one. It passes the results to
' PrepareSpeechOut, MySpeechOut and PrepareBrailleOut. clsFileListBoxControl wraps the
' clsFileListBox held in ifc and routes braille-device and PS/2 commands to navigation, marking,
' activation and clipboard calls. The consumed or Handled flag decides which later stages still
' run. Events from ifc come back as a braille cursor reset or a fresh GotInfo.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Collections.Generic

Partial Public Class FormReader

#Region " ListboxControl "

    Partial Private Class clsListBoxControl
        Inherits FormReader.clsControl

        ''' <summary>
        ''' Does nothing when no item is selected. Any exception from the clipboard or the
        ''' confirmation speech is swallowed, so a failed copy is simply not announced.
        ''' </summary>
        Private Sub CopyToClipboard()
            Dim aLB As System.Windows.Forms.ListBox
            Dim BlockText As String

            aLB = DirectCast(C, System.Windows.Forms.ListBox)
            If aLB.SelectedIndex < 0 Then Exit Sub
            BlockText = aLB.Text
            ' Only trailing NUL characters are removed: "abc" followed by two NULs becomes "abc",
            ' while a NUL inside the text stays.
            BlockText = BlockText.TrimEnd(ChrW(0))
            Try
                Tools.Clipboard.SetData(Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT, BlockText)
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockCopied, Nothing, False)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' The long template is used only when focus has just arrived or the form was activated;
        ''' later updates use the short one. The wave file and AutoHelp also run only in that case,
        ''' and the wave plays before the speech is issued.
        ''' </summary>
        Friend Overrides Sub SayOnSpeech( _
                            ByVal ControlGotFocus As Boolean, _
                            ByVal FormHasBeenActivated As Boolean)
            Dim BrlString As BrailleCoding.BrailleString
            Dim lpc As String
            Dim new_item As Boolean
            Dim SpeakThis As String
            Dim RS As String

            ' Non-short-circuit Or on two Booleans gives the same result as OrElse here.
            new_item = ControlGotFocus Or _
                       FormHasBeenActivated
            SpeakThis = ""
            If new_item Then
                ' The template is later searched for _ELEMENTINDEX_ and _ELEMENTCOUNT_; any other
                ' tokens are left for PrepareSpeechOut.
                RS = GetSpeechTemplate(ControlsSettings.LB_Settings.current.Speech_Long_Items(), Me.Accelerator)
            Else
                RS = GetSpeechTemplate(ControlsSettings.LB_Settings.current.Speech_Short_Items(), Me.Accelerator)
            End If


            BrlString = New BrailleCoding.BrailleString
            ' The content culture follows the same useReadingVoiceForContent flag that is passed
            ' to MySpeechOut, so the braille culture and the voice agree. Both cases use the
            ' unicode braille code.
            If Me.useReadingVoiceForContent Then
                BrlString.BrlCuID = New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.ContentLCID, BrailleCoding.enBrailleCodes.unicode)
            Else
                BrlString.BrlCuID = New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.SystemLCID, BrailleCoding.enBrailleCodes.unicode)
            End If
            ' Set list item content
            With (DirectCast(C, System.Windows.Forms.ListBox))
                ' The empty-list test must come first: with no items SelectedIndex is -1, and the
                ' list-empty message would otherwise become an empty string.
                If .Items.Count < 1 Then
                    BrlString.content = Strings.ListboxControl.Sp_ListEmpty
                ElseIf .SelectedIndex < 0 Then
                    BrlString.content = ""
                ElseIf TypeOf .SelectedItem Is BrailleCoding.IBrailleString Then
                    Dim I As BrailleCoding.IBrailleString
                    I = DirectCast(.SelectedItem, BrailleCoding.IBrailleString)
                    ' Items that implement IBrailleString supply their own BrailleString,
                    ' replacing the one whose culture was set above. ToBrailleString(True) is requested for
                    ' speech and ToBrailleString(False) for braille.
                    BrlString = I.ToBrailleString(True)
                Else
                    BrlString.content = .Text
                    BrlString.content = BrlString.content.TrimEnd(ChrW(0))

                End If
            End With
            If LocData Is Nothing Then
                ' Removing "&" drops the WinForms mnemonic marker, so "&Files" is spoken as
                ' "Files".
                lpc = Me.SPCDescription.Replace("&", "")
            Else
                lpc = LocData.speech
            End If
            Dim overrideReading As Boolean = False
            Dim overrideLCID As Integer = 0
            Dim aListbox As Controls.ListBox = Nothing

            ' Only the project's Controls.ListBox carries label voice settings; a plain ListBox
            ' keeps the defaults False and 0.
            If TypeOf C Is Controls.ListBox Then
                aListbox = DirectCast(C, Controls.ListBox)
                If Not aListbox Is Nothing Then
                    overrideReading = aListbox.UseReadingVoiceForLabel
                    overrideLCID = aListbox.LabelLCID
                End If
            End If
            ' Positions are spoken 1-based: SelectedIndex 2 in a list of 5 gives "3" and "5". With
            ' no selection, -1 + 1 gives "0".
            RS = RS.Replace("_ELEMENTINDEX_", (DirectCast(C, System.Windows.Forms.ListBox).SelectedIndex + 1).ToString)
            RS = RS.Replace("_ELEMENTCOUNT_", (DirectCast(C, System.Windows.Forms.ListBox).Items.Count).ToString)

            SpeakThis = FormReader.PrepareSpeechOut(RS, lpc, overrideReading, Me.Accelerator, "")
            If new_item Then
                If Not LocData Is Nothing Then
                    If LocData.wave <> "" Then
                        Audio.play_wav_or_mp3(Strings.Pathes.Help & "\" & LocData.wave)
                    End If
                End If
            End If
            ' The label goes through lpc while the item text goes separately as BrlString.content
            ' with its culture, so the two can be voiced differently.
            MySpeechOut(SpeakThis, lpc, overrideReading, overrideLCID, _
                        BrlString.content, -1, BrlString.BrlCuID, parserControlData, Me.useReadingVoiceForContent)
            If new_item Then
                clsControl.AutoHelp(LocData)
            End If
        End Sub

        ''' <summary>
        ''' Builds the braille line from a template item list. The short item list is used only for
        ''' repeated updates in the conversational UI style; focus changes and every other style get
        ''' the full list. Plain-text items default to MarkAsUnselected and right_justify both True.
        ''' Items implementing IBrailleString override these from IsSystemText and from the negation
        ''' of RetainCase.
        ''' </summary>
        Friend Overrides Sub ShowOnBrl( _
                            ByVal ControlGotFocus As Boolean, _
                            ByVal FormHasBeenActivated As Boolean)
            Dim BrlString As BrailleCoding.BrailleString
            Dim new_item As Boolean
            Dim MarkAsUnselected As Boolean
            Dim right_justify As Boolean
            Dim itemLine As Integer
            Dim itemCount As Integer
            Dim BrlText As String

            new_item = ControlGotFocus Or _
                       FormHasBeenActivated
            If LocData Is Nothing Then
                BrlText = Me.BRLDescription
            Else
                BrlText = LocData.braille
            End If

            BrlString = New BrailleCoding.BrailleString
            If Me.useReadingVoiceForContent Then
                BrlString.BrlCuID = New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.ContentLCID, BrailleCoding.enBrailleCodes.unicode)
            Else
                BrlString.BrlCuID = New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.SystemLCID, BrailleCoding.enBrailleCodes.unicode)
            End If
            ' Set list item content
            MarkAsUnselected = True
            right_justify = True
            itemLine = 0
            itemCount = 0
            With (DirectCast(C, System.Windows.Forms.ListBox))
                If .Items.Count < 1 Then
                    BrlString.content = Strings.ListboxControl.Brl_ListEmpty
                ElseIf .SelectedIndex < 0 Then
                    BrlString.content = ""
                ElseIf TypeOf .SelectedItem Is BrailleCoding.IBrailleString Then
                    Dim I As BrailleCoding.IBrailleString
                    I = DirectCast(.SelectedItem, BrailleCoding.IBrailleString)
                    ' False asks the item for its braille form; SayOnSpeech passes True for the
                    ' speech form.
                    BrlString = I.ToBrailleString(False)
                    MarkAsUnselected = I.IsSystemText
                    right_justify = Not I.RetainCase
                Else
                    BrlString.content = .Text
                    BrlString.content = BrlString.content.TrimEnd(ChrW(0))
                End If
                ' Computed even for an empty list, where SelectedIndex is -1, so line and count
                ' come out as 0 and 0.
                itemLine = .SelectedIndex + 1
                itemCount = .Items.Count
            End With
            ' Only strings in the print context are transformed. They are contracted when
            ' MarkAsUnselected holds and otherwise only converted for the display. Strings in any
            ' other context pass through unchanged.
            If MarkAsUnselected AndAlso _
               BrlString.Context = BrailleCoding.enContext.print Then
                BrlString.content = BrailleCoding.BrailleServices.Contract( _
                                    BrlString.content, right_justify, False, BrlString.LCID)
            ElseIf BrlString.Context = BrailleCoding.enContext.print Then
                BrlString.content = BrailleCoding.BrailleServices.PrepareUnicodeForBrailleDisplay(BrlString.content, False, BrlString.LCID)
            End If
            Dim ItemList As List(Of StandardDialogs.SelectAndSortItems.PresentationItem)

            ' Uses OrElse, so the UI style is not read when new_item is already True.
            If new_item OrElse Config.UI_Style <> Config.enUI_Style.conversational Then
                ItemList = ControlsSettings.LB_Settings.current.BrailleItems()
            Else
                ItemList = ControlsSettings.LB_Settings.current.Braille_Short_Items
            End If

            Dim overrideReading As Boolean = False
            Dim overrideLCID As Integer = 0

            If TypeOf C Is Controls.ListBox Then
                Dim aListbox As Controls.ListBox = DirectCast(C, Controls.ListBox)
                If Not aListbox Is Nothing Then
                    overrideReading = aListbox.UseReadingVoiceForLabel
                    overrideLCID = aListbox.LabelLCID

                End If
            End If
            ' The four empty strings are the auxiliary slots that clsFileListBoxControl fills with
            ' size, date, path and element type. The result is stored in BO.simple_text before
            ' updateBrl renders it.
            BO.simple_text = PrepareBrailleOut(ItemList, _
                                                BrlText, _
                                                overrideReading, _
                                                overrideLCID, _
                                                BrlString.content, _
                                                "", _
                                                "", _
                                                "", _
                                                "", _
                                                itemLine, _
                                                itemCount, _
                                                "", BO)
            BO.updateBrl(False)
        End Sub

        ''' <summary>
        ''' Reads LocData.braille and LocData.IsLocalisableListBox without a Nothing check, so it
        ''' expects localisation data to be attached.
        ''' </summary>
        Friend Overrides Sub UpdateLocalisation()
            If Not AssociatedLabel Is Nothing Then
                AssociatedLabel.Text = LocData.braille
            End If

            If LocData.IsLocalisableListBox Then
                LocalizeListBoxItems(LocData.remark)
            End If
        End Sub

        ''' <summary>
        ''' itemstring is a "|"-separated list that replaces the items only when the list is
        ''' non-empty and the counts match exactly. With 3 items, "Red|Green|Blue" replaces them and
        ''' "Red|Green" changes nothing. The selection is restored by index, and
        ''' BeginUpdate/EndUpdate keep the list from redrawing between Clear and refill. Any
        ''' exception is swallowed.
        ''' </summary>
        Private Sub LocalizeListBoxItems(ByVal itemstring As String)
            Dim A As System.Windows.Forms.ListBox
            Dim item As String
            Dim sel_idx As Integer
            Dim ex As Exception
            Try
                A = DirectCast(C, System.Windows.Forms.ListBox)
                If A.Items.Count > 0 Then
                    If A.Items.Count = itemstring.Split("|"c).GetLength(0) Then
                        sel_idx = A.SelectedIndex
                        A.BeginUpdate()
                        A.Items.Clear()
                        For Each item In itemstring.Split("|"c)
                            A.Items.Add(item)
                        Next
                        Try
                            ' The counts match, so the old index still fits the new items, and -1
                            ' restores "no selection". The inner Try keeps a rejected assignment
                            ' from skipping EndUpdate.
                            A.SelectedIndex = sel_idx
                        Catch ex
                        End Try

                        A.EndUpdate()
                    End If
                End If
            Catch ex
                ' do nothing
            End Try
        End Sub


        ''' <summary>
        ''' Type-ahead search. The Static locals keep the typed prefix and the time of the last key
        ''' for this instance between calls.
        ''' </summary>
        Protected Sub list_jumpChar(ByVal keyChar As Char)
            Static before As String = ""
            Static last_speech As Date = DateTime.GetLocalTime()

            Dim aLB As System.Windows.Forms.ListBox
            Dim n As Date
            Dim S As String
            Dim idx_current As Integer
            Dim count As Integer

            aLB = DirectCast(C, System.Windows.Forms.ListBox)
            n = DateTime.GetLocalTime()

            idx_current = aLB.SelectedIndex
            count = aLB.Items.Count
            If count < 1 Then Exit Sub
            ' A pause of more than 1000 ms starts a new prefix, so "d" then "o" half a second
            ' apart searches "do", while a slow "o" searches "o".
            If n.Subtract(last_speech).TotalMilliseconds > 1000 Then
                before = ""
            End If
            ' Pressing the same single key again clears the buffer, so repeated presses step
            ' through the items starting with that letter instead of building "dd".
            If before = keyChar.ToString Then before = ""
            last_speech = n
            before = before & Char.ToLower(keyChar)
            ' While the current item still matches a longer prefix, the selection stays put.
            ' Typing "d","o" while "Documents" is selected does not move.
            If before.Length > 1 AndAlso idx_current >= 0 Then
                S = aLB.SelectedItem.ToString.ToLower.TrimStart(" "c)
                If S.StartsWith(before) Then Exit Sub
            End If

            ' The search starts after the current item and wraps to index 0, stopping when it
            ' reaches the selected index again. With no selection it scans from 0 to the end
            ' without wrapping. Items are compared lowercased with leading spaces trimmed.
            Do
                idx_current += 1
                If idx_current >= count Then
                    If aLB.SelectedIndex < 0 Then Exit Do ' no hit
                    idx_current = 0
                End If
                If idx_current = aLB.SelectedIndex Then Exit Do ' no hit
                S = aLB.Items(idx_current).ToString.ToLower.TrimStart(" "c)
                If S.StartsWith(before) Then
                    aLB.SelectedIndex = idx_current
                    BO.ResetCursor()
                    Exit Sub
                End If
            Loop
        End Sub

    End Class

#End Region
#Region " FileListboxControl "
    ''' <summary>
    ''' A list box whose items are clsFileProps, driven through the clsFileListBox in ifc. It adds
    ''' folder navigation, marking, activation and file-aware speech and braille.
    ''' </summary>
    Private Class clsFileListBoxControl
        Inherits clsListBoxControl

        ''' <summary>
        ''' WithEvents lets the handlers below react to ON_open, ON_refresh_int and ON_gotInfo from
        ''' ifc.
        ''' </summary>
        Private WithEvents ifc As clsFileListBox

        ''' <summary>
        ''' The interface is stored and initialised here, before any key or event handler can use
        ''' ifc.
        ''' </summary>
        Friend Sub New(ByVal LB As System.Windows.Forms.ListBox, ByVal Interfc As clsFileListBox)
            ifc = Interfc
            ifc.init("\", False, True)
        End Sub

        ''' <summary>
        ''' After the base initialisation, the braille cursor is hidden and reset and any old text
        ''' is cleared.
        ''' </summary>
        Friend Overrides Sub Init()
            MyBase.Init()
            BO.cursor_visible = False
            BO.ResetCursor()
            BO.simple_text = ""
        End Sub

        ''' <summary>
        ''' Order of handling: scroll commands move the braille window and set routing, then
        ''' activation is tried, then tree commands. A chord of finger keys only falls back to
        ''' type-ahead. GotInfo re-presents the item only when the key was consumed and was not a
        ''' window scroll.
        ''' </summary>
        Friend Overrides Sub GotDeviceKeyInfo( _
            ByVal ie As Keyboard.clsDeviceKeys, _
            ByRef consumed As Boolean)

            Dim lb As System.Windows.Forms.ListBox
            Dim routing As Boolean

            lb = DirectCast(C, System.Windows.Forms.ListBox)
            routing = False
            consumed = True
            With Keyboard.Commands
                consumed = True

                If ie.IsCommand(.Scoll_Left) Then
                    ' consumed takes the result of the window jump, so a jump that returns False
                    ' leaves the command open to the checks below.
                    consumed = BO.JumpWindowLeft(ie.get_PDkeys().BrlDev)
                    BO.updateBrl()
                    routing = True
                ElseIf ie.IsCommand(.Scoll_Right) Then
                    consumed = BO.JumpWindowRight(ie.get_PDkeys().BrlDev)
                    BO.updateBrl()
                    routing = True
                Else
                    consumed = False
                End If

                If Not consumed AndAlso ie.IsCommand(.Tree_ActivateItem) Then
                    DoActivate(consumed)
                End If

                If Not consumed Then
                    consumed = True
                    routing = False
                    If ie.IsCommand(.Tree_MoveToParent) Then
                        step_out()
                    ElseIf ie.IsCommand(.Tree_OpenChild) Then
                        ' When ifc.open returns False the key stays unconsumed, so it can still
                        ' reach the type-ahead fallback and GotInfo is skipped.
                        If Not step_in() Then consumed = False
                    ElseIf ie.IsCommand(.Tree_Next) Then
                        step_down()
                    ElseIf ie.IsCommand(.Tree_Prev) Then
                        step_up()
                    ElseIf ie.IsCommand(.Tree_First) Then
                        jump_first()
                    ElseIf ie.IsCommand(.Tree_Last) Then
                        jump_last()
                    ElseIf ie.IsCommand(.Tree_ToggleMarkingOfItem) Then
                        ' When marking is not allowed the key is still consumed, but nothing
                        ' changes.
                        If ifc.AllowMarking Then
                            ifc.toggle_marking( _
                                clsFileListBox.enItemGroup.selected)
                            BO.ResetCursor()
                        End If
                    ElseIf ie.IsCommand(.Tree_ClearMarkings) Then
                        ' ClearMarkings returns False when marking is not allowed or nothing was
                        ' cleared, which leaves the key unconsumed.
                        consumed = ClearMarkings()
                    ElseIf ie.IsCommand(.Tree_MarkPrev) Then
                        qu_marking(Keys.Up)
                    ElseIf ie.IsCommand(.Tree_MarkNext) Then
                        qu_marking(Keys.Down)
                    ElseIf ie.IsCommand(.Tree_MarkToFirst) Then
                        qu_marking(Keys.Home)
                    ElseIf ie.IsCommand(.Tree_MarkToLast) Then
                        qu_marking(Keys.End)
                    ElseIf ie.IsCommand(.CopyToClipboard) Then
                        CopyToClipboard()
                    Else
                        consumed = False
                    End If

                End If
            End With

            ' Letters typed on the braille keys feed list_jumpChar as a character search.
            If Not consumed AndAlso ie.finger_keys_only() Then
                list_jumpChar(ie.brl_char())
                BO.ResetCursor()
                consumed = True
            End If

            If consumed And Not routing Then
                GotInfo()
            End If
        End Sub

        ''' <summary>
        ''' Acts only on the make code. A break code of a recognised command is still marked
        ''' Handled, so key releases do not leak onward. The base GotPS2Key always runs afterwards
        ''' and sees the final Handled state.
        ''' </summary>
        Friend Overrides Sub GotPS2Key(ByVal e As Keyboard.clsPS2Keys)

            With Keyboard.Commands

                If Not e.Handled AndAlso e.IsCommand(.Tree_ActivateItem) Then
                    If e.IsMakeCode Then
                        ' On a make code, Handled becomes whatever DoActivate reports: True only
                        ' when an activation handler consumed it or a refresh replaced a missing
                        ' file.
                        DoActivate(e.Handled)
                    Else
                        e.Handled = True
                    End If
                End If

                If Not e.Handled Then
                    ' Handled is set before the make-code test, so both press and release of a
                    ' recognised command count as handled. The Else branch restores False for keys
                    ' that match nothing.
                    e.Handled = True
                    If e.IsCommand(.Tree_Next) Then
                        If e.IsMakeCode Then step_down()
                    ElseIf e.IsCommand(.Tree_Prev) Then
                        If e.IsMakeCode Then step_up()
                    ElseIf e.IsCommand(.Tree_First) Then
                        If e.IsMakeCode Then jump_first()
                    ElseIf e.IsCommand(.Tree_Last) Then
                        If e.IsMakeCode Then jump_last()
                    ElseIf e.IsCommand(.Tree_MoveToParent) Then
                        If e.IsMakeCode Then step_out()
                    ElseIf e.IsCommand(.Tree_OpenChild) Then
                        If e.IsMakeCode Then step_in()
                    ElseIf e.IsCommand(.Tree_ToggleMarkingOfItem) Then
                        If e.IsMakeCode AndAlso ifc.AllowMarking Then
                            ifc.toggle_marking( _
                                clsFileListBox.enItemGroup.selected)
                            BO.ResetCursor()
                        End If
                    ElseIf e.IsCommand(.Tree_ClearMarkings) Then
                        If e.IsMakeCode Then
                            ' A release of this key stays Handled True; a press takes
                            ' ClearMarkings' result.
                            e.Handled = ClearMarkings()
                        End If
                    ElseIf e.IsCommand(.Tree_MarkPrev) Then
                        If e.IsMakeCode Then qu_marking(Keys.Up)
                    ElseIf e.IsCommand(.Tree_MarkNext) Then
                        If e.IsMakeCode Then qu_marking(Keys.Down)
                    ElseIf e.IsCommand(.Tree_MarkToFirst) Then
                        If e.IsMakeCode Then qu_marking(Keys.Home)
                    ElseIf e.IsCommand(.Tree_MarkToLast) Then
                        If e.IsMakeCode Then qu_marking(Keys.End)
                    ElseIf e.IsCommand(.CopyToClipboard) Then
                        If e.IsMakeCode Then CopyToClipboard()
                    Else
                        e.Handled = False
                    End If
                End If
            End With
            MyBase.GotPS2Key(e)
        End Sub

        ''' <summary>
        ''' The selection index before and after the move is handed to ifc.qu_marking as a range.
        ''' Only the Home and End jumps ask for the label to be spoken. If the move does not change
        ''' the selection, both indices are equal.
        ''' </summary>
        Private Sub qu_marking(ByVal key As System.Windows.Forms.Keys)
            If Not ifc.AllowMarking Then Exit Sub
            Dim aLB As System.Windows.Forms.ListBox
            Dim speak_label As Boolean
            Dim idx_start As Integer
            Dim idx_end As Integer

            aLB = DirectCast(C, System.Windows.Forms.ListBox)
            speak_label = False
            idx_start = aLB.SelectedIndex

            Select Case key
                Case System.Windows.Forms.Keys.Up
                    step_up()
                Case System.Windows.Forms.Keys.Down
                    step_down()
                Case System.Windows.Forms.Keys.Home
                    jump_first()
                    speak_label = True
                Case System.Windows.Forms.Keys.End
                    jump_last()
                    speak_label = True
            End Select

            idx_end = aLB.SelectedIndex

            ifc.qu_marking(idx_start, idx_end, speak_label)
        End Sub

        ''' <summary>
        ''' Returns True only when marking is allowed and ClearAllMarkings reports more than zero;
        ''' the confirmation is spoken only then.
        ''' </summary>
        Private Function ClearMarkings() As Boolean
            Dim result As Boolean
            Dim newresult As Integer

            result = False
            If ifc.AllowMarking Then
                newresult = ifc.ClearAllMarkings
                If newresult > 0 Then
                    Audio.SpeakerSystem.speak(Strings.FilelistboxControl.Sp_MarkingsCleared, Nothing, False)
                    result = True
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Copies the file name from clsFileProps rather than the list's display text. The base
        ''' version is Private, so calls in this class bind to this one.
        ''' </summary>
        Private Sub CopyToClipboard()
            Dim actualName As String
            Dim ex As Exception
            actualName = GetActualName()

            If actualName = "" Then Exit Sub
            Try
                Tools.Clipboard.SetData(Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT, actualName)
                Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockCopied, Nothing, False)
            Catch ex
            End Try


        End Sub

        ''' <summary>
        ''' The braille cursor is reset whether or not opening succeeded; the result of ifc.open
        ''' decides whether the caller counts the key as consumed.
        ''' </summary>
        Private Function step_in() As Boolean
            Dim result As Boolean


            result = ifc.open()
            BO.ResetCursor()
            Return result
        End Function

        Private Sub step_out()

            ifc.up_one_level()
            BO.ResetCursor()
        End Sub

        ''' <summary>
        ''' Works on ifc.FileList and starts with consumed False. Zip and virtual items do nothing
        ''' and stay unconsumed. Folders and files raise ifc events whose handlers may set consumed.
        ''' A file that no longer exists on disk triggers a refresh instead and counts as consumed.
        ''' </summary>
        Private Function DoActivate(ByRef consumed As Boolean) As Boolean
            Dim lb As System.Windows.Forms.ListBox
            Dim fp As clsFileListBox.clsFileProps

            lb = ifc.FileList
            consumed = False
            ' The empty Then branch means an out-of-range selection falls straight to the return
            ' with consumed False.
            If lb.SelectedIndex < 0 OrElse lb.SelectedIndex >= lb.Items.Count Then
            Else
                fp = DirectCast(lb.SelectedItem, clsFileListBox.clsFileProps)
                If fp.isZipItem Then
                ElseIf fp.isVirtualItem Then
                ElseIf fp.isFolder Then
                    ifc.RaiseEvent_FolderActivated(fp, consumed)
                Else
                    If IO.File.Exists(fp.fi.FullName) Then
                        ifc.RaiseEvent_FileActivated(fp, consumed)
                    Else
                        ifc.refresh(True, False)
                        consumed = True
                    End If
                End If
            End If
            Return consumed
        End Function

        ''' <summary>
        ''' An open requested by ifc takes the same path as the open-child key, including the cursor
        ''' reset.
        ''' </summary>
        Private Sub ifc_ON_open() Handles ifc.ON_open
            step_in()
        End Sub

        ''' <summary>
        ''' After ifc refreshes its list, the braille cursor returns to its start.
        ''' </summary>
        Private Sub ifc_ON_refresh() Handles ifc.ON_refresh_int
            BO.ResetCursor()
        End Sub

        ''' <summary>
        ''' Lets ifc ask for the current item to be presented again.
        ''' </summary>
        Private Sub ifc_ON_gotInfo() Handles ifc.ON_gotInfo
            GotInfo()

        End Sub

        ''' <summary>
        ''' Returns "" when nothing is selected. Otherwise the selected item must be a clsFileProps,
        ''' since DirectCast throws for any other type.
        ''' </summary>
        Private Function GetActualName() As String
            Dim aLB As System.Windows.Forms.ListBox
            Dim actualName As String
            Dim fileText As String

            aLB = DirectCast(C, System.Windows.Forms.ListBox)
            If aLB.SelectedIndex < 0 Then Return ""
            fileText = DirectCast(aLB.SelectedItem, clsFileListBox.clsFileProps).name
            actualName = fileText
            Return actualName

        End Function

        ''' <summary>
        ''' Chooses the folder or file template, long or short by new_item. When the list is empty
        ''' or nothing is selected, RS stays the bare "_CONTENT_", so only the empty message or
        ''' nothing is spoken. The label goes into PrepareSpeechOut, while MySpeechOut gets an empty
        ''' label and the file name as content.
        ''' </summary>
        Friend Overrides Sub SayOnSpeech( _
                            ByVal ControlGotFocus As Boolean, _
                            ByVal FormHasBeenActivated As Boolean)

            Dim label_content As String
            Dim lpc As String
            Dim content_size As String
            Dim content_date As String
            Dim content_path As String
            Dim content_elementType As String

            Dim aLB As System.Windows.Forms.ListBox
            Dim fp As clsFileListBox.clsFileProps
            Dim new_item As Boolean
            Dim SpeakThis As String
            Dim RS As String
            Dim AppendThis As String

            aLB = DirectCast(C, System.Windows.Forms.ListBox)
            fp = Nothing
            new_item = ControlGotFocus Or _
                       FormHasBeenActivated
            RS = "_CONTENT_"
            AppendThis = ""

            ' Set list item content
            With CType(C, System.Windows.Forms.ListBox)
                If .Items.Count < 1 Then
                    If Me.ifc.FileFilter.ShowFoldersOnly Then
                        label_content = Strings.FilelistboxControl.Sp_NoFolder
                    Else
                        label_content = Strings.FilelistboxControl.Sp_NoFile
                    End If
                ElseIf .SelectedIndex < 0 Then
                    label_content = ""
                Else
                    fp = DirectCast(.SelectedItem, clsFileListBox.clsFileProps)
                    label_content = fp.name
                    ' Dots are spoken as a word: "report.txt" becomes "report", the dot word, then
                    ' "txt".
                    label_content = label_content.Replace(".", " " & Strings.FilelistboxControl.Sp_DotInFilename & " ")
                    If fp.isFolder Then
                        If new_item Then
                            RS = GetSpeechTemplate(ControlsSettings.FLB_Folder_Settings.current.Speech_Long_Items(), Me.Accelerator)
                        Else
                            RS = GetSpeechTemplate(ControlsSettings.FLB_Folder_Settings.current.Speech_Short_Items(), Me.Accelerator)
                        End If
                    Else
                        If new_item Then
                            RS = GetSpeechTemplate(ControlsSettings.FLB_File_Settings.current.Speech_Long_Items(), Me.Accelerator)
                        Else
                            RS = GetSpeechTemplate(ControlsSettings.FLB_File_Settings.current.Speech_Short_Items(), Me.Accelerator)
                        End If

                    End If

                    If fp.isMarked Then AppendThis = Strings.FilelistboxControl.Sp_marked
                End If
            End With

            content_size = ""
            ' Each detail is computed only when its token appears and an item is selected. The
            ' token is always replaced, with an empty string if needed, so the placeholder itself
            ' is never spoken.
            If RS.IndexOf("_SIZE_") >= 0 AndAlso fp IsNot Nothing Then
                content_size = fp.GetSizeText(True)
            End If
            RS = RS.Replace("_SIZE_", content_size)

            content_date = ""
            If RS.IndexOf("_DATE_") >= 0 AndAlso fp IsNot Nothing Then
                content_date = fp.GetDateTimeText(True)
            End If
            RS = RS.Replace("_DATE_", content_date)

            content_path = ""
            If RS.IndexOf("_PATH_") >= 0 AndAlso fp IsNot Nothing Then
                content_path = fp.GetPathText(True)
            End If
            RS = RS.Replace("_PATH_", content_path)
            RS = RS.Replace("_ELEMENTINDEX_", (DirectCast(C, System.Windows.Forms.ListBox).SelectedIndex + 1).ToString)
            RS = RS.Replace("_ELEMENTCOUNT_", (DirectCast(C, System.Windows.Forms.ListBox).Items.Count).ToString)

            content_elementType = ""
            If RS.IndexOf("_ELEMENTTYPE_") >= 0 AndAlso fp IsNot Nothing Then
                ' Indices 0 to 3 are used for local, zip, non-Dropbox virtual and Dropbox items.
                Dim RSarr As String() = Strings.ConvertToArray(Strings.FilelistboxControl.SpElementType_LocalZipFtpDropbox, 4, ",zip,ftp,dropbox")
                If fp.isZipItem Then
                    content_elementType = RSarr(1)
                ElseIf fp.isVirtualItem Then
                    If fp.vi.account.IsDropbox(True) Then
                        content_elementType = RSarr(3)
                    Else
                        content_elementType = RSarr(2)
                    End If
                Else
                    content_elementType = RSarr(0)
                End If
                RS = RS.Replace("_ELEMENTTYPE_", content_elementType)
            End If


            If LocData Is Nothing Then
                lpc = Me.SPCDescription.Replace("&", "")
            Else
                lpc = LocData.speech
            End If

            SpeakThis = FormReader.PrepareSpeechOut(RS, lpc, False, Me.Accelerator, AppendThis)
            If new_item Then
                If Not LocData Is Nothing Then
                    If LocData.wave <> "" Then
                        Audio.play_wav_or_mp3(Strings.Pathes.Help & "\" & LocData.wave, False)
                    End If
                End If
            End If
            ' Content goes without a braille culture or parser data, and the reading-voice flag is
            ' False.
            MySpeechOut(SpeakThis, "", False, 0, _
                        label_content, -1, Nothing, Nothing, False)

            If new_item Then
                clsControl.AutoHelp(LocData)
            End If
        End Sub

        ''' <summary>
        ''' Uses the folder template and item list for a selected folder and the file ones
        ''' otherwise. Size, date, path and element type are computed only when their token is in
        ''' the template and an item is selected. IsSelected reports whether the item is marked.
        ''' </summary>
        Friend Overrides Sub ShowOnBrl( _
                            ByVal ControlGotFocus As Boolean, _
                            ByVal FormHasBeenActivated As Boolean)

            Dim IsSelected As Boolean
            Dim content_elementType As String = ""
            Dim FP As clsFileListBox.clsFileProps

            Dim BrlString As String
            Dim BrlText As String
            Dim idx As Integer
            Dim cnt As Integer
            Dim k1 As String, k2 As String, k3 As String
            Dim BrlTemplate As String
            Dim ItemList As List(Of StandardDialogs.SelectAndSortItems.PresentationItem)


            IsSelected = False
            FP = Nothing
            idx = 0
            cnt = 0
            If LocData Is Nothing Then
                BrlText = Me.BRLDescription
            Else
                BrlText = LocData.braille
            End If

            BrlTemplate = ControlsSettings.FLB_File_Settings.current.Braille_Template
            BrlString = ""

            With DirectCast(C, System.Windows.Forms.ListBox)
                If .Items.Count < 1 Then
                    If Me.ifc.FileFilter.ShowFoldersOnly Then
                        BrlString = Strings.FilelistboxControl.Brl_NoFolder
                    Else
                        BrlString = Strings.FilelistboxControl.Brl_NoFile
                    End If
                ElseIf .SelectedIndex >= 0 Then
                    FP = DirectCast(.SelectedItem, clsFileListBox.clsFileProps)
                    If FP.isFolder Then
                        BrlTemplate = ControlsSettings.FLB_Folder_Settings.current.Braille_Template
                    End If
                    BrlString = FP.ToBraille
                    IsSelected = FP.isMarked
                End If
                ' With an empty list or no selection, idx becomes 0; cnt is the item count either
                ' way.
                idx = .SelectedIndex + 1
                cnt = .Items.Count
            End With

            k3 = ""
            If BrlTemplate.IndexOf("_SIZE_") >= 0 AndAlso FP IsNot Nothing Then
                k3 = FP.GetSizeText(False)
            End If

            k2 = ""
            If BrlTemplate.IndexOf("_DATE_") >= 0 AndAlso FP IsNot Nothing Then
                k2 = FP.GetDateTimeText(False)
            End If

            k1 = ""
            If BrlTemplate.IndexOf("_PATH_") >= 0 AndAlso FP IsNot Nothing Then
                k1 = FP.GetPathText(False)
            End If


            content_elementType = ""
            If BrlTemplate.IndexOf("_ELEMENTTYPE_") >= 0 AndAlso FP IsNot Nothing Then
                Dim BrlArr As String() = Strings.ConvertToArray(Strings.FilelistboxControl.BrlElementType_LocalZipFtpDropbox, 4, ",z,v,v")
                If FP.isZipItem Then
                    content_elementType = BrlArr(1)
                ElseIf FP.isVirtualItem Then
                    If FP.vi.account.IsDropbox(True) Then
                        content_elementType = BrlArr(3)
                    Else
                        content_elementType = BrlArr(2)
                    End If
                Else
                    content_elementType = BrlArr(0)
                End If
            End If

            ' Passes LCID 0 here, unlike the base class, which passes the string's own LCID.
            BrlString = BrailleCoding.BrailleServices.PrepareUnicodeForBrailleDisplay(BrlString, False, 0)
            If Not FP Is Nothing AndAlso FP.isFolder Then
                ItemList = ControlsSettings.FLB_Folder_Settings.current.BrailleItems
            Else
                ItemList = ControlsSettings.FLB_File_Settings.current.BrailleItems
            End If

            ' The renamed items line up with the arguments below: _AUX1_ takes k3 (size), _AUX2_
            ' takes k2 (date), _AUX3_ takes k1 (path) and _AUX4_ takes the element type.
            FormReader.ReplaceItemName(ItemList, "_SIZE_", "_AUX1_")
            FormReader.ReplaceItemName(ItemList, "_DATE_", "_AUX2_")
            FormReader.ReplaceItemName(ItemList, "_PATH_", "_AUX3_")
            FormReader.ReplaceItemName(ItemList, "_ELEMENTTYPE_", "_AUX4_")

            ' The trailing IsSelected and True extend the base class's call, so the marked state
            ' reaches the braille line.
            BO.simple_text = PrepareBrailleOut(ItemList, _
                                               BrlText, _
                                                      False, _
                                                      0, _
                                                      BrlString, _
                                                      k3, k2, k1, content_elementType, _
                                                      idx, cnt, "", BO, _
                                                      IsSelected, True)
            BO.updateBrl(False)
        End Sub


    End Class

#End Region

End Class

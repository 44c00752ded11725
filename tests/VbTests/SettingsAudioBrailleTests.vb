Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' 015_Pronto: the main menu's settings for audio and speech, braille, presentation and the
''' keyboard in the running program. Each dialog is opened by its menu item's handler, changed
''' through its own controls and closed with OK; the value is then seen where the code keeps it.
''' </summary>
<Collection("Pronto started")>
Public Class SettingsAudioBrailleTests

    ''' <summary>
    ''' xUnit builds a new instance of this class for each Fact, so this runs before every test: it
    ''' brings the main menu back in front and cancels any message box a previous test left open.
    ''' Each test therefore starts from the main menu, whatever the test before it did.
    ''' </summary>
    Public Sub New(ByVal start As StartFixture)
        BackToMainMenu(start)
    End Sub

#Region "helpers"

    ''' <summary>Clicks a main-menu item as the menu does and returns the dialog it opens.</summary>
    Private Shared Function Open(ByVal item As String, ByVal dialog As Object) As Form
        ' The click and the lookup of the dialog run inside one delegate on the UI thread, so the
        ' lookup reads whatever the menu item's handler left in place. The result is cast to Form;
        ' a name that resolves to something other than a Form throws InvalidCastException.
        Return CType(OnUi(Function()
                              ' M finds the menu item field at any visibility, walking up base
                              ' types. CType throws if the member found is not a MenuItem.
                              CType(M(Pronto.Globals.ProntoMenu, item), MenuItem).PerformClick()
                              ' A Type argument means the dialog is read from that type's static
                              ' MyInstance member, as M treats a Type as the owner of static
                              ' members.
                              If TypeOf dialog Is Type Then Return M(dialog, "MyInstance")
                              ' A string argument names a field, property or argumentless method
                              ' of the main menu that holds the dialog, for example
                              ' "SpeakerSettings".
                              Return M(Pronto.Globals.ProntoMenu, CStr(dialog))
                          End Function), Form)
    End Function

    ''' <summary>
    ''' The text is assigned directly to the control's Text on the UI thread rather than typed key
    ''' by key. Ctl resolves the control by member name, so private designer fields work too.
    ''' </summary>
    Private Shared Sub SetText(ByVal form As Object, ByVal box As String, ByVal text As String)
        DoUi(Sub() Ctl(form, box).Text = text)
    End Sub

    ''' <summary>A refused value: the dialog's message names the range and the dialog stays.</summary>
    Private Shared Sub AssertRefused(ByVal dlg As Form, ByVal inMessage As String)
        ' A refused value shows the program's message box. WaitFor polls for up to its default 10
        ' seconds until that box's text contains the expected part of the range, usually a bound
        ' such as "100" or "-5".
        Assert.True(WaitFor(Function() Shown().Contains(inMessage)), "no message with " & inMessage)
        ' This is the same key that BackToMainMenu sends to cancel a message, so the box is
        ' dismissed as a user would dismiss it.
        ProntoDevice.DeviceKeys.RunLine("D4")
        Assert.True(WaitFor(Function() Shown() = ""), "the message did not close")
        ' Once the message is gone the settings dialog must still be visible: refusing a value
        ' never closes it, whereas an accepted OK does.
        Assert.True(dlg.Visible)
    End Sub

    ''' <summary>
    ''' The XML config writer is flushed first, then the whole file is read from the user folder.
    ''' Callers search this text with plain substring matches, so tags and values must appear
    ''' exactly as written, including lower-case true and false.
    ''' </summary>
    Private Shared Function UserFile(ByVal name As String) As String
        Pronto.clsXMLCfgFile.Flush()
        Return IO.File.ReadAllText(Pronto.Strings.Pathes.User & "\" & name)
    End Function
#End Region

#Region "audio and speech"
    ''' <summary>System voice > edit voice settings: a new rate is kept for the voice in SpeakerSettings.xml.</summary>
    <Fact>
    Public Sub SystemVoice_NewRate_IsKeptInSpeakerSettings()
        ' The voice object is fetched before any change, and its System rate is recorded. If the
        ' rate is 50, for example, the test sets 60 and then expects 60 both on the object and as
        ' "<rate>60</rate>" in SpeakerSettings.xml.
        Dim spk As Form = Open("MI_SystemVoice", "SpeakerSettings")
        Dim voice As Pronto.Audio.clsSpeaker.Voice = Pronto.Audio.SpeakerSystem.GetSingleVoice
        Dim before As Integer = voice.rate(Pronto.Audio.clsSpeaker.enSpeakerType.System)
        Try
            ' BT_VoiceSettings opens a nested dialog held in the speaker dialog's VoiceSettings
            ' member. The inner dialog is confirmed before the outer one, the same order a user
            ' follows.
            Click(spk, "BT_VoiceSettings")
            Dim vs As Object = M(spk, "VoiceSettings")
            SetText(vs, "TB_rate", (before + 10).ToString)
            Click(vs, "BT_OK")
            Click(spk, "BT_OK")
            Assert.Equal(before + 10, voice.rate(Pronto.Audio.clsSpeaker.enSpeakerType.System))
            Assert.Contains("<rate>" & (before + 10) & "</rate>", UserFile("SpeakerSettings.xml"))
        Finally
            ' The rate is restored on the same voice object and written back, so later tests and
            ' the user file see the original value again.
            voice.rate(Pronto.Audio.clsSpeaker.enSpeakerType.System) = before
            voice.WriteParameters()
        End Try
    End Sub

    ''' <summary>Mixer: a master volume over 100 is refused; a valid one is kept in Pronto.xml.</summary>
    <Fact>
    Public Sub Mixer_RefusesVolumeOver100_KeepsValid()
        ' The volume is captured before the dialog opens. 101 is one above the allowed maximum,
        ' and the refusal message is expected to name 100.
        Dim before As Integer = Pronto.Audio.Mixer.MasterVolume
        Dim dlg As Form = Open("MI_Mixer", GetType(Pronto.Mixer))
        SetText(dlg, "TB_MasterVolume", "101")
        Click(dlg, "BT_OK")
        AssertRefused(dlg, "100")
        Try
            SetText(dlg, "TB_MasterVolume", "40")
            Click(dlg, "BT_OK")
            ' An accepted value closes the dialog, which contrasts with the refused case asserted
            ' just above.
            Assert.False(dlg.Visible)
            Assert.Equal(40, Pronto.Audio.Mixer.MasterVolume)
            Assert.Contains("<MasterVolume>40</MasterVolume>", UserFile("Pronto.xml"))
        Finally
            ' The static volume is reset and the audio settings are saved, so Pronto.xml returns
            ' to its earlier value.
            Pronto.Audio.Mixer.MasterVolume = before
            Pronto.Audio.SaveSettings()
        End Try
    End Sub

    ''' <summary>
    ''' Equalizer: the bass turbo box takes effect at once and Cancel takes it back; a bass boost
    ''' outside -5..5 is refused, a valid one is kept.
    ''' </summary>
    <Fact>
    Public Sub Equalizer_TurboAtOnceUndoneByCancel_BassBoostRangeChecked()
        ' Bass turbo is flipped through the check box alone and read back without pressing OK,
        ' which shows the box applies its value as soon as it changes. Cancel must then put the
        ' original value back.
        Dim dlg As Form = Open("MI_Equalizer", "EqualizerSett")
        Dim turbo As Boolean = Pronto.Audio.AudioSettings.BassTurboBoost
        DoUi(Sub() CType(Ctl(dlg, "CB_BassTurbo"), CheckBox).Checked = Not turbo)
        Assert.Equal(Not turbo, Pronto.Audio.AudioSettings.BassTurboBoost)
        Click(dlg, "BT_Cancel")
        Assert.Equal(turbo, Pronto.Audio.AudioSettings.BassTurboBoost)
        Dim before As Integer = Pronto.Audio.AudioSettings.BassBoost
        ' Cancel closed the first dialog, so it is opened again and the variable is reassigned to
        ' whatever the menu now holds.
        dlg = Open("MI_Equalizer", "EqualizerSett")
        ' 6 is one above the upper bound of 5. The message is checked for "-5", the lower end of
        ' the range it names.
        SetText(dlg, "TB_BassBoost", "6")
        Click(dlg, "BT_OK")
        AssertRefused(dlg, "-5")
        Try
            SetText(dlg, "TB_BassBoost", "3")
            Click(dlg, "BT_OK")
            Assert.Equal(3, Pronto.Audio.AudioSettings.BassBoost)
            Assert.Contains("<BassBoost>3</BassBoost>", UserFile("Pronto.xml"))
        Finally
            ' The previous boost is restored and saved, so a later test does not read 3 from
            ' Pronto.xml.
            Pronto.Audio.AudioSettings.BassBoost = before
            Pronto.Audio.SaveSettings()
        End Try
    End Sub

    ''' <summary>Microphone: the dialog opens on the volume; 101 is refused; volume and gain go to the sound chip.</summary>
    <Fact>
    Public Sub Microphone_OpensOnVolume_RefusesOver100_SetsChip()
        ' Volume and gain are read straight from the sound chip before the test and written back
        ' to it in Finally, without going through the dialog.
        Dim vol As Integer = ProntoLib.SoundChip.MicrophoneVolume
        Dim gain As ProntoLib.SoundChip.MICROPHONE_GAIN = ProntoLib.SoundChip.MicrophoneGain
        Dim dlg As Form = Open("MI_microphone", GetType(Pronto.Microphone))
        ' FormReader's active form must be this dialog and its active control must wrap TB_MicVol.
        ' The C member is the underlying WinForms control, the same one Focused returns.
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm.pF Is dlg AndAlso Pronto.FormReader.ActiveForm.ActiveControl.C Is Ctl(dlg, "TB_MicVol")), "not on the volume")
        SetText(dlg, "TB_MicVol", "101")
        Click(dlg, "BT_OK")
        AssertRefused(dlg, "100")
        Try
            SetText(dlg, "TB_MicVol", "70")
            ' The assertion below expects list position 3 to give the gain whose enum value is 3,
            ' so list order and enum order must stay aligned.
            DoUi(Sub() CType(Ctl(dlg, "LB_MicGain"), ListBox).SelectedIndex = 3)
            Click(dlg, "BT_OK")
            Assert.Equal(70, ProntoLib.SoundChip.MicrophoneVolume)
            Assert.Equal(3, CInt(ProntoLib.SoundChip.MicrophoneGain))
        Finally
            ProntoLib.SoundChip.MicrophoneVolume = vol
            ProntoLib.SoundChip.MicrophoneGain = gain
        End Try
    End Sub

    ''' <summary>Automatic help: switched off with the space key, its delay box goes off too; kept in Pronto.xml.</summary>
    <Fact>
    Public Sub AutomaticHelp_SwitchedOffByKey_DisablesDelay_IsKept()
        ' The box is checked first so the space key always starts from a known state. The key is
        ' sent only once FormReader reports the check box as focused; otherwise it would go to
        ' another control.
        Dim dlg As Form = Open("MI_HelpSettings", "AutoHelp")
        Dim box As CheckBox = CType(Ctl(dlg, "CB_Enabled"), CheckBox)
        DoUi(Sub() box.Checked = True)
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm.pF Is dlg AndAlso Pronto.FormReader.ActiveForm.ActiveControl.C Is box), "not on the check box")
        ProntoDevice.DeviceKeys.RunLine("space")
        ' Both conditions are polled together because the key is handled asynchronously:
        ' unchecking must also disable the delay box.
        Assert.True(WaitFor(Function() Not box.Checked AndAlso Not Ctl(dlg, "TB_DelayTime").Enabled), "delay box still on")
        Try
            Click(dlg, "BT_OK")
            Assert.False(Pronto.HelpSettings.AutomaticHelpSettings.Enabled)
            Assert.Contains("<Enabled>false</Enabled>", UserFile("Pronto.xml"))
        Finally
            ' Finally forces automatic help on and writes a fresh settings object to Pronto.xml
            ' with an empty section name.
            Pronto.HelpSettings.AutomaticHelpSettings.Enabled = True
            Pronto.FormReader.WriteUserData(New Pronto.HelpSettings.AutomaticHelpSettings, "Pronto.xml", "")
        End Try
    End Sub

    ''' <summary>The message list shows the newest spoken message first; "last message" speaks it again.</summary>
    <Fact>
    Public Sub MessageList_NewestFirst_LastMessageSpeaksItAgain()
        ' A message is spoken first so the list has a known newest entry, which must appear at
        ' index 0.
        DoUi(Sub() Pronto.Audio.SpeakerSystem.speak("parcel arrived", Nothing, False))
        Dim dlg As Form = Open("MI_MessageList", "MsgList")
        Assert.Contains("parcel arrived", CType(Ctl(dlg, "LB_Messages"), ListBox).Items(0).ToString)
        Click(dlg, "BT_OK")
        ' After OK the test waits until FormReader presents the main menu. The one-second pause
        ' lets speech from that return reach the log before the mark is taken, so only later
        ' speech counts.
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is Pronto.Globals.ProntoMenu))
        Threading.Thread.Sleep(1000)
        Dim mark As Long = LogLength()
        ' The click and the read of the newest message's txt member happen in one UI call. Its
        ' trimmed text is then searched for in the speech logged after the mark.
        Dim last As String = CStr(OnUi(Function()
                                           CType(M(Pronto.Globals.ProntoMenu, "MI_LastMessage"), MenuItem).PerformClick()
                                           Return M(Pronto.MessageList.GetMessages()(0), "txt")
                                       End Function))
        ' The SPEECH lines are joined with line feeds so the containment check covers everything
        ' spoken since the mark, whatever line it landed on.
        Assert.True(WaitFor(Function() String.Join(vbLf, SpokenSince(mark)).Contains(last.Trim)), "the last message was not spoken again: " & last)
    End Sub

    ''' <summary>"Focused element" speaks the selected menu item again.</summary>
    <Fact>
    Public Sub FocusedElement_SpeaksSelectedMenuItem()
        ' "&" is stripped because in WinForms menu text it only marks the mnemonic letter. This
        ' leaves the visible wording to search for in the spoken lines.
        Dim item As String = CStr(OnUi(Function() Pronto.FormReader.SelectedMenuItem.Text.Replace("&", "")))
        Dim mark As Long = LogLength()
        DoUi(Sub() CType(M(Pronto.Globals.ProntoMenu, "MI_FocusedElement"), MenuItem).PerformClick())
        Assert.True(WaitFor(Function() String.Join(vbLf, SpokenSince(mark)).Contains(item)), "the menu item " & item & " was not spoken")
    End Sub

    ''' <summary>
    ''' Speech dictionary: an entry added through the details dialog is applied by the speech
    ''' parser and saved to the user dictionary; deleted, it is gone from the file.
    ''' </summary>
    <Fact>
    Public Sub SpeechDictionary_AddedEntryIsSpoken_DeletedIsGone()
        ' BT_Add opens a details dialog held in DictDetailsDialog. The made-up word "qzx" is
        ' mapped to "quixotic", so speaking "so qzx" must log "so quixotic", proving the parser
        ' rewrote the text before it was spoken.
        Dim dlg As Form = Open("MI_SpeechDictionary", "SpeechDictionary")
        Click(dlg, "BT_Add")
        Dim details As Object = M(dlg, "DictDetailsDialog")
        SetText(details, "TB_Word", "qzx")
        SetText(details, "TB_Correction", "quixotic")
        Click(details, "BT_OK")
        Dim mark As Long = LogLength()
        DoUi(Sub() Pronto.Audio.SpeakerSystem.speak("so qzx", Nothing, False))
        Assert.True(WaitFor(Function() String.Join(vbLf, SpokenSince(mark)).Contains("so quixotic")), "the entry was not applied")
        Click(dlg, "BT_OK")
        ' The user dictionary file is named after the parser chosen for the device language, plus
        ' ".xml".
        Dim file As String = Pronto.SpeechParser.SimpleParser.GetParser(Pronto.Config.DeviceLanguage).ParserName & ".xml"
        Assert.Contains("quixotic", UserFile(file))

        ' The dialog is reopened, the entry whose text begins with "qzx" is selected and Delete is
        ' pressed, all in one UI call. A confirmation message naming the word must appear before
        ' anything is removed.
        dlg = Open("MI_SpeechDictionary", "SpeechDictionary")
        DoUi(Sub()
               Dim lb As ListBox = CType(Ctl(dlg, "LB_Dictionary"), ListBox)
               For Each entry As Object In lb.Items
                   If entry.ToString.StartsWith("qzx") Then lb.SelectedItem = entry
               Next
               CType(Ctl(dlg, "BT_Delete"), Button).PerformClick()
           End Sub)
        Assert.True(WaitFor(Function() Shown().Contains("qzx")), "no question before deleting")
        ' This key answers the question. Afterwards the message must be gone while the dictionary
        ' dialog stays open, and only OK writes the file without the entry.
        ProntoDevice.DeviceKeys.RunLine("lspace")
        Assert.True(WaitFor(Function() Shown() = "" AndAlso dlg.Visible))
        Click(dlg, "BT_OK")
        Assert.DoesNotContain("quixotic", UserFile(file))
    End Sub
#End Region

#Region "braille"
    ''' <summary>Braille presentation: a left margin over 100 is refused; whole words on messages is kept.</summary>
    <Fact>
    Public Sub BraillePresentation_RefusesMargin_KeepsWholeWords()
        ' The refusal message here is checked for the rejected value "101" itself, not for a bound
        ' as in the audio tests.
        Dim whole As Boolean = Pronto.Braille.BrailleSettings.WholeWordsOnMessages
        Dim dlg As Form = Open("MI_BrlPresentation", "BrlPresentation")
        SetText(dlg, "TB_LeftMargin", "101")
        Click(dlg, "BT_OK")
        AssertRefused(dlg, "101")
        Try
            SetText(dlg, "TB_LeftMargin", "0")
            ' The check box is set to the opposite of the stored value. In the file the value
            ' appears lower-case, so Boolean.ToString's "True" or "False" is lowered before the
            ' search.
            DoUi(Sub() CType(Ctl(dlg, "CB_WholeWordsOnMessages"), CheckBox).Checked = Not whole)
            Click(dlg, "BT_OK")
            Assert.Equal(Not whole, Pronto.Braille.BrailleSettings.WholeWordsOnMessages)
            Assert.Contains("<WholeWordsOnMessages>" & (Not whole).ToString.ToLower, UserFile("Pronto.xml"))
        Finally
            Pronto.Braille.BrailleSettings.WholeWordsOnMessages = whole
            Pronto.Braille.SaveUserData()
        End Try
    End Sub

    ''' <summary>Saving as BRF with formatting: a text that fills its last page ends with the form feed, no blank page.</summary>
    <Fact>
    Public Sub Brf_FullLastPage_NoBlankPageAdded()
        ' The source is written as UTF-16 with two lines of one braille cell each. With
        ' LinesPerPage set to 2, those lines exactly fill one page, so the expected output is A,
        ' line feed, B, line feed, one form feed (ChrW(12)), and no further page.
        Dim src As String = IO.Path.GetTempFileName(), brf As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(src, ChrW(&H2801) & vbCrLf & ChrW(&H2803) & vbCrLf, Text.Encoding.Unicode)
        Dim add As Boolean = Pronto.BRF.BRFSettings.AddFormatting, lines As Integer = Pronto.BRF.BRFSettings.LinesPerPage
        Try
            Pronto.BRF.BRFSettings.AddFormatting = True
            Pronto.BRF.BRFSettings.LinesPerPage = 2
            Assert.True(Pronto.BRF.saveFile(src, brf, Nothing, Nothing))
            ' Carriage returns are removed before comparing, so CRLF and LF line endings in the
            ' BRF both match.
            Assert.Equal("A" & vbLf & "B" & vbLf & ChrW(12), IO.File.ReadAllText(brf).Replace(vbCr, ""))
        Finally
            ' Both static BRF settings are restored whatever the save did.
            Pronto.BRF.BRFSettings.AddFormatting = add
            Pronto.BRF.BRFSettings.LinesPerPage = lines
        End Try
    End Sub

    ''' <summary>Messages on the display: a first word longer than the line starts on the first line.</summary>
    <Fact>
    Public Sub FormatNoWordWrap_LongFirstWord_NoBlankLine()
        ' Traced: "abcdefghijkl" is 12 characters, wider than the width of 10. It must still start
        ' the output with no line break before it, followed by " x " with a trailing space.
        Assert.Equal("abcdefghijkl x ", Pronto.Braille.FormatNoWordWrap("abcdefghijkl x", 10))
    End Sub

    ''' <summary>Read cursor: without blinking the interval box is off; the setting is kept.</summary>
    <Fact>
    Public Sub ReadCursor_BlinkingOff_DisablesInterval_IsKept()
        ' Unchecking blinking is asserted to disable the interval box at once, without WaitFor, so
        ' the change happens within the same UI call.
        Dim dlg As Form = Open("MI_BrlCursorRead", "BrlCursor")
        Dim blink As CheckBox = CType(Ctl(dlg, "CB_Blinking"), CheckBox)
        DoUi(Sub() blink.Checked = False)
        Assert.False(Ctl(dlg, "TB_Interval").Enabled)
        Try
            Click(dlg, "BT_OK")
            Assert.False(Pronto.Braille.BrailleSettings.ReadCursor_Blinking)
            Assert.Contains("<ReadCursor_Blinking>false", UserFile("Pronto.xml"))
        Finally
            Pronto.Braille.BrailleSettings.ReadCursor_Blinking = True
            Pronto.Braille.SaveUserData()
        End Try
    End Sub

    ''' <summary>Favourite codes: an added favourite is kept in BrailleCodes.xml; deleted, it is gone.</summary>
    <Fact>
    Public Sub FavouriteCodes_AddedIsKept_DeletedIsGone()
        ' Name, the first reading and writing codes, Add and OK all run in one UI call, so the
        ' dialog has closed before BrailleCodes.xml is read.
        Dim dlg As Form = Open("MI_BrlFavCodes", "BrlFavs")
        SetText(dlg, "TB_Name", "office")
        DoUi(Sub()
               CType(Ctl(dlg, "LB_ReadingCode"), ListBox).SelectedIndex = 0
               CType(Ctl(dlg, "LB_WritingCode"), ListBox).SelectedIndex = 0
               CType(Ctl(dlg, "BT_Add"), Button).PerformClick()
               CType(Ctl(dlg, "BT_OK"), Button).PerformClick()
           End Sub)
        Assert.Contains("office", UserFile("BrailleCodes.xml"))
        ' The same steps in reverse: reopen, select the favourite whose text contains "office",
        ' delete it and press OK.
        dlg = Open("MI_BrlFavCodes", "BrlFavs")
        DoUi(Sub()
               Dim lb As ListBox = CType(Ctl(dlg, "LB_Favourites"), ListBox)
               For Each f As Object In lb.Items
                   If f.ToString.Contains("office") Then lb.SelectedItem = f
               Next
               CType(Ctl(dlg, "BT_Delete"), Button).PerformClick()
               CType(Ctl(dlg, "BT_OK"), Button).PerformClick()
           End Sub)
        Assert.DoesNotContain("office", UserFile("BrailleCodes.xml"))
    End Sub

    ''' <summary>Default codes: another reading default for the language is kept in BrailleCodes.xml.</summary>
    <Fact>
    Public Sub DefaultCodes_ReadingDefault_IsKept()
        ' The current reading default is recorded. The other choice is index 1 when the current
        ' one is 0, and 0 otherwise, so it always differs; at least two entries are required for
        ' that.
        Dim dlg As Form = Open("MI_BrlDefaultCodes", "BrlDefaults")
        Dim lb As ListBox = CType(Ctl(dlg, "LB_ReadDefs"), ListBox)
        Dim was As Integer = lb.SelectedIndex
        Assert.True(lb.Items.Count > 1, "only one reading code")
        Dim other As String = CStr(OnUi(Function()
                                            lb.SelectedIndex = If(was = 0, 1, 0)
                                            Return lb.SelectedItem.ToString
                                        End Function))
        Click(dlg, "BT_OK")
        Try
            Assert.Contains(other, UserFile("BrailleCodes.xml"))
        Finally
            ' The dialog is reopened and the recorded index is set back on the list box captured
            ' earlier, then confirmed with OK.
            dlg = Open("MI_BrlDefaultCodes", "BrlDefaults")
            DoUi(Sub() lb.SelectedIndex = was)
            Click(dlg, "BT_OK")
        End Try
    End Sub

    ''' <summary>Braille tables: the list shows the tables in \Pronto\Braille, the shipped US table among them; the chosen one is switched to and kept.</summary>
    <Fact>
    Public Sub BrailleTables_ChosenOutputTable_IsUsedAndKept()
        ' SelectedItem is assigned the table's file name as a string, which selects the list entry
        ' equal to it. After OK, both the setting and the character-to-dots mapping must reflect
        ' the US table.
        Try
            Dim dlg As Form = Open("MI_BrlStandardTables", "BrlTables")
            DoUi(Sub() CType(Ctl(dlg, "LB_OutputTable"), ListBox).SelectedItem = "us.u2b")
            Click(dlg, "BT_OK")
            Assert.Equal("us.u2b", Pronto.Braille.BrailleSettings.BrailleTableU2B)
            ' US computer braille writes "_" as dots 4 5 6 (europa adds dot 7).
            Assert.Equal(CByte(&H38), Pronto.Braille.Tables.char_to_dots("_"c))
            Assert.Contains("<BrailleTableU2B>us.u2b", UserFile("Pronto.xml"))
        Finally
            ' Finally switches back to europa.u2b through the same dialog. The check after the Try
            ' confirms that this table is active again.
            Dim dlg As Form = Open("MI_BrlStandardTables", "BrlTables")
            DoUi(Sub() CType(Ctl(dlg, "LB_OutputTable"), ListBox).SelectedItem = "europa.u2b")
            Click(dlg, "BT_OK")
        End Try
        Assert.Equal("europa.u2b", Pronto.Braille.BrailleSettings.BrailleTableU2B)
    End Sub

    ''' <summary>Hide/show dots 7-8 and the computer-braille master switch: kept in Pronto.xml, the counterpart item enabled.</summary>
    <Fact>
    Public Sub Dots78AndComputerBrailleSwitch_KeptAndCounterpartEnabled()
        ' These switches are main-menu items with no dialog. Clicking one must set the braille
        ' setting, enable the opposite item and write the value to Pronto.xml.
        Dim menu As Object = Pronto.Globals.ProntoMenu
        Try
            DoUi(Sub() CType(M(menu, "MI_HideDots7and8"), MenuItem).PerformClick())
            Assert.True(Pronto.Braille.BrailleSettings.SixDotsOnly)
            Assert.True(CType(M(menu, "MI_ShowDots7and8"), MenuItem).Enabled)
            Assert.Contains("<SixDotsOnly>true", UserFile("Pronto.xml"))
            DoUi(Sub() CType(M(menu, "MI_MasterswitchCB_On"), MenuItem).PerformClick())
            Assert.True(Pronto.Braille.BrailleSettings.MasterswitchComputerbraille)
            Assert.True(CType(M(menu, "MI_MasterswitchCB_Off"), MenuItem).Enabled)
            Assert.Contains("<MasterswitchComputerbraille>true", UserFile("Pronto.xml"))
        Finally
            ' Show and Off are clicked in one UI call to undo both switches. The asserts after the
            ' Try prove both settings are off again.
            DoUi(Sub()
                   CType(M(menu, "MI_ShowDots7and8"), MenuItem).PerformClick()
                   CType(M(menu, "MI_MasterswitchCB_Off"), MenuItem).PerformClick()
               End Sub)
        End Try
        Assert.False(Pronto.Braille.BrailleSettings.SixDotsOnly)
        Assert.False(Pronto.Braille.BrailleSettings.MasterswitchComputerbraille)
    End Sub
#End Region

#Region "presentation"
    ''' <summary>Menu shortcuts: display-key shortcuts switched on are kept.</summary>
    <Fact>
    Public Sub MenuPresentation_DisplayKeyShortcuts_AreKept()
        ' The value is recorded after the dialog opens and toggled. Finally reopens the dialog and
        ' restores it through the check box, so the restore goes through the same save path as the
        ' change.
        Dim dlg As Form = Open("MI_MenuPresentation", "MenPresentation")
        Dim was As Boolean = Pronto.MenuPresentation.MenuPresentation_Settings.ShowScDisp
        Try
            DoUi(Sub() CType(Ctl(dlg, "CB_ShowScDisp"), CheckBox).Checked = Not was)
            Click(dlg, "BT_OK")
            Assert.Equal(Not was, Pronto.MenuPresentation.MenuPresentation_Settings.ShowScDisp)
            Assert.Contains("<ShowScDisp>" & (Not was).ToString.ToLower, UserFile("Pronto.xml"))
        Finally
            dlg = Open("MI_MenuPresentation", "MenPresentation")
            DoUi(Sub() CType(Ctl(dlg, "CB_ShowScDisp"), CheckBox).Checked = was)
            Click(dlg, "BT_OK")
        End Try
    End Sub

    ''' <summary>Accelerators: with "speak accelerator" off, the menu no longer speaks them.</summary>
    <Fact>
    Public Sub Accelerators_SpeakOff_MenuSpeaksNone()
        ' With speaking of accelerators off, two joystick moves must each produce speech. None of
        ' the speech logged since the mark may contain the word "accelerator".
        Dim dlg As Form = Open("MI_Accelerators", "Accelerators")
        Try
            DoUi(Sub() CType(Ctl(dlg, "CB_SpAccel"), CheckBox).Checked = False)
            Click(dlg, "BT_OK")
            Assert.Contains("<SpeakAccelerator>false", UserFile("Pronto.xml"))
            Dim mark As Long = LogLength()
            ' Each key after the menu has answered the one before, as a user listens.
            ProntoDevice.DeviceKeys.RunLine("joystick down")
            Assert.True(WaitFor(Function() SpokenSince(mark).Count >= 1), "the menu said nothing")
            ProntoDevice.DeviceKeys.RunLine("joystick up")
            Assert.True(WaitFor(Function() SpokenSince(mark).Count >= 2), "the menu said nothing more")
            Assert.DoesNotContain("accelerator", String.Join(vbLf, SpokenSince(mark)))
        Finally
            ' Speaking accelerators is switched back on through the dialog, whatever the
            ' assertions found.
            dlg = Open("MI_Accelerators", "Accelerators")
            DoUi(Sub() CType(Ctl(dlg, "CB_SpAccel"), CheckBox).Checked = True)
            Click(dlg, "BT_OK")
        End Try
    End Sub

    ''' <summary>Templates: an element hidden from the menu item's braille template is kept in controls.xml.</summary>
    <Fact>
    Public Sub ControlsPresentation_HiddenElement_IsKept()
        ' The menu item's braille template string is saved before editing. BT_Braille opens the
        ' template editor, which is held in the dialog's SortItems member.
        Dim dlg As Form = Open("MI_MenuItem", "ControlsPres")
        Dim sett As Pronto.ControlsSettings.Presentation = Pronto.ControlsSettings.Menu_Settings
        Dim before As String = sett.current.Braille
        Try
            Click(dlg, "BT_Braille")
            Dim sort As Object = M(dlg, "SortItems")
            ' As a user, the editor is used once it is active and its list has the focus.
            Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm.pF Is sort AndAlso Ctl(sort, "LB_Items").Focused), "template editor not active")
            ' In one UI call the first visible, non-mandatory element is chosen and selected; the
            ' colon keeps both statements under the If. It is then hidden and the editor
            ' confirmed. If no element qualifies, the name stays "" and the next assert fails.
            Dim hidden As String = CStr(OnUi(Function()
                                                 Dim lb As ListBox = CType(Ctl(sort, "LB_Items"), ListBox)
                                                 Dim name As String = ""
                                                 For Each it As Pronto.StandardDialogs.SelectAndSortItems.PresentationItem In lb.Items
                                                     If it.IsVisible AndAlso Not it.IsMandatory AndAlso name = "" Then name = it.Name : lb.SelectedItem = it
                                                 Next
                                                 CType(M(sort, "MI_Hide"), MenuItem).PerformClick()
                                                 CType(Ctl(sort, "BT_OK"), Button).PerformClick()
                                                 Return name
                                             End Function))
            Assert.NotEqual("", hidden)
            ' The hidden element's name must be gone from the template, and the whole new template
            ' must appear in controls.xml.
            Assert.DoesNotContain(hidden, sett.current.Braille)
            Assert.Contains(sett.current.Braille, UserFile("controls.xml"))
        Finally
            ' The template is restored and written to the controls user file under its section,
            ' then the presentation dialog is cancelled.
            sett.current.Braille = before
            Pronto.FormReader.WriteUserData(sett.current, Pronto.ControlsSettings.XML_UserFile, sett.SectionName)
            Click(dlg, "BT_Cancel")
        End Try
    End Sub

    ''' <summary>Password box: "show clear password" is kept.</summary>
    <Fact>
    Public Sub Password_ShowClear_IsKept()
        ' Showing the password in clear is switched on; Finally switches it off and saves the
        ' setting.
        Dim dlg As Form = Open("MI_Password", "PasswordSettings")
        Try
            DoUi(Sub() CType(Ctl(dlg, "CB_ShowPW"), CheckBox).Checked = True)
            Click(dlg, "BT_OK")
            Assert.True(Pronto.Password.Settings.ShowPassword)
            Assert.Contains("<ShowPassword>true", UserFile("Pronto.xml"))
        Finally
            Pronto.Password.Settings.ShowPassword = False
            Pronto.Password.Settings.SaveSettings()
        End Try
    End Sub

    ''' <summary>Messages: without "hide after timeout" the timeout box is off; a timeout outside 1000..10000 is refused.</summary>
    <Fact>
    Public Sub Messages_TimeoutRangeChecked_KeptWithPresentation()
        ' Unchecking "hide after timeout" must disable the timeout box. It is checked again before
        ' entering 500, which is below the 1000 lower bound named in the message.
        Dim dlg As Form = Open("MI_Messages", "MessageSett")
        Dim cb As CheckBox = CType(Ctl(dlg, "CB_timeout"), CheckBox)
        DoUi(Sub() cb.Checked = False)
        Assert.False(Ctl(dlg, "TB_Timeout").Enabled)
        DoUi(Sub() cb.Checked = True)
        SetText(dlg, "TB_Timeout", "500")
        Click(dlg, "BT_OK")
        AssertRefused(dlg, "1000")
        Try
            SetText(dlg, "TB_Timeout", "3000")
            Click(dlg, "BT_OK")
            Assert.Equal(3000, Pronto.MessageSettings.settings.Timeout)
            Assert.Contains("<Timeout>3000</Timeout>", UserFile("Pronto.xml"))
        Finally
            ' The timeout is reset to 5000 and the message settings are written to Pronto.xml.
            Pronto.MessageSettings.settings.Timeout = 5000
            Pronto.FormReader.WriteUserData(Pronto.MessageSettings.settings, "Pronto.xml", "")
        End Try
    End Sub
#End Region

#Region "keyboard"
    ''' <summary>
    ''' Keyboard: autorepeat switched on enables its boxes; a delay under 250 ms is refused; the
    ''' chosen layout from \Pronto\Keyboard becomes the device's and is kept.
    ''' </summary>
    <Fact>
    Public Sub Keyboard_Autorepeat_DelayChecked_LayoutSwitched()
        ' Autorepeat is toggled off and then on so both states of the delay box are seen. 100 is
        ' below the 250 minimum and must be refused.
        Dim dlg As Form = Open("MI_Keyboard", "KbdSettings")
        Dim repeat As CheckBox = CType(Ctl(dlg, "CB_Autorepeat"), CheckBox)
        DoUi(Sub() repeat.Checked = False)
        Assert.False(Ctl(dlg, "TB_AutoRepeatInitialDelay").Enabled)
        DoUi(Sub() repeat.Checked = True)
        Assert.True(Ctl(dlg, "TB_AutoRepeatInitialDelay").Enabled)
        SetText(dlg, "TB_AutoRepeatInitialDelay", "100")
        Click(dlg, "BT_OK")
        AssertRefused(dlg, "250")
        Dim layout As String = Pronto.Keyboard.settings.Layout
        Try
            SetText(dlg, "TB_AutoRepeatInitialDelay", "500")
            ' FindStringExact returns -1 when no entry matches "US", which clears the selection.
            ' The layout assertion below would then fail.
            DoUi(Sub() CType(Ctl(dlg, "LB_KeyboardLayout"), ListBox).SelectedIndex = CType(Ctl(dlg, "LB_KeyboardLayout"), ListBox).FindStringExact("US"))
            Click(dlg, "BT_OK")
            Assert.Equal("US", ProntoLib.Keyboard.Layouts.CurrentLayout.Name)
            Assert.Equal(500, ProntoLib.Keyboard.AutorepeatInitialDelay)
            Assert.Contains("<Layout>US</Layout>", UserFile("Pronto.xml"))
        Finally
            ' The layout name is restored, applied to the device keyboard and written to
            ' Pronto.xml.
            Pronto.Keyboard.settings.Layout = layout
            Pronto.Keyboard.SetKeyboardLayout(layout)
            Pronto.FormReader.WriteUserData(Pronto.Keyboard.settings, "Pronto.xml", "")
        End Try
    End Sub

    ''' <summary>
    ''' One-hand mode, switched on in the keyboard dialog: two chords of one hand make one cell (B1
    ''' twice gives dots 1 and 4, "c"). In its settings a key's new function is kept and a timeout
    ''' outside 500..5000 is refused.
    ''' </summary>
    <Fact>
    Public Sub OneHand_TwoChordsMakeOneCell_KeyFunctionIsKept()
        ' One-hand mode is switched on and saved through the keyboard dialog. The dialog is then
        ' opened again to reach the one-hand settings, held in frmKbdOneHand.
        Dim kbd As Form = Open("MI_Keyboard", "KbdSettings")
        DoUi(Sub() CType(Ctl(kbd, "CB_OneHand"), CheckBox).Checked = True)
        Click(kbd, "BT_OK")
        Assert.True(Pronto.Keyboard.settings.OneHandMode)
        Dim b1 As Integer = Pronto.KeyboardOneHand.settings.B1
        Try
            kbd = Open("MI_Keyboard", "KbdSettings")
            Click(kbd, "BT_OneHandSettings")
            Dim dlg As Form = CType(M(kbd, "frmKbdOneHand"), Form)
            Dim macros As Control = Ctl(dlg, "TB_Macros")
            ' Focus is moved to the macros box, and the two chords are sent only after FormReader
            ' reports that box as active. Otherwise the typed cell would land in another control.
            DoUi(Sub() macros.Focus())
            Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm.pF Is dlg AndAlso Pronto.FormReader.ActiveForm.ActiveControl.C Is macros), "not in the macros box")
            ProntoDevice.DeviceKeys.RunLine("dots 1")
            ProntoDevice.DeviceKeys.RunLine("dots 1")
            Assert.True(WaitFor(Function() macros.Text = "c"), "two chords gave '" & macros.Text & "'")
            SetText(dlg, "TB_Macros", "")
            DoUi(Sub()
                   CType(Ctl(dlg, "LB_Key"), ListBox).SelectedIndex = 0
                   ' The list position is set to the enum value of B25, and key position 0 is the
                   ' one stored as B1, as the assertions below check.
                   CType(Ctl(dlg, "LB_Function"), ListBox).SelectedIndex = Pronto.KeyboardOneHand.KeyFunctions.B25
               End Sub)
            ' 100 is below the 500 minimum, so OK must be refused. 2000 is then accepted and the
            ' new function is kept for B1.
            SetText(dlg, "TB_Timeout", "100")
            Click(dlg, "BT_OK")
            AssertRefused(dlg, "500")
            SetText(dlg, "TB_Timeout", "2000")
            Click(dlg, "BT_OK")
            Assert.Equal(CInt(Pronto.KeyboardOneHand.KeyFunctions.B25), Pronto.KeyboardOneHand.settings.B1)
            Assert.Contains("<B1>" & CInt(Pronto.KeyboardOneHand.KeyFunctions.B25) & "</B1>", UserFile("Pronto.xml"))
            ' The keyboard dialog is cancelled so its own values are not saved again.
            Click(kbd, "BT_Cancel")
        Finally
            ' One-hand mode is turned off and B1's earlier function restored, each written to
            ' Pronto.xml.
            Pronto.Keyboard.settings.OneHandMode = False
            Pronto.FormReader.WriteUserData(Pronto.Keyboard.settings, "Pronto.xml", "")
            Pronto.KeyboardOneHand.settings.B1 = b1
            Pronto.FormReader.WriteUserData(Pronto.KeyboardOneHand.settings, "Pronto.xml", "")
        End Try
    End Sub
#End Region

End Class

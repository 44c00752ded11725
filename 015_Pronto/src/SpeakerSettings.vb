' A settings form for choosing the voice of either the system speaker or the content speaker,
' turning automatic voice selection on or off, and setting verbosity and how numbers are read.
' Show(Boolean) records which speaker is being edited and localizes the controls for the
' conversational UI. It then shows the form and calls Init, which copies the speaker's current
' voice and a clone of its parser data into Audio.SpeakerTemp so choices can be previewed there.
' OK writes the chosen voice, the auto-selection flag and the parser options back to the real
' speaker and saves its settings. Two flags guard event handlers while controls are being filled
' and while child settings forms are open.
Partial Friend Class SpeakerSettings

    ''' <summary>
    ''' True when the system speaker is edited. It decides which speaker Init, OK and the auto-voice
    ''' buttons use, limits the voice list to the device language and disables the verbosity list.
    ''' </summary>
    Private IsSystemVoice As Boolean

    Private VoiceSettings As VoiceSettings

    Private VoiceASSettings As VoiceAutoSelectionSettings
    Friend Sub New()
        InitializeComponent()

        Me.MyNew()
    End Sub

    Private WithEvents FormReader As FormReader


    ''' <summary>
    ''' Set for the duration of Show so that the checkbox handler ignores state changes made while
    ''' the controls are filled.
    ''' </summary>
    Private Flag_SuppressIndexChangedEvent As Boolean = False
    ''' <summary>
    ''' Set around the child settings forms' Show calls so that the Deactivate handler keeps the
    ''' preview voice in SpeakerTemp.
    ''' </summary>
    Private Flag_SuppressDeactivate As Boolean = False
    ''' <summary>
    ''' The list entries are added in a fixed order because ReadTextboxes and setupParserControls
    ''' treat index 1 as digits or proofreading. In the old-style UI the controls are localized once
    ''' here with no id; the conversational UI localizes them again on every Show.
    ''' </summary>
    Private Sub MyNew()
        'constructor

        'setup number option Listbox
        Me.LB_NumberOption.Items.Add("Speak as Words")
        Me.LB_NumberOption.Items.Add("Speak as Digits")
        'setup verbosity Listbox
        Me.LB_Verbosity.Items.Add("Reading")
        Me.LB_Verbosity.Items.Add("Proofreading")

        'setup FormReader functionality 
        Me.FormReader = New FormReader(Me, True)
        Me.FormReader.SetDefaultButton(Me.BT_OK)
        Me.FormReader.SetCancelButton(Me.BT_cancel)

        'init old Style UI
        If Config.UI_Style <> Config.enUI_Style.conversational Then
            'fill listboxes 
            Me.LB_Voice.Items.Clear()

            Me.FormReader.LocalizeControls("MainMenu.xml", Nothing)
        End If

        'create new settings Form
        Me.VoiceSettings = New VoiceSettings


        Me.VoiceASSettings = New VoiceAutoSelectionSettings
    End Sub
    ''' <summary>
    ''' The suppress flag must be set before Show and Init and cleared only after them, because Init
    ''' sets control values that would otherwise fire handlers.
    ''' </summary>
    Public Overloads Sub Show(ByVal IsSysVoice As Boolean)
        Me.IsSystemVoice = IsSysVoice
        'show the fom Form and setup form elements 
        Me.Flag_SuppressIndexChangedEvent = True
        'init new style UI
        If Config.UI_Style = Config.enUI_Style.conversational Then
            Dim id As String

            ' The id picks which localization entry is used, so the form can be worded for the
            ' system voice or the reading voice.
            If Me.IsSystemVoice Then
                id = "SystemVoice"
            Else
                id = "ReadingVoice"
            End If

            'fill listboxes 
            Me.LB_Voice.Items.Clear()

            Me.FormReader.LocalizeControls("MainMenu.xml", id)
        End If

        Me.Show()


        'get values and show form settings
        Me.Init()


        Me.Flag_SuppressIndexChangedEvent = False
    End Sub
    ''' <summary>
    ''' Loads the edited speaker's state into the controls and into SpeakerTemp, which is used for
    ''' previews until OK copies values back.
    ''' </summary>
    Private Sub Init()
        Dim v As Audio.clsSpeaker.Voice
        Dim i_sel As Integer = 0
        Dim sp As Audio.clsSpeaker

        If Me.IsSystemVoice Then
            sp = Audio.SpeakerSystem
        Else
            sp = Audio.SpeakerContent
        End If

        'setup controls and variables
        Me.CB_AutoVoiceSel.Checked = sp.settings.AutoVoiceSel

        Dim SelVoice As Audio.clsSpeaker.Voice = sp.GetSingleVoice
        Audio.SpeakerTemp.SetSingleVoice(SelVoice)
        ' The parser data is cloned so that edits on SpeakerTemp do not reach the real speaker
        ' before OK.
        Audio.SpeakerTemp.ParserControlData = sp.ParserControlData.clone

        Me.LB_Voice.Items.Clear()
        For Each v In Audio.clsSpeaker.common.AllVoices
            If v.IsLicensed Then
                'check language
                If (Not Me.IsSystemVoice) OrElse v.DesignData.Language = Config.DeviceLanguage Then
                    Me.LB_Voice.Items.Add(v)

                    ' Records the list position of the current voice. If that voice was filtered
                    ' out, i_sel stays 0 and the first entry is selected.
                    If v Is SelVoice Then i_sel = Me.LB_Voice.Items.Count - 1
                End If
            End If
        Next
        'init formreader
        Me.FormReader.SetInitialFocus(Me.LB_Voice)

        'update listboxes - That will update the list (including the controls listbox and calls Speaker.setAllVoices)
        Me.LB_Voice.SelectedIndex = i_sel

        'get verbosity and numeric option
        Me.setupParserControls()

        Me.updateVisibility()
    End Sub

    Private Sub SpeakerSettings_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ' Leaving the form clears the preview voice unless a child settings form is being shown.
        If Audio.SpeakerTemp IsNot Nothing And Not Me.Flag_SuppressDeactivate Then
            Audio.SpeakerTemp.SetSingleVoice(Nothing)
        End If
    End Sub
    Private Sub CB_AutoVoiceSel_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_AutoVoiceSel.CheckedChanged
        If Me.FormReader.Active And Not Me.Flag_SuppressIndexChangedEvent Then
            Me.updateVisibility()
        End If
    End Sub

    ''' <summary>
    ''' Copies the number option into SpeakerTemp when the list loses focus, so later previews read
    ''' numbers the chosen way.
    ''' </summary>
    Private Sub Tb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_NumberOption.LostFocus
        If Me.FormReader.Active Then
            Me.ReadTextboxes(Audio.SpeakerTemp)
        End If
    End Sub

    Private Sub BT_ConfigAutoVoiceSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_ConfigAutoVoiceSel.Click
        ' Entry 0 of the speaker's auto-voice array is treated as the default slot and is
        ' overwritten with the voice selected in the list before the array is handed to the
        ' auto-selection form.
        Dim Voices() As Audio.clsSpeaker.Voice
        Dim V As Audio.clsSpeaker.Voice

        'get auto voices
        If Me.IsSystemVoice Then
            Voices = Audio.SpeakerSystem.GetAutoVoices
        Else
            Voices = Audio.SpeakerContent.GetAutoVoices
        End If

        'extract current voice
        V = Me.LB_Voice.SelectedItem
        'overwrie default voice
        Voices(0) = V

        'set flag
        Me.Flag_SuppressDeactivate = True

        'show settings
        Me.VoiceASSettings.Show(Me.IsSystemVoice, Voices)
        'remove flag
        Me.Flag_SuppressDeactivate = False
    End Sub

    ''' <summary>
    ''' With auto-selection off, the voice settings form gets a one-element array holding the
    ''' selected voice. With it on, it gets the speaker's whole auto-voice list.
    ''' </summary>
    Private Sub BT_VoiceSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_VoiceSettings.Click
        Dim AutoVoices() As Audio.clsSpeaker.Voice

        'get config data  and Get Auto Voices change single -> get single voice
        If Not Me.CB_AutoVoiceSel.Checked Then
            ReDim AutoVoices(0)
            AutoVoices(0) = Me.LB_Voice.SelectedItem
        Else
            If Me.IsSystemVoice Then
                AutoVoices = Audio.SpeakerSystem.GetAutoVoices
            Else
                AutoVoices = Audio.SpeakerContent.GetAutoVoices
            End If
        End If

        'set flag
        Me.Flag_SuppressDeactivate = True
        'show settings
        Me.VoiceSettings.Show(Me.IsSystemVoice, Me.CB_AutoVoiceSel.Checked, AutoVoices)
        'remove flag
        Me.Flag_SuppressDeactivate = False
    End Sub

    ''' <summary>
    ''' Steps run in order: parser options, auto-selection flag, single voice, the default auto
    ''' voice, optional activation, then saving the settings.
    ''' </summary>
    Private Sub Bt_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim SelectedVoice As Audio.clsSpeaker.Voice
        Dim AutoVoices() As Audio.clsSpeaker.Voice
        Dim sp As Audio.clsSpeaker

        If Me.IsSystemVoice Then
            sp = Audio.SpeakerSystem
        Else
            sp = Audio.SpeakerContent
        End If

        'new style UI: read form
        Me.ReadTextboxes(sp)
        'UPDATE from form ... 
        'Read checked state from controls and store in config data
        sp.settings.AutoVoiceSel = Me.CB_AutoVoiceSel.Checked
        'get selected voice from voice listbox *and store in config data 
        SelectedVoice = Me.LB_Voice.SelectedItem
        ' If nothing is selected, the speaker keeps its current single voice.
        If SelectedVoice Is Nothing Then SelectedVoice = sp.GetSingleVoice
        sp.SetSingleVoice(SelectedVoice)
        ' The settings keep the voice as its string form.
        sp.settings.SingleVoice = SelectedVoice.ToString
        'prepare autovoices: change single -> set selected voice as default 
        AutoVoices = sp.GetAutoVoices
        AutoVoices(0) = SelectedVoice
        sp.SetAutoVoices(AutoVoices)
        'get config data and Activate Auto Voices if required
        If Not Me.CB_AutoVoiceSel.Checked Then
        Else
            ' Auto voices are activated only when the checkbox is ticked; otherwise the single
            ' voice set above stays in effect.
            sp.ActivateAutoVoices()
        End If
        'save config
        sp.SaveSettings()
        'reset form and hide
        Me.Hide()
    End Sub

    Private Sub Bt_cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_cancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Maps list positions to parser options on the given speaker. Verbosity index 1 gives All,
    ''' index 0 gives Reading, and -1 leaves it unchanged. Any number-option index other than 1,
    ''' including -1, gives words.
    ''' </summary>
    Private Sub ReadTextboxes(ByVal sp As Audio.clsSpeaker)
        If Me.LB_Verbosity.Enabled Then
            If Me.LB_Verbosity.SelectedIndex >= 0 Then
                If Me.LB_Verbosity.SelectedIndex = 1 Then
                    sp.ParserControlData.verbosity = enVerbosity.All
                Else
                    sp.ParserControlData.verbosity = enVerbosity.Reading
                End If
            End If
        End If
        If Me.LB_NumberOption.Enabled Then
            If Me.LB_NumberOption.SelectedIndex = 1 Then
                sp.ParserControlData.numbersOption = enNumbersOption.digits
            Else
                sp.ParserControlData.numbersOption = enNumbersOption.words
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True and moves value by 10 for the two speaker-setting commands; for example, 50
    ''' becomes 40 on SpkSettingDown. Any other key returns False and leaves value as it was.
    ''' </summary>
    Private Function DoUpDown(ByVal ie As Keyboard.clsDeviceKeys, ByVal TB As Pronto.Controls.TextBox, ByRef value As Integer) As Boolean
        DoUpDown = True
        If ie.IsCommand(Keyboard.Commands.SpkSettingDown) Then

            value -= 10

        ElseIf ie.IsCommand(Keyboard.Commands.SpkSettingUp) Then

            value += 10

        Else
            DoUpDown = False
        End If
    End Function
    ''' <summary>
    ''' Parses the text as an integer. If the text is not a valid integer, for example "abc", the
    ''' exception is swallowed and value keeps its previous content.
    ''' </summary>
    Private Sub TB_Read(ByVal TB As Pronto.Controls.TextBox, ByRef value As Integer)
        Try
            Dim temp_value As Integer

            temp_value = System.Convert.ToInt32(TB.Text)

            value = temp_value
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Writes the value, selects it for overtyping, speaks it with the preview speaker and tells
    ''' FormReader that information was given.
    ''' </summary>
    Private Sub TB_update(ByVal TB As Pronto.Controls.TextBox, ByVal value As Integer)
        'update textbox and tts-feedback
        TB.Text = value.ToString
        TB.SelectAll()

        Audio.SpeakerTemp.speak(TB.Text, Nothing, False)
        Me.FormReader.GotInfo()
    End Sub

    ''' <summary>
    ''' Sets the lists from SpeakerTemp's parser data. Verbosity is disabled for the system voice,
    ''' while the number option is always enabled.
    ''' </summary>
    Private Sub setupParserControls()
        'set verbosity
        Me.LB_Verbosity.Enabled = Not Me.IsSystemVoice
        If Me.LB_Verbosity.Enabled Then
            If Audio.SpeakerTemp.ParserControlData.verbosity = enVerbosity.All Then
                Me.LB_Verbosity.SelectedIndex = 1
            Else
                Me.LB_Verbosity.SelectedIndex = 0
            End If
        End If

        'set numeric options
        Me.LB_NumberOption.Enabled = True
        If Me.LB_NumberOption.Enabled Then
            If (Audio.SpeakerTemp.ParserControlData.numbersOption = enNumbersOption.digits) Then
                Me.LB_NumberOption.SelectedIndex = 1
            Else
                Me.LB_NumberOption.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' The auto-selection configuration button is usable only while auto-selection is ticked.
    ''' </summary>
    Private Sub updateVisibility()
        Me.BT_ConfigAutoVoiceSel.Enabled = Me.CB_AutoVoiceSel.Checked
    End Sub

    ''' <summary>
    ''' When the voice list is read aloud, the selected voice is first made the preview voice and
    ''' the voice name is spoken in that voice. The surrounding template is spoken by the system
    ''' speaker. For the template "Voice _CONTENT_ chosen", "Voice " and " chosen" use the system
    ''' speaker and the content uses SpeakerTemp.
    ''' </summary>
    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef template As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        If C.C Is Me.LB_Voice Then
            Dim v As Audio.clsSpeaker.Voice = Me.LB_Voice.SelectedItem
            Dim i As Integer
            Dim templatebefore As String
            Dim templateafter As String

            Audio.SpeakerTemp.SetSingleVoice(v)

            'split Template
            i = template.IndexOf("_CONTENT_")
            If i >= 0 Then
                templatebefore = template.Substring(0, i)
                templateafter = template.Substring(i + "_CONTENT_".Length)
            Else
                ' With no placeholder, the whole template is spoken after the content.
                templatebefore = ""
                templateafter = template
            End If

            'say Templatebefore
            If templatebefore.Trim <> "" Then Audio.SpeakerSystem.speak(templatebefore, Nothing, False)

            'say content with selected Voice
            Audio.SpeakerTemp.speak(content, Nothing, False)

            'say Templateafter
            If templateafter.Trim <> "" Then Audio.SpeakerSystem.speak(templateafter, Nothing, False)

            ' Both ByRef strings are emptied so FormReader receives nothing more to speak for this
            ' control.
            template = ""
            content = ""

        End If
    End Sub

End Class

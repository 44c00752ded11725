''' <summary>
''' Lets the user tune the volume, rate and pitch of either the system voice or the reading voice,
''' working only on a Temp copy of each voice's parameters. Show fills the list and copies the
''' System or Content parameters into Temp. Edits made through the text boxes or the up/down device
''' keys change only Temp and are previewed through Audio.SpeakerTemp. OK copies Temp back into the
''' chosen set for every listed voice and writes it, while Cancel only hides the form, so the Temp
''' edits are dropped. The selected list item is the voice that every handler reads and changes.
''' </summary>
Public Class VoiceSettings


#Region " FormReader "

    Public Sub New()

        InitializeComponent()

        MyNew()

    End Sub

    Private WithEvents FormReader As FormReader


    Private Sub MyNew()

        Me.FormReader = New FormReader(Me, True)

        Me.FormReader.SetDefaultButton(BT_OK)
        Me.FormReader.SetCancelButton(BT_cancel)

    End Sub

#End Region

    Dim IsSystemVoice As Boolean

    Friend Overloads Sub Show(ByVal IsSysVoice As Boolean, ByVal AutoVoiceSel As Boolean, ByVal voices() As Audio.clsSpeaker.Voice)

        Me.IsSystemVoice = IsSysVoice

        ' Clearing, refilling and selecting in the list raise SelectedIndexChanged, and the flag
        ' keeps the handler idle because Init refreshes the boxes itself.
        Flag_SuppressIndexChangedEvent = True

        Dim Ctx As String = Nothing

        ' A localization context is passed only in the conversational style, and otherwise Ctx
        ' stays Nothing.
        If Config.UI_Style = Config.enUI_Style.conversational Then

            If IsSystemVoice Then
                Ctx = "SystemVoice"
            Else
                Ctx = "ReadingVoice"
            End If

        End If

        LB_Voice.Items.Clear()

        Me.FormReader.LocalizeControls("MainMenu.xml", Ctx)


        Me.Show()

        Me.Init(AutoVoiceSel, voices)

        Flag_SuppressIndexChangedEvent = False


    End Sub

    Private Flag_SuppressIndexChangedEvent As Boolean = False


    Private Sub Init(ByVal AutoVoiceSel As Boolean, ByVal voices() As Audio.clsSpeaker.Voice)

        LB_Voice.Items.Clear()

        Dim voice As Audio.clsSpeaker.Voice

        ' Null entries and duplicates are skipped, so each voice is listed and copied into Temp
        ' once.
        For Each voice In voices
            If Not voice Is Nothing Then
                If LB_Voice.Items.IndexOf(voice) < 0 Then
                    LB_Voice.Items.Add(voice)
                    If IsSystemVoice Then
                        voice.CopyParameters(Audio.clsSpeaker.enSpeakerType.System, Audio.clsSpeaker.enSpeakerType.Temp)
                    Else
                        voice.CopyParameters(Audio.clsSpeaker.enSpeakerType.Content, Audio.clsSpeaker.enSpeakerType.Temp)
                    End If
                End If
            End If
        Next

        ' Setting index 0 throws on an empty list, and the exception is swallowed.
        Try
            LB_Voice.SelectedIndex = 0
        Catch e As Exception

        End Try

        With LB_Voice
            ' Without automatic voice selection the list is locked and focus starts on the volume
            ' box.
            .Enabled = AutoVoiceSel
        End With

        If AutoVoiceSel Then
            Me.FormReader.SetInitialFocus(LB_Voice)
        Else
            Me.FormReader.SetInitialFocus(TB_volume)
        End If


        UpdateVisibility()
        FillTextboxes()

    End Sub

    Private Sub SpeakerSettings_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If Not Audio.SpeakerTemp Is Nothing Then Audio.SpeakerTemp.SetSingleVoice(Nothing)

    End Sub

    Private Sub Lst_voice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Voice.SelectedIndexChanged

        ' Runs only while the FormReader is active and not during Show's own filling of the list.
        If Me.FormReader.Active And Not Flag_SuppressIndexChangedEvent Then
            UpdateVisibility()
            FillTextboxes()
        End If

    End Sub

    Private Sub Tb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_volume.LostFocus, TB_rate.LostFocus, TB_pitch.LostFocus

        If Me.FormReader.Active Then
            ' Stores all three typed values into Temp and then rewrites the boxes, so unparsable
            ' text such as "abc" in rate reverts to the stored value.
            ReadTextboxes()
            FillTextboxes()
        End If

    End Sub

    Private Sub Bt_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click

        ' Picks up an edit still sitting in a box that has not lost focus yet.
        ReadTextboxes()

        Dim voice As Audio.clsSpeaker.Voice

        ' Every listed voice is committed, not only the selected one.
        For Each voice In LB_Voice.Items
            If Me.IsSystemVoice Then
                voice.CopyParameters(Audio.clsSpeaker.enSpeakerType.Temp, Audio.clsSpeaker.enSpeakerType.System)
            Else
                voice.CopyParameters(Audio.clsSpeaker.enSpeakerType.Temp, Audio.clsSpeaker.enSpeakerType.Content)
            End If
            voice.WriteParameters()
        Next

        Me.Hide()

    End Sub

    Private Sub Bt_cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_cancel.Click

        Me.Hide()

    End Sub


    Private Sub UpdateVisibility()

        Dim Voice As Audio.clsSpeaker.Voice = LB_Voice.SelectedItem

        Audio.SpeakerTemp.SetSingleVoice(Voice)

        TB_volume.Enabled = Voice.HasVolume
        TB_pitch.Enabled = Voice.HasPitch
        TB_rate.Enabled = Voice.HasRate

    End Sub

    Private Sub ReadTextboxes()

        Dim Voice As Audio.clsSpeaker.Voice = LB_Voice.SelectedItem

        ' A property passed ByRef is written back after the call, so TB_Read stores the parsed
        ' number into the voice's Temp volume.
        Me.TB_Read(TB_volume, Voice(Audio.clsSpeaker.enSpeakerType.Temp))
        Me.TB_Read(TB_rate, Voice.rate(Audio.clsSpeaker.enSpeakerType.Temp))
        Me.TB_Read(TB_pitch, Voice.pitch(Audio.clsSpeaker.enSpeakerType.Temp))

    End Sub

    ''' <summary>
    ''' Steps by 10 on the speaker-setting keys, so 50 becomes 40 on SpkSettingDown, and returns
    ''' whether the key was one of them so the caller can mark it consumed.
    ''' </summary>
    Private Function DoUpDown(ByVal ie As Keyboard.clsDeviceKeys, ByVal TB As Controls.TextBox, ByRef value As Integer) As Boolean
        Dim rv As Boolean = True
        If ie.IsCommand(Keyboard.Commands.SpkSettingDown) Then
            value -= 10
        ElseIf ie.IsCommand(Keyboard.Commands.SpkSettingUp) Then
            value += 10
        Else
            rv = False
        End If
        Return rv
    End Function

    Private Sub TB_Read(ByVal TB As Controls.TextBox, ByRef value As Integer)
        Try
            ' Non-numeric or overflowing text throws, which leaves the value unchanged.
            Dim r As Integer = Convert.ToInt32(TB.Text)
            value = r
        Catch e As Exception
        End Try

    End Sub

    Private Sub TB_update(ByVal TB As Controls.TextBox, ByVal value As Integer)
        TB.Text = value.ToString
        ' Selecting the text lets new typing replace it, and the number is then spoken with the
        ' voice being edited.
        TB.SelectAll()
        Audio.SpeakerTemp.speak(TB.Text, Nothing, False)
        Me.FormReader.GotInfo()
    End Sub

    Private Sub FillTextboxes()

        Dim voice As Audio.clsSpeaker.Voice = LB_Voice.SelectedItem

        TB_volume.Text = voice(Audio.clsSpeaker.enSpeakerType.Temp).ToString
        TB_rate.Text = voice.rate(Audio.clsSpeaker.enSpeakerType.Temp).ToString
        TB_pitch.Text = voice.pitch(Audio.clsSpeaker.enSpeakerType.Temp).ToString

    End Sub

    Private Sub FormReader_ON_DeviceKey(ByVal c As Pronto.FormReader.clsControl, ByVal ie As Pronto.Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey

        Dim Voice As Audio.clsSpeaker.Voice = LB_Voice.SelectedItem

        If c.C Is TB_volume Then
            ' The stepped value is written back into Temp through the ByRef property before
            ' TB_update shows it and speaks it.
            Consumed = DoUpDown(ie, TB_volume, Voice(Audio.clsSpeaker.enSpeakerType.Temp))
            If Consumed Then TB_update(TB_volume, Voice(Audio.clsSpeaker.enSpeakerType.Temp))
        ElseIf c.C Is TB_rate Then
            Consumed = DoUpDown(ie, TB_rate, Voice.rate(Audio.clsSpeaker.enSpeakerType.Temp))
            If Consumed Then TB_update(TB_rate, Voice.rate(Audio.clsSpeaker.enSpeakerType.Temp))
        ElseIf c.C Is TB_pitch Then
            Consumed = DoUpDown(ie, TB_pitch, Voice.pitch(Audio.clsSpeaker.enSpeakerType.Temp))
            If Consumed Then TB_update(TB_pitch, Voice.pitch(Audio.clsSpeaker.enSpeakerType.Temp))
        End If

    End Sub

    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef template As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut

        If C.C Is Me.LB_Voice OrElse C.C Is TB_volume OrElse C.C Is TB_rate OrElse C.C Is TB_pitch Then

            Dim Voice As Audio.clsSpeaker.Voice = LB_Voice.SelectedItem

            Audio.SpeakerTemp.SetSingleVoice(Voice)

            ' Splits the template at "_CONTENT_", so for "Volume _CONTENT_ percent" the system
            ' speaker says "Volume" and "percent" while the edited voice speaks the content
            ' between them.
            Dim i As Integer = template.IndexOf("_CONTENT_")

            Dim s1 As String
            Dim s2 As String

            If i >= 0 Then
                s1 = template.Substring(0, i)
                s2 = template.Substring(i + "_CONTENT_".Length)
            Else
                s1 = ""
                s2 = template
            End If

            If s1.Trim <> "" Then Audio.SpeakerSystem.speak(s1, Nothing, False)
            Audio.SpeakerTemp.speak(content, Nothing, False)
            If s2.Trim <> "" Then Audio.SpeakerSystem.speak(s2, Nothing, False)

            ' Both ByRef strings go back empty once spoken here.
            template = "" : content = ""

        End If

    End Sub

End Class

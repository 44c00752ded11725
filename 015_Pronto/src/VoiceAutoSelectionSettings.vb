''' <summary>
''' Settings form where the user picks, in six list boxes (Neutral, Western, Greek, Russian, Arabic,
''' Hebrew), which licensed voice a speaker uses for each slot of its automatic voice array. Show
''' fills the boxes from that array, and OK writes the selections back to the same slots on the
''' system or content speaker and saves them. While a list box is read aloud, its highlighted voice
''' is previewed through the temporary speaker, which is reset when the form is deactivated.
''' </summary>
Public Class VoiceAutoSelectionSettings

    ''' <summary>
    ''' Created in MyNew for this form; its ON_SpeechOut event is handled at the end of the class.
    ''' </summary>
    Private WithEvents FormReader As FormReader

    Private Sub MyNew()

        ' Add any initialization after the InitializeComponent() call.
        FormReader = New FormReader(Me, True)
        FormReader.SetDefaultButton(Me.BT_OK)
        FormReader.SetCancelButton(Me.BT_cancel)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        MyNew()


    End Sub

    ''' <summary>
    ''' Set by Show; decides whether OK updates the system speaker or the content speaker.
    ''' </summary>
    Dim IsSystemVoice As Boolean
    Dim Flag_SuppressIndexChangedEvent As Boolean = False
    ''' <summary>
    ''' CurForm stays Nothing unless the conversational UI style is active. Boxes are cleared before
    ''' localization, the form is shown before Init fills them, and focus goes to the Arabic list
    ''' last.
    ''' </summary>
    Friend Overloads Sub Show(ByVal IsSysVoice As Boolean, ByVal voices() As Audio.clsSpeaker.Voice)
        IsSystemVoice = IsSysVoice

        Flag_SuppressIndexChangedEvent = True
        Dim CurForm As String = Nothing
        If Config.UI_Style = Config.enUI_Style.conversational Then
            If IsSystemVoice Then
                CurForm = "SystemVoice"
            Else
                CurForm = "ReadingVoice"
            End If
        End If
        ClearListBoxes()
        FormReader.LocalizeControls("MainMenu.xml", CurForm)
        Me.Show()
        Init(voices)

        FormReader.SetInitialFocus(Me.LB_Arabic)
        Flag_SuppressIndexChangedEvent = False
    End Sub

    ''' <summary>
    ''' Clears the preview voice on the temporary speaker so the voice last previewed does not stay
    ''' set after the form loses activation.
    ''' </summary>
    Private Sub VoiceAutoSelectionSettings_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        If Not Audio.SpeakerTemp Is Nothing Then
            Audio.SpeakerTemp.SetSingleVoice(Nothing)
        End If
    End Sub

    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim Speaker As Audio.clsSpeaker
        ' Six slots, 0 to 5. The indices must match those Init reads: 0 Neutral, 1 Western, 2
        ' Greek, 3 Russian, 4 Arabic, 5 Hebrew. A slot is Nothing if its box has no selection.
        Dim voices(5) As Audio.clsSpeaker.Voice
        voices(0) = Me.LB_Neutral.SelectedItem
        voices(4) = Me.LB_Arabic.SelectedItem
        voices(2) = Me.LB_Greek.SelectedItem
        voices(5) = Me.LB_Hebrew.SelectedItem
        voices(3) = Me.LB_Russian.SelectedItem
        voices(1) = Me.LB_Western.SelectedItem

        If IsSystemVoice Then
            Speaker = Audio.SpeakerSystem
        Else
            Speaker = Audio.SpeakerContent
        End If

        ' The neutral voice also becomes the single voice, and auto mode is activated before the
        ' settings are saved.
        Speaker.SetAutoVoices(voices)
        Speaker.SetSingleVoice(voices(0))
        Speaker.ActivateAutoVoices()

        Speaker.SaveSettings()
        Me.Hide()
    End Sub
    Private Sub Bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_cancel.Click
        Me.Hide()
    End Sub

    Private Sub ClearListBoxes()
        Me.LB_Western.Items.Clear()
        Me.LB_Greek.Items.Clear()
        Me.LB_Russian.Items.Clear()
        Me.LB_Hebrew.Items.Clear()
        Me.LB_Arabic.Items.Clear()
        Me.LB_Neutral.Items.Clear()
    End Sub

    Private Sub Init(ByVal voices() As Audio.clsSpeaker.Voice)
        ' Slot 0 is the fallback for every other slot that is Nothing.
        Dim NeutralVoice As Audio.clsSpeaker.Voice = voices(0)
        FillListBox(Me.LB_Neutral, voices(0), NeutralVoice)
        FillListBox(Me.LB_Arabic, voices(4), NeutralVoice)
        FillListBox(Me.LB_Greek, voices(2), NeutralVoice)
        FillListBox(Me.LB_Hebrew, voices(5), NeutralVoice)
        FillListBox(Me.LB_Russian, voices(3), NeutralVoice)
        FillListBox(Me.LB_Western, voices(1), NeutralVoice)
    End Sub

    ''' <summary>
    ''' Lists only licensed voices and finds the selection by reference. For example, with AllVoices
    ''' A (unlicensed), B and C and a selected voice of C, the list is B, C and the index is 1. An
    ''' unmatched voice leaves the index at 0, so the first entry is selected.
    ''' </summary>
    Private Sub FillListBox(ByVal lb As Windows.Forms.ListBox, ByVal selected_voice As Audio.clsSpeaker.Voice, ByVal fallback As Audio.clsSpeaker.Voice)
        If selected_voice Is Nothing Then
            selected_voice = fallback
        End If
        Dim index As Integer = 0

        lb.Items.Clear()
        For Each V As Audio.clsSpeaker.Voice In Audio.clsSpeaker.common.AllVoices
            If V.IsLicensed Then
                lb.Items.Add(V)
                If V Is selected_voice Then
                    index = lb.Items.Count - 1
                End If
            End If
        Next
        ' On an empty list, setting index 0 throws, and the error is ignored, so the box is left
        ' with no selection.
        Try
            lb.SelectedIndex = index
        Catch ex As Exception
            'Shit... Sorry
        End Try

    End Sub

    ''' <summary>
    ''' For the six boxes, template text before and after "_CONTENT_" is spoken by the system
    ''' speaker, and the content is spoken in the highlighted voice. For example, "Voice _CONTENT_
    ''' set" speaks "Voice " and " set" with the system speaker around the content. Without the
    ''' marker, the whole template follows the content. Both strings are handed back empty through
    ''' ByRef.
    ''' </summary>
    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef template As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        If C.C Is LB_Neutral OrElse C.C Is LB_Arabic OrElse C.C Is LB_Greek OrElse C.C Is LB_Hebrew OrElse C.C Is LB_Russian OrElse C.C Is LB_Western Then
                Dim Voice As Audio.clsSpeaker.Voice = CType(C.C, Windows.Forms.ListBox).SelectedItem
                Audio.SpeakerTemp.SetSingleVoice(Voice)
                Dim p As Integer = template.IndexOf("_CONTENT_")
                Dim PreContent, PostContent As String
                If p >= 0 Then
                    PreContent = template.Substring(0, p)
                    PostContent = template.Substring(p + "_CONTENT_".Length)
                Else
                    PreContent = ""
                    PostContent = template
                End If

                If PreContent.Trim <> "" Then Audio.SpeakerSystem.speak(PreContent, Nothing, False)
                Audio.SpeakerTemp.speak(content, Nothing, False)
                If PostContent.Trim <> "" Then Audio.SpeakerSystem.speak(PostContent, Nothing, False)
                template = ""
                content = ""
        End If
    End Sub

End Class

''' <summary>
''' Lists the last texts spoken by the system and the reading voice, newest first, and speaks the
''' newest one on request. The texts come from each speaker's LastMessages (ten per speaker).
''' </summary>
Friend Class MessageList

    Private WithEvents FormReader As FormReader

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_OK)
        End With
    End Sub

    ''' <summary>
    ''' Both speakers' messages in one list; clsLastMessage sorts the newest first.
    ''' </summary>
    Friend Shared Function GetMessages() As ArrayList
        Dim all As New ArrayList
        For Each spk As Audio.clsSpeaker In New Audio.clsSpeaker() {Audio.SpeakerSystem, Audio.SpeakerContent}
            If spk IsNot Nothing Then all.AddRange(spk.LastMessages.ToArray)
        Next
        all.Sort()
        Return all
    End Function

    ''' <summary>
    ''' Speaks the newest message again with the speaker that spoke it, without storing it as a
    ''' new message.
    ''' </summary>
    Friend Sub SpeakLastMessage()
        Dim all As ArrayList = GetMessages()
        If all.Count = 0 Then Exit Sub
        Dim msg As Audio.clsSpeaker.clsLastMessage = CType(all(0), Audio.clsSpeaker.clsLastMessage)
        msg.speaker.DontRememberMessage = True
        Try
            msg.speaker.speak(msg.txt)
        Finally
            msg.speaker.DontRememberMessage = False
        End Try
    End Sub

    ''' <summary>
    ''' The list is a snapshot taken when the form opens.
    ''' </summary>
    Friend Overloads Sub Show()
        LB_Messages.Items.Clear()
        For Each m As Audio.clsSpeaker.clsLastMessage In GetMessages()
            LB_Messages.Items.Add(m)
        Next
        MyBase.Show()
        If LB_Messages.Items.Count > 0 Then LB_Messages.SelectedIndex = 0
        FormReader.SetInitialFocus(LB_Messages)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
    End Sub

End Class

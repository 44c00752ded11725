' Dialog that edits the master and MP3 volume of Audio.Mixer. One shared instance is created by
' Show on first use and is set up again on each opening. Up and down device keys on either text
' box change the mixer value at once and announce it. OK checks and applies the entered values and
' saves them, while Cancel restores the volumes that were recorded when the dialog opened.
Partial Friend Class Mixer

    ''' <summary>
    ''' Reused by every Show call, so the fields of this form keep their values between openings.
    ''' </summary>
    Private Shared MyInstance As Mixer = Nothing
    ''' <summary>
    ''' Recorded on each opening because key presses change the mixer immediately, and Cancel needs
    ''' these values to undo that.
    ''' </summary>
    Private OldMasterVolume As Integer
    Private OldMP3Volume As Integer
#Region " FormReader support"
    Private WithEvents FormReader As FormReader

#End Region

    ''' <summary>
    ''' Runs after InitializeComponent so that BT_OK and BT_Cancel already exist when they are
    ''' registered.
    ''' </summary>
    Private Sub MyNew()
        Me.FormReader = New FormReader(Me, True)
        Me.FormReader.LocalizeControls("MainMenu.xml", Nothing)

        Me.FormReader.SetDefaultButton(Me.BT_OK)
        Me.FormReader.SetCancelButton(Me.BT_Cancel)
    End Sub

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form Designer erforderlich.
        InitializeComponent()
        MyNew()
    End Sub

    Public Overloads Shared Sub Show()
        If MyInstance Is Nothing Then
            MyInstance = New Pronto.Mixer()
        End If

        MyInstance.init_and_show()
    End Sub

    Private Sub init_and_show()
        'reset display
        Me.OldMasterVolume = Audio.Mixer.MasterVolume
        Me.TB_MasterVolume.Text = Audio.Mixer.MasterVolume.ToString
        Me.OldMP3Volume = Audio.Mixer.MP3Volume
        Me.TB_MP3Volume.Text = Audio.Mixer.MP3Volume.ToString
        Me.TB_MasterVolume.Focus()
        MyBase.Show()
    End Sub

    ''' <summary>
    ''' The master text must parse as an integer from 0 to 100. For example, "120" parses but fails
    ''' the range check, and "abc" fails to parse, which also resets the box to the current mixer
    ''' value.
    ''' </summary>
    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim NewMasterVolume As Integer = 0
        Dim MasterInputError As Boolean = False
        Try
            'read current Master-Volume
            NewMasterVolume = Convert.ToInt32(Me.TB_MasterVolume.Text)
        Catch ex As System.Exception
            MasterInputError = True
            Me.TB_MasterVolume.Text = Audio.Mixer.MasterVolume.ToString
        End Try
        If NewMasterVolume < 0 Or NewMasterVolume > 100 Then
            MasterInputError = True
        End If
        If MasterInputError Then
            Me.TB_MasterVolume.Focus()
            ' On error the dialog stays open, with the range limits filled into the message
            ' placeholders.
            Dim Msg As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            Msg = Msg.Replace("_MIN_", "0").Replace("_MAX_", "100")
            StandardDialogs.MsgBox.ShowMessage(Msg, StandardDialogs.MsgBox.enMessageType.error)
        Else
            'read current MP3-Volume
            Me.TB_Read(Me.TB_MP3Volume, Audio.Mixer.MP3Volume)
            'set both volume

            Audio.Mixer.MasterVolume = NewMasterVolume
            ' By this point the MP3 text has been read into the mixer, or left unchanged if it did
            ' not parse, and the checked master value has been applied.
            Audio.SaveSettings()
            Me.Hide()
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        'lauter/leiser nicht gespeichert
        Audio.Mixer.MasterVolume = Me.OldMasterVolume
        Audio.Mixer.MP3Volume = Me.OldMP3Volume
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Returns True only for the speaker up and down commands, after moving value by 10, so 50
    ''' becomes 40 on down. The callers pass a mixer property ByRef, so the new value is written
    ''' back to the mixer.
    ''' </summary>
    Private Function DoUpDown(ByVal ie As Keyboard.clsDeviceKeys, ByVal TB As Controls.TextBox, ByRef value As Integer) As Boolean
        Dim result As Boolean = True
        If ie.IsCommand(Keyboard.Commands.SpkSettingDown) Then
            value -= 10
        ElseIf ie.IsCommand(Keyboard.Commands.SpkSettingUp) Then
            value += 10
        Else
            result = False
        End If
        Return result
    End Function
    ''' <summary>
    ''' Selecting the text lets the next typing replace it.
    ''' </summary>
    Private Sub TB_update(ByVal TB As Controls.TextBox, ByVal value As Integer)
        TB.Text = value.ToString
        TB.SelectAll()
        Audio.SpeakerSystem.speak(TB.Text, Nothing, False)
        Me.FormReader.GotInfo()
    End Sub

    ''' <summary>
    ''' A non-integer text leaves value, and so the current setting, unchanged.
    ''' </summary>
    Private Sub TB_Read(ByVal TB As Controls.TextBox, ByRef value As Integer)
        Try
            value = Convert.ToInt32(TB.Text)
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Consumed is set only for the two volume boxes, and is left as passed in for any other
    ''' control.
    ''' </summary>
    Private Sub FormReader_ON_DeviceKey(ByVal c As FormReader.clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
        If c.C Is Me.TB_MasterVolume Then
            Consumed = Me.DoUpDown(ie, Me.TB_MasterVolume, Audio.Mixer.MasterVolume)
            If Consumed Then TB_update(Me.TB_MasterVolume, Audio.Mixer.MasterVolume)
        ElseIf c.C Is Me.TB_MP3Volume Then
            Consumed = Me.DoUpDown(ie, Me.TB_MP3Volume, Audio.Mixer.MP3Volume)
            If Consumed Then TB_update(Me.TB_MP3Volume, Audio.Mixer.MP3Volume)
        End If
    End Sub


End Class

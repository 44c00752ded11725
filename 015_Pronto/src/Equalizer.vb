''' <summary>
''' Lets the user adjust bass boost, treble boost and bass turbo, previewing each change on the
''' audio codec as it happens. Show stores the current settings before filling the controls. Device
''' keys on the text boxes and toggles of the check box write straight into the settings and reapply
''' the codec. OK validates and saves the settings. Cancel writes the stored values back and
''' reapplies them.
''' </summary>
Friend Class Equalizer
    Inherits System.Windows.Forms.Form

    Sub New()
        MyBase.New()

        InitializeComponent()

        MyNew()
    End Sub

    Private WithEvents FormReader As Pronto.FormReader
    ''' <summary>
    ''' Values captured in Show so Cancel can undo live previews made by keys and the check box.
    ''' </summary>
    Private OldBassBoost As Integer
    Private OldTrebleBoost As Integer
    Private OldBassTurboBoost As Boolean


    Private Sub MyNew()
        Me.FormReader = New Pronto.FormReader(Me, True)

        Me.FormReader.LocalizeControls("MainMenu.xml", Nothing) 'we just take the main menu resources here to avoid double phrases
        Me.FormReader.SetDefaultButton(Me.BT_OK)
        Me.FormReader.SetCancelButton(Me.BT_Cancel)
    End Sub

    ''' <summary>
    ''' Must be called, rather than the base Show, for the Cancel snapshot to be taken.
    ''' </summary>
    Overloads Sub Show()
        OldBassBoost = Audio.AudioSettings.BassBoost
        Me.TB_BassBoost.Text = Audio.AudioSettings.BassBoost.ToString

        OldTrebleBoost = Audio.AudioSettings.TrebleBoost
        Me.TB_TrebleBoost.Text = Audio.AudioSettings.TrebleBoost.ToString

        OldBassTurboBoost = Audio.AudioSettings.BassTurboBoost
        Me.CB_BassTurbo.Checked = Audio.AudioSettings.BassTurboBoost

        Me.FormReader.SetInitialFocus(Me.CB_BassTurbo)
        MyBase.Show()
    End Sub

    Private Sub CB_BassTurbo_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_BassTurbo.CheckedChanged
        ' Applies the toggle immediately as a preview. OK or Cancel later decides whether it is
        ' kept.
        Audio.AudioSettings.BassTurboBoost = Me.CB_BassTurbo.Checked
        Pronto.Audio.SetCodec_BassTreble()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim bb As Integer = 0, tb As Integer = 0
        Dim consumed As Boolean = False
        ' An unparsable box leaves its variable at the initial 0, so non-numeric text is accepted
        ' as 0.
        TB_Read(Me.TB_BassBoost, bb)
        TB_Read(Me.TB_TrebleBoost, tb)
        ' Bass is checked first, so when both are out of range only the bass box gets focus.
        If bb < -5 Or bb > 5 Then
            Me.TB_BassBoost.Focus()
            consumed = True
        ElseIf tb < -5 Or tb > 5 Then
            Me.TB_TrebleBoost.Focus()
            consumed = True
        End If

        If consumed Then
            Dim msg As String
            msg = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            ' The localized message carries placeholder tokens that are filled with the bounds
            ' here.
            msg = msg.Replace("_MIN_", "-5").Replace("_MAX_", "5")
            StandardDialogs.MsgBox.ShowMessage(msg, StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If

        Audio.AudioSettings.BassBoost = bb
        Audio.AudioSettings.TrebleBoost = tb
        Audio.AudioSettings.BassTurboBoost = Me.CB_BassTurbo.Checked
        Pronto.Audio.SetCodec_BassTreble()
        Pronto.Audio.SaveSettings()
        Me.Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        ' Restoring is needed because key presses and the check box already changed the live
        ' settings.
        Audio.AudioSettings.BassBoost = OldBassBoost
        Audio.AudioSettings.TrebleBoost = OldTrebleBoost
        Audio.AudioSettings.BassTurboBoost = OldBassTurboBoost
        Pronto.Audio.SetCodec_BassTreble()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Steps value by one for the listed down or up device keys. For example, "B4" turns 2 into 3.
    ''' Any other key returns False, so the caller leaves it unconsumed.
    ''' </summary>
    Private Function DoUpDown(ByVal DevKeyStr As String, ByVal TB As Pronto.Controls.TextBox, ByRef value As Integer) As Boolean
        Dim ret As Boolean = True
        Select Case DevKeyStr
            Case "B1", "B91", "B901", "W2", "D1" 'down
                value -= 1

            Case "B4", "B94", "B904", "W4", "D3" 'up
                value += 1

            Case Else
                ret = False
        End Select
        Return ret
    End Function

    Private Sub TB_update(ByVal TB As Pronto.Controls.TextBox, ByVal value As Integer)
        TB.Text = value.ToString
        TB.SelectAll()
        ' Speaks the new value so the change can be heard without seeing the screen.
        Audio.SpeakerSystem.speak(TB.Text, Nothing, False)

        FormReader.GotInfo()
    End Sub

    ''' <summary>
    ''' If conversion throws, the exception is swallowed and value keeps whatever the caller passed
    ''' in.
    ''' </summary>
    Private Sub TB_Read(ByVal TB As Pronto.Controls.TextBox, ByRef value As Integer)
        Try
            value = Convert.ToInt32(TB.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub FormReader_ON_DeviceKey(ByVal c As Pronto.FormReader.clsControl, ByVal ie As Pronto.Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
        Dim s As String = ie.DeviceKeyString
        If c.C Is Me.TB_BassBoost Then
            ' Passing the settings property ByRef makes Visual Basic write the changed value back
            ' after the call.
            Consumed = Me.DoUpDown(s, Me.TB_BassBoost, Audio.AudioSettings.BassBoost)
            If Consumed Then
                Audio.SetCodec_BassTreble()
                Me.TB_update(Me.TB_BassBoost, Audio.AudioSettings.BassBoost)
            End If
        ElseIf c.C Is Me.TB_TrebleBoost Then
            Consumed = Me.DoUpDown(s, Me.TB_TrebleBoost, Audio.AudioSettings.TrebleBoost)
            If Consumed Then
                Audio.SetCodec_BassTreble()
                Me.TB_update(Me.TB_TrebleBoost, Audio.AudioSettings.TrebleBoost)
            End If
        End If
    End Sub

End Class

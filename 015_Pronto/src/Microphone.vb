' A single-instance dialog that edits the internal microphone volume, the USB microphone volume
' and the internal microphone gain stored in ProntoLib.SoundChip. Show builds the form once and
' reuses it. Each call reloads the current values and enables either the internal or the USB
' controls, depending on whether the sound recorder reports USB microphone channels. OK writes all
' three settings back only when both volumes parse and lie within 0 to 100. Device up/down keys on
' a focused volume box step its value by 10 and speak the result.
Imports Pronto.StandardDialogs
Imports Pronto.Keyboard.Commands
Imports ProntoLib
Imports Pronto.Audio.SpeakerSystem


Public Class Microphone
    Inherits System.Windows.Forms.Form

    Private WithEvents FormReader As FormReader

    ''' <summary>
    ''' Shared so that Show reuses one form; OK and Cancel only hide it.
    ''' </summary>
    Private Shared MyInstance As Microphone = Nothing

    Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        ' Order matters: the selected index is cast to SoundChip.MICROPHONE_GAIN in BT_OK_Click
        ' and set from it in init_and_show, so item positions must match the enum values.
        With LB_MicGain.Items
            .Add("0 dB")
            .Add("20 dB")
            .Add("30 dB")
            .Add("40 dB")
        End With
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)

    End Sub

    Public Shared Sub Show()
        If MyInstance Is Nothing Then
            MyInstance = New Microphone
        End If
        MyInstance.init_and_show()
    End Sub

    Public Shared Sub init()
        ProntoLib.SoundChip.InternalMicrophoneInit(True)
    End Sub

    Private Sub init_and_show()
        Dim UsbIsAvailable As Boolean = (SoundRecorder.Instance.GetMicChannels("USB") > 0)
        With TB_MicVol
            ' Tag keeps the stored value, so invalid text can be restored in BT_OK_Click and
            ' DoUpDown has a starting value.
            .Tag = ProntoLib.SoundChip.MicrophoneVolume
            .Text = ProntoLib.SoundChip.MicrophoneVolume.ToString
        End With
        With TB_UsbVol
            .Tag = ProntoLib.SoundChip.USBMicrophoneVolume
            .Text = ProntoLib.SoundChip.USBMicrophoneVolume.ToString
        End With
        Try
            ' An out-of-range gain value is swallowed here and leaves the previous selection in
            ' place.
            LB_MicGain.SelectedIndex = CInt(ProntoLib.SoundChip.MicrophoneGain)
        Catch ex As Exception

        End Try
        TB_MicVol.Enabled = Not UsbIsAvailable
        LB_MicGain.Enabled = Not UsbIsAvailable
        TB_UsbVol.Enabled = UsbIsAvailable
        If UsbIsAvailable Then
            FormReader.SetInitialFocus(TB_UsbVol)
        Else
            FormReader.SetInitialFocus(TB_MicVol)
        End If
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' If both boxes are invalid, the USB check runs later and leaves 2, so focus goes to the
        ' USB box.
        Dim TB As Integer = 0 '0: all OK, 1: internal mic volume, 2: USB mic volume
        Dim IMG As ProntoLib.SoundChip.MICROPHONE_GAIN
        Dim MICVOL As Integer
        Dim USBVOL As Integer
        Try
            MICVOL = Convert.ToInt32(TB_MicVol.Text)
        Catch ex As Exception
            TB = 1
            TB_MicVol.Text = TB_MicVol.Tag.ToString
        End Try
        ' When parsing failed, MICVOL stays 0 and passes this check, but TB is already 1.
        If MICVOL < 0 Or MICVOL > 100 Then
            TB = 1
        End If
        Try
            USBVOL = Convert.ToInt32(TB_UsbVol.Text)
        Catch ex As Exception
            TB = 2
            TB_UsbVol.Text = TB_UsbVol.Tag.ToString
        End Try
        If USBVOL < 0 Or USBVOL > 100 Then
            TB = 2
        End If
        ' With no selection, IMG keeps the enum's zero value.
        If LB_MicGain.SelectedIndex >= 0 Then
            IMG = CType(LB_MicGain.SelectedIndex, SoundChip.MICROPHONE_GAIN)
        End If
        If TB = 0 Then
            ProntoLib.SoundChip.MicrophoneVolume = MICVOL
            ProntoLib.SoundChip.USBMicrophoneVolume = USBVOL
            ProntoLib.SoundChip.MicrophoneGain = IMG
            MyBase.Hide()
        Else
            If TB = 1 Then
                TB_MicVol.Focus()
            ElseIf TB = 2 Then
                TB_UsbVol.Focus()
            End If
            Dim s As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            s = s.Replace("_MIN_", "0").Replace("_MAX_", "100")
            MsgBox.ShowMessage(s, MsgBox.enMessageType.error)
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        MyBase.Hide()
    End Sub

#Region "Up/Down handling"
    ''' <summary>
    ''' Aligns the value to the step grid. With 37 and step 10, Rest is 7, so Down gives 30 and Up
    ''' gives 40. With 40, Down gives 30 and Up gives 50. The result is then clamped to min..max.
    ''' </summary>
    Private Function DoUpDown(ByVal ie As Keyboard.clsDeviceKeys, ByVal TB As Pronto.Controls.TextBox, Optional ByVal stp As Integer = 10, Optional ByVal min As Integer = 0, Optional ByVal max As Integer = 100) As Boolean
        ' Starts from the stored Tag value, but typed text that parses takes precedence.
        Dim ParamValue As Integer = CType(TB.Tag, Integer)
        TB_Read(TB, ParamValue)
        Dim Rest As Integer = ParamValue Mod stp
        If ie.IsCommand(Keyboard.Commands.SpkSettingDown) Then
            If Rest > 0 Then
                ParamValue -= Rest
            Else
                ParamValue -= stp
            End If
        ElseIf ie.IsCommand(Keyboard.Commands.SpkSettingUp) Then
            ParamValue -= Rest
            ParamValue += stp
        Else
            ' Keys other than the two speaker-setting commands return False, so they are not
            ' consumed.
            Return False
        End If
        If ParamValue < min Then ParamValue = min
        If ParamValue > max Then ParamValue = max
        TB.Text = ParamValue.ToString
        TB.SelectAll()
        Audio.SpeakerSystem.speak(TB.Text, Nothing, False)
        FormReader.GotInfo()
        Return True
    End Function

    ''' <summary>
    ''' Leaves value unchanged when the text is not an integer.
    ''' </summary>
    Private Sub TB_Read(ByVal TB As Pronto.Controls.TextBox, ByRef value As Integer)
        Try
            Dim i As Integer = Convert.ToInt32(TB.Text)
            value = i
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the two volume boxes are handled; for other controls, Consumed is left as the caller
    ''' passed it.
    ''' </summary>
    Private Sub FormReader_ON_DeviceKey(ByVal c As Pronto.FormReader.clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
        If c.C Is TB_MicVol Then
            Consumed = DoUpDown(ie, TB_MicVol, 10, 0, 100)
        ElseIf c.C Is TB_UsbVol Then
            Consumed = DoUpDown(ie, TB_UsbVol, 10, 0, 100)
        End If
    End Sub
#End Region 'Up/Down handling

End Class

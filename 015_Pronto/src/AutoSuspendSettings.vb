Partial Friend Class AutoSuspendSettings

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MyNew()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private WithEvents FormReader As FormReader

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    Friend Overloads Sub Show()
        ' update the dialog
        MyBase.Show()
        ' The values are read from Power.PowerSettings on every Show, so a cancelled edit does not
        ' carry over.
        CB_EnableAutoSuspend.Checked = Power.PowerSettings.AutoPowerOffEnabled
        TB_AutoSuspend.Text = Power.PowerSettings.AutoPowerOffMinutes.ToString
        CB_BeepBeforeSuspend.Checked = Power.PowerSettings.AutoPowerOffBeep

        ' Setting Checked raises CheckStateChanged only when the state changes, so the enables are
        ' updated here as well.
        UpdateControlEnables()
        FormReader.SetInitialFocus(CB_EnableAutoSuspend)
    End Sub

    Private Sub UpdateControlEnables()
        ' the rest of the controls are dependend on the active state
        TB_AutoSuspend.Enabled = CB_EnableAutoSuspend.Checked
        CB_BeepBeforeSuspend.Enabled = CB_EnableAutoSuspend.Checked
    End Sub

    Private Sub CB_EnableAutoSuspend_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles CB_EnableAutoSuspend.CheckStateChanged
        UpdateControlEnables()
    End Sub

    ''' <summary>
    ''' Accepts 1 to 1000 minutes inclusive; anything else shows a message, keeps the dialog open
    ''' and saves nothing.
    ''' </summary>
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' get the minute value
        Dim MinMinuteValue As Integer = 1
        Dim MaxMinuteValue As Integer = 1000
        Dim Newvalue As Integer = 0
        Dim CanceledByUser As Boolean = False

        CanceledByUser = False

        Try
            ' If the parse fails, Newvalue stays 0, which is below the minimum, so the range test
            ' rejects it too.
            Newvalue = System.Convert.ToInt32(TB_AutoSuspend.Text)
        Catch ex As Exception
            CanceledByUser = True
            ' the input was incorrect, restore the original value
            TB_AutoSuspend.Text = Power.PowerSettings.AutoPowerOffMinutes.ToString

        End Try

        ' value outside the valid range
        ' not necessary if an exception occured
        If Newvalue < MinMinuteValue Or Newvalue > MaxMinuteValue Then
            ' The minutes are checked even when automatic sleep is unchecked, so an invalid value
            ' also blocks saving both check boxes.
            CanceledByUser = True
        End If

        If CanceledByUser Then
            ' display a message if the input was cancelled
            TB_AutoSuspend.Focus()
            Dim strMsg As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            ' With the range above, "_MIN_" becomes "1" and "_MAX_" becomes "1000".
            strMsg = strMsg.Replace("_MIN_", MinMinuteValue.ToString).Replace("_MAX_", MaxMinuteValue.ToString)
            StandardDialogs.MsgBox.ShowMessage(strMsg, StandardDialogs.MsgBox.enMessageType.error)
        Else
            'save the setting
            With New Power.PowerSettings
                .AutoPowerOffEnabled = CB_EnableAutoSuspend.Checked
                .AutoPowerOffMinutes = Newvalue
                .AutoPowerOffBeep = CB_BeepBeforeSuspend.Checked
            End With
            Power.SaveSettings()
            ' reset the counter
            AutoPowerOff.ResetCounter()
            Hide()
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class

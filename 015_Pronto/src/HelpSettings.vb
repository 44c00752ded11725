Imports Pronto.StandardDialogs

''' <summary>
''' Settings of the automatic help: whether it is on, how long it waits before it speaks, and how
''' far its pitch differs from the voice's pitch. FormReader and Audio read the shared values.
''' </summary>
Friend Class HelpSettings

    ''' <summary>
    ''' The values are shared, so they hold their defaults before the form exists. An instance is
    ''' only used to read and write them in Pronto.xml (section AutomaticHelpSettings).
    ''' </summary>
    Friend Class AutomaticHelpSettings
        Public Shared Enabled As Boolean = True
        Public Shared DelayTime As Integer = 2000
        Public Shared PitchShift As Integer = -10
    End Class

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
            .SetCancelButton(BT_Cancel)
        End With
        Pronto.FormReader.ReadUserData(New AutomaticHelpSettings, "Pronto.xml", "")
    End Sub

    ''' <summary>
    ''' The controls are refilled on every Show, so edits left after Cancel are dropped.
    ''' </summary>
    Friend Overloads Sub Show()
        MyBase.Show()
        CB_Enabled.Checked = AutomaticHelpSettings.Enabled
        TB_DelayTime.Text = AutomaticHelpSettings.DelayTime.ToString
        TB_PitchShift.Text = AutomaticHelpSettings.PitchShift.ToString
        UpdateControlsVisibility()
        FormReader.SetInitialFocus(CB_Enabled)
    End Sub

    ''' <summary>
    ''' Checks both numbers before anything is stored; a value outside its range keeps the dialog
    ''' open with the focus on that field.
    ''' </summary>
    Private Function ReadControls() As Boolean
        Dim delay, shift As Integer
        If Not ReadNumber(TB_DelayTime, 0, 10000, delay) Then Return False
        If Not ReadNumber(TB_PitchShift, -50, 50, shift) Then Return False
        AutomaticHelpSettings.Enabled = CB_Enabled.Checked
        AutomaticHelpSettings.DelayTime = delay
        AutomaticHelpSettings.PitchShift = shift
        Return True
    End Function

    Private Function ReadNumber(ByVal tb As Pronto.Controls.TextBox, ByVal min As Integer, ByVal max As Integer, ByRef value As Integer) As Boolean
        If Integer.TryParse(tb.Text.Trim, value) AndAlso value >= min AndAlso value <= max Then Return True
        tb.Focus()
        MsgBox.ShowMessage(Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_.Replace("_MIN_", min.ToString).Replace("_MAX_", max.ToString), MsgBox.enMessageType.error)
        Return False
    End Function

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        If Not ReadControls() Then Exit Sub
        Pronto.FormReader.WriteUserData(New AutomaticHelpSettings, "Pronto.xml", "")
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

    Private Sub CB_Enabled_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_Enabled.CheckedChanged
        UpdateControlsVisibility()
    End Sub

    Private Sub UpdateControlsVisibility()
        TB_DelayTime.Enabled = CB_Enabled.Checked
        TB_PitchShift.Enabled = CB_Enabled.Checked
    End Sub

End Class

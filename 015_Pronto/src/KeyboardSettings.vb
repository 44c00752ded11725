' Provides a keyboard settings form that copies the shared `Keyboard.settings` values and the
' library's auto-repeat values into its controls each time it is shown, then validates and writes
' them back when OK is pressed. `MyNew` localizes the form and fills the list boxes once at
' construction. `Show` calls `FillControls`, and the OK handler calls `ReadControls` before saving
' the settings and hiding the form. `SetVisibility` keeps the dependent text boxes and the
' one-hand button enabled only while their check boxes are checked.
Imports ProntoLib
Imports ProntoLib.Strings
Imports Pronto.FormReader
Imports Pronto.Controls

Friend Class KeyboardSettings

#Region "strings"
    ''' <summary>
    ''' Holds comma-separated defaults that `LocalizeStrings` may overwrite. The position of each
    ''' word becomes a list index that is stored directly as the echo setting, so the word order
    ''' must match the stored integers, e.g. index 0 is "off".
    ''' </summary>
    Private Class KeyboardSettings_Strings
        Public KeyboardEcho As String = "off,word,character,character or word"
        Public DeleteEcho As String = "deleted character or word,next deleted character or word, actual character or word"
    End Class
#End Region

    Dim str As KeyboardSettings_Strings
    ''' <summary>
    ''' Created once in `MyNew` and reused by every click of the one-hand settings button.
    ''' </summary>
    Dim frmKbdOneHand As KeyboardOneHand

    Sub New()
        MyBase.New()
        'Dieser Aufruf ist für Windows Form-Designer erforderlich.
        InitializeComponent()
        MyNew()
    End Sub

#Region "modul globals"

    Private WithEvents FormReader As FormReader
#End Region

#Region "init"
    ''' <summary>
    ''' Localization runs before the lists are bound, so the echo lists are built from the
    ''' translated strings and not the defaults.
    ''' </summary>
    Private Sub MyNew()
        '-> Stringzuweisungen
        str = New KeyboardSettings_Strings
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.LocalizeStrings(str, "MainMenu.xml", "")

        FormReader.SetDefaultButton(Me.BT_OK)
        FormReader.SetCancelButton(Me.BT_Cancel)

        '-> initialize element-lists
        LB_KeyboardEcho.DataSource = Strings.ConvertToWordList(str.KeyboardEcho)
        LB_DeleteEcho.DataSource = Strings.ConvertToWordList(str.DeleteEcho)
        LB_KeyboardLayout.Items.Clear()
        ' Layout objects themselves are added, so `FillControls` and `ReadControls` can read their
        ' `Name` back from the selected item.
        For Each lyt As KeyboardLayout In ProntoLib.Keyboard.Layouts
            LB_KeyboardLayout.Items.Add(lyt)
        Next

        frmKbdOneHand = New KeyboardOneHand

        ' This is the initial state from configuration. `SetVisibility` later also requires the
        ' check box to be checked before enabling the button.
        CB_OneHand.Enabled = Config.OneHandMode_Enable
        BT_OneHandSettings.Enabled = Config.OneHandMode_Enable
    End Sub
#End Region

#Region "show"
    ''' <summary>
    ''' The form is refilled on every show, so edits that were cancelled are replaced by the stored
    ''' values.
    ''' </summary>
    Public Shadows Sub Show()
        MyBase.Show()
        FillControls()

        '-> starting control
        If Config.DeviceHasQwertKeyboard() Then
            CB_UseQwertInBrlmode.Enabled = True
            FormReader.SetInitialFocus(CB_UseQwertInBrlmode)
        Else
            CB_UseQwertInBrlmode.Enabled = False
            FormReader.SetInitialFocus(CB_B7_IsBackspace)
        End If

    End Sub
#End Region

#Region "event control"
    Private Sub CB_Autorepeat_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_Autorepeat.CheckedChanged
        SetVisibility()
    End Sub

    Private Sub CB_OneHand_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_OneHand.CheckedChanged
        SetVisibility()
    End Sub

    Private Sub CB_Autoscroll_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_Autoscroll.CheckedChanged
        SetVisibility()
    End Sub

    Private Sub BT_OneHandSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OneHandSettings.Click
        frmKbdOneHand.Show()
    End Sub

    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' On a validation failure `ReadControls` has already focused the bad box and shown a
        ' message. The form stays open and nothing is saved.
        If ReadControls() Then
            Pronto.FormReader.WriteUserData(Keyboard.settings, "Pronto.xml", "")
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Hides without reading the controls, which discards the edits. The next `Show` reloads the
    ''' stored values.
    ''' </summary>
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub
#End Region

#Region "fill"
    Private Sub FillControls()
        '-> fundamental
        CB_UseQwertInBrlmode.Checked = Keyboard.QwertKbd_inBrlMode
        CB_B7_IsBackspace.Checked = Keyboard.settings.B7_IsBackspace
        CB_B8_IsCarriageReturn.Checked = Keyboard.settings.B8_IsCarriageReturn
        CB_SpeedInput.Checked = Keyboard.settings.SpeedInput
        CB_OneHand.Checked = Keyboard.settings.OneHandMode
        CB_CapsLockBeep.Checked = Keyboard.settings.CapsLockBeep
        LB_KeyboardEcho.SelectedIndex = Keyboard.settings.KeyboardEcho
        LB_DeleteEcho.SelectedIndex = Keyboard.settings.DeleteEcho
        CB_Autorepeat.Checked = Keyboard.settings.AutoRepeat
        ' The auto-repeat boxes show the library's live values, not the stored settings.
        TB_AutoRepeatInitialDelay.Text = ProntoLib.Keyboard.AutorepeatInitialDelay.ToString()
        TB_AutoRepeatRate.Text = ProntoLib.Keyboard.AutorepeatRate.ToString()

        CB_Autoscroll.Checked = Keyboard.settings.Autoscroll
        TB_AutoScrollInterval.Text = Keyboard.settings.AutoscrollInterval.ToString

        '-> keyboard-layout
        Try
            ' Matching ignores case. If no name matches, the selection stays as it was. Any
            ' exception, such as a `Nothing` stored name, ends the search silently.
            For Each lyt As KeyboardLayout In LB_KeyboardLayout.Items
                ' match found ?
                If lyt.Name.ToLower = Keyboard.settings.Layout.ToLower Then
                    LB_KeyboardLayout.SelectedItem = lyt
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        ' Setting Checked to its current value raises no CheckedChanged, so the enabled states
        ' are set here explicitly.
        SetVisibility()
    End Sub
#End Region

#Region "read"
    ''' <summary>
    ''' Validates the three numeric boxes in order, and nothing is written until all three pass. For
    ''' each box, text that cannot be converted (for example "" or "abc") is replaced by the stored
    ''' value and counts as a failure. The same happens for a number out of range, such as a delay
    ''' of 200 when the range is 250 to 1000. A failure focuses that box, shows the range message
    ''' and returns False.
    ''' </summary>
    Private Function ReadControls() As Boolean
        Dim InitialDelay As Integer
        Dim failure As Boolean = False
        Try
            InitialDelay = Convert.ToInt32(TB_AutoRepeatInitialDelay.Text)
        Catch ex As Exception
            failure = True
            TB_AutoRepeatInitialDelay.Text = Keyboard.settings.AutoRepeatDelay.ToString
        End Try
        ' If the conversion threw, `InitialDelay` is still 0, so this range check fails as well.
        If InitialDelay < 250 Or InitialDelay > 1000 Then
            failure = True
        End If
        If failure Then
            TB_AutoRepeatInitialDelay.Focus()
            Dim str As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            str = str.Replace("_MIN_", "250").Replace("_MAX_", "1000")
            Pronto.StandardDialogs.MsgBox.ShowMessage(str, Pronto.StandardDialogs.MsgBox.enMessageType.error)
            Return False
        End If

        Dim RepeatRate As Integer
        Try
            RepeatRate = Convert.ToInt32(TB_AutoRepeatRate.Text)
        Catch ex As Exception
            failure = True
            TB_AutoRepeatRate.Text = Keyboard.settings.AutoRepeatRate.ToString
        End Try
        ' The accepted repeat rate is 2 to 4 inclusive. For example, 3 passes and 5 fails.
        If RepeatRate < 2 Or RepeatRate > 4 Then
            failure = True
        End If
        If failure Then
            TB_AutoRepeatRate.Focus()
            Dim str As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            str = str.Replace("_MIN_", "2").Replace("_MAX_", "4")
            Pronto.StandardDialogs.MsgBox.ShowMessage(str, Pronto.StandardDialogs.MsgBox.enMessageType.error)
            Return False
        End If

        Dim interval As Integer
        Try
            interval = Convert.ToInt32(TB_AutoScrollInterval.Text)
        Catch ex As Exception
            failure = True
            TB_AutoScrollInterval.Text = Keyboard.settings.AutoscrollInterval.ToString
        End Try
        If interval < 500 Or interval > 10000 Then
            failure = True
        End If
        If failure Then
            TB_AutoScrollInterval.Focus()
            Dim str As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            str = str.Replace("_MIN_", "500").Replace("_MAX_", "10000")
            Pronto.StandardDialogs.MsgBox.ShowMessage(str, Pronto.StandardDialogs.MsgBox.enMessageType.error)
            Return False
        End If

        '-> fundamental
        Keyboard.QwertKbd_inBrlMode = CB_UseQwertInBrlmode.Checked
        Keyboard.settings.B7_IsBackspace = CB_B7_IsBackspace.Checked
        Keyboard.settings.B8_IsCarriageReturn = CB_B8_IsCarriageReturn.Checked
        Keyboard.settings.SpeedInput = CB_SpeedInput.Checked
        Keyboard.settings.OneHandMode = CB_OneHand.Checked
        Keyboard.settings.CapsLockBeep = CB_CapsLockBeep.Checked
        ' An index of -1 means no selection, and the stored echo value is then left unchanged.
        If LB_KeyboardEcho.SelectedIndex >= 0 Then
            Keyboard.settings.KeyboardEcho = LB_KeyboardEcho.SelectedIndex
        End If
        If LB_DeleteEcho.SelectedIndex >= 0 Then
            Keyboard.settings.DeleteEcho = LB_DeleteEcho.SelectedIndex
        End If
        Keyboard.settings.AutoRepeat = CB_Autorepeat.Checked
        ' Each value is applied to the library first and then stored. An exception stops the
        ' remaining assignments, so for example a rejected delay also leaves the repeat rate
        ' unchanged.
        Try
            ProntoLib.Keyboard.AutorepeatInitialDelay = InitialDelay
            Keyboard.settings.AutoRepeatDelay = InitialDelay
            ProntoLib.Keyboard.AutorepeatRate = RepeatRate
            Keyboard.settings.AutoRepeatRate = RepeatRate
        Catch ex As Exception
        End Try

        Keyboard.settings.Autoscroll = CB_Autoscroll.Checked
        Keyboard.settings.AutoscrollInterval = interval

        '-> keyboard-layout
        If LB_KeyboardLayout.SelectedIndex >= 0 Then
            Keyboard.settings.Layout = DirectCast(LB_KeyboardLayout.SelectedItem, KeyboardLayout).Name
            Keyboard.SetKeyboardLayout(Keyboard.settings.Layout)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Called from each check box handler and at the end of `FillControls`, so the enabled states
    ''' always follow the current check boxes.
    ''' </summary>
    Private Sub SetVisibility()
        ' vor Pie: nur, wenn Autorepeat:
        Dim autorepeat As Boolean = CB_Autorepeat.Checked
        TB_AutoRepeatInitialDelay.Enabled = autorepeat
        TB_AutoRepeatRate.Enabled = autorepeat
        BT_OneHandSettings.Enabled = CB_OneHand.Checked AndAlso Config.OneHandMode_Enable
        TB_AutoScrollInterval.Enabled = CB_Autoscroll.Checked
    End Sub
#End Region

End Class

''' <summary>
''' Shows a settings dialog for braille presentation: left and right margins, cursor tracking mode
''' and whole words on messages. MyNew localizes the controls and the shared strings object from
''' MainMenu.xml. Show copies the current Braille.BrailleSettings values into the controls and
''' enables either the tracking list or the jumping checkbox, depending on Config.UI_Style.
''' BT_OK_Click checks that both margins are in the range 0 to 100, then writes all values back,
''' calls Braille.SaveUserData and hides the form. Cancel only hides the form, so no setting is
''' changed.
''' </summary>
Friend Class BraillePresentation
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Shared by all instances and replaced with a fresh object each time a dialog runs MyNew, so
    ''' the last constructed dialog decides the texts.
    ''' </summary>
    Friend Shared strings As BraillePresentation_Strings
    Friend Class BraillePresentation_Strings
        Public TrackingModeJump As String
        Public TrackingModeDrag As String
        Public MsgLeftMarginOutOfRange As String
        Public MsgRightMarginOutOfRange As String
        Sub New()
            TrackingModeJump = "Jump"
            TrackingModeDrag = "Drag"
            ' The _VALUE_ token is replaced by the rejected number in BT_OK_Click, so a localized
            ' text must keep it.
            MsgLeftMarginOutOfRange = "Left margin must be in the range 0 to 100. Currently set to _VALUE_."
            MsgRightMarginOutOfRange = "Right margin must be in the range 0 to 100. Currently set to _VALUE_."
        End Sub
    End Class

    Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub
    ' FormReader-Klasse
    Private WithEvents FormReader As FormReader
    Private Sub MyNew()
        strings = New BraillePresentation_Strings
        Me.FormReader = New FormReader(Me, True)
        With Me.FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .LocalizeStrings(strings, "MainMenu.xml", "")
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub
    ' Shows Dialog
    Friend Overloads Sub Show()
        MyBase.Show()
        ' The same style test in BT_OK_Click decides which of the two controls supplies
        ' JumpingMode, so only the enabled one is read back.
        If Config.UI_Style = Config.enUI_Style.conversational Then
            CB_Jumping.Enabled = False
            LB_CursorTrack.Enabled = True
        Else
            CB_Jumping.Enabled = True
            LB_CursorTrack.Enabled = False
        End If
        TB_LeftMargin.Text = Braille.BrailleSettings.LeftMargin.ToString
        TB_RightMargin.Text = Braille.BrailleSettings.RightMargin.ToString
        CB_Jumping.Checked = Braille.BrailleSettings.JumpingMode
        CB_WholeWordsOnMessages.Checked = Braille.BrailleSettings.WholeWordsOnMessages
        LB_CursorTrack.Items.Clear()
        ' Jump is added first, so index 0 means JumpingMode True and index 1 means Drag, as
        ' selected below.
        LB_CursorTrack.Items.Add(strings.TrackingModeJump)
        LB_CursorTrack.Items.Add(strings.TrackingModeDrag)
        If Braille.BrailleSettings.JumpingMode Then
            LB_CursorTrack.SelectedIndex = 0
        Else
            LB_CursorTrack.SelectedIndex = 1
        End If
        FormReader.SetInitialFocus(TB_LeftMargin)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim lm As Integer
        Dim rm As Integer
        ' Each margin is checked before the next one is parsed. On the first bad value the
        ' matching box gets focus, an error is shown and the sub exits with no setting changed.
        ' For example, "150" gives "…Currently set to 150."
        lm = Pronto.Strings.read_int(TB_LeftMargin.Text)
        If lm < 0 OrElse lm > 100 Then
            TB_LeftMargin.Focus()
            Pronto.StandardDialogs.MsgBox.ShowMessage(strings.MsgLeftMarginOutOfRange.Replace("_VALUE_", lm.ToString), Pronto.StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If
        rm = Pronto.Strings.read_int(TB_RightMargin.Text)
        If rm < 0 OrElse rm > 100 Then
            TB_RightMargin.Focus()
            Pronto.StandardDialogs.MsgBox.ShowMessage(strings.MsgRightMarginOutOfRange.Replace("_VALUE_", rm.ToString), Pronto.StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If
        ' These are reached only when both margins have passed the 0 to 100 check.
        Braille.BrailleSettings.LeftMargin = lm
        Braille.BrailleSettings.RightMargin = rm
        If Config.UI_Style = Config.enUI_Style.conversational Then
            ' The mode is chosen by comparing the displayed text with the localized Jump string,
            ' not by index.
            If LB_CursorTrack.SelectedItem.ToString = strings.TrackingModeJump Then
                Braille.BrailleSettings.JumpingMode = True
            Else
                Braille.BrailleSettings.JumpingMode = False
            End If
        Else
            Braille.BrailleSettings.JumpingMode = CB_Jumping.Checked
        End If
        Braille.BrailleSettings.WholeWordsOnMessages = CB_WholeWordsOnMessages.Checked
        Braille.SaveUserData()
        Me.Hide()
    End Sub
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub
End Class

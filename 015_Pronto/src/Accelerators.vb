' Options dialog for how accelerators are announced: whether they are spoken, how braille shows
' them (hide, show or highlight, stored as the list index), and the prefix and postfix symbols. A
' shared settings object is created with defaults and filled from user data when the form is
' built. Show copies it into the controls, and OK copies the controls back and writes the data
' out. Cancel only hides the form, so any edits are dropped.
Partial Friend Class Accelerators

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MyNew()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private WithEvents FormReader As FormReader

    Friend Class Accelerators_Settings
        Public SpeakAccelerator As Boolean = True
        Public ShowAccelerator As Integer = 1
        Public Prefix As String = Strings.General.Brl_AccelPrefix
        Public Postfix As String = Strings.General.Brl_AccelPostfix
    End Class
    ''' <summary>
    ''' Shared so other code can read the current values; each new instance of the dialog replaces
    ''' it with defaults and reloads the stored data.
    ''' </summary>
    Friend Shared settings As Accelerators_Settings

    Private Sub MyNew()
        ' Must exist before ReadUserData fills it at the end of this method.
        settings = New Accelerators_Settings

        LB_BrlAccel.Items.Add("hide")
        LB_BrlAccel.Items.Add("show")
        LB_BrlAccel.Items.Add("highlight")

        ' only allow symbols to be entered
        TB_Prefix.ParserControlData = ParserControl.AllSymbols
        TB_Postfix.ParserControlData = ParserControl.AllSymbols

        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With

        Pronto.FormReader.ReadUserData(settings, "Pronto.xml", "")
    End Sub

    Friend Overloads Sub Show()
        'update the controls
        MyBase.Show()
        CB_SpAccel.Checked = settings.SpeakAccelerator
        ' The index follows the order of the items added in MyNew: 0 hide, 1 show, 2 highlight.
        LB_BrlAccel.SelectedIndex = settings.ShowAccelerator
        TB_Prefix.Text = settings.Prefix
        TB_Postfix.Text = settings.Postfix
        UpdateControlsVisibility()

        FormReader.SetInitialFocus(CB_SpAccel)
    End Sub
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles BT_OK.Click
        With settings
            .SpeakAccelerator = CB_SpAccel.Checked
            .ShowAccelerator = LB_BrlAccel.SelectedIndex
            .Prefix = TB_Prefix.Text
            .Postfix = TB_Postfix.Text
        End With
        Pronto.FormReader.WriteUserData(settings, "Pronto.xml", "")
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles BT_Cancel.Click
        Hide()
    End Sub

    Private Sub LB_BrlAccel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles LB_BrlAccel.SelectedIndexChanged
        ' Only user changes act here; setting the index in code while the list is unfocused is
        ' skipped, and Show then calls UpdateControlsVisibility itself.
        If LB_BrlAccel.Focused Then
            UpdateControlsVisibility()
        End If
    End Sub

    Private Sub UpdateControlsVisibility()
        ' Index 1 is "show"; for example, "highlight" (2) disables both text boxes.
        Dim b As Boolean = (LB_BrlAccel.SelectedIndex = 1)
        TB_Prefix.Enabled = b
        TB_Postfix.Enabled = b
    End Sub

End Class

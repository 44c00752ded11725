''' <summary>
''' Chooses which kinds of shortcut the menu items announce: device keys, braille keys, display
''' keys and qwerty keys. FormReader's clsLocData reads the shared values for braille, speech and
''' help texts.
''' </summary>
Friend Class MenuPresentation

    ''' <summary>
    ''' Shared, so FormReader can use the defaults before the form exists. An instance is only used
    ''' to read and write them in Pronto.xml (section MenuPresentation_Settings).
    ''' </summary>
    Friend Class MenuPresentation_Settings
        Public Shared ShowScDevice As Boolean = True
        Public Shared ShowScBraille As Boolean = True
        Public Shared ShowScDisp As Boolean = False
        Public Shared ShowScQwert As Boolean = False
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
        Pronto.FormReader.ReadUserData(New MenuPresentation_Settings, "Pronto.xml", "")
    End Sub

    Friend Overloads Sub Show()
        MyBase.Show()
        CB_ShowScDevice.Checked = MenuPresentation_Settings.ShowScDevice
        CB_ShowScBraille.Checked = MenuPresentation_Settings.ShowScBraille
        CB_ShowScDisp.Checked = MenuPresentation_Settings.ShowScDisp
        CB_ShowScQwert.Checked = MenuPresentation_Settings.ShowScQwert
        FormReader.SetInitialFocus(CB_ShowScDevice)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        MenuPresentation_Settings.ShowScDevice = CB_ShowScDevice.Checked
        MenuPresentation_Settings.ShowScBraille = CB_ShowScBraille.Checked
        MenuPresentation_Settings.ShowScDisp = CB_ShowScDisp.Checked
        MenuPresentation_Settings.ShowScQwert = CB_ShowScQwert.Checked
        Pronto.FormReader.WriteUserData(New MenuPresentation_Settings, "Pronto.xml", "")
        ' The menu texts carry the shortcuts, so they are built again.
        Pronto.FormReader.UpdateMenuShortcuts()
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

End Class

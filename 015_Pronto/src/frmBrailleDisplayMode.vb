' A settings form that lists paired Bluetooth devices alongside a device-emulation choice, with
' its controls localized and default and cancel buttons set through FormReader. Show reloads the
' paired-device list and disables the HID-simulate box. Each activation rebinds the existing list
' and keeps the selection when it is still in range. The key-sim button opens a single, reused
' BDMkeySim window on the bound list and the selected index. OK and Cancel both just hide the
' form.
Partial Public Class frmBrailleDisplayMode
#Region "variables"
    Private WithEvents FormReader As FormReader
    Private frmBDMkeySim As BDMkeySim
#End Region
#Region "constructor"
    Public Sub New()
        MyBase.new()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        LB_DeviceEmulation.Items.Add("VarioUltra")
        LB_DeviceEmulation.Items.Add("VarioConnect")
        LB_DeviceEmulation.Items.Add("Pronto")
        ' FormReader must exist before Show, which calls SetInitialFocus on it.
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls(BrailleDisplayMode.XmlFile, Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub
#End Region
#Region "Me.Show"


    Friend Shadows Sub Show()
        MyBase.Show()
        ' Passing True reads the paired devices anew and resets the selection to index 0.
        UpdateDeviceList(True)
        TB_HIDsimulate.Enabled = False
        FormReader.SetInitialFocus(LB_PairedDevices)

    End Sub
#End Region
#Region "Update"

    Private Sub frmBrailleDisplayMode_Activated( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles Me.Activated

        ' Passing False reuses the bound list and keeps the current selection.
        UpdateDeviceList(False)

    End Sub

    Private Sub UpdateDeviceList(ByVal refill As Boolean)
        Dim i As Integer = LB_PairedDevices.SelectedIndex
        ' With no selection (index -1) this falls back to 0. On activation, a selection of 3 stays
        ' 3.
        If refill OrElse i < 0 Then i = 0
        Dim LB As Pronto.Controls.ListBox
        LB = LB_PairedDevices
        With LB
            .BeginUpdate()
            Dim l As List(Of BrailleDisplayMode.BTDeviceProps)
            If refill OrElse .DataSource Is Nothing Then
                l = BrailleDisplayMode.BTDeviceProps.getAllPairedDevices
            Else
                l = DirectCast(.DataSource, List(Of BrailleDisplayMode.BTDeviceProps))
            End If
            ' The DataSource is cleared first, so assigning the same list instance still rebinds.
            .DataSource = Nothing
            .DataSource = l
            ' With an empty list, 0 < 0 fails and nothing is selected.
            If i < l.Count Then .SelectedIndex = i
            .EndUpdate()
        End With
    End Sub
#End Region
#Region "BT"
    Private Sub BT_KeySimProps_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
    Handles BT_KeySimProps.Click

        If LB_PairedDevices.SelectedIndex < 0 Then Return
        ' The window is created once and reused on later clicks.
        If frmBDMkeySim Is Nothing Then frmBDMkeySim = New BDMkeySim
        frmBDMkeySim.Show(DirectCast(LB_PairedDevices.DataSource, List(Of BrailleDisplayMode.BTDeviceProps)), LB_PairedDevices.SelectedIndex)


    End Sub

    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Hiding instead of closing keeps the form and its state for the next Show.
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

#End Region
End Class

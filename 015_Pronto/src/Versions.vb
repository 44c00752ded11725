' Shows a dialog that lists software, operating system, firmware, bootloader, device and network
' identifiers, read fresh from Config, DeviceInfo and version_Image each time Show is called.
Imports ProntoLib

Partial Friend Class Versions
    Inherits System.Windows.Forms.Form

#Region " Konstruktor / Destruktor "

    Private WithEvents FormReader As FormReader

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu
        MyNew()

    End Sub

    Private Sub MyNew()   'Muss manuell aufgerufen werden
        FormReader = New FormReader(Me, False)
        With Me.FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            ' Enter and Escape both trigger BT_OK, so either key dismisses the dialog.
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_OK)
        End With
    End Sub

#End Region

#Region " Show "
    Friend Overloads Sub Show()

        MyBase.Show()

        Me.TB_Notetaker.Text = Config.SoftwarePackageVersion

        ' Any main installer version will do
        Me.TB_OperatingSystem.Text = version_Image

        Me.TB_PIC.Text = DeviceInfo.FirmwareVersion
        Me.TB_Bootloader.Text = DeviceInfo.BootloaderVersion

        Me.TB_UID.Text = Config.DeviceID
        Me.TB_SN.Text = Config.SerialNumber

        Me.TB_MAC.Text = Config.WlanMac
        ' Greys out the MAC field when no WLAN address is available.
        Me.TB_MAC.Enabled = Me.TB_MAC.Text <> ""

        Me.TB_Notetaker.Focus()
    End Sub
#End Region


    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click

        ' Hiding rather than closing keeps the form instance alive, so Show can be called again
        ' and refills the fields.
        Me.Hide()

    End Sub
End Class

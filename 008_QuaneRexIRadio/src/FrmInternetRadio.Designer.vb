<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInternetRadio
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbInfo = New Pronto.Controls.TextBox
        Me.mMenu = New System.Windows.Forms.MainMenu
        Me.miMenu = New System.Windows.Forms.MenuItem
        Me.miManageRadioStations = New System.Windows.Forms.MenuItem
        Me.miScanForRadioStations = New System.Windows.Forms.MenuItem
        Me.miPlayback = New System.Windows.Forms.MenuItem
        Me.miTogglePlayPauseResume = New System.Windows.Forms.MenuItem
        Me.miStop = New System.Windows.Forms.MenuItem
        Me.miPresetRS = New System.Windows.Forms.MenuItem
        Me.miAutomaticPreset = New System.Windows.Forms.MenuItem
        Me.miNav = New System.Windows.Forms.MenuItem
        Me.miSeekUP = New System.Windows.Forms.MenuItem
        Me.miSeekDN = New System.Windows.Forms.MenuItem
        Me.miNextStoredRadioStation = New System.Windows.Forms.MenuItem
        Me.miPreviousStoredRadioStation = New System.Windows.Forms.MenuItem
        Me.miQuickStore = New System.Windows.Forms.MenuItem
        Me.miQSS01 = New System.Windows.Forms.MenuItem
        Me.miQSS02 = New System.Windows.Forms.MenuItem
        Me.miQSS03 = New System.Windows.Forms.MenuItem
        Me.miQSS04 = New System.Windows.Forms.MenuItem
        Me.miQSS05 = New System.Windows.Forms.MenuItem
        Me.miQSS06 = New System.Windows.Forms.MenuItem
        Me.miQSS07 = New System.Windows.Forms.MenuItem
        Me.miQSS08 = New System.Windows.Forms.MenuItem
        Me.miQSS09 = New System.Windows.Forms.MenuItem
        Me.miQSS10 = New System.Windows.Forms.MenuItem
        Me.miPresetStations = New System.Windows.Forms.MenuItem
        Me.miPRS01 = New System.Windows.Forms.MenuItem
        Me.miPRS02 = New System.Windows.Forms.MenuItem
        Me.miPRS03 = New System.Windows.Forms.MenuItem
        Me.miPRS04 = New System.Windows.Forms.MenuItem
        Me.miPRS05 = New System.Windows.Forms.MenuItem
        Me.miPRS06 = New System.Windows.Forms.MenuItem
        Me.miPRS07 = New System.Windows.Forms.MenuItem
        Me.miPRS08 = New System.Windows.Forms.MenuItem
        Me.miPRS09 = New System.Windows.Forms.MenuItem
        Me.miPRS10 = New System.Windows.Forms.MenuItem
        Me.miTools = New System.Windows.Forms.MenuItem
        Me.miPreferences = New System.Windows.Forms.MenuItem
        Me.miLoadURL = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'tbInfo
        '
        Me.tbInfo.Location = New System.Drawing.Point(37, 50)
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.ReadOnly = True
        Me.tbInfo.Size = New System.Drawing.Size(208, 23)
        Me.tbInfo.TabIndex = 1
        '
        'mMenu
        '
        Me.mMenu.MenuItems.Add(Me.miMenu)
        '
        'miMenu
        '
        Me.miMenu.MenuItems.Add(Me.miManageRadioStations)
        Me.miMenu.MenuItems.Add(Me.miPlayback)
        Me.miMenu.MenuItems.Add(Me.miPresetRS)
        Me.miMenu.MenuItems.Add(Me.miNav)
        Me.miMenu.MenuItems.Add(Me.miQuickStore)
        Me.miMenu.MenuItems.Add(Me.miPresetStations)
        Me.miMenu.MenuItems.Add(Me.miTools)
        Me.miMenu.Text = "Menu"
        '
        'miManageRadioStations
        '
        Me.miManageRadioStations.MenuItems.Add(Me.miScanForRadioStations)
        Me.miManageRadioStations.MenuItems.Add(Me.miLoadURL)
        Me.miManageRadioStations.Text = "Manage radio stations"
        '
        'miScanForRadioStations
        '
        Me.miScanForRadioStations.Text = "Scan for radio stations..."
        '
        'miPlayback
        '
        Me.miPlayback.MenuItems.Add(Me.miTogglePlayPauseResume)
        Me.miPlayback.MenuItems.Add(Me.miStop)
        Me.miPlayback.Text = "Playback"
        '
        'miTogglePlayPauseResume
        '
        Me.miTogglePlayPauseResume.Text = "Play/Pause/Resume"
        '
        'miStop
        '
        Me.miStop.Text = "Stop"
        '
        'miPresetRS
        '
        Me.miPresetRS.MenuItems.Add(Me.miAutomaticPreset)
        Me.miPresetRS.Text = "Preset radio stations options"
        '
        'miAutomaticPreset
        '
        Me.miAutomaticPreset.Text = "Automatic preset"
        '
        'miNav
        '
        Me.miNav.MenuItems.Add(Me.miSeekUP)
        Me.miNav.MenuItems.Add(Me.miSeekDN)
        Me.miNav.MenuItems.Add(Me.miNextStoredRadioStation)
        Me.miNav.MenuItems.Add(Me.miPreviousStoredRadioStation)
        Me.miNav.Text = "Navigation"
        '
        'miSeekUP
        '
        Me.miSeekUP.Text = "Seek UP"
        '
        'miSeekDN
        '
        Me.miSeekDN.Text = "Seek DOWN"
        '
        'miNextStoredRadioStation
        '
        Me.miNextStoredRadioStation.Text = "Next stored radio station"
        '
        'miPreviousStoredRadioStation
        '
        Me.miPreviousStoredRadioStation.Text = "Previous stored radio station"
        '
        'miQuickStore
        '
        Me.miQuickStore.Enabled = False
        Me.miQuickStore.MenuItems.Add(Me.miQSS01)
        Me.miQuickStore.MenuItems.Add(Me.miQSS02)
        Me.miQuickStore.MenuItems.Add(Me.miQSS03)
        Me.miQuickStore.MenuItems.Add(Me.miQSS04)
        Me.miQuickStore.MenuItems.Add(Me.miQSS05)
        Me.miQuickStore.MenuItems.Add(Me.miQSS06)
        Me.miQuickStore.MenuItems.Add(Me.miQSS07)
        Me.miQuickStore.MenuItems.Add(Me.miQSS08)
        Me.miQuickStore.MenuItems.Add(Me.miQSS09)
        Me.miQuickStore.MenuItems.Add(Me.miQSS10)
        Me.miQuickStore.Text = "Quick Store"
        '
        'miQSS01
        '
        Me.miQSS01.Text = "0"
        '
        'miQSS02
        '
        Me.miQSS02.Text = "1"
        '
        'miQSS03
        '
        Me.miQSS03.Text = "2"
        '
        'miQSS04
        '
        Me.miQSS04.Text = "3"
        '
        'miQSS05
        '
        Me.miQSS05.Text = "4"
        '
        'miQSS06
        '
        Me.miQSS06.Text = "5"
        '
        'miQSS07
        '
        Me.miQSS07.Text = "6"
        '
        'miQSS08
        '
        Me.miQSS08.Text = "7"
        '
        'miQSS09
        '
        Me.miQSS09.Text = "8"
        '
        'miQSS10
        '
        Me.miQSS10.Text = "9"
        '
        'miPresetStations
        '
        Me.miPresetStations.Enabled = False
        Me.miPresetStations.MenuItems.Add(Me.miPRS01)
        Me.miPresetStations.MenuItems.Add(Me.miPRS02)
        Me.miPresetStations.MenuItems.Add(Me.miPRS03)
        Me.miPresetStations.MenuItems.Add(Me.miPRS04)
        Me.miPresetStations.MenuItems.Add(Me.miPRS05)
        Me.miPresetStations.MenuItems.Add(Me.miPRS06)
        Me.miPresetStations.MenuItems.Add(Me.miPRS07)
        Me.miPresetStations.MenuItems.Add(Me.miPRS08)
        Me.miPresetStations.MenuItems.Add(Me.miPRS09)
        Me.miPresetStations.MenuItems.Add(Me.miPRS10)
        Me.miPresetStations.Text = "Preset Stations"
        '
        'miPRS01
        '
        Me.miPRS01.Text = "0"
        '
        'miPRS02
        '
        Me.miPRS02.Text = "1"
        '
        'miPRS03
        '
        Me.miPRS03.Text = "2"
        '
        'miPRS04
        '
        Me.miPRS04.Text = "3"
        '
        'miPRS05
        '
        Me.miPRS05.Text = "4"
        '
        'miPRS06
        '
        Me.miPRS06.Text = "5"
        '
        'miPRS07
        '
        Me.miPRS07.Text = "6"
        '
        'miPRS08
        '
        Me.miPRS08.Text = "7"
        '
        'miPRS09
        '
        Me.miPRS09.Text = "8"
        '
        'miPRS10
        '
        Me.miPRS10.Text = "9"
        '
        'miTools
        '
        Me.miTools.MenuItems.Add(Me.miPreferences)
        Me.miTools.Text = "Tools"
        '
        'miPreferences
        '
        Me.miPreferences.Text = "Preferences..."
        '
        'miLoadURL
        '
        Me.miLoadURL.Text = "Load URL..."
        '
        'FrmInternetRadio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(318, 195)
        Me.ControlBox = False
        Me.Controls.Add(Me.tbInfo)
        Me.MaximizeBox = False
        Me.Menu = Me.mMenu
        Me.MinimizeBox = False
        Me.Name = "FrmInternetRadio"
        Me.Text = "Internet Radio"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbInfo As Pronto.Controls.TextBox
    Friend WithEvents mMenu As System.Windows.Forms.MainMenu
    Friend WithEvents miMenu As System.Windows.Forms.MenuItem
    Friend WithEvents miManageRadioStations As System.Windows.Forms.MenuItem
    Friend WithEvents miScanForRadioStations As System.Windows.Forms.MenuItem
    Friend WithEvents miPlayback As System.Windows.Forms.MenuItem
    Friend WithEvents miTogglePlayPauseResume As System.Windows.Forms.MenuItem
    Friend WithEvents miStop As System.Windows.Forms.MenuItem
    Friend WithEvents miNav As System.Windows.Forms.MenuItem
    Friend WithEvents miSeekUP As System.Windows.Forms.MenuItem
    Friend WithEvents miSeekDN As System.Windows.Forms.MenuItem
    Friend WithEvents miQuickStore As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS01 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS02 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS03 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS04 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS05 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS06 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS07 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS08 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS09 As System.Windows.Forms.MenuItem
    Friend WithEvents miQSS10 As System.Windows.Forms.MenuItem
    Friend WithEvents miPresetStations As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS01 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS02 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS03 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS04 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS05 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS06 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS07 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS08 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS09 As System.Windows.Forms.MenuItem
    Friend WithEvents miPRS10 As System.Windows.Forms.MenuItem
    Friend WithEvents miPresetRS As System.Windows.Forms.MenuItem
    Friend WithEvents miAutomaticPreset As System.Windows.Forms.MenuItem
    Friend WithEvents miNextStoredRadioStation As System.Windows.Forms.MenuItem
    Friend WithEvents miPreviousStoredRadioStation As System.Windows.Forms.MenuItem
    Friend WithEvents miTools As System.Windows.Forms.MenuItem
    Friend WithEvents miPreferences As System.Windows.Forms.MenuItem
    Friend WithEvents miLoadURL As System.Windows.Forms.MenuItem

End Class

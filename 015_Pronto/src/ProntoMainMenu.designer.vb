Partial Class ProntoMainMenu
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Unable to modify this method using the code editor. This method contents was generated
    '  using the form designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MI_Pronto = New System.Windows.Forms.MenuItem
        Me.MenuGames = New System.Windows.Forms.MenuItem
        Me.MenuSettings = New System.Windows.Forms.MenuItem
        Me.MI_Audio = New System.Windows.Forms.MenuItem
        Me.MI_SystemVoice = New System.Windows.Forms.MenuItem
        Me.MI_ReadingVoice = New System.Windows.Forms.MenuItem
        Me.MI_Mixer = New System.Windows.Forms.MenuItem
        Me.MI_Equalizer = New System.Windows.Forms.MenuItem
        Me.MI_microphone = New System.Windows.Forms.MenuItem
        Me.MI_HelpSettings = New System.Windows.Forms.MenuItem
        Me.MI_LastMessage = New System.Windows.Forms.MenuItem
        Me.MI_MessageList = New System.Windows.Forms.MenuItem
        Me.MI_FocusedElement = New System.Windows.Forms.MenuItem
        Me.MI_SpeechDictionary = New System.Windows.Forms.MenuItem
        Me.MI_Braille = New System.Windows.Forms.MenuItem
        Me.MI_BrlPresentation = New System.Windows.Forms.MenuItem
        Me.MI_BrlCursor = New System.Windows.Forms.MenuItem
        Me.MI_BrlCursorRead = New System.Windows.Forms.MenuItem
        Me.MI_BrlCursorEdit = New System.Windows.Forms.MenuItem
        Me.MI_BrlCursorGrade2 = New System.Windows.Forms.MenuItem
        Me.MI_BrlFavCodes = New System.Windows.Forms.MenuItem
        Me.MI_BrlDefaultCodes = New System.Windows.Forms.MenuItem
        Me.MI_BrlStandardTables = New System.Windows.Forms.MenuItem
        Me.MI_HideDots7and8 = New System.Windows.Forms.MenuItem
        Me.MI_ShowDots7and8 = New System.Windows.Forms.MenuItem
        Me.MI_MasterswitchCB_On = New System.Windows.Forms.MenuItem
        Me.MI_MasterswitchCB_Off = New System.Windows.Forms.MenuItem
        Me.MI_Presentation = New System.Windows.Forms.MenuItem
        Me.MI_MenuPresentation = New System.Windows.Forms.MenuItem
        Me.MI_Accelerators = New System.Windows.Forms.MenuItem
        Me.MI_Templates = New System.Windows.Forms.MenuItem
        Me.MI_MenuItem = New System.Windows.Forms.MenuItem
        Me.MI_Button = New System.Windows.Forms.MenuItem
        Me.MI_CheckBox = New System.Windows.Forms.MenuItem
        Me.MI_TextBox = New System.Windows.Forms.MenuItem
        Me.MI_TextBoxReadonly = New System.Windows.Forms.MenuItem
        Me.MI_ListBox = New System.Windows.Forms.MenuItem
        Me.MI_File = New System.Windows.Forms.MenuItem
        Me.MI_Folder = New System.Windows.Forms.MenuItem
        Me.MI_Password = New System.Windows.Forms.MenuItem
        Me.MI_Messages = New System.Windows.Forms.MenuItem
        Me.MI_Keyboard = New System.Windows.Forms.MenuItem
        Me.MI_DateTime = New System.Windows.Forms.MenuItem
        Me.MI_Power = New System.Windows.Forms.MenuItem
        Me.MI_AutoSuspend = New System.Windows.Forms.MenuItem
        Me.MI_Battery = New System.Windows.Forms.MenuItem
        Me.MI_Calibration = New System.Windows.Forms.MenuItem
        Me.MI_CalCompass = New System.Windows.Forms.MenuItem
        Me.MI_CalBaro = New System.Windows.Forms.MenuItem
        Me.MI_CalAlti = New System.Windows.Forms.MenuItem
        Me.MI_CalBat = New System.Windows.Forms.MenuItem
        Me.MI_Profiles = New System.Windows.Forms.MenuItem
        Me.MI_Memory = New System.Windows.Forms.MenuItem
        Me.MI_Debug = New System.Windows.Forms.MenuItem
        Me.MI_DebugAlarms = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MI_BrailleDisplayMode = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MI_Pronto)
        Me.MainMenu1.MenuItems.Add(Me.MI_Debug)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MI_Pronto
        '
        Me.MI_Pronto.MenuItems.Add(Me.MenuGames)
        Me.MI_Pronto.MenuItems.Add(Me.MenuSettings)
        Me.MI_Pronto.Text = "menu"
        '
        'MenuGames
        '
        Me.MenuGames.Enabled = False
        Me.MenuGames.Text = "&games"
        '
        'MenuSettings
        '
        Me.MenuSettings.MenuItems.Add(Me.MI_Audio)
        Me.MenuSettings.MenuItems.Add(Me.MI_Braille)
        Me.MenuSettings.MenuItems.Add(Me.MI_Presentation)
        Me.MenuSettings.MenuItems.Add(Me.MI_Keyboard)
        Me.MenuSettings.MenuItems.Add(Me.MI_DateTime)
        Me.MenuSettings.MenuItems.Add(Me.MI_Power)
        Me.MenuSettings.MenuItems.Add(Me.MI_Calibration)
        Me.MenuSettings.MenuItems.Add(Me.MI_Profiles)
        Me.MenuSettings.MenuItems.Add(Me.MI_Memory)
        Me.MenuSettings.MenuItems.Add(Me.MI_BrailleDisplayMode)
        Me.MenuSettings.Text = "&settings"
        '
        'MI_Audio
        '
        Me.MI_Audio.MenuItems.Add(Me.MI_SystemVoice)
        Me.MI_Audio.MenuItems.Add(Me.MI_ReadingVoice)
        Me.MI_Audio.MenuItems.Add(Me.MI_Mixer)
        Me.MI_Audio.MenuItems.Add(Me.MI_Equalizer)
        Me.MI_Audio.MenuItems.Add(Me.MI_microphone)
        Me.MI_Audio.MenuItems.Add(Me.MI_HelpSettings)
        Me.MI_Audio.MenuItems.Add(Me.MI_LastMessage)
        Me.MI_Audio.MenuItems.Add(Me.MI_MessageList)
        Me.MI_Audio.MenuItems.Add(Me.MI_FocusedElement)
        Me.MI_Audio.MenuItems.Add(Me.MI_SpeechDictionary)
        Me.MI_Audio.Text = "&audio and speech"
        '
        'MI_SystemVoice
        '
        Me.MI_SystemVoice.Text = "&system voice..."
        '
        'MI_ReadingVoice
        '
        Me.MI_ReadingVoice.Text = "&reading voice..."
        '
        'MI_Mixer
        '
        Me.MI_Mixer.Text = "&mixer..."
        '
        'MI_Equalizer
        '
        Me.MI_Equalizer.Text = "&equalizer..."
        '
        'MI_microphone
        '
        Me.MI_microphone.Text = "m&icrophone..."
        '
        'MI_HelpSettings
        '
        Me.MI_HelpSettings.Text = "automatic &help..."
        '
        'MI_LastMessage
        '
        Me.MI_LastMessage.Text = "&last message"
        '
        'MI_MessageList
        '
        Me.MI_MessageList.Text = "messa&ge list..."
        '
        'MI_FocusedElement
        '
        Me.MI_FocusedElement.Text = "&focused element"
        '
        'MI_SpeechDictionary
        '
        Me.MI_SpeechDictionary.Text = "&dictionary"
        '
        'MI_Braille
        '
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlPresentation)
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlCursor)
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlFavCodes)
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlDefaultCodes)
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlStandardTables)
        Me.MI_Braille.MenuItems.Add(Me.MI_HideDots7and8)
        Me.MI_Braille.MenuItems.Add(Me.MI_ShowDots7and8)
        Me.MI_Braille.MenuItems.Add(Me.MI_MasterswitchCB_On)
        Me.MI_Braille.MenuItems.Add(Me.MI_MasterswitchCB_Off)
        Me.MI_Braille.Text = "&braille"
        '
        'MI_BrlPresentation
        '
        Me.MI_BrlPresentation.Text = "&presentation..."
        '
        'MI_BrlCursor
        '
        Me.MI_BrlCursor.MenuItems.Add(Me.MI_BrlCursorRead)
        Me.MI_BrlCursor.MenuItems.Add(Me.MI_BrlCursorEdit)
        Me.MI_BrlCursor.MenuItems.Add(Me.MI_BrlCursorGrade2)
        Me.MI_BrlCursor.Text = "&cursor"
        '
        'MI_BrlCursorRead
        '
        Me.MI_BrlCursorRead.Text = "for &reading..."
        '
        'MI_BrlCursorEdit
        '
        Me.MI_BrlCursorEdit.Text = "for &editing..."
        '
        'MI_BrlCursorGrade2
        '
        Me.MI_BrlCursorGrade2.Enabled = False
        Me.MI_BrlCursorGrade2.Text = "for &grade2-input..."
        '
        'MI_BrlFavCodes
        '
        Me.MI_BrlFavCodes.Text = "Favorite braille codes"
        '
        'MI_BrlDefaultCodes
        '
        Me.MI_BrlDefaultCodes.Text = "Default braille codes"
        '
        'MI_BrlStandardTables
        '
        Me.MI_BrlStandardTables.Text = "braille tables..."
        '
        'MI_HideDots7and8
        '
        Me.MI_HideDots7and8.Text = "hide dots 7 and 8"
        '
        'MI_ShowDots7and8
        '
        Me.MI_ShowDots7and8.Enabled = False
        Me.MI_ShowDots7and8.Text = "show dots 7 and 8"
        '
        'MI_MasterswitchCB_On
        '
        Me.MI_MasterswitchCB_On.Text = "activate masterswitch Computerbraille {sc}B9D1"
        '
        'MI_MasterswitchCB_Off
        '
        Me.MI_MasterswitchCB_Off.Enabled = False
        Me.MI_MasterswitchCB_Off.Text = "deactivate masterswitch Computerbraille  {sc}B9D2"
        '
        'MI_Presentation
        '
        Me.MI_Presentation.MenuItems.Add(Me.MI_MenuPresentation)
        Me.MI_Presentation.MenuItems.Add(Me.MI_Accelerators)
        Me.MI_Presentation.MenuItems.Add(Me.MI_Templates)
        Me.MI_Presentation.MenuItems.Add(Me.MI_Password)
        Me.MI_Presentation.MenuItems.Add(Me.MI_Messages)
        Me.MI_Presentation.Text = "p&resentation"
        '
        'MI_MenuPresentation
        '
        Me.MI_MenuPresentation.Text = "&menu-shortcuts..."
        '
        'MI_Accelerators
        '
        Me.MI_Accelerators.Text = "acc&elerators..."
        '
        'MI_Templates
        '
        Me.MI_Templates.MenuItems.Add(Me.MI_MenuItem)
        Me.MI_Templates.MenuItems.Add(Me.MI_Button)
        Me.MI_Templates.MenuItems.Add(Me.MI_CheckBox)
        Me.MI_Templates.MenuItems.Add(Me.MI_TextBox)
        Me.MI_Templates.MenuItems.Add(Me.MI_TextBoxReadonly)
        Me.MI_Templates.MenuItems.Add(Me.MI_ListBox)
        Me.MI_Templates.MenuItems.Add(Me.MI_File)
        Me.MI_Templates.MenuItems.Add(Me.MI_Folder)
        Me.MI_Templates.Text = "&templates"
        '
        'MI_MenuItem
        '
        Me.MI_MenuItem.Text = "menuitem..."
        '
        'MI_Button
        '
        Me.MI_Button.Text = "&button..."
        '
        'MI_CheckBox
        '
        Me.MI_CheckBox.Text = "ch&eckbox..."
        '
        'MI_TextBox
        '
        Me.MI_TextBox.Text = "&textbox..."
        '
        'MI_TextBoxReadonly
        '
        Me.MI_TextBoxReadonly.Text = "textbox &readonly..."
        '
        'MI_ListBox
        '
        Me.MI_ListBox.Text = "l&istbox..."
        '
        'MI_File
        '
        Me.MI_File.Text = "file..."
        '
        'MI_Folder
        '
        Me.MI_Folder.Text = "folder..."
        '
        'MI_Password
        '
        Me.MI_Password.Text = "&passwordbox..."
        '
        'MI_Messages
        '
        Me.MI_Messages.Text = "me&ssages..."
        '
        'MI_Keyboard
        '
        Me.MI_Keyboard.Text = "&keyboard..."
        '
        'MI_DateTime
        '
        Me.MI_DateTime.Text = "&date and time..."
        '
        'MI_Power
        '
        Me.MI_Power.MenuItems.Add(Me.MI_AutoSuspend)
        Me.MI_Power.MenuItems.Add(Me.MI_Battery)
        Me.MI_Power.Text = "&power"
        '
        'MI_AutoSuspend
        '
        Me.MI_AutoSuspend.Text = "auto&suspend..."
        '
        'MI_Battery
        '
        Me.MI_Battery.Text = "&battery..."
        '
        'MI_Calibration
        '
        Me.MI_Calibration.MenuItems.Add(Me.MI_CalCompass)
        Me.MI_Calibration.MenuItems.Add(Me.MI_CalBaro)
        Me.MI_Calibration.MenuItems.Add(Me.MI_CalAlti)
        Me.MI_Calibration.MenuItems.Add(Me.MI_CalBat)
        Me.MI_Calibration.Text = "&calibration"
        '
        'MI_CalCompass
        '
        Me.MI_CalCompass.Text = "calibrate c&ompass..."
        '
        'MI_CalBaro
        '
        Me.MI_CalBaro.Text = "calibrate &barometer..."
        '
        'MI_CalAlti
        '
        Me.MI_CalAlti.Text = "calibrate a&ltimeter..."
        '
        'MI_CalBat
        '
        Me.MI_CalBat.Text = "calibrate ba&ttery..."
        '
        'MI_Profiles
        '
        Me.MI_Profiles.Text = "&io-profiles..."
        '
        'MI_Memory
        '
        Me.MI_Memory.Enabled = False
        Me.MI_Memory.Text = "&memory"
        '
        'MI_Debug
        '
        Me.MI_Debug.MenuItems.Add(Me.MI_DebugAlarms)
        Me.MI_Debug.Text = "    "
        '
        'MI_DebugAlarms
        '
        Me.MI_DebugAlarms.Text = "Alarms"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = ""
        '
        'MI_BrailleDisplayMode
        '
        Me.MI_BrailleDisplayMode.Text = "brailledisplay-mode"
        '
        'ProntoMainMenu
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 244)
        Me.ControlBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "ProntoMainMenu"
        Me.Text = "Pronto"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MI_Pronto As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSettings As System.Windows.Forms.MenuItem
    Friend WithEvents MenuGames As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SystemVoice As System.Windows.Forms.MenuItem
    Friend WithEvents MI_ReadingVoice As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Mixer As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Audio As System.Windows.Forms.MenuItem
    Friend WithEvents MI_DateTime As System.Windows.Forms.MenuItem
    Friend WithEvents MI_CalCompass As System.Windows.Forms.MenuItem
    Friend WithEvents MI_CalBaro As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Calibration As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Power As System.Windows.Forms.MenuItem
    Friend WithEvents MI_CalAlti As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Braille As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Debug As System.Windows.Forms.MenuItem
    Friend WithEvents MI_DebugAlarms As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Keyboard As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrlPresentation As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrlStandardTables As System.Windows.Forms.MenuItem
    Friend WithEvents MI_AutoSuspend As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Battery As System.Windows.Forms.MenuItem
    Friend WithEvents MI_CalBat As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrlCursor As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrlCursorRead As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrlCursorEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrlCursorGrade2 As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Presentation As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MenuPresentation As System.Windows.Forms.MenuItem
    Friend WithEvents MI_HelpSettings As System.Windows.Forms.MenuItem
    Friend WithEvents MI_LastMessage As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MessageList As System.Windows.Forms.MenuItem
    Friend WithEvents MI_FocusedElement As System.Windows.Forms.MenuItem
    Friend WithEvents MI_HideDots7and8 As System.Windows.Forms.MenuItem
    Friend WithEvents MI_ShowDots7and8 As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Accelerators As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Templates As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Button As System.Windows.Forms.MenuItem
    Friend WithEvents MI_CheckBox As System.Windows.Forms.MenuItem
    Friend WithEvents MI_TextBox As System.Windows.Forms.MenuItem
    Friend WithEvents MI_TextBoxReadonly As System.Windows.Forms.MenuItem
    Friend WithEvents MI_ListBox As System.Windows.Forms.MenuItem
    Friend WithEvents MI_File As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Folder As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrlDefaultCodes As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrlFavCodes As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Messages As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SpeechDictionary As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Memory As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Password As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Profiles As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MasterswitchCB_On As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MasterswitchCB_Off As System.Windows.Forms.MenuItem
    Friend WithEvents MI_microphone As System.Windows.Forms.MenuItem
    Friend WithEvents MI_BrailleDisplayMode As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Equalizer As System.Windows.Forms.MenuItem

End Class

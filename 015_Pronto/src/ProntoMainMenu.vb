' Implements the device's main menu form. It builds the settings dialogs, localizes all strings
' and a runtime-generated help menu, and sets the enabled state of menu items from device
' configuration and braille settings. It also handles global hardware keys forwarded by
' AppManager: ambient sensor readouts, volume, profiles, time, date, battery and suspend. The form
' keeps LastSelectedMenuItem so that ResetMenu can return the menu reader to the last position
' after activation, wake-up or a menu close. Menu actions can come from real clicks or from
' AppManager_InternalMenuItem, which passes a Nothing sender so the toggle handlers can tell the
' two apart.
Imports System.Threading
Imports System.IO

Partial Friend Class ProntoMainMenu
    Inherits Form
    ''' <summary>
    ''' The settings dialogs below are created once in MyNew and reused by the click handlers; the
    ''' Friend ones are also reached from outside this form.
    ''' </summary>
    Friend MenPresentation As MenuPresentation
    Friend Accelerators As Accelerators
    Friend MsgList As MessageList
    Friend ControlsPres As ControlsPresentation
    Friend SpeakerSettings As SpeakerSettings
    Private MessageSett As MessageSettings
    Private SpeechDictionary As SpeechDictionaryUI
    Friend VisualLCDSettings As VisualLCD
    Friend PasswordSettings As Password
    Friend Profiles As IOProfiles
    Private OSMsgs As OSUI.OSMsgWnd
    Private ClkSettings As ClockSettings
    Private SuspSettings As AutoSuspendSettings
    Private BattSettings As BatterySettings
    Private CalCompass As CalibrateCompass
    Private CalBarometer As CalibrateBarometer
    Private CalAltimeter As CalibrateAltimeter
    Private CalBattery As CalibrateBattery
    Private BrlPresentation As BraillePresentation
    Private BrlDefaults As DefaultBrailleCodes
    Private BrlFavs As FavBrailleCodesList
    Private BrlCursor As BrailleCursor
    Private BrlTables As BrailleTables
    Private AutoHelp As HelpSettings
    Private KbdSettings As KeyboardSettings
    Private EqualizerSett As Equalizer
    Private VersionInfo As Versions
    ''' <summary>
    ''' Holds the spoken texts for this form; the defaults are replaced with localized text from
    ''' MainMenu.xml in MyNew.
    ''' </summary>
    Private str As ProntoMainMenu_Strings
    ''' <summary>
    ''' Holds the ambient-sensor message templates, localized from MainMenu.xml in MyNew.
    ''' </summary>
    Private str_ambient As Ambient_Strings
    ''' <summary>
    ''' English defaults, overwritten field by field by FormReader.LocalizeStrings; a field set to
    ''' blank text in localization can suppress its message (see the master switch handlers).
    ''' </summary>
    Private Class ProntoMainMenu_Strings
        Public ProntoMsg As String = "Pronto-menu"
        Public Sp_SpeechOn As String = "Speech on"
        Public Sp_SpeechOff As String = "Speech off"
        Public Sp_VolumeUp As String = "up"
        Public Sp_VolumeDown As String = "down"
        Public Sp_Volume As String = "volume"
        Public Sp_FileNotFound As String = "file not found"
        Public Sp_HideDots7and8 As String = "dots 7 and 8 are hidden"
        Public Sp_ShowDots7and8 As String = "dots 7 and 8 are shown"
        Public Sp_MasterswitchCB_on As String = "Masterswitch Computerbraille on"
        Public Sp_MasterswitchCB_off As String = "Masterswitch Computerbraille off"
    End Class
    ''' <summary>
    ''' _X_ is replaced by the rounded value and _Y_ by the pressure rating; baro_rating must keep
    ''' three comma-separated entries (low, middle, high index); ShowCompass speaks word 0 of
    ''' compass_directions as a prefix and uses words 1 to 16 as the directions, so a localized list
    ''' must keep that layout.
    ''' </summary>
    Public Class Ambient_Strings
        Public temp_X_degree_brl As String = "_X_°C inside Pronto"
        Public temp_X_degree_sp As String = "temperature in Pronto: _X_ degree celsius"
        Public baro_X_mbar_rating_Y_brl As String = "_X_mbar air-pressure _Y_"
        Public baro_X_mbar_rating_Y_sp As String = "air-pressure _Y_, _X_ millibar"
        Public baro_rating As String = "low,medium,high"
        Public alti_X_meter_brl As String = "_X_m above sealevel"
        Public alti_X_meter_sp As String = "_X_ meter above sealevel"
        Public compass_directions As String = ":north, north-north-east, north-east, east-north-east, east,east-south-east, south-east, south-south-east,south,south-south-west,south-west,west-south-west,west,west-north-west,north-west, north-north-west"
        Public temp_X_fahrenheit_brl As String = "_X_ °F inside Pronto"
        Public temp_X_fahrenheit_sp As String = "temperature in Pronto: _X_ degrees Fahrenheit."
        Public baro_X_psi_rating_Y_brl As String = "_X_ psi air-pressure _Y_"
        Public baro_X_psi_rating_Y_sp As String = "air-pressure _Y_, _X_ psi"
        Public alti_X_feet_brl As String = "_X_ ft above sealevel"
        Public alti_X_feet_sp As String = "_X_ feet above sealevel"
    End Class
    ''' <summary>
    ''' Checks removable storage for write protection, both shortly after startup or wake-up
    ''' (through the timer) and when media is inserted.
    ''' </summary>
    Private Class StorageMedia
        ''' <summary>
        ''' One-shot 5000 ms timer: each Tick disables it again, so a check runs once per On_Startup
        ''' or On_WakeUp.
        ''' </summary>
        Private Shared WithEvents timer As Windows.Forms.Timer
        ''' <summary>
        ''' Must run before On_WakeUp or On_MediaChanged, because those use the shared timer created
        ''' here.
        ''' </summary>
        Public Shared Sub On_Startup()
            timer = New Windows.Forms.Timer
            timer.Interval = 5000
            timer.Enabled = True
        End Sub
        Public Shared Sub On_WakeUp()
            timer.Enabled = True
        End Sub
        ''' <summary>
        ''' Media events within 10000 ms of wake-up are ignored, so a card that reappears after
        ''' suspend is not announced again; the timer check covers that case.
        ''' </summary>
        Public Shared Sub On_MediaChanged(ByVal Path As String, ByVal inserted As Boolean)
            If Environment.TickCount - Suspend.WakeUpTime < 10000 Then Exit Sub
            ' Acts only on insertion, and only when Compare_OS against the given version string
            ' returns zero or more.
            If inserted AndAlso Tools.Version.Compare_OS("2.0.0.25") >= 0 Then
                ' If the inserted medium holds cardid.wav in its root, current speech is stopped
                ' and the file is played to identify the card.
                Dim f As String = Path & System.IO.Path.DirectorySeparatorChar & "cardid.wav"
                If File.Exists(f) Then
                    Audio.ShutUp()
                    Audio.play_wav_or_mp3(f, False)
                End If
                If IsWriteProtected(Path) Then
                    StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_StorageMediaIsWriteprotected, StandardDialogs.MsgBox.enMessageType.warning)
                End If
                ' Disables the pending startup/wake-up check, because the inserted medium was just
                ' checked here.
                timer.Enabled = False
            End If
        End Sub
        ''' <summary>
        ''' Tests write access by creating a fresh file, writing text to it and deleting it. Any
        ''' exception (missing path, read-only medium, failed delete) yields True.
        ''' </summary>
        Private Shared Function IsWriteProtected(ByVal Path As String) As Boolean
            Dim pre As String = Path & System.IO.Path.DirectorySeparatorChar & "WriteProtectionTest_"
            Dim num As Integer = 0
            Dim fname As String = ""
            Try
                ' Picks the first unused name: if WriteProtectionTest_1.tmp exists,
                ' WriteProtectionTest_2.tmp is tried, and so on, so no existing file is
                ' overwritten.
                Do : num += 1
                    fname = pre & num.ToString & ".tmp"
                Loop While File.Exists(fname)
                Dim s As New FileStream(fname, FileMode.Append)
                Dim w As New StreamWriter(s, System.Text.Encoding.Unicode)
                w.Write("WriteProtectionTest".ToCharArray)
                w.Close()
                s.Close()
                File.Delete(fname)
                Return False
            Catch ex As Exception : End Try
            Return True
        End Function
        ''' <summary>
        ''' Runs once per enable: checks the storage card path only while the device is on, and
        ''' warns with an error beep and message if the folder exists but cannot be written.
        ''' </summary>
        Private Shared Sub timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer.Tick
            timer.Enabled = False
            If Power.Status = Power.enStatus.ProntoIsOn Then
                Dim di As New DirectoryInfo(Strings.Pathes.StorageCard)
                If di.Exists AndAlso IsWriteProtected(Strings.Pathes.StorageCard) Then
                    Audio.beep(Audio.enBeep.err, False)
                    StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_StorageCardIsWriteprotected, StandardDialogs.MsgBox.enMessageType.warning)
                End If
            End If
        End Sub
    End Class
#Region "after successful startup of ProntoMenu"
    Private WithEvents FormReader As FormReader
    Private WithEvents AppManager As AppManager
    ''' <summary>
    ''' Menu position that ResetMenu restores; Nothing means "first enabled item of the first menu".
    ''' </summary>
    Private LastSelectedMenuItem As MenuItem = Nothing
    ''' <summary>
    ''' Snapshots of the original item lists of the main, settings and games menus, taken by
    ''' RememberMenuItems.
    ''' </summary>
    Friend OrigMainMenu As ArrayList
    Friend OrigSettMenu As ArrayList
    Friend OrigGamesMenu As ArrayList
    ''' <summary>
    ''' Created at runtime by CreateAndLocalizeHelpMenu and appended under MI_Pronto.
    ''' </summary>
    Friend WithEvents MenuHelp As MenuItem
    Private MI_AboutPronto As MenuItem = Nothing

    ''' <summary>
    ''' Lazily creates one frmBrailleDisplayMode per form; the Static local keeps the instance
    ''' between calls, so later calls show the same window.
    ''' </summary>
    Private Function frmBrailleDisplayMode() As frmBrailleDisplayMode
        Static instance As frmBrailleDisplayMode
        If instance Is Nothing Then
            instance = New frmBrailleDisplayMode()
        End If
        Return instance
    End Function

    ''' <summary>
    ''' InitializeComponent must run first so the designer menu items used by MyNew exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    ''' <summary>
    ''' Order matters: FormReader must exist before strings and the help menu are localized, and the
    ''' help menu must be built before RememberMenuItems takes its snapshots.
    ''' </summary>
    Private Sub MyNew()
        str = New ProntoMainMenu_Strings
        str_ambient = New Ambient_Strings
        AppManager = New AppManager(Me)
        FormReader = New FormReader(Me, False)
        With FormReader
            ' Localizes control texts first, then replaces the default strings in both string
            ' holders from the same file.
            .LocalizeControls("MainMenu.xml", Nothing)
            .LocalizeStrings(str, "MainMenu.xml", "")
            .LocalizeStrings(str_ambient, "MainMenu.xml", "")
        End With
        ' Builds the help menu, snapshots the menu lists, then subscribes to power events before
        ' the settings dialogs are created.
        CreateAndLocalizeHelpMenu()
        RememberMenuItems()
        ConnectToPwrEvents()
        Thread.Sleep(50)
        ClkSettings = New ClockSettings
        SuspSettings = New AutoSuspendSettings
        BattSettings = New BatterySettings
        CalCompass = New CalibrateCompass
        CalBarometer = New CalibrateBarometer
        CalAltimeter = New CalibrateAltimeter
        CalBattery = New CalibrateBattery
        BrlPresentation = New BraillePresentation
        Thread.Sleep(50)
        BrlCursor = New BrailleCursor
        BrlDefaults = New DefaultBrailleCodes
        BrlFavs = New FavBrailleCodesList
        BrlTables = New BrailleTables
        AutoHelp = New HelpSettings
        KbdSettings = New KeyboardSettings
        EqualizerSett = New Equalizer
        VersionInfo = New Versions
        Thread.Sleep(50)
        MenPresentation = New MenuPresentation
        Accelerators = New Accelerators
        MsgList = New MessageList
        ControlsPres = New ControlsPresentation
        SpeakerSettings = New SpeakerSettings
        SpeechDictionary = New SpeechDictionaryUI
        VisualLCDSettings = New VisualLCD
        PasswordSettings = New Password
        Profiles = New IOProfiles
        OSMsgs = New OSUI.OSMsgWnd
        MessageSett = New MessageSettings

        '###########################' 
        'update some buttons' status '
        '###########################' 
        If Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.ProntoClassic Then
            ' On the classic device type, battery calibration is offered only until the BQ is
            ' calibrated.
            If ProntoLib2.PowerManagement.BQ_IsCalibrated Then
                MI_CalBat.Enabled = False
            Else
                MI_CalBat.Enabled = True
            End If
        Else
            ' On other devices, calibration is hidden only when the BQ is calibrated and accu
            ' learning is complete, and it stays available while EditLocalize is on so the item
            ' can be localized.
            If (ProntoLib2.PowerManagement.BQ_IsCalibrated AndAlso ProntoLib2.PowerManagement.Accu_LearningComplete) And (Not Config.EditLocalize) Then
                MI_CalBat.Enabled = False
            Else
                MI_CalBat.Enabled = True
            End If
        End If
        ' The mixer item is enabled only on devices without hardware volume control.
        If Config.DeviceHasVolumeControl Then
            MI_Mixer.Enabled = False
        Else
            MI_Mixer.Enabled = True
        End If
        updateVisibility()
        ' The memory view is reachable only in localization-edit mode.
        MI_Memory.Enabled = Config.EditLocalize
        ' Without a fixed G0 system the dot 7/8 toggles and standard tables are disabled and the
        ' grade 2 input cursor is available; with it, favourite codes and the grade 2 cursor are
        ' disabled.
        If BrailleCoding.BrailleServices.UsingFixedG0System = False Then
            MI_HideDots7and8.Enabled = False
            MI_ShowDots7and8.Enabled = False
            MI_BrlStandardTables.Enabled = False
            MI_BrlCursorGrade2.Enabled = True
        Else
            MI_BrlFavCodes.Enabled = False
            MI_BrlCursorGrade2.Enabled = False
        End If

        '############################'
        'Activate global functionality'
        '############################'
        StorageMedia.On_Startup()
        ' The Activated handler is attached last, so every settings object and item state exists
        ' before the first activation runs ResetMenu.
        AddHandler Me.Activated, AddressOf ProntoMainMenu_Activated

    End Sub
    ''' <summary>
    ''' Shows the form if hidden and raises it; the resulting Activated event announces the menu and
    ''' restores LastSelectedMenuItem.
    ''' </summary>
    Friend Sub ShowMe()
        If Not Me.Visible Then Me.Show()
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Runs on every activation: the speech dictionary item is enabled only when the dictionary has
    ''' entries, and the menu is announced and reset only while the device is fully on, not during
    ''' suspend.
    ''' </summary>
    Private Sub ProntoMainMenu_Activated(ByVal sender As Object, ByVal e As System.EventArgs)
        MI_SpeechDictionary.Enabled = SpeechParser.dic.DicCount > 0
        Select Case Power.Status
            Case Power.enStatus.ProntoIsOn
                ProntoMenu_Msg()
                FormReader.GotInfo()
                ResetMenu()
            Case Power.enStatus.SuspendRequested
            Case Power.enStatus.Suspending
        End Select
        updateVisibility()
    End Sub
    ''' <summary>
    ''' Exactly one item of each pair is enabled, matching the current setting, so the menu offers
    ''' only the opposite action. For a non-fixed G0 system both dot 7/8 items stay disabled.
    ''' </summary>
    Friend Sub updateVisibility()
        If BrailleCoding.BrailleServices.UsingFixedG0System = False Then
            MI_HideDots7and8.Enabled = False
            MI_ShowDots7and8.Enabled = False
        ElseIf Braille.BrailleSettings.SixDotsOnly = True Then
            MI_HideDots7and8.Enabled = False
            MI_ShowDots7and8.Enabled = True
        Else
            MI_HideDots7and8.Enabled = True
            MI_ShowDots7and8.Enabled = False
        End If
        If Braille.BrailleSettings.MasterswitchComputerbraille Then
            MI_MasterswitchCB_On.Enabled = False
            MI_MasterswitchCB_Off.Enabled = True
        Else
            MI_MasterswitchCB_On.Enabled = True
            MI_MasterswitchCB_Off.Enabled = False
        End If
    End Sub


#Region "Menu-Reader Functionality"
    ''' <summary>
    ''' With no remembered item, jumps to the first enabled item of the first top-level menu; if
    ''' none is enabled, no jump is made.
    ''' </summary>
    Private Sub ResetMenu()
        If LastSelectedMenuItem Is Nothing Then
            Dim dropdown As MenuItem
            For Each dropdown In CType(MainMenu1.MenuItems(0), MenuItem).MenuItems 'menu
                If dropdown.Enabled = True Then
                    FormReader.JumpToMenuItem(dropdown)
                    Exit For
                End If
            Next
        Else
            FormReader.JumpToMenuItem(LastSelectedMenuItem)
        End If
    End Sub
    ''' <summary>
    ''' Walks up the parent chain and returns the ancestor whose parent is MI_Pronto (mi itself if
    ''' its parent is MI_Pronto). It returns Nothing when the chain reaches a non-MenuItem parent
    ''' first. The check uses the exact type name "MenuItem".
    ''' </summary>
    Private Function MenuRoot(ByVal mi As MenuItem) As MenuItem
        If mi Is Nothing Then Return Nothing
        Dim main As MenuItem = mi
        Dim p As MenuItem
        Do
            If Not main.Parent Is Nothing AndAlso main.Parent.GetType.Name = "MenuItem" Then
                p = CType(main.Parent, MenuItem)
                If p Is Me.MI_Pronto Then
                    Return main
                Else
                    main = p
                End If
            Else : Return Nothing : End If
        Loop
    End Function
    ''' <summary>
    ''' Speech is skipped in the conversational UI style or on unsupported hardware, but
    ''' FlagMenuChange is always set so FormReader treats the next output as a menu change.
    ''' </summary>
    Private Sub ProntoMenu_Msg()
        If Pronto.Config.UI_Style <> Config.enUI_Style.conversational Then
            If Loader.IsSupportedHardware Then Audio.SpeakerSystem.speak(str.ProntoMsg, Nothing, False)
        End If
        FormReader.FlagMenuChange = True
    End Sub
    ''' <summary>
    ''' Stores references to the items as they exist now; later changes to the menus do not alter
    ''' these lists.
    ''' </summary>
    Private Sub RememberMenuItems()
        OrigMainMenu = New ArrayList
        Dim mi As MenuItem
        For Each mi In CType(Menu, MainMenu).MenuItems(0).MenuItems
            OrigMainMenu.Add(mi)
        Next
        OrigSettMenu = New ArrayList
        For Each mi In MenuSettings.MenuItems
            OrigSettMenu.Add(mi)
        Next
        OrigGamesMenu = New ArrayList
        For Each mi In MenuGames.MenuItems
            OrigGamesMenu.Add(mi)
        Next

    End Sub
    ''' <summary>
    ''' Records the target first, so that if ShowMe triggers Activated, ResetMenu jumps to this item
    ''' too.
    ''' </summary>
    Friend Sub JumpToMenuItem(ByVal mi As MenuItem)
        LastSelectedMenuItem = mi
        If Not FormReader.Active Then ShowMe()
        FormReader.JumpToMenuItem(LastSelectedMenuItem)
    End Sub
    Friend Function GetLocMenuList() As ArrayList
        Return FormReader.LocMenuList
    End Function
    ''' <summary>
    ''' Changes only the remembered position; the menu reader is not moved until the next ResetMenu.
    ''' </summary>
    Friend Sub SetLastSelectedMenuItem(ByVal mi As MenuItem)
        LastSelectedMenuItem = mi
    End Sub
#End Region


#Region "Menukeys and {sc}s"
    Private Sub MI_SystemVoice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SystemVoice.Click
        Audio.SpeakerSystem.ShowSettings()
    End Sub
    Private Sub MI_ReadingVoice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_ReadingVoice.Click
        Audio.SpeakerContent.ShowSettings()
    End Sub
    Private Sub MI_Mixer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Mixer.Click
        Mixer.Show()
    End Sub
    Private Sub MI_Equalizer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Equalizer.Click
        EqualizerSett.Show()
    End Sub
    Private Sub MI_microphone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_microphone.Click
        Microphone.Show()
    End Sub
    Private Sub MI_HelpSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_HelpSettings.Click
        AutoHelp.Show()
    End Sub
    ''' <summary>
    ''' Ignored while COR_running; otherwise the last message is spoken unless the message list is
    ''' already the active form. Any exception, such as having no active form, is swallowed and
    ''' nothing is spoken.
    ''' </summary>
    Private Sub MI_LastMessage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_LastMessage.Click
        If Not Audio.Manager.COR_running Then
            Try
                If FormReader.ActiveForm.pF.GetType.Name = "MessageList" Then : Else : MsgList.SpeakLastMessage() : End If
            Catch ex As Exception : End Try
        End If
    End Sub
    ''' <summary>
    ''' Same guards as the last-message item; opens the message list only when it isn't already the
    ''' active form.
    ''' </summary>
    Private Sub MI_MessageList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MessageList.Click
        If Not Audio.Manager.COR_running Then
            Try
                If FormReader.ActiveForm.pF.GetType.Name = "MessageList" Then : Else : MsgList.Show() : End If
            Catch ex As Exception : End Try
        End If
    End Sub
    ''' <summary>
    ''' Speaks the open menu when one is open on the active form; otherwise it speaks the focused
    ''' control.
    ''' </summary>
    Private Sub MI_FocusedElement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FocusedElement.Click
        If Not Audio.Manager.COR_running Then
            Try
                If FormReader.ActiveForm.MenuOpened Then
                    FormReader.Menu_SayOnSpeechMessage()
                Else : FormReader.ActiveForm.ActiveControl.SayOnSpeechMessage() : End If
            Catch ex As Exception : End Try
        End If
    End Sub
    Private Sub MI_SpeechDictionary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SpeechDictionary.Click
        SpeechDictionary.Show()
    End Sub

    Private Sub MI_BrlPresentation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_BrlPresentation.Click
        BrlPresentation.Show()
    End Sub
    Private Sub MI_BrlCursorRead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_BrlCursorRead.Click
        BrlCursor.Show(Braille.clsBrlOutDev.enCursorMode.read)
    End Sub
    Private Sub MI_BrlCursorEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_BrlCursorEdit.Click
        BrlCursor.Show(Braille.clsBrlOutDev.enCursorMode.edit)
    End Sub
    Private Sub MI_BrlCursorGrade2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_BrlCursorGrade2.Click
        BrlCursor.Show(Braille.clsBrlOutDev.enCursorMode.input_grade2)
    End Sub
    Private Sub MI_BrlFavCodes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_BrlFavCodes.Click
        BrlFavs.Show()
    End Sub
    Private Sub MI_BrlDefaultCodes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_BrlDefaultCodes.Click
        BrlDefaults.Show()
    End Sub
    Private Sub MI_BrlStandardTables_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_BrlStandardTables.Click
        BrlTables.Show(False)
    End Sub
    ''' <summary>
    ''' A Nothing sender means an internal call from AppManager_InternalMenuItem: the setting is
    ''' still saved and announced, but the menu reader is not moved to the opposite item.
    ''' </summary>
    Private Sub MI_HideDots7and8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_HideDots7and8.Click
        Braille.BrailleSettings.SixDotsOnly = True
        Braille.SaveUserData()
        MI_HideDots7and8.Enabled = False
        MI_ShowDots7and8.Enabled = True
        ' After a real click the selection moves to the now-enabled opposite item, because the
        ' clicked one has just been disabled.
        If Not sender Is Nothing Then JumpToMenuItem(MI_ShowDots7and8)
        Audio.SpeakerSystem.speak(str.Sp_HideDots7and8, Nothing, False)
        FormReader.GotInfo()
    End Sub
    Private Sub MI_ShowDots7and8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_ShowDots7and8.Click
        Braille.BrailleSettings.SixDotsOnly = False
        Braille.SaveUserData()
        MI_HideDots7and8.Enabled = True
        MI_ShowDots7and8.Enabled = False
        If Not sender Is Nothing Then JumpToMenuItem(MI_HideDots7and8)
        Audio.SpeakerSystem.speak(str.Sp_ShowDots7and8, Nothing, False)
        FormReader.GotInfo()
    End Sub
    ''' <summary>
    ''' The opposite item is enabled before the selection is moved and the current item is disabled,
    ''' so FormReader's selection never rests on a disabled item.
    ''' </summary>
    Private Sub MI_MasterswitchCB_On_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MasterswitchCB_On.Click
        Braille.BrailleSettings.MasterswitchComputerbraille = True
        Braille.SaveUserData()
        MI_MasterswitchCB_Off.Enabled = True
        If FormReader.SelectedMenuItem Is MI_MasterswitchCB_On Then FormReader.SelectedMenuItem = MI_MasterswitchCB_Off
        MI_MasterswitchCB_On.Enabled = False
        ' A real click moves the menu to the Off item; an internal call instead tells the active
        ' control that the switch changed, so it can refresh its braille output.
        If Not sender Is Nothing Then
            JumpToMenuItem(MI_MasterswitchCB_Off)
        ElseIf Not FormReader.ActiveForm Is Nothing AndAlso Not FormReader.ActiveForm.ActiveControl Is Nothing Then
            FormReader.ActiveForm.ActiveControl.MasterSwitchComputerBrailleChanged()
        End If
        ' The hint appears only if the localized text is not blank, so localization can turn the
        ' message off.
        If str.Sp_MasterswitchCB_on.Trim.Length > 0 Then StandardDialogs.MsgBox.ShowMessage(str.Sp_MasterswitchCB_on, StandardDialogs.MsgBox.enMessageType.hint)
        FormReader.GotInfo()
    End Sub
    ''' <summary>
    ''' Mirror of the On handler: enable the opposite item, move the selection off this one, then
    ''' disable it.
    ''' </summary>
    Private Sub MI_MasterswitchCB_Off_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MasterswitchCB_Off.Click
        Braille.BrailleSettings.MasterswitchComputerbraille = False
        Braille.SaveUserData()
        MI_MasterswitchCB_On.Enabled = True
        If FormReader.SelectedMenuItem Is MI_MasterswitchCB_Off Then FormReader.SelectedMenuItem = MI_MasterswitchCB_On
        MI_MasterswitchCB_Off.Enabled = False
        If Not sender Is Nothing Then
            JumpToMenuItem(MI_MasterswitchCB_On)
        ElseIf Not FormReader.ActiveForm Is Nothing AndAlso Not FormReader.ActiveForm.ActiveControl Is Nothing Then
            FormReader.ActiveForm.ActiveControl.MasterSwitchComputerBrailleChanged()
        End If
        If str.Sp_MasterswitchCB_off.Trim.Length > 0 Then StandardDialogs.MsgBox.ShowMessage(str.Sp_MasterswitchCB_off, StandardDialogs.MsgBox.enMessageType.hint)
        FormReader.GotInfo()
    End Sub

    ''' <summary>
    ''' All control-type items open the same presentation dialog, parameterized with the settings
    ''' object for that control type.
    ''' </summary>
    Private Sub ShowControlsPresentation(ByVal sett As ControlsSettings.Presentation)
        ControlsPres.Show(sett)
    End Sub
    Private Sub MI_MenuPresentation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MenuPresentation.Click
        MenPresentation.Show()
    End Sub
    Private Sub MI_Accelerators_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Accelerators.Click
        Accelerators.Show()
    End Sub
    Private Sub MI_MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MenuItem.Click
        ShowControlsPresentation(ControlsSettings.Menu_Settings)
    End Sub
    Private Sub MI_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Button.Click
        ShowControlsPresentation(ControlsSettings.BT_Settings)
    End Sub
    Private Sub MI_CheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_CheckBox.Click
        ShowControlsPresentation(ControlsSettings.CB_Settings)
    End Sub
    Private Sub MI_TextBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_TextBox.Click
        ShowControlsPresentation(ControlsSettings.TB_Settings)
    End Sub
    Private Sub MI_TextBoxReadonly_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_TextBoxReadonly.Click
        ShowControlsPresentation(ControlsSettings.TBReadonly_Settings)
    End Sub
    Private Sub MI_ListBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_ListBox.Click
        ShowControlsPresentation(ControlsSettings.LB_Settings)
    End Sub
    Private Sub MI_File_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_File.Click
        ShowControlsPresentation(ControlsSettings.FLB_File_Settings)
    End Sub
    Private Sub MI_Folder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Folder.Click
        ShowControlsPresentation(ControlsSettings.FLB_Folder_Settings)
    End Sub
    Private Sub MI_Password_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Password.Click
        PasswordSettings.Show()
    End Sub
    Private Sub MI_Messages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Messages.Click
        MessageSett.Show()
    End Sub

    Private Sub MI_Keyboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Keyboard.Click
        KbdSettings.Show()
    End Sub
    Private Sub MI_DateTime_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_DateTime.Click
        ClkSettings.Show()
    End Sub
    Private Sub MI_AutoSuspend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_AutoSuspend.Click
        SuspSettings.Show()
    End Sub
    Private Sub MI_Battery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Battery.Click
        BattSettings.Show()
    End Sub
    Private Sub MI_CalCompass_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_CalCompass.Click
        CalCompass.Show()
    End Sub
    Private Sub MI_CalBaro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_CalBaro.Click
        CalBarometer.Show()
    End Sub
    Private Sub MI_CalAlti_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_CalAlti.Click
        CalAltimeter.Show()
    End Sub
    Private Sub MI_CalBat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_CalBat.Click
        CalBattery.Show()
    End Sub
    Private Sub MI_Profiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Profiles.Click
        Profiles.Show()
    End Sub

    ''' <summary>
    ''' Creates a new RAM window on each click instead of reusing one.
    ''' </summary>
    Private Sub MI_Memory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Memory.Click
        Dim ram As New RAM
        ram.Show()
    End Sub

    ''' <summary>
    ''' Creates a new alarm debug window on each click.
    ''' </summary>
    Private Sub MI_DebugAlarms_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_DebugAlarms.Click
        Dim f As New frmAlarmDebugWindow
        f.Show()
    End Sub
    Private Sub MI_BrailleDisplayMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_BrailleDisplayMode.Click
        Me.frmBrailleDisplayMode.Show()
    End Sub
#End Region

#Region "Help Menu"
    Friend HelpMenuItems As ArrayList
    ''' <summary>
    ''' The item texts set in HelpMenu_CreateItems are keys: LocalizeAdditionalMenu replaces them
    ''' from the help XML, and only after that can HelpMenu_HideUnusedItems read each item's link.
    ''' </summary>
    Private Sub CreateAndLocalizeHelpMenu()
        MenuHelp = New MenuItem
        Me.MI_Pronto.MenuItems.Add(MenuHelp)
        MenuHelp.Text = "help"
        HelpMenu_CreateItems()
        FormReader.LocalizeAdditionalMenu(MenuHelp, Strings.Pathes.XMLHelpFile, "HelpMenu_Menu")
        HelpMenu_HideUnusedItems()
    End Sub
    ''' <summary>
    ''' Builds the help menu from a comma-separated structure. Each entry becomes a top item
    ''' MI_HelpN, and its number is the count of subitems. For example, "5,2,0" yields MI_Help1 with
    ''' MI_Help1_1 to MI_Help1_5, MI_Help2 with two subitems and MI_Help3 as a clickable leaf.
    ''' </summary>
    Private Sub HelpMenu_CreateItems()
        Dim [structure] As String = ""
        Dim counter1 As Integer, counter2 As Integer
        Dim mi1 As MenuItem, mi2 As MenuItem
        Dim c As Integer
        Dim t As String
        Dim split() As String

        Dim xml As New clsXMLCfgFile
        xml.OpenConfigInfo(Strings.Pathes.Localize(-1) & "\" & Strings.Pathes.XMLHelpFile)
        ' The default structure is written into the file when it is missing, but saved only in
        ' localization-edit mode.
        [structure] = xml.GetOrInitString("HelpMenu_Settings", "HelpMenuStructure", "5,2,0")
        If Config.EditLocalize Then xml.SaveConfigInfo()
        split = [structure].Split(CChar(","))
        counter1 = 1
        For Each t In split
            Try
                ' A non-numeric entry throws here before any item is created, so it is skipped;
                ' counter1 still advances, so later items keep their positional names. A negative
                ' count adds an item with no subitems and no click handler.
                c = Convert.ToInt32(t)
                mi1 = New MenuItem
                mi1.Text = "MI_Help" & counter1.ToString
                Me.MenuHelp.MenuItems.Add(mi1)
                If c = 0 Then
                    AddHandler mi1.Click, AddressOf HelpMenu_ItemClick
                Else
                    For counter2 = 1 To c
                        mi2 = New MenuItem
                        mi2.Text = mi1.Text & "_" & counter2.ToString
                        mi1.MenuItems.Add(mi2)
                        AddHandler mi2.Click, AddressOf HelpMenu_ItemClick
                    Next
                End If
            Catch ex As Exception : End Try
            counter1 += 1
        Next

        ' The About item is always appended after the generated items and opens the version
        ' dialog.
        MI_AboutPronto = New MenuItem
        MI_AboutPronto.Text = "MI_AboutPronto"
        Me.MenuHelp.MenuItems.Add(MI_AboutPronto)
        AddHandler MI_AboutPronto.Click, AddressOf MI_AboutPronto_Click
        ' "test" is used only as a sentinel default: if the About key is missing, a default entry
        ' is written and saved so it can be localized.
        If xml.GetConfigInfoStr("HelpMenu_Menu", "_MI_AboutPronto", "test") = "test" Then
            xml.GetOrInitString("HelpMenu_Menu", "_MI_AboutPronto", "About Pronto!{sc}B'v'7890,Q'v'sc")
            xml.SaveConfigInfo()
        End If

    End Sub
    ''' <summary>
    ''' Only outside localization-edit mode: items without help links are disabled, and the help
    ''' menu itself stays enabled only if at least one direct child remains enabled.
    ''' </summary>
    Private Sub HelpMenu_HideUnusedItems()
        Dim c As Integer = 0
        If Not Config.EditLocalize Then
            HelpMenu_HideUnusedSubitems(MenuHelp, c)
            If c > 0 Then MenuHelp.Enabled = True Else MenuHelp.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Recursive: a leaf counts when its localization data has a non-empty help link, a submenu
    ''' counts when any of its children counts, and the About item always counts. count is raised
    ''' once per enabled direct child of Parent.
    ''' </summary>
    Private Sub HelpMenu_HideUnusedSubitems(ByVal Parent As MenuItem, ByRef count As Integer)
        Dim mi As MenuItem, loc As FormReader.clsLocData
        Dim found As Boolean
        Dim c As Integer
        For Each mi In Parent.MenuItems
            found = False
            c = 0
            If mi Is MI_AboutPronto Then
                found = True
            ElseIf mi.MenuItems.Count > 0 Then
                HelpMenu_HideUnusedSubitems(mi, c)
                found = (c > 0)
            Else
                loc = FormReader.GetLocData(mi)
                If Not loc Is Nothing Then
                    found = (loc.HelpMenu_GetLink <> "")
                End If
            End If
            If found Then
                mi.Enabled = True
                count += 1
            Else : mi.Enabled = False : End If
        Next
    End Sub
    ''' <summary>
    ''' Opens the item's help link through AppManager when the file exists; otherwise it beeps an
    ''' error and speaks "file not found". Items without localization data do nothing.
    ''' </summary>
    Private Sub HelpMenu_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim hfile As String
        Dim loc As FormReader.clsLocData
        Dim exit_app As Boolean = False
        loc = FormReader.GetLocData(CType(sender, MenuItem))
        If Not loc Is Nothing Then
            hfile = loc.HelpMenu_GetLink()
            If File.Exists(hfile) Then
                AppManager.OfferFile(hfile, Nothing, exit_app)
            Else
                Audio.beep(Audio.enBeep.err)
                Audio.SpeakerSystem.speak(str.Sp_FileNotFound)
            End If
        End If
    End Sub
    Private Sub MI_AboutPronto_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        VersionInfo.Show()
    End Sub

#End Region

#Region "G-plus keys"
    ''' <summary>
    ''' Sets consumed to True up front and resets it to False for unmatched keys. mute_volume is
    ''' True only on devices without hardware volume control, so the volume keys are handled here
    ''' only on those devices.
    ''' </summary>
    Friend Sub GFunctions(ByVal ie As Pronto.Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        Dim mute_volume As Boolean = True
        If Config.DeviceHasVolumeControl Then mute_volume = False
        Dim active_app_type As String
        Try
            ' Without an active form the access throws, and the app type falls back to an empty
            ' string, so the D25 key is still handled.
            active_app_type = FormReader.ActiveForm.pF.GetType.Name
        Catch ex As Exception
            active_app_type = ""
        End Try
        consumed = True
        If ie.DeviceKeyString = "D25" AndAlso active_app_type <> "clsAppTFBrailleDisp" Then
            'route-key 25 left
            Audio.Manager.kill(Audio.enPriority.NORMAL, False)
            toggle_volume()
        ElseIf mute_volume Then
            Select Case ie.DeviceKeyString
                Case "B7S4"
                    set_volume(0)
                Case "B3S4"
                    set_volume(1)
                Case "B2S4"
                    set_volume(2)
                Case "B1S4"
                    set_volume(3)
                Case "B4S4"
                    set_volume(4)
                Case "B5S4"
                    set_volume(5)
                Case "B6S4"
                    set_volume(6)
                Case "B8S4"
                    set_volume(7)
                Case "B37S4"
                    set_volume(-1)
                Case "B68S4"
                    set_volume(-2)
                Case Else
                    consumed = False
            End Select
        Else : consumed = False : End If

    End Sub
    ''' <summary>
    ''' Runs only if no earlier handler consumed the key; the eight key strings select profiles 1 to
    ''' 8, and any other key leaves consumed False.
    ''' </summary>
    Friend Sub GFunctions2(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        If Not consumed Then
            consumed = True
            Select Case ie.DeviceKeyString
                Case "B1S1"
                    Profiles.UseProfile(1)
                Case "B2S1"
                    Profiles.UseProfile(2)
                Case "B3S1"
                    Profiles.UseProfile(3)
                Case "B4S1"
                    Profiles.UseProfile(4)
                Case "B5S1"
                    Profiles.UseProfile(5)
                Case "B6S1"
                    Profiles.UseProfile(6)
                Case "B7S1"
                    Profiles.UseProfile(7)
                Case "B8S1"
                    Profiles.UseProfile(8)
                Case Else : consumed = False
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Example: 21.37 °C becomes 70.466 °F in Fahrenheit mode and is shown as "70.5"; the number is
    ''' formatted with the application culture before it replaces _X_.
    ''' </summary>
    Private Sub ShowTemp(ByVal temp As Double)
        If Config.Ambient_Fahrenheit Then
            'cent_to_fahr : f = (9/5)*c+32)
            temp = 32 + 1.8 * temp
        End If
        Dim msg_sp As String, msg_brl As String
        Dim s As String = Math.Round(temp, 1).ToString(Strings.MyCultureInfo)
        If Config.Ambient_Fahrenheit Then
            msg_sp = str_ambient.temp_X_fahrenheit_sp.Replace("_X_", s)
            msg_brl = str_ambient.temp_X_fahrenheit_brl.Replace("_X_", s)
        Else
            msg_sp = str_ambient.temp_X_degree_sp.Replace("_X_", s)
            msg_brl = str_ambient.temp_X_degree_brl.Replace("_X_", s)
        End If
        StandardDialogs.MsgBox.ShowMessage(msg_brl, msg_sp, StandardDialogs.MsgBox.enMessageType.SKey)
    End Sub
    ''' <summary>
    ''' The rating is chosen from the original hPa value, not the converted one: below 990 gives
    ''' entry 0, below 1030 entry 1, otherwise entry 2. For example, 1013 hPa is shown as 14.69 psi
    ''' with rating entry 1.
    ''' </summary>
    Private Sub ShowAirPress(ByVal p_norm As Double)
        Dim msg_brl As String

        Dim p As Double
        If Config.Ambient_psi Then 'hpa_to_psi : psi = (1hpa   = 0.014503773773375084 psi * hpa)
            p = 0.014503773773375084 * p_norm
        Else : p = p_norm
        End If

        Dim val As String = Math.Round(p, 2).ToString(Strings.MyCultureInfo)
        Dim rating As String
        If p_norm < 990 Then
            rating = str_ambient.baro_rating.Split(CChar(","))(0)
        ElseIf p_norm < 1030 Then
            rating = str_ambient.baro_rating.Split(CChar(","))(1)
        Else : rating = str_ambient.baro_rating.Split(CChar(","))(2)
        End If
        Dim msg_sp As String
        If Config.Ambient_psi Then
            msg_sp = str_ambient.baro_X_psi_rating_Y_sp.Replace("_X_", val).Replace("_Y_", rating)
            msg_brl = str_ambient.baro_X_psi_rating_Y_brl.Replace("_X_", val).Replace("_Y_", rating)
        Else : msg_sp = str_ambient.baro_X_mbar_rating_Y_sp.Replace("_X_", val).Replace("_Y_", rating)
            msg_brl = str_ambient.baro_X_mbar_rating_Y_brl.Replace("_X_", val).Replace("_Y_", rating)
        End If
        StandardDialogs.MsgBox.ShowMessage(msg_brl, msg_sp, StandardDialogs.MsgBox.enMessageType.SKey)
    End Sub
    ''' <summary>
    ''' Example: 100 m becomes 328.08 ft in feet mode and is shown as "328.1".
    ''' </summary>
    Private Sub ShowAlti(ByVal alti As Double)
        Dim msg_brl As String
        If Config.Ambient_feet Then '1m = 3.2808398950131235ft; 
            alti = 3.2808398950131235 * alti
        End If
        Dim s As String = Math.Round(alti, 1).ToString(Strings.MyCultureInfo)
        Dim msg_sp As String
        If Config.Ambient_feet Then
            msg_sp = str_ambient.alti_X_feet_sp.Replace("_X_", s)
            msg_brl = str_ambient.alti_X_feet_brl.Replace("_X_", s)
        Else
            msg_sp = str_ambient.alti_X_meter_sp.Replace("_X_", s)
            msg_brl = str_ambient.alti_X_meter_brl.Replace("_X_", s)
        End If
        StandardDialogs.MsgBox.ShowMessage(msg_brl, msg_sp, StandardDialogs.MsgBox.enMessageType.SKey)
    End Sub
    Private Sub ShowCompass(ByVal comp As Double)
        Dim msg_brl As String

        Dim m As ArrayList = Strings.ConvertToWordList(str_ambient.compass_directions)
        ' Adding 11.25 (half of a 22.5° sector) centres each sector on its direction. Values of
        ' 360 or more wrap to 0, so 350° becomes 361 and then 1.
        Dim d As Integer = Convert.ToInt32(comp + 11.25)
        If d >= 360 Then
            d -= 360
        End If
        ' Maps 0 to 359 onto indices 1 to 16 in 22.5° steps. For example, 100° becomes 111, then
        ' 1110 \ 225 = 4, then index 5; 350° gives index 1, the same as 0°.
        d = 10 * d \ 225 + 1
        msg_brl = CStr(m(d))
        Dim msg_sp As String = CStr(m(0)) & " " & CStr(m(d))
        StandardDialogs.MsgBox.ShowMessage(msg_brl, msg_sp, StandardDialogs.MsgBox.enMessageType.SKey)
    End Sub
    ''' <summary>
    ''' When volume changes are spoken, current speech is stopped and mute is lifted just long
    ''' enough to announce the new level, then the previous mute state is restored.
    ''' </summary>
    Private Sub set_volume(ByVal vol As Integer)
        If Audio.Manager.SpeakVolumeChanges Then
            Dim m As Boolean = Audio.clsSpeaker.common.mute
            Audio.Manager.kill(Audio.enPriority.NORMAL, False)
            Audio.clsSpeaker.common.mute = False
            SetMasterVolume(vol)
            speak_volume()
            Audio.clsSpeaker.common.mute = m
        Else
            SetMasterVolume(vol)
            Audio.SaveSettings()
        End If
    End Sub
    ''' <summary>
    ''' vol must be -1, -2 or 0 to 7: the non-negative values index the eight-step table (0 gives
    ''' 10, 7 gives 100). The relative steps change the current volume by 5 without clamping here.
    ''' </summary>
    Private Sub SetMasterVolume(ByVal vol As Integer)
        Dim vol_steps As Integer() = {10, 25, 45, 60, 75, 83, 90, 100}
        If vol = -1 Then
            Audio.Mixer.MasterVolume -= 5
        ElseIf vol = -2 Then
            Audio.Mixer.MasterVolume += 5
        Else : Audio.Mixer.MasterVolume = vol_steps(vol)
        End If
        Audio.SaveSettings()
    End Sub

    ''' <summary>
    ''' Temporarily raises a volume below 20 so the announcement is audible, while still speaking
    ''' the real value. For example, at 10 it plays at 20, says "volume 10", then returns to 10.
    ''' </summary>
    Private Sub speak_volume()
        Dim vol As Integer = Audio.Mixer.MasterVolume
        If vol < 20 Then Audio.Mixer.MasterVolume = 20
        Audio.SpeakerSystem.speak(str.Sp_Volume & " " & vol.ToString, Nothing, False)
        Audio.Mixer.MasterVolume = vol
    End Sub
    ''' <summary>
    ''' old is True when speech is currently on. Mute is lifted so the confirmation can be heard,
    ''' then set to old, which inverts the previous state: on becomes off and off becomes on.
    ''' </summary>
    Private Sub toggle_volume()
        Dim old As Boolean = Not Audio.clsSpeaker.common.mute
        Audio.clsSpeaker.common.mute = False
        If old Then
            Audio.SpeakerSystem.speak(str.Sp_SpeechOff, Nothing, False)
        Else : Audio.SpeakerSystem.speak(str.Sp_SpeechOn, Nothing, False)
        End If
        Audio.clsSpeaker.common.mute = old
    End Sub
    ''' <summary>
    ''' The long or short time pattern follows the S4 settings; speech uses NumbersAsWords so digits
    ''' are read as words.
    ''' </summary>
    Private Sub show_time()
        Dim t As Date = ProntoLib.Clock.LocalTime
        Dim ts As String
        If DateTime.Settings.S4_UseLongTimePattern Then
            ts = DateTime.Time2HMSStr(t)
        Else : ts = DateTime.Time2HMStr(t)
        End If
        StandardDialogs.MsgBox.ShowMessage(ts, ts, StandardDialogs.MsgBox.enMessageType.SKey, ParserControl.NumbersAsWords)
    End Sub
    Private Sub show_date()
        Dim d As Date = ProntoLib.Clock.LocalTime
        Dim ds As String
        If DateTime.Settings.S4_UseLongDatePattern Then
            ds = DateTime.Date2LStr(d)
        Else
            ds = DateTime.Date2Str(d)
        End If
        StandardDialogs.MsgBox.ShowMessage(ds, ds, StandardDialogs.MsgBox.enMessageType.SKey)
    End Sub

    ''' <summary>
    ''' The charge state text is filled in only on AC power (maintenance when charging is done,
    ''' quick charge otherwise); on battery the placeholder is replaced with an empty string.
    ''' </summary>
    Private Sub speak_accu()
        Dim pc As Integer = Power.Charge
        Dim c As String = ""
        If ProntoLib2.PowerManagement.ACPower Then
            If ProntoLib2.PowerManagement.ChargeDone Then : c = Power.Power_Strings.accu_preservecharge
            Else : c = Power.Power_Strings.accu_quickcharge
            End If
        End If
        Dim msg_sp As String = Power.Power_Strings.accu_X_percent_CHARGESTATE_sp.Replace("_X_", pc.ToString).Replace("_CHARGESTATE_", c)
        Dim msg_brl As String = Power.Power_Strings.accu_X_percent_CHARGESTATE_brl.Replace("_X_", pc.ToString).Replace("_CHARGESTATE_", c)
        StandardDialogs.MsgBox.ShowMessage(msg_brl, msg_sp, StandardDialogs.MsgBox.enMessageType.SKey)
    End Sub

    ''' <summary>
    ''' Power events are routed to this form so that warnings and suspend requests reach the user
    ''' regardless of which form is active.
    ''' </summary>
    Private Sub ConnectToPwrEvents()
        AddHandler Power.LoBattWarning, AddressOf ON_LoBattWarning
        AddHandler Power.ShutDownWarning, AddressOf ON_ShutDownWarning
        AddHandler Power.RequestSuspend, AddressOf ON_RequestSuspend
    End Sub
    ''' <summary>
    ''' A negative percentage is shown as 0.
    ''' </summary>
    Private Sub ON_LoBattWarning(ByVal percent As Integer)
        If percent < 0 Then percent = 0 'how can this happen ?
        Dim msg_sp As String = Power.Power_Strings.accu_warn_X_percent_sp.Replace("_X_", percent.ToString)
        Dim msg_brl As String = Power.Power_Strings.accu_warn_X_percent_brl.Replace("_X_", percent.ToString)
        StandardDialogs.MsgBox.ShowMessage(msg_brl, msg_sp, StandardDialogs.MsgBox.enMessageType.warning)
    End Sub
    ''' <summary>
    ''' Level 0 warns that switch-off is near and level 1 that it is immediate; any other level
    ''' shows empty texts.
    ''' </summary>
    Private Sub ON_ShutDownWarning(ByVal level As Integer)
        Dim msg_sp As String = ""
        Dim msg_brl As String = ""
        Select Case level
            Case 0 : msg_sp = Power.Power_Strings.accu_switchoff_soon_sp : msg_brl = Power.Power_Strings.accu_switchoff_soon_brl
            Case 1 : msg_sp = Power.Power_Strings.accu_switchoff_now_sp : msg_brl = Power.Power_Strings.accu_switchoff_now_brl
        End Select
        StandardDialogs.MsgBox.ShowMessage(msg_brl, msg_sp, StandardDialogs.MsgBox.enMessageType.warning)
    End Sub
    Private Sub ON_RequestSuspend()
        Suspend.prepare()
    End Sub
#End Region

    ''' <summary>
    ''' Consumed keys from earlier handlers are left alone. For a matched key, consumed stays True;
    ''' only unmatched counts or presses reset it. For S1 and S3, count is the number of presses,
    ''' and sensor readings arrive asynchronously through the callback passed to Ambient.
    ''' </summary>
    Private Sub AppManager_On_GlobalKeys(ByVal ie As Pronto.Keyboard.clsDeviceKeys, ByRef consumed As Boolean) Handles AppManager.On_GlobalKeys
        If consumed Then Exit Sub
        consumed = True
        Select Case ie.DeviceKeyString
            Case "S1"
                ' A long S1 press is passed on unconsumed for other handlers.
                If ie.IsPressedLong Then : consumed = False : Else
                    Select Case ie.count
                        Case 1 : Ambient.RequTemp(AddressOf ShowTemp)
                        Case 2 : Ambient.RequPressure(AddressOf ShowAirPress)
                        Case 3 : Ambient.RequAltitude(AddressOf ShowAlti)
                        Case Else : consumed = False
                    End Select
                End If
            Case "S3"
                If ie.IsPressedLong Then
                    AppManager.SwitchOn()
                    S3_long_functionality()
                Else
                    Select Case ie.count
                        Case 1
                            ' A single S3 press switches to the menu only when the menu reader
                            ' isn't already active; the key is consumed either way.
                            If Not FormReader.Active Then : FormReader.SwitchMenu() : End If
                        Case 2 : speak_accu()
                        Case 3 : Ambient.RequCompass(AddressOf ShowCompass)
                        Case Else : consumed = False
                    End Select
                End If
            ' When already focused, the power key re-announces the menu and restores the position;
            ' otherwise it brings the form forward, and Activated does the same.
            Case "S23" 'power-key
                AppManager.SwitchOn()
                If Me.Focused Then
                    ProntoMenu_Msg()
                    FormReader.GotInfo()
                    ResetMenu()
                Else : ShowMe() : End If
            Case "S4"
                ' A very long S4 press suspends; a press that is long but not very long is
                ' consumed without any action.
                If ie.IsPressedVeryLong Then
                    Suspend.prepare()
                ElseIf Not ie.IsPressedLong Then
                    Select Case ie.count
                        Case 1 : show_time()
                        Case 2 : show_date()
                        Case Else : consumed = False
                    End Select
                End If
            ' Other keys are checked against main-menu shortcuts only while the device is fully
            ' on.
            Case Else
                consumed = False
                If Power.Status = Power.enStatus.ProntoIsOn Then FormReader.check_MainMenuShortcuts(ie, consumed)
        End Select
    End Sub
    ''' <summary>
    ''' When the menu is focused, a second long S3 climbs one level: from a deep item to its
    ''' top-level item, and from a top-level or unrooted item to the first enabled item. When not
    ''' focused, the form is shown at the top-level item, except inside the help menu, where the
    ''' exact item is kept.
    ''' </summary>
    Friend Sub S3_long_functionality()
        Dim main As MenuItem = MenuRoot(LastSelectedMenuItem)
        If Me.Focused Then
            If main Is Nothing OrElse main Is LastSelectedMenuItem Then
                LastSelectedMenuItem = Nothing
            Else : LastSelectedMenuItem = main : End If
            ProntoMenu_Msg()
            ResetMenu()
            FormReader.ShowActiveControl(FormReader.enPresentationType.FormGotFocus, True, True, False)
        Else
            If main Is MenuHelp Then
            Else : LastSelectedMenuItem = MenuRoot(LastSelectedMenuItem) : End If
            ShowMe()
        End If
    End Sub
    ''' <summary>
    ''' Only make codes (key presses, not releases) that no one handled are checked for menu
    ''' shortcuts, and only while the device is on.
    ''' </summary>
    Private Sub AppManager_On_GlobalPS2Keys(ByVal e As Pronto.Keyboard.clsPS2Keys) Handles AppManager.On_GlobalPS2Keys
        If e.Handled Then Exit Sub
        If e.IsMakeCode And Power.Status = Power.enStatus.ProntoIsOn Then
            Dim k As Keys = e.KeyData
            FormReader.check_MainMenuShortcuts(e)
        End If
    End Sub
    ''' <summary>
    ''' Dispatches by object identity to the matching click handler with a Nothing sender, which the
    ''' toggle handlers use to skip moving the menu selection. Unknown items are ignored.
    ''' </summary>
    Friend Sub AppManager_InternalMenuItem(ByVal mi As MenuItem)
        If mi Is MI_SystemVoice Then
            Me.MI_SystemVoice_Click(Nothing, Nothing)
        ElseIf mi Is MI_ReadingVoice Then
            Me.MI_ReadingVoice_Click(Nothing, Nothing)
        ElseIf mi Is MI_Mixer Then
            Me.MI_Mixer_Click(Nothing, Nothing)
        ElseIf mi Is MI_Equalizer Then
            Me.MI_Equalizer_Click(Nothing, Nothing)
        ElseIf mi Is MI_microphone Then
            Me.MI_microphone_Click(Nothing, Nothing)
        ElseIf mi Is MI_HelpSettings Then
            Me.MI_HelpSettings_Click(Nothing, Nothing)
        ElseIf mi Is MI_LastMessage Then
            Me.MI_LastMessage_Click(Nothing, Nothing)
        ElseIf mi Is MI_MessageList Then
            Me.MI_MessageList_Click(Nothing, Nothing)
        ElseIf mi Is MI_FocusedElement Then
            Me.MI_FocusedElement_Click(Nothing, Nothing)
        ElseIf mi Is MI_SpeechDictionary Then
            Me.MI_SpeechDictionary_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlPresentation Then
            Me.MI_BrlPresentation_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlCursorRead Then
            Me.MI_BrlCursorRead_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlCursorEdit Then
            Me.MI_BrlCursorEdit_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlCursorGrade2 Then
            Me.MI_BrlCursorGrade2_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlFavCodes Then
            Me.MI_BrlFavCodes_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlDefaultCodes Then
            Me.MI_BrlDefaultCodes_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlStandardTables Then
            Me.MI_BrlStandardTables_Click(Nothing, Nothing)
        ElseIf mi Is MI_HideDots7and8 Then
            Me.MI_HideDots7and8_Click(Nothing, Nothing)
        ElseIf mi Is MI_ShowDots7and8 Then
            Me.MI_ShowDots7and8_Click(Nothing, Nothing)
        ElseIf mi Is MI_MasterswitchCB_On Then
            Me.MI_MasterswitchCB_On_Click(Nothing, Nothing)
        ElseIf mi Is MI_MasterswitchCB_Off Then
            Me.MI_MasterswitchCB_Off_Click(Nothing, Nothing)
        ElseIf mi Is MI_MenuPresentation Then
            Me.MI_MenuPresentation_Click(Nothing, Nothing)
        ElseIf mi Is MI_Accelerators Then
            Me.MI_Accelerators_Click(Nothing, Nothing)
        ElseIf mi Is MI_MenuItem Then
            Me.MI_MenuItem_Click(Nothing, Nothing)
        ElseIf mi Is MI_Button Then
            Me.MI_Button_Click(Nothing, Nothing)
        ElseIf mi Is MI_CheckBox Then
            Me.MI_CheckBox_Click(Nothing, Nothing)
        ElseIf mi Is MI_TextBox Then
            Me.MI_TextBox_Click(Nothing, Nothing)
        ElseIf mi Is MI_TextBoxReadonly Then
            Me.MI_TextBoxReadonly_Click(Nothing, Nothing)
        ElseIf mi Is MI_ListBox Then
            Me.MI_ListBox_Click(Nothing, Nothing)
        ElseIf mi Is MI_File Then
            Me.MI_File_Click(Nothing, Nothing)
        ElseIf mi Is MI_Folder Then
            Me.MI_Folder_Click(Nothing, Nothing)
        ElseIf mi Is MI_Password Then
            Me.MI_Password_Click(Nothing, Nothing)
        ElseIf mi Is MI_Messages Then
            Me.MI_Messages_Click(Nothing, Nothing)
        ElseIf mi Is MI_Keyboard Then
            Me.MI_Keyboard_Click(Nothing, Nothing)
        ElseIf mi Is MI_DateTime Then
            Me.MI_DateTime_Click(Nothing, Nothing)
        ElseIf mi Is MI_AutoSuspend Then
            Me.MI_AutoSuspend_Click(Nothing, Nothing)
        ElseIf mi Is MI_Battery Then
            Me.MI_Battery_Click(Nothing, Nothing)
        ElseIf mi Is MI_CalCompass Then
            Me.MI_CalCompass_Click(Nothing, Nothing)
        ElseIf mi Is MI_CalBaro Then
            Me.MI_CalBaro_Click(Nothing, Nothing)
        ElseIf mi Is MI_CalAlti Then
            Me.MI_CalAlti_Click(Nothing, Nothing)
        ElseIf mi Is MI_CalBat Then
            Me.MI_CalBat_Click(Nothing, Nothing)
        ElseIf mi Is MI_Profiles Then
            Me.MI_Profiles_Click(Nothing, Nothing)
        ElseIf mi Is MI_AboutPronto Then
            MI_AboutPronto_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' After wake-up the menu starts again at the first enabled item, and the storage check is
    ''' re-armed to run 5 seconds later.
    ''' </summary>
    Private Sub AppManager_On_WakeUp() Handles AppManager.On_WakeUp
        LastSelectedMenuItem = Nothing
        StorageMedia.On_WakeUp()
    End Sub
    Private Sub AppManager_On_MediaChanged(ByVal Path As String, ByVal inserted As Boolean) Handles AppManager.On_MediaChanged
        StorageMedia.On_MediaChanged(Path, inserted)
    End Sub
    ''' <summary>
    ''' Restores the menu position after the menu closes, but only while the menu reader is active.
    ''' </summary>
    Private Sub FormReader_ON_MenuClosed(ByVal manually As Boolean) Handles FormReader.ON_MenuClosed
        If FormReader.Active Then ResetMenu()
    End Sub
    ''' <summary>
    ''' Tracks every item the reader moves to. Jumping by typed characters is allowed only for
    ''' subitems of a help group (grandparent MenuHelp); items directly under MenuHelp don't
    ''' qualify.
    ''' </summary>
    Private Sub FormReader_ON_MenuItemChanged(ByVal mi As System.Windows.Forms.MenuItem) Handles FormReader.ON_MenuItemChanged
        If mi Is Nothing Then Exit Sub
        LastSelectedMenuItem = mi
        Dim inHMenu As Boolean = False
        Try
            ' The cast throws when the parent is not a MenuItem (for example a top-level menu
            ' under the MainMenu); the Catch then leaves inHMenu False.
            If mi.Parent IsNot Nothing AndAlso CType(mi.Parent, MenuItem).Parent Is MenuHelp Then inHMenu = True
        Catch ex As Exception : End Try
        If inHMenu Then
            FormReader.Menu_AllowJumpByCharInput(True)
        Else
            FormReader.Menu_AllowJumpByCharInput(False)
        End If
    End Sub

#End Region

End Class

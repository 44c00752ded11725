Option Strict On

Imports System.Windows.Forms

Partial Public Class AppManager
    Private AppForm As Windows.Forms.Form

    ''' <summary>
    ''' One of a series of events indicating that the event to be wakened up is 
    ''' ProntoLauncher and the pronto is about to dissolve into nothingness.
    ''' ProntoLauncher is initiated when pressing the on/off button.
    ''' Instead of turning ProntoLauncher off indeed, the pronto is only suspended. 
    ''' Therefore ProntoLauncher thinks it is the login manager and wakes the pronto 
    ''' up later on.
    ''' When waking up, Button OnOff is pressed as if you only had pressed it a second 
    ''' time. 
    ''' Other programs don't see all these details, they only receive events 
    ''' such as On_Suspending, On_WakeUp and On_SwitchOn.
    ''' </summary>
    Public Shared Event On_Suspending()

    ''' <summary>
    ''' One of a series of events indicating that the event to be wakened up is 
    ''' ProntoLauncher and the pronto is about to dissolve into nothingness.
    ''' ProntoLauncher is initiated when pressing the on/off button.
    ''' Instead of turning ProntoLauncher off indeed, the pronto is only suspended. 
    ''' Therefore ProntoLauncher thinks it is the login manager and wakes the pronto 
    ''' up later on.
    ''' When waking up, Button OnOff is pressed as if you only had pressed it a second 
    ''' time. 
    ''' Other programs don't see all these details, they only receive events 
    ''' such as On_Suspending, On_WakeUp and On_SwitchOn.
    ''' </summary>
    Public Shared Event On_WakeUp()

    ''' <summary>
    ''' One of a series of events indicating that the event to be wakened up is 
    ''' ProntoLauncher and the pronto is about to dissolve into nothingness.
    ''' ProntoLauncher is initiated when pressing the on/off button.
    ''' Instead of turning ProntoLauncher off indeed, the pronto is only suspended. 
    ''' Therefore ProntoLauncher thinks it is the login manager and wakes the pronto 
    ''' up later on.
    ''' When waking up, Button OnOff is pressed as if you only had pressed it a second 
    ''' time. 
    ''' Other programs don't see all these details, they only receive events 
    ''' such as On_Suspending, On_WakeUp and On_SwitchOn.
    ''' </summary>
    Public Shared Event On_SwitchOn()

    ''' <summary>
    ''' Called when a global key has been pressed. 
    ''' </summary>
    ''' <param name="ie">a structure containing infos about the pressed keys</param>
    ''' <param name="consumed">it should be given here ByRef to ensure that the information whether or not it has been consumed is submitted back</param>
    ''' <remarks>
    ''' This event can be used for global keyboard shortcuts. 
    ''' The interfaces from OpenBook, AIR, Om SVOX Compiego G2, and Searchmaster do use this to execute other programs.
    ''' Note that you are treading on thin ice, if you subscribe to a Device-Key: It can break the SuperPronto control panel.
    ''' </remarks>
    Public Event On_GlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)

    ''' <summary>
    ''' Called when a global PS2 key has been pressed. 
    ''' </summary>
    ''' <param name="e">a structure containing infos about the pressed PS2 key</param>
    ''' <remarks>
    ''' This event can be used for global keyboard shortcuts. 
    ''' The interfaces from SVOX, AIR, Om, and Open-Book do use it to execute other programs.
    ''' </remarks>
    Public Event On_GlobalPS2Keys(ByVal e As Keyboard.clsPS2Keys)

    ''' <summary>
    ''' This Event is called must be used if you want to be notified if a key is pressed while in BrailleDisplayMode (braillemode.vb).
    ''' This allows writing Interfaces for any program to enter 
    ''' BrailleDisplayMode or any other mode. An example would be a screenreader that uses the BrailleDisplay as an output device.
    ''' </summary>
    ''' <param name="ie">The keys that were pressed while in BrailleDisplayMode.</param>
    Public Event On_BrailleDisplayMode_CustomShortcut(ByVal ie As Keyboard.clsDeviceKeys)


    ''' <summary>
    ''' SuperPronto has recognized that ProntoLauncher wants to suspend the pronto, which
    ''' would result in turning off SuperPronto if event On_Suspending would not have been handled.
    ''' Events On_RequestSuspend and On_RequestSuspendAborted allow to interfere.
    ''' In the best case the request is denied or I/O is disabled such that ProntoLauncher does not
    ''' notice an outside application and suspend the pronto anyway.
    ''' May be used by applications with auto-off-feature like interfaces.
    ''' </summary>
    ''' <param name="deny">if handler sets this to true, the request is denied and suspension is aborted</param>
    ''' <remarks>
    ''' Twin event: On_RequestSuspendAborted
    ''' </remarks>
    Public Event On_RequestSuspend(ByRef deny As Boolean)

    ''' <summary>
    ''' SuperPronto has recognized that ProntoLauncher wants to suspend the pronto, which
    ''' would result in turning off SuperPronto if event On_Suspending would not have been handled.
    ''' Event On_RequestSuspend was raised before and one program did reject the request.
    ''' Most times an enabling of I/O should be performed as a result of this event.
    ''' </summary>
    ''' <remarks>
    ''' Twin event: On_RequestSuspend
    ''' </remarks>
    Public Event On_RequestSuspendAborted()

    ''' <summary>
    ''' Raised when a new file should be opened or when the existing file should be closed.
    ''' Consumer applications like document readers should process this event and set "consumed" to true after handling the event. 
    ''' If consumed is true any other application must not process the event. 
    ''' The File opened by the SuperPronto 3.x Browser, doesn't return a string "<name>" as File
    ''' but instead the full path e.g. "file:\\MyDirectory\MyFile.txt".
    '''
    ''' SuperPronto guarantees that consumed has not been set to true when the event OfferFile is raised.
    ''' Applications can raise the event for purposes other than selecting files for reading.
    ''' If SelectedFile contains an empty string, the "Close" action was requested instead of "Shortcut".
    ''' Implementations in Pronto30 up to the present (at least for System, Browser and Dictionary) 
    ''' close the previously opened if an empty string is passed as SelectedFile. 
    ''' 
    ''' If MarkedFiles is an empty string, the Browser assumes that the file has been selected. 
    ''' Clicking of a shortcut that points to a file, opens the shortcut with its attached application.
    ''' </summary>
    Public Event On_FileOffered(ByVal SelectedFile As String, ByVal MarkedFiles As ArrayList, ByRef consumed As Boolean)

    ''' <summary>
    ''' Raised when a media was inserted or removed. path contains the directory that is
    ''' mounted (or was mounted before)
    ''' </summary>
    ''' <param name="path">path where the medium is mounted</param>
    ''' <param name="inserted">if true, media is mounted else media was unmounted</param>
    Public Shared Event On_MediaChanged(ByVal Path As String, ByVal inserted As Boolean)
    ''' <summary>
    ''' Raised when a new file's been saved. This is usefull for an update server client.
    ''' Usually we call it after saving a configuration file.  
    ''' In organizers it's raised if a new note, record or datebase has been saved.
    ''' </summary>
    Public Shared Event On_FileSaved(ByVal Filename As String)

    ''' <summary>
    ''' New active form appeared
    ''' </summary>
    ''' <remarks>
    ''' Events like a new start menu or browser opening before the sending apps form can be closed.
    ''' </remarks>
    Public Shared Event On_NewActiveForm(ByVal form As Windows.Forms.Form)

    ''' <summary>
    ''' New active control was selected
    ''' </summary>
    Public Shared Event On_NewActiveControl(ByVal ctrl As FormReader.clsControl)

    ''' <summary>
    ''' If the clock has been set this event is raised
    ''' </summary>
    Public Shared Event On_ClockChanged()

    ''' <summary>
    ''' If the timezone has been changed, this event is raised. 
    ''' This event is important if you have a server watching the
    ''' client which syncrhronizes by using a heartbeat. 
    ''' </summary>
    Public Shared Event On_TimezoneChanged()

    ''' <summary>
    ''' This event is raised when the user clicks on a menu item
    ''' </summary>
    Public Event On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem)


    ''' <summary>
    ''' A list of active AppManager objects.
    ''' </summary>
    Private Shared MyInstances As New ArrayList

    ''' <summary>
    ''' Send the SwitchOn event (if it was off)
    ''' </summary>
    Public Sub SwitchOn()
        If Power.Status = Power.enStatus.ProntoIsOn Then
        ElseIf Power.Status = Power.enStatus.SuspendRequested Then
            Power.Status = Power.enStatus.ProntoIsOn
            RaiseEvent On_RequestSuspendAborted()
        Else
            '' Switch On was requested by the user, no program was running
            Power.Status = Power.enStatus.ProntoIsOn
            RaiseEvent On_SwitchOn()
            Audio.beep(Audio.enBeep.switchon, False)
        End If
    End Sub

    ''' <summary>
    ''' Resets the auto-off-counter
    ''' </summary>
    Public Sub AutoPowerOff_ResetCounter()
        AutoPowerOff.ResetCounter()
    End Sub


    Shared Sub New()
        AddHandler ProntoLib.ProntoInputEx.OnMediaChanged, AddressOf AppManager.MediaChanged.On_ProntoLib_MediaChanged
    End Sub

    Public Sub New(ByVal AppForm As Windows.Forms.Form)
        MyBase.New()
        Me.AppForm = AppForm
        MyInstances.Add(Me)
        If Config.EditLocalize Then
            Globals.err_file.write("loading " & AppForm.GetType.Name, False)
        End If
    End Sub

    ''' <summary>
    ''' Raises the "On_FileSaved" event. 
    ''' </summary>
    ''' <param name="Filename">
    ''' Filename may contain a full path or just a file-name. Filename is passed as it is to all registered AppManagers.
    ''' </param>
    Public Sub Notify_FileSaved(ByVal Filename As String)
        RaiseEvent On_FileSaved(Filename)
    End Sub

    ''' <summary>
    ''' Notifies AppManagers about new active controls.
    ''' </summary>
    Friend Shared Sub Notify_NewActiveControl(ByVal ctrl As FormReader.clsControl)
        RaiseEvent On_NewActiveControl(ctrl)
    End Sub

    ''' <summary>
    ''' Lets applications know that the clock was set.
    ''' </summary>
    Friend Shared Sub Notify_ClockChanged()
        RaiseEvent On_ClockChanged()
    End Sub

    ''' <summary>
    ''' Lets applications know that the timezone has changed.
    ''' </summary>
    Friend Shared Sub Notify_TimezoneChanged()
        RaiseEvent On_TimezoneChanged()
    End Sub

    ''' <summary>
    ''' If the Form belongs to an AppManager, that AppManager is moved towards the front
    ''' of the list and the event On_NewActiveForm is raised.
    ''' </summary>
    Friend Shared Sub NewActiveForm(ByVal form As Windows.Forms.Form)
        Dim i As Integer = 0
        Dim appman As AppManager
        For Each appman In MyInstances
            If appman.AppForm Is form Then
                If i > 1 Then
                    'AppManager is not first in list
                    MyInstances.Remove(appman)
                    MyInstances.Insert(1, appman)
                End If
                RaiseEvent On_NewActiveForm(form)
                Exit For
            End If
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Returns the Menu-Item object (needed for sub-menus)
    ''' </summary>
    ''' <returns>System.Windows.Forms.MenuItem object or nothing if Form is no AppManager.Form</returns>
    Friend Shared Function GetMenuItem(ByVal form As Windows.Forms.Form) As MenuItem
        For Each appman As AppManager In MyInstances
            If appman.AppForm Is form Then
                If appman.MyMenuItem Is Nothing Then
                    Return Nothing
                Else
                    Return appman.MyMenuItem.mi
                End If
            End If
        Next
        Return Nothing
    End Function

    Friend Shared Sub RaiseEvent_OnMenuItemClick(ByVal MenuItem As Windows.Forms.MenuItem)
        Dim done As Boolean = False
        For Each am As AppManager In AppManager.MyInstances
            Dim menItem As clsMenuItemData = am.MyMenuItem
            If menItem IsNot Nothing Then
                If menItem.mi Is MenuItem Then
                    am.RaiseEvent_OnMIClick(MenuItem)
                    done = True
                ElseIf menItem.mi.MenuItems.Count > 0 Then
                    RaiseEvent_OnSubMenu(am, menItem.mi, MenuItem, done)
                End If
            End If
            If done Then Exit For
        Next
        If Not done Then
            Globals.ProntoMenu.AppManager_InternalMenuItem(MenuItem)
        End If
    End Sub
    Private Shared Sub RaiseEvent_OnSubMenu(ByVal app As AppManager, ByVal parent As Windows.Forms.MenuItem, ByVal ref As Windows.Forms.MenuItem, ByRef done As Boolean)
        For Each item As Windows.Forms.MenuItem In parent.MenuItems
            If item Is ref Then
                app.RaiseEvent_OnMIClick(item)
                done = True
            ElseIf item.MenuItems.Count > 0 Then
                AppManager.RaiseEvent_OnSubMenu(app, item, ref, done)
            End If
            If done Then Exit For
        Next
    End Sub
    Private Sub RaiseEvent_OnMIClick(ByVal mi As Windows.Forms.MenuItem)
        RaiseEvent On_MenuItemClick(mi)
    End Sub


    Private WithEvents MyMenuItem As clsMenuItemData

    Public Enum MenuSection
        main = 0
        settings = 1
        game = 2
    End Enum
    Public Function AddMenuItem(ByVal Text As String, Optional ByVal MenuSection As MenuSection = MenuSection.main, Optional ByVal position As Integer = &H3E8) As MenuItem
        If MyMenuItem IsNot Nothing Then Return MyMenuItem.mi
        MyMenuItem = New clsMenuItemData(Text, MenuSection, position, AppForm)
        UpdateMenu(MenuSection)
        Return MyMenuItem.mi
    End Function

    Public Function AddMenuItem(ByVal MenuItem As MenuItem, Optional ByVal MenuSection As MenuSection = MenuSection.main, Optional ByVal position As Integer = &H3E8) As MenuItem
        If MyMenuItem IsNot Nothing Then Return MyMenuItem.mi
        MyMenuItem = New clsMenuItemData(MenuItem, MenuSection, position, AppForm)
        UpdateMenu(MenuSection)
        Return MyMenuItem.mi
    End Function

    Public Sub RemoveMenuItem()
        If MyMenuItem Is Nothing Then Exit Sub
        Dim sect As MenuSection = MyMenuItem.section
        MyMenuItem = Nothing
        UpdateMenu(sect)
    End Sub
    Private Shared Sub UpdateMenu(ByVal MenuSection As MenuSection)
        Dim al As New ArrayList
        For Each appman As AppManager In MyInstances
            If appman.MyMenuItem IsNot Nothing Then
                If appman.MyMenuItem.section = MenuSection Then
                    al.Add(appman.MyMenuItem)
                End If
            End If
        Next
        al.Sort()
        If MenuSection = MenuSection.main Then
            SortMainMenuItems(al)
        End If

        Select Case MenuSection
            Case AppManager.MenuSection.main
                Dim xmi As System.Windows.Forms.MenuItem = Globals.ProntoMenu.Menu.MenuItems(0)
                xmi.MenuItems.Clear()
                If Config.UI_Style = Config.enUI_Style.conversational Then
                    Dim gui As System.Windows.Forms.MenuItem = CType(Globals.ProntoMenu.OrigMainMenu.Item(0), System.Windows.Forms.MenuItem)
                    xmi.MenuItems.Add(gui)
                    For Each amcmi As clsMenuItemData In al
                        xmi.MenuItems.Add(amcmi.mi)
                    Next
                    For Each mi As System.Windows.Forms.MenuItem In Globals.ProntoMenu.OrigMainMenu
                        If mi Is gui Then
                            'Do nothing
                        Else
                            xmi.MenuItems.Add(mi)
                        End If
                    Next
                Else
                    For Each amcmi As clsMenuItemData In al
                        xmi.MenuItems.Add(amcmi.mi)
                    Next
                    For Each mi As System.Windows.Forms.MenuItem In Globals.ProntoMenu.OrigMainMenu
                        xmi.MenuItems.Add(mi)
                    Next
                End If
            Case AppManager.MenuSection.settings
                Dim xmi As System.Windows.Forms.MenuItem = Globals.ProntoMenu.MenuSettings
                xmi.MenuItems.Clear()
                For Each mi As System.Windows.Forms.MenuItem In Globals.ProntoMenu.OrigSettMenu
                    xmi.MenuItems.Add(mi)
                Next
                Dim NewApplications As System.Windows.Forms.MenuItem = xmi.MenuItems(xmi.MenuItems.Count - 1)
                xmi.MenuItems.Remove(NewApplications)
                For Each amcmi As clsMenuItemData In al
                    xmi.MenuItems.Add(amcmi.mi)
                Next
                xmi.MenuItems.Add(NewApplications)
            Case AppManager.MenuSection.game
                Dim xmi As System.Windows.Forms.MenuItem = Globals.ProntoMenu.MenuGames
                xmi.MenuItems.Clear()
                For Each mi As System.Windows.Forms.MenuItem In Globals.ProntoMenu.OrigGamesMenu
                    xmi.MenuItems.Add(mi)
                Next
                For Each amcmi As clsMenuItemData In al
                    xmi.MenuItems.Add(amcmi.mi)
                Next
                If xmi.MenuItems.Count > 0 Then
                    xmi.Enabled = True
                Else
                    xmi.Enabled = False
                End If
        End Select
    End Sub

    Private Shared Sub SortMainMenuItems(ByVal al As ArrayList)
        Dim pos As Integer = -1
        Dim mmio As String = Config.MainMenuItemOrder
        If mmio = "" Then
        Else
            pos = mmio.IndexOf("NewApplications")
            If pos < 0 Then
                pos = mmio.Length
            End If
            For Each mi As clsMenuItemData In al
                mi.position = mmio.IndexOf(mi.AppManagerForm.GetType.Name)
                If mi.position < 0 Then
                    mi.position = pos
                End If
            Next
            al.Sort()
        End If
    End Sub

    Friend Shared Sub SortMenu()
        UpdateMenu(MenuSection.main)
        UpdateMenu(MenuSection.game)
        UpdateMenu(MenuSection.settings)
    End Sub


    Private Sub MyMenuItem_Click(ByVal mi As System.Windows.Forms.MenuItem) Handles MyMenuItem.click
        RaiseEvent On_MenuItemClick(mi)
    End Sub

    ''' <summary>
    ''' OfferFile is called to inform applications when a file has been opened in the browser.
    ''' </summary>
    ''' <param name="SelectedFile">SelectedFile can contain the empty string ("") or the selected file</param>
    ''' <remarks>
    ''' This function is called by the Browser only. However availability of this interface might be interpreted
    ''' as an indication that the browser itself does not terminate when opening a file. 
    ''' If SelectedFile is given as a shortcut ("<...>") and nobody consumed it, it is offered once more without the angle brackets.
    ''' This contains the full path (BACKSLASH is used as DirSeparatorChar) and the .txt extension, e.g. "file:\\My Documents\Shortcuts\ConfigFiles\System.txt"
    ''' 
    ''' If SelectedFile contains an empty string, the file has been closed (usually the browser was closed, consumer of the file should be notified). 
    ''' It is <b>dangerous</b> to call app.close_sp and app.open_sp in a key-event handler, that is
    ''' BEFORE the application returned from sending the key-event. Therefore OfferFile should be used to execute
    ''' these commands. since Pronto3.0rc1 sync_events was changed to execute installed OnKeyPressed event handlers
    ''' before raising the On_Key... events. The check in SendKey was simplified to execute the OnKeyPressed event handler
    ''' if there is one in the case of a running browser or document reader. The old
    ''' behaviour was to execute the OnKeyPressed event handler always unless another application
    ''' was launched by sending a key-event. 
    ''' </remarks>
    Public Shared Sub OfferFile(ByVal SelectedFile As String, ByVal MarkedFiles As ArrayList, ByRef consumed As Boolean)
        If consumed Then Exit Sub
        If MarkedFiles Is Nothing Then MarkedFiles = New ArrayList
        Try
            Dim app As AppManager
            For Each app In MyInstances
                Try
                    app.SendOfferFile(SelectedFile, MarkedFiles, consumed)
                Catch ex As Exception
                    Globals.err_file.write("OfferFile " & app.AppForm.GetType.Name & ": " & ex.ToString, False)
                End Try
                If consumed Then Exit For
            Next
        Catch ex As Exception
            Globals.err_file.write("OfferFile: " & ex.ToString, False)
        End Try
        Try
            If Not consumed AndAlso SelectedFile.StartsWith("<") AndAlso SelectedFile.EndsWith(">") Then
                'Retry in file-notation
                Dim s As String = SelectedFile.Substring(1, SelectedFile.Length - 2)
                Dim app As AppManager
                For Each app In MyInstances
                    Try
                        app.SendOfferFile(s, MarkedFiles, consumed)
                    Catch ex As Exception
                        Globals.err_file.write("OfferFile " & app.AppForm.GetType.Name & ": " & ex.ToString, False)
                    End Try
                    If consumed Then Exit For
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    Friend Sub SendOfferFile(ByVal SelectedFile As String, ByVal MarkedFiles As ArrayList, ByRef consumed As Boolean)
        RaiseEvent On_FileOffered(SelectedFile, MarkedFiles, consumed)
    End Sub

    ''' <summary>
    ''' OfferGlobalKeys can be used to check, if a keystroke should be used as a global keyboard shortcut. 
    ''' This could be applied to any of the function keys (see below), to ESC, SPACE or left or right arrow keys as
    ''' described in "BD-300keyDefinitions.pdf".
    ''' </summary>
    ''' <remarks>
    ''' 1. Do not specify a global command shortcut, that is also used as a regular keyboard navigation 
    ''' or regular screen reading command. Otherwise the pronto will be very hard to use for users which
    ''' don't program. Unfortunately there are only very few key combinations left. Currently (SP3.0re) the
    ''' function keys (F1..F20), can be used,
    ''' as well as the PS2 keys: Backspace, Pageup, Pagedown and Insert. 
    ''' The device keys Esc, Backspace, Space, left arrow, right arrow, (up arrow and down arrow) and some of the special keys
    ''' can be used as global command shortcuts provided they have not been defined as regular
    ''' navigation or reading commands. You are very welcome to enter incompatibilities in the wiki!
    ''' 
    ''' 2. If a device-key is used as global command shortcut, the user is chained to the command
    ''' if he uses the screen reader to read the screen. 
    ''' This causes more pain to him than regular keyboard shortcuts. Unfortunately,
    ''' global command shortcuts are most convenient to use by users which don't program
    ''' SuperPronto. Therefore we turn the sound off when the user presses a global shortcut
    ''' key combination by default. This does not seem to be the optimal solution. 
    ''' There is probably a way to find out that a global command was triggered instead of terminating
    ''' a piece of text. We want to allow the user to switch speech back on and listen to what is being
    ''' done. But even doing this does not prevent the user from sending an unwanted event to an application
    ''' by pressing ctrl-tab, ctrl-p or ctrl-enter or moving the mouse while listening. Therefore the current
    ''' solution was choosen: Speech is switched off automatically if any global command is triggered. 
    ''' But that it is easy to switch speech on again (by ctrl-alt-v). We are open to improvement suggestions!
    ''' 
    ''' 3. Consumers must check the value of "Consumed" and ignore the keys when this equals True.
    ''' there's nagging philosophy in the argument that you can either filter key-events in appman.offerkey
    ''' or in appman.OnKeyPressed. However OfferKey has some advantages:
    ''' * you have to code less in each program--> less work for the screen reader team
    ''' * App's receiving key-event which belong to document readers (and apps being cascaded from document reader) do not receive the event. Applications don't have to check wheter they are the correct document reader before reacting. 
    ''' * But on the other hand Apps can be used via Keyboard-Interface and must respond to Device-Codes there!!!
    ''' * Writing Office-apps and games is less difficult
    ''' * There's no danger of being disturbed by any key when waiting for a response of the user.
    ''' </remarks>
    Friend Shared Sub OfferGlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        If consumed Then Exit Sub
        Dim appman As AppManager
        For Each appman In MyInstances
            appman.SendOfferKeysEvent(ie, consumed)
            If consumed Then Exit For
        Next
    End Sub

    Friend Sub SendOfferKeysEvent(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        RaiseEvent On_GlobalKeys(ie, consumed)
    End Sub

    Friend Shared Sub OfferGlobalPS2Keys(ByVal e As Keyboard.clsPS2Keys)
        If e.Handled Then Exit Sub
        Dim appman As AppManager
        For Each appman In MyInstances
            appman.SendOfferPS2KeysEvent(e)
            If e.Handled Then Exit For
        Next
    End Sub

    Friend Sub SendOfferPS2KeysEvent(ByVal e As Keyboard.clsPS2Keys)
        RaiseEvent On_GlobalPS2Keys(e)
    End Sub
    Friend Shared Sub Send_BrailleDisplayMode_CustomShortcut(ByVal ie As Keyboard.clsDeviceKeys)
        Dim appman As AppManager
        For Each appman In MyInstances
            appman.BDM_CustomShortcut(ie)
        Next
    End Sub
    Private Sub BDM_CustomShortcut(ByVal ie As Keyboard.clsDeviceKeys)
        RaiseEvent On_BrailleDisplayMode_CustomShortcut(ie)
    End Sub


    Friend Shared Sub SendSuspendingEvent()
        RaiseEvent On_Suspending()
    End Sub
    Friend Shared Sub SendWakeupEvent()
        RaiseEvent On_WakeUp()
    End Sub

    Friend Shared Sub SendRequestSuspendEvent(ByRef deny As Boolean)
        For Each appman As AppManager In MyInstances
            appman.RequestSuspend(deny)
            If deny Then Exit Sub
        Next
    End Sub
    Private Sub RequestSuspend(ByRef deny As Boolean)
        RaiseEvent On_RequestSuspend(deny)
    End Sub


    Private Shared Sub Send_MediaChangedEvent(ByVal path As String, ByVal inserted As Boolean)
        RaiseEvent On_MediaChanged(path, inserted)
    End Sub


    Private Class clsMenuItemData
        Implements System.IComparable
        Public section As MenuSection
        Public position As Integer
        Public AppManagerForm As Windows.Forms.Form

        Sub New(ByVal text As String, ByVal Section As AppManager.MenuSection, ByVal Position As Integer, ByVal AppManagerForm As Windows.Forms.Form)
            mi = New Windows.Forms.MenuItem
            mi.Text = text
            Me.section = Section
            Me.position = Position
            Me.AppManagerForm = AppManagerForm
        End Sub
        Sub New(ByVal MenuItem As MenuItem, ByVal Section As AppManager.MenuSection, ByVal Position As Integer, ByVal AppManagerForm As Windows.Forms.Form)
            mi = MenuItem
            If mi.MenuItems.Count > 0 Then
                AddClickHandlers(mi)
            End If
            Me.section = Section
            Me.position = Position
            Me.AppManagerForm = AppManagerForm
        End Sub
        Private Sub AddClickHandlers(ByVal parent As MenuItem)
            For Each item As MenuItem In parent.MenuItems
                If item.MenuItems.Count > 0 Then
                    AddClickHandlers(item)
                Else
                    AddHandler item.Click, AddressOf mi_Click
                End If
            Next
        End Sub
        Private Sub mi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mi.Click
            RaiseEvent click(CType(sender, Windows.Forms.MenuItem))
        End Sub


        Public Event click(ByVal mi As System.Windows.Forms.MenuItem)
        Public WithEvents mi As MenuItem


        Private Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            If TypeOf obj Is clsMenuItemData Then
                Dim cmi As clsMenuItemData = CType(obj, clsMenuItemData)
                CompareTo = Me.position.CompareTo(cmi.position)
                If CompareTo = 0 Then
                    CompareTo = Me.mi.Text.Replace("&", "").CompareTo(cmi.mi.Text.Replace("&", ""))
                End If
            Else
                CompareTo = 1
            End If
        End Function


    End Class
    ''' <summary>
    ''' This Class is internally used to notify applications before mounting
    ''' a dvd or external card or another medium (USB-Stick!).
    ''' </summary>
    ''' <remarks>
    ''' Pronto checks for inserted or removed media after it has been resumed from suspended state.
    ''' If the media is inserted, all applications receive On_MediaChanged once for each drive. 
    ''' </remarks>
    Friend Class MediaChanged
        Private Shared Status As Integer = 0
        Private Shared WithEvents timer As New Windows.Forms.Timer
        Private Shared removed_media As New Generic.List(Of String)

        Friend Shared Sub On_ProntoLib_MediaChanged(ByVal path As String, ByVal inserted As Boolean)
            Dim s As String = "MediaChanged: '" & path & "' "
            If inserted Then s &= "inserted" Else s &= "removed"
            debugsci.write(s)
            If path = "\WriteProtectionTest_1.tmp" Then
                'Note: This file can be deleted. But deleting it here causes a "Disk write error" every time
                '      one or more card-drives are formatted. ProntoLauncher itself creates that file and deletes it
                '      when read-only media is detected. So having two programms trying this at different
                '      times is causing trouble.
                Exit Sub
            End If
            If inserted Then
                If removed_media.Contains(path) Then
                    removed_media.Remove(path)
                End If
                Dim i As Integer = 0
                While i < 100 AndAlso Not System.IO.Directory.Exists(path)
                    System.Threading.Thread.Sleep(100)
                    i += 1
                End While
                If i >= 100 Then
                    Globals.err_file.write("Medium '" & path & "' needed " & (i * 100).ToString & "ms to be mounted!", False)
                End If
                Send_MediaChangedEvent(path, True)
            Else
                If Status = 2 Then
                    '' we are in the phase immediately af the suspend (or wake up)
                    '' lets see if any media is returning again in the next seconds
                    removed_media.Add(path)
                Else
                    '' this is the regular routine
                    '' media is removed, but if we send events too early
                    '' we cannot unmount it, so first wait and see if it really
                    '' has been unmounted
                    Dim i As Integer = 0
                    While i < 100 AndAlso System.IO.Directory.Exists(path)
                        System.Threading.Thread.Sleep(100)
                        i += 1
                    End While
                    If i >= 100 Then
                        Globals.err_file.write("Medium '" & path & "' needed " & (i * 100).ToString & "ms to be unmounted!", False)
                    End If
                    Send_MediaChangedEvent(path, False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' This routine is called immediately before each suspend or wakeup of the pronto
        ''' when media (like a media-card or a dvd) was mounted before suspending and probably is de-mounted 
        ''' during the next second.  
        ''' Media that is removed in this phase is remembered; if it returns in the meantime, no event is sent.
        ''' The remaining media-changed events are sent when the timer runs out (after 5 and another 10 seconds).
        ''' </summary>
        Friend Shared Sub InitAfterSuspend()
            Status = 2
            timer.Interval = 5000
            timer.Enabled = True
        End Sub

        Private Shared Sub TimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer.Tick
            If Status = 2 Then
                If removed_media.Count = 0 Then
                    Status = 0
                    timer.Enabled = False
                Else
                    timer.Interval = 10000
                    Status = 1
                End If
            Else
                SendEvents()
                Status = 0
                timer.Enabled = False
            End If
        End Sub
        Private Shared Sub SendEvents()
            For Each s As String In removed_media
                Send_MediaChangedEvent(s, False)
            Next
            removed_media.Clear()
        End Sub
    End Class
End Class

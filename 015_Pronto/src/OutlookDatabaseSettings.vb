' Lets the user back up, restore and clear the Outlook appointment and contact database on a
' storage card or flash disk, and edits the auto-save and auto-restore settings kept in
' Pronto.xml. Construction runs MyNew, which localizes the strings, reads the settings and, when
' both restore-on-boot and save-on-suspend are set and both collections are empty, loads the
' backup synchronously. Manual load, save and clear run as chains of callbacks, where each dialog
' or async operation names the next step and DatabaseFullname carries the chosen path between
' steps. On a suspend request AutoSaveDatabase may start an async save and asks to deny the
' suspend while it runs; SuppressAutoSave limits this to one attempt until the device switches on
' again.
Imports System.Windows.Forms
Imports pronto.Applications.Outlook

Friend Class OutlookDatabaseSettings
#Region " Windows Form Designer generated code "
  Public Sub New()
    MyBase.New()
    'This call is required by the Windows Form Designer.
    InitializeComponent()
    ' MyNew runs after InitializeComponent because it sets the default and cancel buttons, which
    ' must already exist.
    Call MyNew()
  End Sub
#End Region

#Region " Declarations "
#Region " UI Strings "
  ''' <summary>
  ''' The instance values are only defaults; LocalizeStrings in MyNew may replace them from
  ''' MainMenu.xml.
  ''' </summary>
  Friend Class OutlookDatabaseSettings_Strings
    Public Msg_CFCardNotFound As String = "storage card not found"
    Public Msg_DatabaseSaved As String = "database saved"
    Public Msg_DatabaseLoaded As String = "database loaded"
    Public Msg_FileNotFound As String = "file not found"
    Public Msg_DatabaseSave_Error As String = "Error! Database could not be saved!"
    Public Msg_DatabaseLoad_Error As String = "Error! Database could not be loaded!"
    Public Msg_DatabaseIsEmpty As String = "database is empty"
    Public Msg_AskDelete_X_Items As String = "Do you really want to delete _X_ appointment- and contact-items?"
    Public Msg_DataBaseCleared As String = "Database has been cleared"
    Public Msg_DisconnectPC As String = "Please disconnect your PC before going on!"
    Public Brl_LoadingDatabase As String = "loading database.."
    Public Sp_LoadingDatabase As String = "loading outlook database"
    Public Brl_SavingDatabase As String = "saving database.."
    Public Sp_SavingDatabase As String = "saving outlook database"
    Public Brl_DeletingDatabase As String = "deleting database.."
    Public Sp_DeletingDatabase As String = "deleting outlook database items"

    Public Shared Path_BackupCard As String = "\Storage Card\Databases.pdb"
    ''' <summary>
    ''' Built from Pathes.User when the shared fields are first initialized, so the flash backup
    ''' sits in the user folder.
    ''' </summary>
    Public Shared Path_BackupFlash As String = Pathes.User & "\Databases.pdb"
    Public Shared Path_BackupAppointments_Card As String = "\Storage Card\DatabaseAppointments.xml"
    Public Shared Path_BackupAppointments_Flash As String = Pathes.User & "\DatabaseAppointments.xml"
  End Class
#End Region

  ''' <summary>
  ''' All three flags default to True; ReadUserData overwrites them from Pronto.xml and BtOK_Click
  ''' writes them back.
  ''' </summary>
  Friend Class DatabaseSettings
    Public SaveDBOnSuspend As Boolean = True
    Public RestoreDBOnBoot As Boolean = True
    Public AutoSaveToStorageCard As Boolean = True
  End Class
#Region " Private "
  Private WithEvents FormReader As FormReader
  Private WithEvents AppManager As AppManager
  Private WithEvents MsgBoxTimer As Timer

  ''' <summary>
  ''' Shared, so every new instance of this form replaces it in MyNew.
  ''' </summary>
  Friend Shared DbSettings As DatabaseSettings
  Private str As OutlookDatabaseSettings_Strings
  ''' <summary>
  ''' Path picked by the last load or save request; LoadDatabase_2 reads it after the disconnect
  ''' dialog closes.
  ''' </summary>
  Private DatabaseFullname As String
  ''' <summary>
  ''' Set by the first auto-save attempt and cleared only by the switch-on event, so later suspend
  ''' requests skip saving.
  ''' </summary>
  Private SuppressAutoSave As Boolean = False

#End Region
#End Region

#Region " Initialisation "
  Sub MyNew()
    'prepare strings for localisation
    str = New OutlookDatabaseSettings_Strings()

    DbSettings = New DatabaseSettings
    AppManager = New AppManager(Me)

    'read ui
    FormReader = New FormReader(Me, True)
    FormReader.LocalizeControls("MainMenu.xml", Nothing)
    FormReader.LocalizeStrings(str, "MainMenu.xml", "")

    'read configuration
    FormReader.ReadUserData(DbSettings, "Pronto.xml", "")

    'select a default button
    FormReader.SetDefaultButton(BtOK)
    FormReader.SetCancelButton(BtCancel)

    ' Restore needs both flags because UpdateVisibility only enables the restore option while
    ' save-on-suspend is checked.
    If (DbSettings.RestoreDBOnBoot And DbSettings.SaveDBOnSuspend) Then

      ' Loads only when both collections are empty, so items already on the device are never
      ' replaced at startup.
      If (pronto.Applications.Outlook.OutlookSession.Appointments.Items.Count = 0 AndAlso _
         pronto.Applications.Outlook.OutlookSession.Contacts.Items.Count = 0) Then
        Dim Loaded As Boolean = False

        If DbSettings.AutoSaveToStorageCard Then
          Loaded = pronto.Applications.Outlook.SyncLoadFromFile(str.Path_BackupCard)
        Else
          Loaded = pronto.Applications.Outlook.SyncLoadFromFile(str.Path_BackupFlash)
        End If

        If Not Loaded Then
          ' The error is deferred by one timer tick so the message box opens after construction
          ' has finished, not from inside the constructor.
          MsgBoxTimer = New Timer()
          MsgBoxTimer.Interval = 1000
          MsgBoxTimer.Enabled = True
        End If
      End If
    End If

  End Sub
  Private Sub MsgBoxTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MsgBoxTimer.Tick
    ' Disabling and dropping the timer makes the error appear exactly once.
    MsgBoxTimer.Enabled = False
    MsgBoxTimer = Nothing

    StandardDialogs.MsgBox.Show(str.Msg_DatabaseLoad_Error, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)

  End Sub
  ''' <summary>
  ''' Copies the stored settings into the checkboxes on every show, so edits left by a cancelled
  ''' visit are discarded.
  ''' </summary>
  Friend Shadows Sub Show()
    MyBase.Show()

    'display the settings, once they're loaded
    CbAutoSaveOnSuspend.Checked = DbSettings.SaveDBOnSuspend
    CbAutoLoadOnBoot.Checked = DbSettings.RestoreDBOnBoot
    CB_UseStoragecardForAutoSave.Checked = DbSettings.AutoSaveToStorageCard
    UpdateVisibility()

    'considerable form has loaded and can be displayed
    FormReader.SetInitialFocus(BtSaveToStorageCard)

  End Sub
#End Region

#Region " Execute user pressed buttons "
  Private Sub BtSaveToStorageCard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtSaveToStorageCard.Click
    SaveDatabase(str.Path_BackupCard)
  End Sub
  Private Sub BtLoadFromStorageCard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtLoadFromStorageCard.Click
    LoadDatabase(str.Path_BackupCard)
  End Sub
  Private Sub BtSaveToFlashdisk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtSaveToFlashdisk.Click
    SaveDatabase(str.Path_BackupFlash)
  End Sub
  Private Sub BtLoadFromFlashdisk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtLoadFromFlashdisk.Click
    LoadDatabase(str.Path_BackupFlash)
  End Sub
  Private Sub BtClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtClear.Click
    DeleteDatabaseItems()
  End Sub
  Private Sub CbAutoSaveOnSuspend_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CbAutoSaveOnSuspend.CheckStateChanged
    UpdateVisibility()
  End Sub
  Private Sub BtOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtOK.Click
    DbSettings.SaveDBOnSuspend = CbAutoSaveOnSuspend.Checked
    DbSettings.RestoreDBOnBoot = CbAutoLoadOnBoot.Checked
    DbSettings.AutoSaveToStorageCard = CB_UseStoragecardForAutoSave.Checked

    FormReader.WriteUserData(DbSettings, "Pronto.xml", "")
    Hide()

  End Sub
  Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtCancel.Click
    ' Cancel leaves DbSettings untouched; the next Show resets the checkboxes from it.
    Hide()
  End Sub

#End Region

#Region " Database backup and clearing "
  ''' <summary>
  ''' First step of the load chain; LoadDatabase_2 receives the button the user picked.
  ''' </summary>
  Private Sub LoadDatabase(ByVal fullname As String)
    DatabaseFullname = fullname
    'Ask user to disconnect pc
    StandardDialogs.MsgBox.Show(str.Msg_DisconnectPC, StandardDialogs.MsgBox.enButtons.OKCancel, StandardDialogs.MsgBox.enDefaultBt.BtOK, AddressOf LoadDatabase_2)
  End Sub
  ''' <summary>
  ''' Only OK continues; Cancel ends the chain silently. A False return from AsyncLoadFromFile means
  ''' the load never started and is reported as file not found.
  ''' </summary>
  Private Sub LoadDatabase_2(ByVal result As DialogResult)

    Select Case result
      Case DialogResult.OK

        Dim Loaded As Boolean = pronto.Applications.Outlook.AsyncLoadFromFile(str.Brl_LoadingDatabase, str.Sp_LoadingDatabase, AddressOf LoadDatabase_3, DatabaseFullname)

        If Not Loaded Then
          StandardDialogs.MsgBox.Show(str.Msg_FileNotFound, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
        End If

    End Select

  End Sub
  ''' <summary>
  ''' Called when the async load finishes; anything other than OK is also reported as file not
  ''' found.
  ''' </summary>
  Private Sub LoadDatabase_3(ByVal result As DialogResult)
    If result = DialogResult.OK Then
      StandardDialogs.MsgBox.ShowMessage(str.Msg_DatabaseLoaded, StandardDialogs.MsgBox.enMessageType.hint)
    Else
      StandardDialogs.MsgBox.Show(str.Msg_FileNotFound, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
    End If
  End Sub
  Private Sub SaveDatabase(ByVal fullname As String)
    DatabaseFullname = fullname
    ' Return codes: 0 and 3 show nothing here, 1 reports an empty database, 2 a missing storage
    ' card; the final False differs from the True used by the suspend auto-save.
    Select Case pronto.Applications.Outlook.AsyncSaveToFile(str.Brl_SavingDatabase, str.Sp_SavingDatabase, AddressOf SaveDatabase_2, fullname, False)

      Case 0

      Case 1
        StandardDialogs.MsgBox.ShowMessage(str.Msg_DatabaseIsEmpty, StandardDialogs.MsgBox.enMessageType.error)

      Case 2
        StandardDialogs.MsgBox.Show(str.Msg_CFCardNotFound, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)

      Case 3

    End Select

  End Sub
  ''' <summary>
  ''' Success needs both an OK result and NoError; either failing shows the save error box.
  ''' </summary>
  Private Sub SaveDatabase_2(ByVal result As DialogResult, ByVal err As enError)
    If result = DialogResult.OK AndAlso err = enError.NoError Then
      StandardDialogs.MsgBox.ShowMessage(str.Msg_DatabaseSaved, StandardDialogs.MsgBox.enMessageType.hint)
    Else
      StandardDialogs.MsgBox.Show(str.Msg_DatabaseSave_Error, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
    End If
  End Sub
  ''' <summary>
  ''' Delete chain: empty check, disconnect prompt, confirmation showing the item count, async
  ''' delete, then a final hint.
  ''' </summary>
  Private Sub DeleteDatabaseItems()

    If itemCount() = 0 Then
      StandardDialogs.MsgBox.ShowMessage(str.Msg_DatabaseIsEmpty, StandardDialogs.MsgBox.enMessageType.error)
    Else
      'Ask user to disconnect pc
      StandardDialogs.MsgBox.Show(str.Msg_DisconnectPC, StandardDialogs.MsgBox.enButtons.OKCancel, StandardDialogs.MsgBox.enDefaultBt.BtOK, AddressOf DeleteDatabaseItems_2)

    End If

  End Sub
  Private Sub DeleteDatabaseItems_2(ByVal result As DialogResult)
    Dim Items As Integer

    Select Case result
      Case DialogResult.OK
        ' The count is read again after the disconnect prompt; with 12 items the question becomes
        ' "Do you really want to delete 12 appointment- and contact-items?".
        Items = itemCount()
        StandardDialogs.MsgBox.Show(str.Msg_AskDelete_X_Items.Replace("_X_", Items.ToString), StandardDialogs.MsgBox.enButtons.YesNo, StandardDialogs.MsgBox.enDefaultBt.BtOK, AddressOf DeleteDatabaseItems_3)

    End Select
  End Sub
  Private Sub DeleteDatabaseItems_3(ByVal result As DialogResult)

    ' Only Yes starts the deletion; No ends the chain without a message.
    If result = DialogResult.Yes Then
      pronto.Applications.Outlook.AsyncDeleteDatabaseItems(str.Brl_DeletingDatabase, str.Sp_DeletingDatabase, AddressOf DeleteDatabaseItems_4)
    End If

  End Sub
  ''' <summary>
  ''' Ends the chain with a hint; the result value is not examined.
  ''' </summary>
  Private Sub DeleteDatabaseItems_4(ByVal result As DialogResult)
    StandardDialogs.MsgBox.ShowMessage(str.Msg_DataBaseCleared, StandardDialogs.MsgBox.enMessageType.hint)
  End Sub
#End Region

#Region " Auto Save and Load "
  ''' <summary>
  ''' Restore-on-boot and the storage-card choice are usable only while save-on-suspend is checked,
  ''' matching the condition MyNew uses before restoring.
  ''' </summary>
  Private Sub UpdateVisibility()
    If CbAutoSaveOnSuspend.Checked Then
      CbAutoLoadOnBoot.Enabled = True
      CB_UseStoragecardForAutoSave.Enabled = True
    Else
      CbAutoLoadOnBoot.Enabled = False
      CB_UseStoragecardForAutoSave.Enabled = False
    End If
  End Sub

  Private Sub AppManager_On_RequestSuspend(ByRef deny As Boolean) Handles AppManager.On_RequestSuspend
    ' AutoSaveDatabase returns True only when a save was started, so the suspend is denied just
    ' while that save runs.
    deny = AutoSaveDatabase()
  End Sub
  Private Sub AppManager_On_SwitchOn() Handles AppManager.On_SwitchOn
    ' Re-arms auto-save for the next suspend request.
    SuppressAutoSave = False
  End Sub

  ''' <summary>
  ''' SuppressAutoSave is set before any check, so it stays set even when saving is disabled,
  ''' skipped or fails to start; OriginalState being True skips the save.
  ''' </summary>
  Friend Function AutoSaveDatabase() As Boolean
    If SuppressAutoSave Then Return False
    SuppressAutoSave = True

    Dim mResult As Boolean = False

    If DbSettings.SaveDBOnSuspend AndAlso Not pronto.Applications.Outlook.OriginalState Then

      ' Marks the transfer busy; AutoDBSave_Done or the start-failure branch below sets it free
      ' again.
      busy.OutlookDatabaseTransfer = enBusyStatus.busy

      Dim OutlookFile As String

      If DbSettings.AutoSaveToStorageCard Then
        OutlookFile = str.Path_BackupCard
      Else
        OutlookFile = str.Path_BackupFlash
      End If

      Select Case pronto.Applications.Outlook.AsyncSaveToFile(str.Brl_SavingDatabase, str.Sp_SavingDatabase, AddressOf AutoDBSave_Done, OutlookFile, True)
        Case 0

        ' Any nonzero code means no save is running: show the error, free the busy flag and return
        ' False so the suspend is not denied.
        Case Else
          ShowErrorStatusBoxBeforeSuspend(str.Msg_DatabaseSave_Error)
          busy.OutlookDatabaseTransfer = enBusyStatus.free
          Return False

      End Select

      mResult = True
    End If

    Return mResult
  End Function
  ''' <summary>
  ''' Only err is checked here; the busy flag is freed whatever the outcome.
  ''' </summary>
  Private Sub AutoDBSave_Done(ByVal result As DialogResult, ByVal err As enError)
    If err <> enError.NoError Then
      ShowErrorStatusBoxBeforeSuspend(str.Msg_DatabaseSave_Error)
    End If
    busy.OutlookDatabaseTransfer = enBusyStatus.free
  End Sub
  Private Sub ShowErrorStatusBoxBeforeSuspend(ByVal Msg As String)
    audio.beep(audio.enBeep.err, True)
    ' Beeps with the error tone and shows the message as both texts of an interruptable status
    ' box, with OnCloseInterruptableStatusBox as its close callback.
    StandardDialogs.Statusbox.ShowInterruptable(Msg, Msg, Nothing, Nothing, AddressOf OnCloseInterruptableStatusBox, Nothing, Nothing, 10 * 1000, 0, 500)
  End Sub
  ''' <summary>
  ''' Empty close callback; closing the status box needs no further action.
  ''' </summary>
  Private Sub OnCloseInterruptableStatusBox()
  End Sub

#End Region

End Class

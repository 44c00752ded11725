Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' 015_Pronto: the main menu's settings dialogs, global keys and standard dialogs in the running
''' program, driven by the device stand-in's keys (ProntoDevice.DeviceKeys) as a user presses them.
''' </summary>
<Collection("Pronto started")>
Public Class SettingsTests

    Public Sub New(ByVal start As StartFixture)
        BackToMainMenu(start)
    End Sub

    ''' <summary>Clicks a main-menu item as the menu does (its MI_*_Click handler opens the dialog).</summary>
    Private Shared Function Open(ByVal item As String, ByVal dialog As String) As Form
        Return CType(OnUi(Function()
                              CType(M(Pronto.Globals.ProntoMenu, item), MenuItem).PerformClick()
                              Return M(Pronto.Globals.ProntoMenu, dialog)
                          End Function), Form)
    End Function

    ''' <summary>
    ''' In a dialog, D3 (Dialog_Next) moves to the next control, an accelerator (left space with the
    ''' letter) reaches its check box, and D4 (Button_ActivateCancelButton) presses Cancel, which
    ''' closes the dialog.
    ''' </summary>
    <Fact>
    Public Sub Dialog_DeviceKeysMoveFocus_PressAccelerator_AndCancel()
        Dim dlg As Form = Open("MI_AutoSuspend", "SuspSettings")
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is dlg), "dialog not active")
        Dim first As Control = CType(OnUi(Function() Focused()), Control)
        ProntoDevice.DeviceKeys.RunLine("D3")
        Assert.True(WaitFor(Function() Focused() IsNot first AndAlso Focused() IsNot Nothing), "D3 did not move the focus")
        Dim box As CheckBox = CType(M(dlg, "CB_EnableAutoSuspend"), CheckBox)
        Dim was As Boolean = box.Checked
        ProntoDevice.DeviceKeys.RunLine("lspace dots 1 5")
        Assert.True(WaitFor(Function() box.Checked <> was AndAlso Focused() Is box), "the accelerator 'e' did not toggle its check box")
        ProntoDevice.DeviceKeys.RunLine("D4")
        Assert.True(WaitFor(Function() Not dlg.Visible), "D4 did not close the dialog")
    End Sub

    ''' <summary>
    ''' LookupWord (007's main-menu item): the shipped LookupWords.xml gives its lookup, and OK offers
    ''' the typed word's text file on the flash disk, which the Editor opens.
    ''' </summary>
    <Fact>
    Public Sub LookupWord_ListsTheLookup_OkOpensTheWordsFile()
        IO.File.WriteAllText("/Flashdisk/lookupcat.txt", "A cat.")
        ClickMainMenu("LookupWord")
        Dim dlg As Form = CType(M(GetType(Pronto.StandardDialogs.LookupWord), "MyObject"), Form)
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is dlg), "LookupWord not active")
        Assert.Equal("Flash disk", CStr(OnUi(Function() CType(Ctl(dlg, "LB_Target"), ListBox).SelectedItem)))
        DoUi(Sub() Ctl(dlg, "TbWord").Text = "lookupcat")
        Click(dlg, "BtOK")
        Assert.True(WaitFor(Function() CType(M(Pronto.Editor.MyInstance, "FParam"), Pronto.clsFParam).fullname.EndsWith("lookupcat.txt")), "the word's file was not opened")
    End Sub

    ''' <summary>
    ''' PC keyboard: Escape in a dialog whose focus is in a list (the system voice settings) presses
    ''' Cancel; a control character is no jump character for the list.
    ''' </summary>
    <Fact>
    Public Sub Dialog_PcEscapeInList_ClosesDialog()
        OnUi(Function()
                 CType(M(Pronto.Globals.ProntoMenu, "MI_SystemVoice"), MenuItem).PerformClick()
                 Return Nothing
             End Function)
        Dim dlg As Form = Pronto.Globals.ProntoMenu.SpeakerSettings
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is dlg AndAlso TypeOf Focused() Is ListBox), "dialog with its list not active")
        OnUi(Function()
                 For Each make As Boolean In {True, False}
                     Pronto.FormReader.PS2KeyInfo(New Pronto.Keyboard.clsPS2Keys(make, Keys.Escape, ChrW(27), False, False, False))
                 Next
                 Return Nothing
             End Function)
        Assert.True(WaitFor(Function() Not dlg.Visible), "Escape did not close the dialog")
    End Sub

    ''' <summary>
    ''' The appointment and contact database through its settings screen: "save to flash disk"
    ''' writes the contacts into Databases.pdb and the appointments into their XML file; after the
    ''' store is emptied, "load from flash disk" (its question answered with the default button) brings both
    ''' back, and a caller's name is then found by the phone number.
    ''' </summary>
    <Fact>
    Public Sub OutlookDatabase_SaveAndLoadFromFlashdisk_ThenContactFoundByNumber()
        Dim file As String = Pronto.OutlookDatabaseSettings.OutlookDatabaseSettings_Strings.Path_BackupFlash
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Dim s As InTheHand.WindowsMobile.PocketOutlook.OutlookSession = Pronto.Applications.Outlook.OutlookSession
        Dim screen As Form = CType(OnUi(Function()
                                            s.Contacts.Items.Clear()
                                            s.Appointments.Items.Clear()
                                            Dim c = s.Contacts.Items.AddNew()
                                            c.FirstName = "Ada" : c.LastName = "Lovelace" : c.MobileTelephoneNumber = "0151 2345678"
                                            c.Update()
                                            Dim a = s.Appointments.Items.AddNew()
                                            a.Subject = "dentist" : a.Start = New Date(2026, 12, 20, 10, 0, 0) : a.End = a.Start.AddHours(1)
                                            a.Update()
                                            Dim f As New Pronto.OutlookDatabaseSettings
                                            f.Show()
                                            CType(M(f, "BtSaveToFlashdisk"), Button).PerformClick()
                                            Return f
                                        End Function), Form)
        Dim str As Object = M(screen, "str")
        Assert.True(WaitFor(Function() Shown().Contains(CStr(M(str, "Msg_DatabaseSaved"))), 30), "the database was not saved")
        Assert.True(IO.File.Exists(file))

        ' "load from flash disk" asks first; left space answers with the default button, OK.
        OnUi(Function()
                 s.Contacts.Items.Clear()
                 s.Appointments.Items.Clear()
                 CType(M(screen, "BtLoadFromFlashdisk"), Button).PerformClick()
                 Return Nothing
             End Function)
        Assert.True(WaitFor(Function() Shown().Contains(CStr(M(str, "Msg_DisconnectPC"))) AndAlso Focused() IsNot Nothing), "no question before loading")
        ProntoDevice.DeviceKeys.RunLine("lspace")
        Assert.True(WaitFor(Function() Shown().Contains(CStr(M(str, "Msg_DatabaseLoaded"))) AndAlso Focused() IsNot Nothing, 30), "the database was not loaded")
        ProntoDevice.DeviceKeys.RunLine("D4")
        Assert.Equal(1, s.Contacts.Items.Count)
        Assert.Equal(1, s.Appointments.Items.Count)
        Assert.Equal("dentist", s.Appointments.Items(0).Subject)
        Assert.Equal(New Date(2026, 12, 20, 10, 0, 0), s.Appointments.Items(0).Start)
        Dim name As String = ""
        Pronto.Applications.Phone.clsPhoneContacts.Search_NameForCallPhoneNo("0151 2345678", 0, name)
        Assert.Equal("Ada Lovelace", name)
        OnUi(Function()
                 screen.Close()
                 Return Nothing
             End Function)
    End Sub

    ''' <summary>
    ''' The appointments' XML backup: a note holding braces and a backslash comes back from the
    ''' backup as it was.
    ''' </summary>
    <Fact>
    Public Sub OutlookBackup_NoteWithBraces_ComesBackAsItWas()
        Dim file As String = "/Temp/appointments-note.xml"
        Dim s As InTheHand.WindowsMobile.PocketOutlook.OutlookSession = Pronto.Applications.Outlook.OutlookSession
        Dim note As String = CStr(OnUi(Function()
                                           s.Appointments.Items.Clear()
                                           Dim a = s.Appointments.Items.AddNew()
                                           a.Subject = "forms" : a.Body = "bring {forms} from C:\tax" : a.Start = New Date(2026, 12, 21, 9, 0, 0) : a.End = a.Start.AddHours(1)
                                           a.Update()
                                           Pronto.Applications.Outlook.StreamAppointments.BackupDatabase(file)
                                           s.Appointments.Items.Clear()
                                           Pronto.Applications.Outlook.StreamAppointments.RestoreDatabase(file)
                                           Return Pronto.Applications.Outlook.GetBodyInkString(s.Appointments.Items(0))
                                       End Function))
        Assert.Equal("bring {forms} from C:\tax", note)
    End Sub

    ''' <summary>
    ''' Auto-suspend by keys: 1500 minutes typed and OK are refused with a spoken message, though a
    ''' box was left shown behind the menu (the refusal's box comes to the front); OK returns to the
    ''' dialog, and 25 minutes typed then are kept (Power.PowerSettings) and close it.
    ''' </summary>
    <Fact>
    Public Sub AutoSuspend_RefusesOutOfRange_KeepsValidMinutes()
        ProntoDevice.DeviceKeys.RunLine("S4")
        Assert.True(WaitFor(Function() Shown() <> ""), "S4 showed no time")
        DoUi(Sub() Pronto.Globals.ProntoMenu.Activate())
        Dim before As Integer = Pronto.Power.PowerSettings.AutoPowerOffMinutes
        Pronto.Power.PowerSettings.AutoPowerOffEnabled = True
        Dim dlg As Form = Open("MI_AutoSuspend", "SuspSettings")
        Dim tb As TextBox = CType(M(dlg, "TB_AutoSuspend"), TextBox)
        Try
            Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is dlg), "dialog not active")
            ProntoDevice.DeviceKeys.RunLine("D3")
            Assert.True(WaitFor(Function() Focused() Is tb), "D3 did not reach the minutes")
            Dim start As Long = LogLength()
            For Each key As String In {"dots 2", "dots 2 6", "dots 3 5 6", "dots 3 5 6", "joystick center"}
                ProntoDevice.DeviceKeys.RunLine(key)
            Next
            Assert.True(WaitFor(Function() SpokenSince(start).Any(Function(s) s.Contains("1 to 1000"))), "the refusal of 1500 was not spoken")
            ProntoDevice.DeviceKeys.RunLine("lspace")
            Assert.True(WaitFor(Function() Focused() Is tb), "OK did not return to the dialog")
            Assert.Equal(before, Pronto.Power.PowerSettings.AutoPowerOffMinutes)
            For Each key As String In {"dots 2 3", "dots 2 6", "joystick center"}
                ProntoDevice.DeviceKeys.RunLine(key)
            Next
            Assert.True(WaitFor(Function() Not dlg.Visible), "25 minutes did not close the dialog")
            Assert.Equal(25, Pronto.Power.PowerSettings.AutoPowerOffMinutes)
        Finally
            Pronto.Power.PowerSettings.AutoPowerOffMinutes = before
        End Try
    End Sub

    ''' <summary>
    ''' Global keys from any screen: S4 shows the time, and D2 with D5 (D25) switches speech off
    ''' and on.
    ''' </summary>
    <Fact>
    Public Sub GlobalKeys_S4ShowsTime_D25TogglesSpeech()
        ProntoDevice.DeviceKeys.RunLine("S4")
        Dim time As String = Pronto.DateTime.Time2HMStr(ProntoLib.Clock.LocalTime)
        Assert.True(WaitFor(Function() Shown().Contains(time) AndAlso Focused() IsNot Nothing), "S4 did not show the time " & time)
        ProntoDevice.DeviceKeys.RunLine("D4")
        Dim muted As Boolean = Pronto.Audio.clsSpeaker.common.mute
        ProntoDevice.DeviceKeys.RunLine("D2 D5")
        Assert.True(WaitFor(Function() Pronto.Audio.clsSpeaker.common.mute <> muted), "D25 did not switch speech")
        ProntoDevice.DeviceKeys.RunLine("D2 D5")
        Assert.True(WaitFor(Function() Pronto.Audio.clsSpeaker.common.mute = muted), "D25 did not switch speech back")
    End Sub

    ''' <summary>
    ''' A system message: the OS message window "ProntoOSMsgWnd" gets "CERTMSG:..." as its text,
    ''' asks the certificate question, and sends the answer ("ok" for the default button) into the
    ''' message queue the message names.
    ''' </summary>
    <Fact>
    Public Sub SystemMessage_CertificateQuestion_AnswersThroughQueue()
        Dim opts As New MsgQueueOptions With {.dwSize = 20, .cbMaxMessage = 5000, .bReadAccess = 1}
        Dim q As IntPtr = CreateMsgQueue("H005CertAnswer", opts)
        SendToOSMsgWnd("init", "CERTMSG:H005CertAnswer,ERROR_INTERNET_INVALID_CA")
        Assert.True(WaitFor(Function() Shown().Contains(New Pronto.OSUI.OSUI_Strings().error_internet_invalid_ca) AndAlso Focused() IsNot Nothing), "no certificate question")
        ProntoDevice.DeviceKeys.RunLine("lspace")
        Dim buf(99) As Byte, read As Integer, flags As Integer
        Assert.True(ReadMsgQueue(q, buf, buf.Length, read, 10000, flags), "no answer in the queue")
        Assert.Equal("ok", Text.Encoding.Unicode.GetString(buf, 0, read))
    End Sub

End Class

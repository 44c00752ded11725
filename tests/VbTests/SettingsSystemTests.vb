Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' 015_Pronto: the main menu's system settings (date and time, power, calibration, IO profiles,
''' braille display mode, alarms, about), the S-key functions and the system messages in the
''' running program, driven by the device stand-in's keys as a user presses them.
''' </summary>
<Collection("Pronto started")>
Public Class SettingsSystemTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so BackToMainMenu runs with the shared start
    ''' fixture before each test here; every test below opens its dialogs from the main menu.
    ''' </summary>
    Public Sub New(ByVal start As StartFixture)
        BackToMainMenu(start)
    End Sub

    ''' <summary>Clicks a main-menu item as the menu does and waits until its dialog is active.</summary>
    Private Shared Function Open(ByVal item As String, ByVal dialog As String) As Form
        ' The click and the lookup of the named dialog run in one UI call, so the form returned is
        ' the one the menu holds under that name. With dialog Nothing the lambda returns Nothing,
        ' and the active form is used instead.
        Dim f As Form = CType(OnUi(Function()
                                       CType(M(Pronto.Globals.ProntoMenu, item), MenuItem).PerformClick()
                                       Return If(dialog Is Nothing, Nothing, M(Pronto.Globals.ProntoMenu, dialog))
                                   End Function), Form)
        ' With no name (or a name whose member is still Nothing), the dialog is whatever
        ' FormReader reports as active once it is no longer the main menu.
        If f Is Nothing Then
            Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF IsNot Pronto.Globals.ProntoMenu), item & ": no dialog")
            f = Pronto.FormReader.ActiveForm.pF
        End If
        ' Even a form found by name is waited for until it is the active form and some control has
        ' focus. The key presses that follow act on whatever is active, so pressing earlier would
        ' drive the menu instead.
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is f AndAlso Focused() IsNot Nothing), item & ": dialog not active")
        Return f
    End Function

    ''' <summary>Presses device keys and returns the message they bring up; D4 closes it.</summary>
    Private Shared Function Message(ByVal keys As String) As String
        ' Message needs keys that bring up a message. It waits for Shown() to be non-empty with a
        ' focused control, reads the text on the UI thread, then closes the message with D4. It
        ' also waits for Shown() to be empty again, so the next check cannot see the old text.
        ProntoDevice.DeviceKeys.RunLine(keys)
        Assert.True(WaitFor(Function() Shown() <> "" AndAlso Focused() IsNot Nothing), keys & ": no message")
        Dim text As String = CStr(OnUi(Function() Shown()))
        ProntoDevice.DeviceKeys.RunLine("D4")
        Assert.True(WaitFor(Function() Shown() = ""), keys & ": the message did not close")
        Return text
    End Function

    ''' <summary>
    ''' Takes the first signed decimal number in the text with the invariant culture. For example,
    ''' "Altitude 250.3 m" gives 250.3 and "-4 degrees" gives -4. A text with no digits leaves an
    ''' empty match, and Double.Parse then throws, which fails the test.
    ''' </summary>
    Private Shared Function Number(ByVal text As String) As Double
        Return Double.Parse(Regex.Match(text, "-?[0-9]+(\.[0-9]+)?").Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Press sends the keys and asserts that the condition comes true. It calls WaitFor without the
    ''' short timeout that the explicit retry loops pass.
    ''' </summary>
    Private Shared Sub Press(ByVal keys As String, ByVal until As Func(Of Boolean), ByVal what As String)
        ProntoDevice.DeviceKeys.RunLine(keys)
        Assert.True(WaitFor(until), what)
    End Sub

    ''' <summary>
    ''' Date and time: it opens with the current zone selected; a zone picked in the list (D3 to the
    ''' list, joystick right to the next zone with another offset, left space for OK) moves the local
    ''' clock by the difference of the offsets and is kept in Pronto.xml; a time that does not parse
    ''' is refused.
    ''' </summary>
    <Fact>
    Public Sub DateAndTime_ZoneFromList_MovesLocalClock_BadTimeRefused()
        ' The old zone, the old setting and whether TimeZone.bin existed are taken before anything
        ' changes, so the Finally block can put back all three.
        Dim oldZone As ProntoLib.TimeZoneInformation = ProntoLib.Clock.TimeZone
        Dim zoneFile As String = "/Pronto/User/TimeZone.bin"
        Dim hadZoneFile As Boolean = IO.File.Exists(zoneFile)
        Dim oldSetting As String = Pronto.DateTime.Settings.TimeZone
        ' The dialog is looked up under the menu's ClkSettings member, so reopening it later gives
        ' the same form object and the same list control.
        Dim dlg As Form = Open("MI_DateTime", "ClkSettings")
        Dim list As ListBox = CType(M(dlg, "LB_TimeZone"), ListBox)
        Try
            ' Up to three D3 presses move the focus along the dialog until the zone list has it;
            ' joystick keys only act on the list after that.
            For i As Integer = 1 To 3
                ProntoDevice.DeviceKeys.RunLine("D3")
                If WaitFor(Function() Focused() Is list, 2) Then Exit For
            Next
            Assert.Same(list, OnUi(Function() Focused()))
            ' The current zone is the one selected (the device reports it as a listed zone).
            Assert.Equal(oldZone.StandardName, CStr(OnUi(Function() CType(list.SelectedItem, ProntoLib.TimeZoneInformation)?.StandardName)))
            ' This is the offset of the local clock from UTC before the change. The same
            ' difference taken after OK, minus this one, is the shift the new zone causes.
            Dim before As TimeSpan = ProntoLib.Clock.LocalTime - Date.UtcNow
            Dim oldBias As Integer = ProntoLib.Clock.TimeZone.Bias
            ' The loop steps right through at most 60 zones and stops at the first whose Bias
            ' differs from the current one. A zone with the same offset would not move the clock,
            ' so it could not show the shift.
            For i As Integer = 1 To 60
                Dim n As Integer = CInt(OnUi(Function() list.SelectedIndex))
                ProntoDevice.DeviceKeys.RunLine("joystick right")
                WaitFor(Function() list.SelectedIndex <> n, 2)
                If CInt(OnUi(Function() CType(list.SelectedItem, ProntoLib.TimeZoneInformation).Bias)) <> oldBias Then Exit For
            Next
            ' The zone is read after the loop, because the last joystick step may have left a
            ' different item selected than the one seen inside the loop.
            Dim zone As ProntoLib.TimeZoneInformation = CType(OnUi(Function() list.SelectedItem), ProntoLib.TimeZoneInformation)
            Assert.NotEqual(oldBias, zone.Bias)
            ' Left space is OK; the zone is applied when the dialog closes, so the clock is read
            ' only after it is hidden.
            Press("lspace", Function() Not dlg.Visible, "OK did not close the dialog")
            ' Local time is UTC minus Bias, so the clock moves by oldBias - zone.Bias minutes. For
            ' example, oldBias 0 and a zone Bias of -60 expect about +60, checked as 59.5 to 60.5.
            ' Both readings subtract Date.UtcNow taken together with the local time, so time spent
            ' in the dialog cancels out.
            Dim moved As Double = (ProntoLib.Clock.LocalTime - Date.UtcNow - before).TotalMinutes
            Assert.InRange(moved, oldBias - zone.Bias - 0.5, oldBias - zone.Bias + 0.5)
            ' The kept setting is the zone's ToString text, and the same text must appear in the
            ' TimeZone element of Pronto.xml after Flush writes the pending configuration.
            Assert.Equal(zone.ToString, Pronto.DateTime.Settings.TimeZone)
            Pronto.clsXMLCfgFile.Flush()
            Assert.Contains("<TimeZone>" & zone.ToString & "</TimeZone>", IO.File.ReadAllText("/Pronto/User/Pronto.xml"))

            ' The reopened dialog must select the zone just kept. list still refers to the control
            ' fetched at the first open, which holds because Open returns the form kept under
            ' ClkSettings.
            dlg = Open("MI_DateTime", "ClkSettings")
            Assert.Equal(zone.StandardName, CStr(OnUi(Function() CType(list.SelectedItem, ProntoLib.TimeZoneInformation).StandardName)))
            ' "25:99" is set directly and OK is clicked on the UI thread; an hour of 25 cannot be
            ' parsed as a time, so OK must refuse it.
            OnUi(Function()
                     CType(M(dlg, "TB_Time"), TextBox).Text = "25:99"
                     CType(M(dlg, "BT_OK"), Button).PerformClick()
                     Return Nothing
                 End Function)
            ' The refusal is the Msg_CouldntSetDateTime text. After D4 closes it, the focus must
            ' go back to the time box and the dialog must stay open.
            Assert.True(WaitFor(Function() Shown() = Pronto.Strings.DateTime.Msg_CouldntSetDateTime), "a bad time was not refused")
            ProntoDevice.DeviceKeys.RunLine("D4")
            Assert.True(WaitFor(Function() Shown() = "" AndAlso Focused() Is M(dlg, "TB_Time")), "the message did not close")
            Assert.True(dlg.Visible)
            ' D4 here acts as Cancel, so the refused time is never applied.
            Press("D4", Function() Not dlg.Visible, "Cancel did not close the dialog")
        Finally
            ' The restore runs on the UI thread: the dialog is hidden, the clock and the setting
            ' go back to the saved zone, and SaveSettingsToXML_and_MyCultureInfo writes the
            ' setting back.
            OnUi(Function()
                     dlg.Hide()
                     ProntoLib.Clock.TimeZone = oldZone
                     Pronto.DateTime.Settings.TimeZone = oldSetting
                     Pronto.DateTime.SaveSettingsToXML_and_MyCultureInfo()
                     Return Nothing
                 End Function)
            ' Later starts take this machine's zone again, as before the test.
            If Not hadZoneFile Then IO.File.Delete(zoneFile)
        End Try
    End Sub

    ''' <summary>
    ''' Date and time patterns: a time pattern without hours is refused; a valid short time
    ''' pattern is kept and used for the time S4 shows.
    ''' </summary>
    <Fact>
    Public Sub DateTimePatterns_RefuseTimeWithoutHours_ShortPatternUsedByS4()
        ' The patterns dialog opens from a button of the date and time dialog, so both forms are
        ' open and each is closed separately.
        Dim clock As Form = Open("MI_DateTime", "ClkSettings")
        OnUi(Function()
                 CType(M(clock, "BT_DateTimePattern"), Button).PerformClick()
                 Return Nothing
             End Function)
        ' The patterns form is the clock dialog's DateTimePattern member. The test waits for it to
        ' be active before typing, because the button click only starts the opening.
        Dim dlg As Form = CType(M(clock, "DateTimePattern"), Form)
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is dlg AndAlso Focused() IsNot Nothing), "patterns not shown")
        ' The old pattern is kept for the Finally block and for the check that a refused pattern
        ' changes nothing.
        Dim old As String = Pronto.DateTime.Settings.ShortTimePattern
        Dim tb As TextBox = CType(M(dlg, "TB_ShortTimePattern"), TextBox)
        Try
            ' "mm:ss" has no hour part, which the dialog must refuse with Msg_InvalidTimePattern
            ' while leaving the stored pattern as it was.
            OnUi(Function()
                     tb.Text = "mm:ss"
                     CType(M(dlg, "BT_OK"), Button).PerformClick()
                     Return Nothing
                 End Function)
            Assert.True(WaitFor(Function() Shown() = Pronto.Strings.DateTime.Msg_InvalidTimePattern), "a pattern without hours was not refused")
            ProntoDevice.DeviceKeys.RunLine("D4")
            Assert.True(WaitFor(Function() Shown() = "" AndAlso Focused() Is tb), "the message did not close")
            Assert.Equal(old, Pronto.DateTime.Settings.ShortTimePattern)
            ' In "HH 'h' mm" the quoted h is a literal, so 14:05 shows as "14 h 05". That is the
            ' form the S4 check below matches.
            OnUi(Function()
                     tb.Text = "HH 'h' mm"
                     Return Nothing
                 End Function)
            ' The stored setting changes on OK, and after Flush the ShortTimePattern element in
            ' Pronto.xml carries the same text.
            Press("lspace", Function() Not dlg.Visible, "OK did not close the patterns")
            Assert.Equal("HH 'h' mm", Pronto.DateTime.Settings.ShortTimePattern)
            Pronto.clsXMLCfgFile.Flush()
            Assert.Contains("<ShortTimePattern>HH 'h' mm</ShortTimePattern>", IO.File.ReadAllText("/Pronto/User/Pronto.xml"))
            ' The clock dialog is closed with D4 before S4 is pressed, so the S4 message comes up
            ' over the main menu and not over the dialog.
            Press("D4", Function() Not clock.Visible, "Cancel did not close the clock")
            Assert.Matches("^[0-2][0-9] h [0-5][0-9]$", Message("S4"))
        Finally
            ' The old short time pattern is put back and saved, so later tests and starts format
            ' times as before.
            OnUi(Function()
                     clock.Hide()
                     Pronto.DateTime.Settings.ShortTimePattern = old
                     Pronto.DateTime.SaveSettingsToXML_and_MyCultureInfo()
                     Return Nothing
                 End Function)
        End Try
    End Sub

    ''' <summary>
    ''' Battery: the dialog shows the device's values; "write log file" is kept and the log gets
    ''' a line of the battery values on the storage card. S3 twice tells the charge.
    ''' </summary>
    <Fact>
    Public Sub Battery_ShowsDeviceValues_KeepsLogSetting_S3x2TellsCharge()
        ' The dialog's boxes are compared with the values read straight from PowerManagement. The
        ' charge uses the default ToString, and the voltage uses Pronto's culture, as the dialog
        ' does.
        Dim dlg As Form = Open("MI_Battery", "BattSettings")
        Assert.Equal(Pronto.ProntoLib2.PowerManagement.BatteryCharge.ToString, CType(M(dlg, "TB_Charge"), TextBox).Text)
        Assert.Equal(Pronto.ProntoLib2.PowerManagement.BatteryVoltage.ToString(Pronto.Strings.MyCultureInfo), CType(M(dlg, "TB_Voltage"), TextBox).Text)
        ' The log is deleted first so its line count is exact: a header line plus the single line
        ' written by write_log.
        Dim log As String = "/Storage Card/acculog.txt"
        If IO.File.Exists(log) Then IO.File.Delete(log)
        Dim box As CheckBox = CType(M(dlg, "CB_WriteLogfile"), CheckBox)
        Try
            ' At most eight D3 presses move the focus to the "write log file" box.
            For i As Integer = 1 To 8
                If CBool(OnUi(Function() Focused() Is box)) Then Exit For
                ProntoDevice.DeviceKeys.RunLine("D3")
                WaitFor(Function() Focused() Is box, 1)
            Next
            ' After this the box always ends checked. If it was unchecked, one space checks it; if
            ' it was checked, space unchecks it and a second space checks it again.
            Dim was As Boolean = box.Checked
            Press("space", Function() box.Checked <> was, "space did not toggle 'write log file'")
            If was Then Press("space", Function() box.Checked, "space did not toggle back")
            ' The setting is taken on OK, so PowerSettings.WriteLogFile is checked only once the
            ' dialog is hidden.
            Press("lspace", Function() Not dlg.Visible, "OK did not close the dialog")
            Assert.True(Pronto.Power.PowerSettings.WriteLogFile)
            ' write_log adds a line that holds the charge and the given text between semicolons,
            ' so a charge of 85 gives ";85;test;" somewhere in the second line.
            Pronto.BatterySettings.write_log("test")
            Dim lines() As String = IO.File.ReadAllLines(log)
            Assert.Equal(2, lines.Length)
            Assert.StartsWith("Date;Time;Voltage(V)", lines(0))
            Assert.Contains(";" & Pronto.Power.Charge.ToString & ";test;", lines(1))
        Finally
            ' The log setting is set to False and saved whatever the test did, so later runs do
            ' not keep writing to the storage card.
            Pronto.Power.PowerSettings.WriteLogFile = False
            Pronto.Power.SaveSettings()
        End Try
        ' S3 pressed twice must tell the same charge as Power.Charge with a percent sign, for
        ' example "85%".
        Assert.Contains(Pronto.Power.Charge.ToString & "%", Message("S3 x2"))
    End Sub

    ''' <summary>
    ''' Altimeter: the altitude given in the dialog calibrates the pressure offset, and S1 three
    ''' times then reports that altitude.
    ''' </summary>
    <Fact>
    Public Sub Altimeter_CalibratedAltitude_IsReportedByS1x3()
        ' The dialog fills the altitude box itself, and the test waits for that before writing its
        ' own value.
        Dim dlg As Form = Open("MI_CalAlti", "CalAltimeter")
        Dim tb As TextBox = CType(M(dlg, "TB_Altitude"), TextBox)
        Assert.True(WaitFor(Function() tb.Text <> ""), "the current altitude was not shown")
        ' Integer.MinValue is a marker for dPressure; any value written by the calibration differs
        ' from it, which shows the calibration ran.
        OnUi(Function()
                 tb.Text = "250.0"
                 Pronto.Ambient.settings.dPressure = Integer.MinValue
                 Return Nothing
             End Function)
        Press("lspace", Function() Not dlg.Visible, "OK did not close the dialog")
        ' S1 three times reports the altitude computed with the new offset. It must come back
        ' within one metre of the 250.0 entered.
        Assert.True(WaitFor(Function() Pronto.Ambient.settings.dPressure <> Integer.MinValue), "the altitude was not calibrated")
        Assert.InRange(Number(Message("S1 x3")), 249.0, 251.0)
    End Sub

    ''' <summary>
    ''' Barometer: the altitude of the place is kept (Pronto.xml), and S1 twice reports the air
    ''' pressure reduced to sea level with it (about 59 hPa more at 500 m than at sea level).
    ''' </summary>
    <Fact>
    Public Sub Barometer_Altitude_IsKept_S1x2ReportsSeaLevelPressure()
        ' The barometer altitude is saved before the test and restored and saved in Finally.
        Dim old As Integer = Pronto.Ambient.settings.AltitudeForBarometer
        Try
            Dim dlg As Form = Open("MI_CalBaro", "CalBarometer")
            Dim tb As TextBox = CType(M(dlg, "TB_Altitude"), TextBox)
            OnUi(Function()
                     ' With an altitude of 0.0 the reduction to sea level adds nothing, so this
                     ' reading is the baseline for the 500 m one.
                     tb.Text = "0.0"
                     Return Nothing
                 End Function)
            Press("lspace", Function() Not dlg.Visible, "OK did not close the dialog")
            Dim atSea As Double = Number(Message("S1 x2"))
            dlg = Open("MI_CalBaro", "CalBarometer")
            OnUi(Function()
                     tb.Text = "500.0"
                     Return Nothing
                 End Function)
            Press("lspace", Function() Not dlg.Visible, "OK did not close the dialog")
            ' 500.0 m is stored as 50000, that is 500.0 × 100, both in the setting and in the
            ' AltitudeForBarometer element of Pronto.xml.
            Assert.Equal(50000, Pronto.Ambient.settings.AltitudeForBarometer)
            Pronto.clsXMLCfgFile.Flush()
            Assert.Contains("<AltitudeForBarometer>50000</AltitudeForBarometer>", IO.File.ReadAllText("/Pronto/User/Pronto.xml"))
            ' Reducing to sea level from 500 m must add 55 to 63 hPa to the baseline reading.
            Assert.InRange(Number(Message("S1 x2")) - atSea, 55.0, 63.0)
        Finally
            Pronto.Ambient.settings.AltitudeForBarometer = old
            Pronto.Ambient.SaveSettings()
        End Try
    End Sub

    ''' <summary>
    ''' Compass: start, then stop, takes the range of the readings as the calibration (saved to
    ''' compass_calibration.xml); the still device's reading is then north for S3 three times.
    ''' </summary>
    <Fact>
    Public Sub Compass_StartStopCalibrates_S3x3ReportsNorth()
        ' The start time is taken a second early, so a save made in the same second as the start
        ' still counts as newer than it.
        Dim file As String = "/Pronto/User/compass_calibration.xml"
        Dim started As Date = Date.Now.AddSeconds(-1)
        Dim dlg As Form = Open("MI_CalCompass", "CalCompass")
        Dim stopButton As Button = CType(M(dlg, "BT_Stop"), Button)
        Dim ok As Button = CType(M(dlg, "BT_OK"), Button)
        ' The first space presses the focused start button. Calibration is running once Stop is
        ' enabled and has the focus.
        Press("space", Function() stopButton.Enabled AndAlso Focused() Is stopButton, "start did not begin the calibration")
        ' One second of readings is collected between start and stop.
        Threading.Thread.Sleep(1000)
        ' Stopping ends the calibration and saves it; OK becomes enabled and takes the focus.
        Press("space", Function() ok.Enabled AndAlso Focused() Is ok, "stop did not end the calibration")
        Assert.True(IO.File.GetLastWriteTime(file) > started, "the calibration was not saved")
        Dim saved As String = IO.File.ReadAllText(file)
        ' Ymin equals Ymax because the device does not move, so every Y reading in that second was
        ' the same.
        Assert.Equal(Regex.Match(saved, "<Ymin>(.*)</Ymin>").Groups(1).Value, Regex.Match(saved, "<Ymax>(.*)</Ymax>").Groups(1).Value)
        Press("space", Function() Not dlg.Visible, "OK did not close the dialog")
        ' compass_directions is split into words, and S3 three times must say the word at index 1
        ' of that list.
        Dim directions As ArrayList = Pronto.Strings.ConvertToWordList(New Pronto.ProntoMainMenu.Ambient_Strings().compass_directions)
        Assert.Equal(CStr(directions(1)), Message("S3 x3"))
    End Sub

    ''' <summary>
    ''' IO profiles: a braille key with S1 uses the stored profile of that number (its voice
    ''' verbosity becomes the system voice's); a number without a profile is refused.
    ''' </summary>
    <Fact>
    Public Sub IOProfile_DotWithS1_UsesStoredProfile_UndefinedRefused()
        ' The current settings are captured as a profile and cloned, so profile 3 differs from
        ' them only in name and voice verbosity.
        Dim before As Pronto.IOProfiles.clsIOProfileSettings = Pronto.IOProfiles.clsIOProfileSettings.CreateCurrentProfile()
        Dim p As Pronto.IOProfiles.clsIOProfileSettings = before.clone
        p.Number = 3
        p.ProfileName = "loud"
        ' The verbosity must differ from the current one to show the profile was applied: 1
        ' becomes 2, and anything else becomes 1.
        p.SystemVoiceSett.Verbosity = If(before.SystemVoiceSett.Verbosity = 1, 2, 1)
        ' Profile 4 is deleted so that dots 4 with S1 has no profile to use.
        Pronto.IOProfiles.clsIOProfileSettings.Delete(4)
        Try
            OnUi(Function()
                     Pronto.IOProfiles.StoreProfile(Nothing, p)
                     Return Nothing
                 End Function)
            ' Dots 3 with S1 must name the profile as "3 loud" and make its verbosity the system
            ' voice's.
            Assert.Contains("3 loud", Message("dots 3 S1"))
            Assert.Equal(p.SystemVoiceSett.Verbosity, Pronto.Audio.SpeakerSystem.GetSettings.Verbosity)
            ' For number 4 the message must still mention the number, between spaces, since no
            ' profile exists.
            Assert.Contains(" 4 ", Message("dots 4 S1"))
        Finally
            ' Finally stores the captured settings as profile 3 and selects it with dots 3 S1,
            ' which puts the voice back; only then is profile 3 deleted.
            before.Number = 3
            OnUi(Function()
                     Pronto.IOProfiles.StoreProfile(Nothing, before)
                     Return Nothing
                 End Function)
            Message("dots 3 S1")
            Pronto.IOProfiles.clsIOProfileSettings.Delete(3)
        End Try
    End Sub

    ''' <summary>
    ''' NoAlarm does nothing. It only gives SetAlarm a callback that ClearAlarms can later be given
    ''' again.
    ''' </summary>
    Private Shared Sub NoAlarm(ByVal items() As Pronto.AlarmManager.clsAlarmItem)
    End Sub

    ''' <summary>Debug, alarms: the window shows the next alarm and the list of alarms set.</summary>
    <Fact>
    Public Sub AlarmWindow_ShowsTheAlarmSet()
        ' Milliseconds are cut, so the alarm time is a whole second and its texts in the window
        ' match t's texts exactly.
        Dim t As Date = ProntoLib.Clock.LocalTime.AddHours(2)
        t = t.AddMilliseconds(-t.Millisecond)
        ' One delegate instance is kept, so ClearAlarms in Finally receives the same callback that
        ' SetAlarm got.
        Dim cb As New Pronto.AlarmManager.CallbackFn(AddressOf NoAlarm)
        ' dlg stays Nothing until the window is found, so Finally closes a window only if one
        ' opened.
        Dim dlg As Form = Nothing
        Try
            OnUi(Function()
                     Pronto.AlarmManager.SetAlarm(t, cb)
                     Return Nothing
                 End Function)
            OnUi(Function()
                     CType(M(Pronto.Globals.ProntoMenu, "MI_DebugAlarms"), MenuItem).PerformClick()
                     Return Nothing
                 End Function)
            ' The alarm window is found through Application.OpenForms by its type rather than
            ' through FormReader.
            Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of Pronto.frmAlarmDebugWindow).Any()), "no alarm window")
            dlg = CType(OnUi(Function() Application.OpenForms.OfType(Of Pronto.frmAlarmDebugWindow).First()), Form)
            Dim list As ListBox = CType(M(dlg, "ListBox1"), ListBox)
            ' The list shows each alarm as "at " followed by its time, and TextBox4 shows the next
            ' alarm as a long time.
            Assert.True(WaitFor(Function() list.Items.Contains("at " & t.ToString)), "the alarm is not listed")
            Assert.Equal(t.ToLongTimeString, CStr(OnUi(Function() CType(M(dlg, "TextBox4"), TextBox).Text)))
        Finally
            ' Closing the window and clearing the alarm run in one UI call, so no alarm from this
            ' test stays set.
            OnUi(Function()
                     If dlg IsNot Nothing Then dlg.Close()
                     Pronto.AlarmManager.ClearAlarms(cb)
                     Return Nothing
                 End Function)
        End Try
    End Sub

    ''' <summary>Help, About: the versions of the software and the device.</summary>
    <Fact>
    Public Sub About_ShowsVersionsOfSoftwareAndDevice()
        ' About must show the firmware version, the device ID and the software package version
        ' exactly as Config and DeviceInfo report them.
        Dim dlg As Form = Open("MI_AboutPronto", "VersionInfo")
        Assert.Equal(ProntoLib.DeviceInfo.FirmwareVersion.ToString, CType(M(dlg, "TB_PIC"), TextBox).Text)
        Assert.Equal(Pronto.Config.DeviceID, CType(M(dlg, "TB_UID"), TextBox).Text)
        Assert.Equal(Pronto.Config.SoftwarePackageVersion, CType(M(dlg, "TB_Notetaker"), TextBox).Text)
        Press("D4", Function() Not dlg.Visible, "D4 did not close About")
    End Sub

    ''' <summary>
    ''' S-key functions: S1 tells the temperature; S3 long brings back the menu from a dialog.
    ''' </summary>
    <Fact>
    Public Sub SKeys_S1Temperature_S3LongShowsMenu()
        ' S1 alone tells the temperature, and the test expects exactly 20.0.
        Assert.Equal(20.0, Number(Message("S1")))
        Dim dlg As Form = Open("MI_AboutPronto", "VersionInfo")
        ' S3 long is pressed while About is active and must make the main menu the active form.
        ' About is only hidden afterwards, in a separate UI call.
        Press("S3 long", Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is Pronto.Globals.ProntoMenu, "S3 long did not bring back the menu")
        OnUi(Function()
                 dlg.Hide()
                 Return Nothing
             End Function)
    End Sub

    ''' <summary>
    ''' A system message: "NET_LOGIN:..." texts sent to the OS message window fill and show the
    ''' network login; OK sends user, password, domain and the result into the queue named.
    ''' </summary>
    <Fact>
    Public Sub SystemMessage_NetLogin_AnswersThroughQueue()
        ' dwSize 20 is the byte size of the options structure's five 32-bit fields; bReadAccess 1
        ' opens the queue for reading, with messages up to 5000 bytes.
        Dim opts As New MsgQueueOptions With {.dwSize = 20, .cbMaxMessage = 5000, .bReadAccess = 1}
        ' The queue name is the one passed in the INIT message, which is the queue the login
        ' writes its answers into.
        Dim q As IntPtr = CreateMsgQueue("H5bNetLogin", opts)
        ' The texts are sent in order: init, then INIT with the queue name, the user, the flags,
        ' and SHOW last. By SHOW the dialog already holds the user name.
        SendToOSMsgWnd("init", "NET_LOGIN:INIT,H5bNetLogin", "NET_LOGIN:USER,bob", "NET_LOGIN:FLAGS,0", "NET_LOGIN:SHOW")
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso TypeOf Pronto.FormReader.ActiveForm.pF Is Pronto.NetLogin AndAlso Focused() IsNot Nothing), "no network login")
        Dim dlg As Form = Pronto.FormReader.ActiveForm.pF
        Assert.Equal("bob", CType(M(dlg, "TextBoxUsername"), TextBox).Text)
        ' The password is set directly on the UI thread; OK then sends it with the other fields.
        OnUi(Function()
                 CType(M(dlg, "TextBoxPassword"), TextBox).Text = "secret"
                 Return Nothing
             End Function)
        Press("lspace", Function() Not dlg.Visible, "OK did not close the login")
        Dim answers As New List(Of String)
        ' Each message is read into a 1000-byte buffer, and read gives its length.
        Dim buf(999) As Byte, read As Integer, flags As Integer
        ' Each read waits up to 5000 ms. The loop stops at the first RESULT: message, or when a
        ' read fails or times out. The texts are UTF-16, so they are decoded with
        ' Text.Encoding.Unicode.
        While ReadMsgQueue(q, buf, buf.Length, read, 5000, flags)
            answers.Add(Text.Encoding.Unicode.GetString(buf, 0, read))
            If answers(answers.Count - 1).StartsWith("RESULT:") Then Exit While
        End While
        ' The answers must come in this order, with an empty domain because none was given.
        Assert.Equal({"USER:bob", "PWD:secret", "DOMAIN:", "RESULT:ok"}, answers.ToArray())
    End Sub

    ''' <summary>
    ''' InputResult is written by the input box's callback and reset before each round; Nothing
    ''' means the box has not finished.
    ''' </summary>
    Private Shared InputResult As String

    ''' <summary>
    ''' The result and the input are joined with a colon, so OK with "ba" gives "OK:ba".
    ''' </summary>
    Private Shared Sub InputDone(ByVal result As DialogResult, ByVal input As String, ByRef cookie As Object)
        InputResult = result.ToString & ":" & input
    End Sub

    ''' <summary>
    ''' A standard dialog and the clipboard: text typed with braille keys into an input box is
    ''' copied (left space with dots 1 4 8), given back on OK, and pasted (left space with dots 1 2
    ''' 3 6 8) into the next input box.
    ''' </summary>
    <Fact>
    Public Sub InputBox_TypedText_CopiedAndPasted()
        ' The second round types nothing: it relies on the clipboard left by the copy in the first
        ' round.
        For Each round As String In {"type", "paste"}
            InputResult = Nothing
            OnUi(Function()
                     Pronto.StandardDialogs.InputBox.Show("name?", False, AddressOf InputDone)
                     Return Nothing
                 End Function)
            Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso TypeOf Pronto.FormReader.ActiveForm.pF Is Pronto.StandardDialogs.InputBox AndAlso Focused() IsNot Nothing), "no input box")
            Dim dlg As Form = Pronto.FormReader.ActiveForm.pF
            Dim tb As TextBox = CType(M(dlg, "TB_Input"), TextBox)
            ' D3 moves the focus to TB_Input; braille keys typed before that would not reach the
            ' box.
            Press("D3", Function() Focused() Is tb, "D3 did not reach the input")
            If round = "type" Then
                ' Dots 1 2 is b and dot 1 is a, so after two presses the box holds "ba".
                Press("dots 1 2", Function() tb.Text = "b", "b was not typed")
                Press("dots 1", Function() tb.Text = "ba", "a was not typed")
                ' Left space with dots 1 4 8 copies the text; Clipboard.GetBraille must then
                ' return "ba".
                ProntoDevice.DeviceKeys.RunLine("lspace dots 1 4 8")
                Assert.True(WaitFor(Function() Pronto.Tools.Clipboard.GetBraille(Nothing) = "ba"), "not copied")
            Else
                ' Left space with dots 1 2 3 6 8 pastes, filling the empty box with "ba".
                Press("lspace dots 1 2 3 6 8", Function() tb.Text = "ba", "not pasted")
            End If
            ' Left space is OK, and the callback reports the result and the text.
            Press("lspace", Function() InputResult IsNot Nothing, "OK did not close the input box")
            Assert.Equal("OK:ba", InputResult)
        Next
    End Sub

    ''' <summary>
    ''' Braille display mode: the key simulation settings of a paired device (from its list,
    ''' joystick down and space on the button) keep a delay picked with the joystick.
    ''' </summary>
    <Fact>
    Public Sub BrailleDisplayMode_KeySimDelay_IsKept()
        ' The dialog is passed no member name, so Open takes whatever form becomes active after
        ' the click.
        Dim dlg As Form = Open("MI_BrailleDisplayMode", Nothing)
        Dim button As Button = CType(M(dlg, "BT_KeySimProps"), Button)
        ' At most six joystick down presses move the focus to the key simulation button; space
        ' then opens BDMkeySim.
        For i As Integer = 1 To 6
            If CBool(OnUi(Function() Focused() Is button)) Then Exit For
            ProntoDevice.DeviceKeys.RunLine("joystick down")
            WaitFor(Function() Focused() Is button, 1)
        Next
        Press("space", Function() TypeOf Pronto.FormReader.ActiveForm.pF Is Pronto.BDMkeySim AndAlso Focused() IsNot Nothing, "no key simulation settings")
        Dim sim As Form = Pronto.FormReader.ActiveForm.pF
        Dim delays As ListBox = CType(M(sim, "LB_BrlSimDelay"), ListBox)
        ' In the key simulation settings the joystick moves the focus down to the delay list in at
        ' most six steps.
        For i As Integer = 1 To 6
            If CBool(OnUi(Function() Focused() Is delays)) Then Exit For
            ProntoDevice.DeviceKeys.RunLine("joystick down")
            WaitFor(Function() Focused() Is delays, 1)
        Next
        ' At 100 the joystick goes left, otherwise right. Either way the wait below needs a
        ' different delay to be selected.
        Dim before As Integer = CInt(OnUi(Function() delays.SelectedItem))
        Dim key As String = If(before = 100, "joystick left", "joystick right")
        Press(key, Function() CInt(delays.SelectedItem) <> before, "the joystick did not change the delay")
        Dim picked As Integer = CInt(OnUi(Function() delays.SelectedItem))
        Press("lspace", Function() Not sim.Visible, "OK did not close the key simulation settings")
        ' The delay picked before OK must be the one kept for the first paired device.
        Assert.Equal(picked, Pronto.BrailleDisplayMode.BTDeviceProps.getAllPairedDevices()(0).BrlSimDelay)
        Press("D4", Function() Not dlg.Visible, "D4 did not close the dialog")
    End Sub

    ''' <summary>
    ''' Help: the help menu is built from HelpPronto.xml; an item with a link is enabled and
    ''' offers its file, which the Editor opens.
    ''' </summary>
    <Fact>
    Public Sub HelpMenu_ItemOffersItsFile_EditorOpensIt()
        ' The first item of the Help menu must be the enabled "S-keys" item.
        Dim item As MenuItem = CType(OnUi(Function() CType(M(Pronto.Globals.ProntoMenu, "MenuHelp"), MenuItem).MenuItems(0)), MenuItem)
        Assert.True(item.Enabled)
        Assert.Equal("S-keys", item.Text)
        OnUi(Function()
                 item.PerformClick()
                 Return Nothing
             End Function)
        ' Opening the Editor may take longer, so this wait is given 20.
        Assert.True(WaitFor(Function() Pronto.Editor.MyInstance IsNot Nothing AndAlso Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is Pronto.Editor.MyInstance, 20), "the Editor did not open")
        ' The Editor's FParam must name the help file SKeys.txt in a Help folder.
        Dim name As String = CStr(OnUi(Function() CType(M(Pronto.Editor.MyInstance, "FParam"), Pronto.clsFParam).fullname))
        Assert.EndsWith("\Help\SKeys.txt", name)
        OnUi(Function()
                 Pronto.Editor.MyInstance.Hide()
                 Return Nothing
             End Function)
    End Sub

    ''' <summary>
    ''' Localization editing (Config EditLocalize): help twice on a control opens the editor of
    ''' its texts; a help text typed there is saved to the localization file and then shown as
    ''' the control's help.
    ''' </summary>
    <Fact>
    Public Sub EditLocalize_HelpTextTyped_IsSavedAndShown()
        ' _editlocalize is a private shared field of Config, reached by reflection; it is set in
        ' the Try block and cleared in Finally.
        Dim flag As FieldInfo = GetType(Pronto.Config).GetField("_editlocalize", BindingFlags.Static Or BindingFlags.NonPublic)
        Dim file As String = "/Pronto/Localize/1033/MainMenu.xml"
        ' The localization file's bytes are saved, so Finally can put the file back exactly.
        Dim saved() As Byte = IO.File.ReadAllBytes(file)
        Dim dlg As Form = Open("MI_AboutPronto", "VersionInfo")
        Dim tb As Control = CType(M(dlg, "TB_Notetaker"), Control)
        Try
            flag.SetValue(Nothing, True)
            ' About opens with TB_Notetaker focused, and help on it has no text yet.
            Assert.Same(tb, OnUi(Function() Focused()))
            ' Left space with dots 2 6 is help: the first press shows Msg_NoHelpAvailable. The
            ' same keys pressed in that help box open the EditLocalize editor.
            Press("lspace dots 2 6", Function() Shown() = Pronto.Strings.General.Msg_NoHelpAvailable AndAlso Focused() IsNot Nothing, "no help box")
            Press("lspace dots 2 6", Function() TypeOf Pronto.FormReader.ActiveForm.pF Is Pronto.EditLocalize AndAlso Focused() IsNot Nothing, "help in the help box did not open the editor")
            Dim editor As Form = Pronto.FormReader.ActiveForm.pF
            Dim help As TextBox = CType(M(editor, "TB_help"), TextBox)
            ' At most eight D3 presses move the focus to the editor's help box.
            For i As Integer = 1 To 8
                If CBool(OnUi(Function() Focused() Is help)) Then Exit For
                ProntoDevice.DeviceKeys.RunLine("D3")
                WaitFor(Function() Focused() Is help, 1)
            Next
            ' Dots 1 2 5 is h and dots 2 4 is i, so the help text becomes "hi".
            Press("dots 1 2 5", Function() help.Text = "h", "h was not typed")
            Press("dots 2 4", Function() help.Text = "hi", "i was not typed")
            ' OK must close the editor and give the focus back to the same control in About.
            Press("lspace", Function() Not editor.Visible AndAlso Pronto.FormReader.ActiveForm.pF Is dlg AndAlso Focused() Is tb, "OK did not close the editor")
            Pronto.clsXMLCfgFile.Flush()
            ' After Flush, the localization file holds the new help text marked with {hlp}.
            Assert.Contains("{hlp}hi", IO.File.ReadAllText(file))
            ' Help on the control now shows the typed text instead of the no-help message.
            Press("lspace dots 2 6", Function() Shown() = "hi", "the new help text was not shown")
            ProntoDevice.DeviceKeys.RunLine("D4")
            Assert.True(WaitFor(Function() Shown() = ""), "the help box did not close")
        Finally
            ' Flush runs before the saved bytes are written back, so the restored file is the last
            ' write to it.
            flag.SetValue(Nothing, False)
            Pronto.clsXMLCfgFile.Flush()
            IO.File.WriteAllBytes(file, saved)
            OnUi(Function()
                     dlg.Hide()
                     Return Nothing
                 End Function)
        End Try
    End Sub

    ''' <summary>
    ''' Opened is written by the done event of the open-file dialog; Nothing means no file was
    ''' opened yet.
    ''' </summary>
    Private Shared Opened As String

    ''' <summary>
    ''' The button and the full name are joined with a colon, so "BtOpen:" is followed by the path.
    ''' </summary>
    Private Shared Sub OpenDone(ByVal result As Pronto.StandardDialogs.OpenFileDlg.enButton, ByVal fullname As String)
        Opened = result.ToString & ":" & fullname
    End Sub

    ''' <summary>
    ''' The standard open-file dialog lists the folder's files; joystick down picks the next one
    ''' and left space opens it.
    ''' </summary>
    <Fact>
    Public Sub OpenFileDialog_PickWithJoystick_OpensThatFile()
        ' Two files are created, and the test expects beta.txt to be selected after one step down.
        IO.Directory.CreateDirectory("/Temp/h5b_open")
        IO.File.WriteAllText("/Temp/h5b_open/alpha.txt", "a")
        IO.File.WriteAllText("/Temp/h5b_open/beta.txt", "b")
        Opened = Nothing
        ' The dialog is created and shown on the UI thread, and the handler is attached before
        ' Show, so no done event is missed.
        Dim dlg As Pronto.StandardDialogs.OpenFileDlg = CType(OnUi(Function()
                                                                     Dim d As New Pronto.StandardDialogs.OpenFileDlg
                                                                     d.Directory = "\Temp\h5b_open"
                                                                     AddHandler d.done, AddressOf OpenDone
                                                                     d.Show()
                                                                     Return d
                                                                 End Function), Pronto.StandardDialogs.OpenFileDlg)
        ' The file list must be focused before the joystick is used.
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is dlg AndAlso Focused() Is dlg.FileList), "the file list was not shown")
        Dim first As String = CStr(OnUi(Function() dlg.FileList.SelectedItem.ToString()))
        Press("joystick down", Function() dlg.FileList.SelectedItem.ToString() <> first, "the joystick did not move in the list")
        Dim picked As String = CStr(OnUi(Function() dlg.FileList.SelectedItem.ToString()))
        Assert.Contains("beta", picked)
        ' "BtOpen:" is seven characters, so Substring(7) is the path. Backslashes become slashes
        ' before comparing with the file created.
        Press("lspace", Function() Opened IsNot Nothing, "left space did not open the file")
        Assert.StartsWith("BtOpen:", Opened)
        Assert.Equal("/Temp/h5b_open/beta.txt", Opened.Substring(7).Replace("\", "/"))
    End Sub

    ''' <summary>
    ''' Localization editing, strings: from the editor of a dialog's texts, the strings button
    ''' lists the dialog's localized strings; a string retyped there is saved to the
    ''' localization file and used by the dialog.
    ''' </summary>
    <Fact>
    Public Sub EditLocalize_StringRetyped_IsSavedAndUsed()
        Dim flag As FieldInfo = GetType(Pronto.Config).GetField("_editlocalize", BindingFlags.Static Or BindingFlags.NonPublic)
        Dim file As String = "/Pronto/Localize/1033/MainMenu.xml"
        Dim saved() As Byte = IO.File.ReadAllBytes(file)
        ' CompassAdjusted is a field of the private nested class CalibrateCompass_Strings. Its old
        ' value is restored in Finally, because the retyped text changes it.
        Dim adjusted As FieldInfo = GetType(Pronto.CalibrateCompass).GetNestedType("CalibrateCompass_Strings", BindingFlags.NonPublic).GetField("CompassAdjusted")
        Dim old As String = CStr(adjusted.GetValue(Nothing))
        Dim dlg As Form = Open("MI_CalCompass", "CalCompass")
        Try
            flag.SetValue(Nothing, True)
            ' Help on the compass dialog shows some text; help in that help box then opens the
            ' editor.
            Press("lspace dots 2 6", Function() Shown() <> "" AndAlso Focused() IsNot Nothing, "no help box")
            Press("lspace dots 2 6", Function() TypeOf Pronto.FormReader.ActiveForm.pF Is Pronto.EditLocalize AndAlso Focused() IsNot Nothing, "help in the help box did not open the editor")
            Dim editor As Form = Pronto.FormReader.ActiveForm.pF
            Dim stringsButton As Button = CType(M(editor, "BT_Strings"), Button)
            ' At most twelve D3 presses move the focus to the strings button; space then lists the
            ' strings.
            For i As Integer = 1 To 12
                If CBool(OnUi(Function() Focused() Is stringsButton)) Then Exit For
                ProntoDevice.DeviceKeys.RunLine("D3")
                WaitFor(Function() Focused() Is stringsButton, 1)
            Next
            Press("space", Function() TypeOf Pronto.FormReader.ActiveForm.pF Is Pronto.LocalizeStrings AndAlso Focused() IsNot Nothing, "the strings were not listed")
            Dim strs As Form = Pronto.FormReader.ActiveForm.pF
            Dim entry As ListBox = CType(M(strs, "LB_Strings"), ListBox)
            ' The strings list must start with CompassAdjusted selected.
            Assert.Equal("CompassAdjusted", CStr(OnUi(Function() entry.SelectedItem.ToString())))
            Dim text As TextBox = CType(M(strs, "TB_Text"), TextBox)
            ' The joystick moves the focus down to the text box in at most six steps.
            For i As Integer = 1 To 6
                If CBool(OnUi(Function() Focused() Is text)) Then Exit For
                ProntoDevice.DeviceKeys.RunLine("joystick down")
                WaitFor(Function() Focused() Is text, 1)
            Next
            ' After the first letter the box must hold "h" alone, so typing replaces the whole old
            ' string.
            Press("dots 1 2 5", Function() text.Text = "h", "h did not replace the string")
            Press("dots 2 4", Function() text.Text = "hi", "i was not typed")
            Press("lspace", Function() Not strs.Visible, "OK did not close the strings")
            ' OK updates the shared field at once, and after Flush the file holds the new text in
            ' a CompassAdjusted element.
            Assert.Equal("hi", CStr(adjusted.GetValue(Nothing)))
            Pronto.clsXMLCfgFile.Flush()
            Assert.Contains("<CompassAdjusted>hi</CompassAdjusted>", IO.File.ReadAllText(file))
            ' D4 acts as Cancel for the editor; the string was already saved by the strings
            ' dialog.
            Press("D4", Function() Not editor.Visible, "Cancel did not close the editor")
        Finally
            ' The field's old text and the file's saved bytes are both put back. Flush comes
            ' first, so it cannot write over the restored file.
            flag.SetValue(Nothing, False)
            adjusted.SetValue(Nothing, old)
            Pronto.clsXMLCfgFile.Flush()
            IO.File.WriteAllBytes(file, saved)
            OnUi(Function()
                     dlg.Hide()
                     Return Nothing
                 End Function)
        End Try
    End Sub
End Class

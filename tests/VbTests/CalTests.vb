Imports System.Windows.Forms
Imports Xunit
Imports QuaneRexCal
Imports QuaneRexCal.Cal

''' <summary>
''' The calendar (019): its store and navigation (module Cal), the expansion of recurring
''' appointments and the .ics/.bin files, as the Calendar form and its dialogs call them.
''' </summary>
Public Class CalTests

    ''' <summary>
    ''' Builds a single appointment with a fresh ID whose end is `minutes` after its start; for
    ''' example, 30 minutes from 10:00 ends at 10:30.
    ''' </summary>
    Private Shared Function NewApp(ByVal subject As String, ByVal start As Date, ByVal minutes As Integer) As App
        Dim a As New App(True)
        a.createID()
        a.Subject = subject
        a.iStart = New iDate(start)
        a.iEnd = New iDate(start.AddMinutes(minutes))
        Return a
    End Function

    ''' <summary>
    ''' Turns a one-hour appointment into a series, filling the recurrence defaults from its own
    ''' start; the pattern type is set last, and callers then adjust Rec.
    ''' </summary>
    Private Shared Function Series(ByVal subject As String, ByVal start As Date, ByVal type As enAppType) As App
        Dim a As App = NewApp(subject, start, 60)
        a.ConvertToRecurring()
        a.SetDefaultRecValues(a.start_)
        a.AppType = type
        Return a
    End Function

    ''' <summary>
    ''' Mondays 9:00 from 4.3.2030, the 11.3. moved to 14:00, the 18.3. deleted (as Calendar's
    ''' edit-this-element and delete-this-element do it), and a single appointment on 5.3. 10:00.
    ''' </summary>
    Friend Shared Function Sample() As List(Of App)
        ' The reminder of 15 minutes before 10:00 gives the 9:45 alarm that NextAlarms expects,
        ' and "town" is what FindAndFilter searches for.
        Dim one As App = NewApp("dentist", New Date(2030, 3, 5, 10, 0, 0), 30)
        one.Location = "town"
        one.ReminderSet = True
        one.ReminderMinutesBeforeStart = 15
        Dim ser As App = Series("team", New Date(2030, 3, 4, 9, 0, 0), enAppType.Weekly)
        ser.Rec.DaysOfWeek = enDaysOfWeek.Monday
        ' The clone keeps the subject "team", so the moved occurrence reads like the series;
        ' Exc_refstart names the 9:00 occurrence it replaces, and its own start and end become
        ' 14:00 to 15:00.
        Dim moved As App = ser.clone
        moved.AppType = enAppType.RecurrenceException
        moved.Rec = Nothing
        moved.Exc_refstart = New Date(2030, 3, 11, 9, 0, 0)
        moved.Exc_parent = ser
        moved.iStart.correctDate(New Date(2030, 3, 11, 14, 0, 0))
        moved.iEnd.correctDate(New Date(2030, 3, 11, 15, 0, 0))
        ser.Rec.exceptions.Add(moved)
        ' A deleting exception needs only its parent, the replaced occurrence's start and
        ' Exc_delete; it has no subject or times of its own.
        Dim deleted As New App(True)
        deleted.AppType = enAppType.RecurrenceException
        deleted.Exc_parent = ser
        deleted.Exc_refstart = New Date(2030, 3, 18, 9, 0, 0)
        deleted.Exc_delete = True
        ser.Rec.exceptions.Add(deleted)
        ' The single appointment comes first and the series second; other tests rely on
        ' Cal.Apps(1) being the series.
        Return New List(Of App) From {one, ser}
    End Function

    ''' <summary>
    ''' Cal keeps its appointments, time zones and filter in shared state, so every test resets all
    ''' of them here before navigating; the filter is opened to show everything.
    ''' </summary>
    Friend Shared Sub Load(ByVal apps As List(Of App))
        Cal.Apps = apps
        Cal.MyTimezones = New List(Of myTimeZone)
        Cal.MyFilter.ShowAll = True
        Cal.MyFilter.ShowFirstRecurringOnly = False
        Cal.MyFilter.ShowNonRecurring = True
        Cal.MyFilter.ShowRecurring = True
        Cal.MyFilter.ShowContinuations = True
    End Sub

    ''' <summary>
    ''' Walks forward from the day, as "next appointment" does, and lists what is shown.
    ''' </summary>
    Friend Shared Function Walk(ByVal from As Date, ByVal n As Integer, Optional ByVal find As clsFindParam = Nothing) As List(Of String)
        ' The day jumped to counts only when a plain walk is made; with a find parameter, every
        ' entry comes from C_nextApp. For example, Sample walked from 4.3 gives 4.3 9:00, 5.3
        ' dentist, 11.3 14:00 (moved), and then 25.3, because the 18.3 occurrence is deleted.
        Dim l As New List(Of String)
        C_JumpTo(from)
        If C_ShownOcc IsNot Nothing AndAlso find Is Nothing Then l.Add(Item())
        ' The walk ends when n entries are collected or when C_nextApp returns False, which
        ' happens after a series' last occurrence.
        Do While l.Count < n AndAlso C_nextApp(False, find, Cal.MyFilter)
            l.Add(Item())
        Loop
        Return l
    End Function

    Private Shared Function Item() As String
        Return C_ShownDateTime.ToString("yyyy-MM-dd HH:mm") & " " & C_ShownOcc.app.Subject
    End Function

    ''' <summary>
    ''' Passing True to C_nextApp steps backward: from 25.3 it passes the deleted 18.3 and lands on
    ''' the moved 11.3 occurrence. Wednesday 6.3 shows nothing, and one day back is the dentist.
    ''' </summary>
    <Fact>
    Public Sub Navigation_NextPreviousAndJumpShowSeriesExceptionsAndSingle()
        Load(Sample())
        Assert.Equal({"2030-03-04 09:00 team", "2030-03-05 10:00 dentist", "2030-03-11 14:00 team", "2030-03-25 09:00 team"}, Walk(New Date(2030, 3, 4), 4))
        Assert.True(C_nextApp(True, Nothing, Cal.MyFilter))
        Assert.Equal("2030-03-11 14:00 team", Item())
        Assert.True(C_ShownOcc.IsException)
        C_JumpTo(New Date(2030, 3, 6))
        Assert.Null(C_ShownOcc)
        C_JumpDays(-1)
        Assert.Equal("2030-03-05 10:00 dentist", Item())
    End Sub

    ''' <summary>
    ''' The deleting exception for the 25.3 occurrence is built as Calendar does it. After
    ''' JumpAfterDelete that day shows nothing, and a walk from 19.3 skips both 18.3 and 25.3 to
    ''' reach 1.4.
    ''' </summary>
    <Fact>
    Public Sub DeleteThisElementAndWholeSeries()
        Load(Sample())
        Dim ser As App = Cal.Apps(1)
        C_JumpTo(New Date(2030, 3, 25))
        Dim occ As Occ = C_ShownOcc
        Dim exc As New App(True)
        exc.AppType = enAppType.RecurrenceException
        exc.Exc_parent = occ.app
        exc.Exc_refstart = occ.OccStart
        exc.Exc_delete = True
        occ.app.Rec.exceptions.Add(exc)
        JumpAfterDelete()
        Assert.Null(C_ShownOcc)
        Assert.Equal("2030-04-01 09:00 team", Walk(New Date(2030, 3, 19), 1)(0))
        ' Deleting the whole series from its exception removes the series.
        Assert.True(DeleteApp(ser.Rec.exceptions(0)))
        Assert.Equal({"2030-03-05 10:00 dentist"}, Walk(New Date(2030, 3, 1), 5))
    End Sub

    ''' <summary>
    ''' The expected dates for a start on Thursday 31.1.2030 are as follows. Every 2nd day gives 2.2
    ''' and 4.2. Every 2nd week skips the week of 4.2 and gives Monday 11.2 and Thursday 14.2. The
    ''' 31st becomes 28.2 in February. The last Thursday is 28.2 and 28.3.
    ''' </summary>
    Public Shared ReadOnly Patterns As New TheoryData(Of enAppType, String)() From {
        {enAppType.Daily, "2030-01-31 2030-02-02 2030-02-04"},
        {enAppType.Weekly, "2030-01-31 2030-02-11 2030-02-14"},
        {enAppType.Monthly, "2030-01-31 2030-02-28 2030-03-31"},
        {enAppType.MonthByNumber, "2030-01-31 2030-02-28 2030-03-28"},
        {enAppType.Yearly, "2030-01-31 2031-01-31 2032-01-31"}}

    ''' <summary>
    ''' Pattern from Thursday 31.1.2030: every 2nd day; every 2nd week on Monday and Thursday;
    ''' monthly on the 31st (clamped to the month's last day); monthly on the last Thursday;
    ''' yearly. The end after three occurrences (SetEndDate(count)) stops the series.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(Patterns))>
    Public Sub RecurrenceExpansion(ByVal type As enAppType, ByVal expected As String)
        ' The interval is 2 only for daily and weekly; the monthly and yearly patterns use 1, and
        ' Instance 5 picks the last Thursday of the month.
        Dim a As App = Series("x", New Date(2030, 1, 31, 8, 0, 0), type)
        a.Rec.Interval = 2
        If type = enAppType.Weekly Then a.Rec.DaysOfWeek = enDaysOfWeek.Monday Or enDaysOfWeek.Thursday
        If type <> enAppType.Daily AndAlso type <> enAppType.Weekly Then a.Rec.Interval = 1
        If type = enAppType.MonthByNumber Then a.Rec.Instance = 5
        Assert.True(a.TestPatternStartDate(False))
        ' Because of the end after three occurrences, a walk asking for 10 entries still returns
        ' only 3.
        a.SetEndDate(3)
        Assert.Equal(3, a.GetNumOfOccurrences)
        Load(New List(Of App) From {a})
        Dim days As New List(Of String)
        For Each s As String In Walk(New Date(2030, 1, 1), 10)
            days.Add(s.Substring(0, 10))
        Next
        Assert.Equal(expected, String.Join(" ", days))
    End Sub

    <Fact>
    Public Sub PatternStartThatDoesNotMatchIsCorrected()
        ' 1.1.2030 is a Tuesday, so a weekly Friday pattern does not match. With True, the start
        ' moves to Friday 4.1, and the end moves with it, keeping the one-hour length.
        Dim a As App = Series("x", New Date(2030, 1, 1, 8, 0, 0), enAppType.Weekly)
        a.Rec.DaysOfWeek = enDaysOfWeek.Friday
        Assert.False(a.TestPatternStartDate(False))
        Assert.True(a.TestPatternStartDate(True))
        Assert.Equal(New Date(2030, 1, 4, 8, 0, 0), a.start_)
        Assert.Equal(New Date(2030, 1, 4, 9, 0, 0), a.end_)
    End Sub

    ''' <summary>
    ''' Export to .ics or .xml and import into an emptied calendar gives the same appointments;
    ''' the .bin backup keeps them too.
    ''' </summary>
    <Theory>
    <InlineData(".ics")>
    <InlineData(".xml")>
    <InlineData(".bin")>
    Public Sub ExportAndImportKeepTheAppointments(ByVal ext As String)
        ' The walk before export is the reference; after re-import the same eight entries must
        ' come back, from 4.3 through the Mondays up to 22.4.
        Load(Sample())
        Dim before As List(Of String) = Walk(New Date(2030, 3, 1), 8)
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "caltest" & ext)
        ' The whole date range is exported, with single appointments and series fetched separately
        ' as WriteToFile takes them.
        Dim nonrec As List(Of App) = GetExpApps(Date.MinValue, Date.MaxValue, Cal.MyFilter)
        Dim rec As List(Of App) = GetExpRApps(Date.MinValue, Date.MaxValue, Cal.MyFilter)
        Assert.True(ImportExport.WriteToFile(nonrec, rec, file))

        Dim tz As New List(Of myTimeZone), apps As New List(Of App), rapps As New List(Of App)
        ' A return of 0 means success. The series must come back with both its exceptions, the
        ' moved one and the deleted one.
        Assert.Equal(0, ImportExport.ReadFromFile(file, tz, apps, rapps))
        Assert.Equal(1, apps.Count)
        Assert.Equal(1, rapps.Count)
        Assert.Equal(2, rapps(0).Rec.exceptions.Count)
        Assert.True(apps(0).ReminderSet)
        Assert.Equal(15, apps(0).ReminderMinutesBeforeStart)
        Assert.Equal("town", apps(0).Location)
        apps.AddRange(rapps)
        Load(apps)
        Assert.Equal(before, Walk(New Date(2030, 3, 1), 8))
    End Sub

    <Fact>
    Public Sub ReadFromFile_UnknownExtensionIsAnError()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "caltest.txt")
        IO.File.WriteAllText(file, "x")
        ' An unknown extension gives 3, with nothing read.
        Assert.Equal(3, ImportExport.ReadFromFile(file, New List(Of myTimeZone), New List(Of App), New List(Of App)))
    End Sub

    ''' <summary>
    ''' An .ics as other calendars write it: UTF-8 with a byte order mark, a DURATION instead of
    ''' DTEND, an escaped comma and TRANSP in capitals.
    ''' </summary>
    <Fact>
    Public Sub ReadFromFile_IcsWithByteOrderMarkAndDuration()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "caltest-bom.ics")
        ' DURATION PT45M from 10:00 must give an end of 10:45, the escaped comma must come back as
        ' a plain comma, and TRANSPARENT must map to Free.
        IO.File.WriteAllText(file, String.Join(vbCrLf, "BEGIN:VCALENDAR", "VERSION:2.0", "BEGIN:VEVENT", "UID:bom-1",
            "DTSTART:20300305T100000", "DURATION:PT45M", "SUMMARY:lunch\, town", "TRANSP:TRANSPARENT", "END:VEVENT", "END:VCALENDAR", ""), New Text.UTF8Encoding(True))
        Dim apps As New List(Of App)
        Assert.Equal(0, ImportExport.ReadFromFile(file, New List(Of myTimeZone), apps, New List(Of App)))
        Assert.Equal(1, apps.Count)
        Assert.Equal(New Date(2030, 3, 5, 10, 45, 0), apps(0).end_)
        Assert.Equal("lunch, town", apps(0).Subject)
        Assert.Equal(enBusyStatus.Free, apps(0).BusyStatus)
    End Sub

    ''' <summary>
    ''' Alarms come in time order from the occurrences' reminders; when none falls in the next
    ''' days the first later one is still armed.
    ''' </summary>
    <Fact>
    Public Sub NextAlarms()
        ' Both the series and its moved exception get one-hour reminders, so their alarms differ
        ' from the dentist's 15 minutes.
        Dim apps As List(Of App) = Sample()
        apps(1).ReminderSet = True
        apps(1).ReminderMinutesBeforeStart = 60
        apps(1).Rec.exceptions(0).ReminderSet = True
        apps(1).Rec.exceptions(0).ReminderMinutesBeforeStart = 60
        Load(apps)
        ' From 4.3 7:00, the alarms are the 9:00 occurrence minus 60 minutes (8:00) and the
        ' dentist at 9:45; 11.3 lies outside the window.
        Dim l As List(Of clsAlarmListItem) = GetNextAlarmAppointments(New Date(2030, 3, 4, 7, 0, 0))
        Assert.Equal(New Date() {New Date(2030, 3, 4, 8, 0, 0), New Date(2030, 3, 5, 9, 45, 0)}, l.Select(Function(x) x.AlarmDateTime).ToArray)
        Assert.Equal("dentist", l(1).appointment.Subject)
        ' From 6.3 nothing falls in the window, so the first later alarm is armed: the moved 14:00
        ' occurrence minus 60 minutes, 13:00.
        l = GetNextAlarmAppointments(New Date(2030, 3, 6, 0, 0, 0))
        Assert.Equal(New Date(2030, 3, 11, 13, 0, 0), l(0).AlarmDateTime)
        Assert.True(l(0).appointment.IsException)
    End Sub

    <Fact>
    Public Sub FindAndFilter()
        ' "TOWN" matches only the dentist's location "town", so the search ignores case and looks
        ' at the location.
        Load(Sample())
        Dim f As New clsFindParam
        f.SearchFor = "TOWN"
        Assert.Equal({"2030-03-05 10:00 dentist"}, Walk(New Date(2030, 3, 1), 5, f))
        Cal.MyFilter.ShowAll = False
        Cal.MyFilter.ShowNonRecurring = False
        ' With only the first recurring occurrence and no single appointments, just the series'
        ' start on 4.3 remains.
        Cal.MyFilter.ShowFirstRecurringOnly = True
        Assert.Equal({"2030-03-04 09:00 team"}, Walk(New Date(2030, 3, 1), 5))
        ' A two-day appointment shows on its second day only with continuations.
        Cal.MyFilter.ShowNonRecurring = True
        Cal.MyFilter.ShowRecurring = False
        ' The trip runs from 6.3 20:00 to 7.3 20:00. Its 7.3 continuation is a third entry next to
        ' the dentist and the trip's first day.
        Cal.Apps.Add(NewApp("trip", New Date(2030, 3, 6, 20, 0, 0), 24 * 60))
        Assert.Equal(3, Walk(New Date(2030, 3, 1), 5).Count)
        Cal.MyFilter.ShowContinuations = False
        Assert.Equal(2, Walk(New Date(2030, 3, 1), 5).Count)
    End Sub

    <Fact>
    Public Sub CleanUpDeletesOldAppointmentsAndEndedSeries()
        ' The series now ends on 25.3, while "open" is a daily series with no end and so is never
        ' old.
        Dim apps As List(Of App) = Sample()
        apps(1).SetEndDate(New Date(2030, 3, 25))
        apps.Add(Series("open", New Date(2030, 1, 1, 8, 0, 0), enAppType.Daily))
        Load(apps)
        ' The dentist on 5.3 is not older than 5.3, but it is older than 6.3. The series is old
        ' only once its last occurrence, 25.3, is past.
        Assert.Equal(0, DeleteApps(GetOldApps(New Date(2030, 3, 5), Cal.MyFilter)))
        Assert.Equal(1, DeleteApps(GetOldApps(New Date(2030, 3, 6), Cal.MyFilter)))
        Assert.Equal(0, GetOldRApps(New Date(2030, 3, 25), Cal.MyFilter).Count)
        Assert.Equal(1, DeleteApps(GetOldRApps(New Date(2030, 3, 26), Cal.MyFilter)))
        Assert.Equal("open", Cal.Apps(0).Subject)
        Assert.Equal(1, Cal.Apps.Count)
    End Sub
End Class

''' <summary>
''' The running calendar's export and import dialogs (019), opened from its File menu: the sample
''' exported as .xml under a name typed into the export dialog, then imported into the emptied
''' calendar.
''' </summary>
<Collection("Pronto started")>
Public Class CalDialogTests

    ''' <summary>
    ''' Each test needs the program already showing its main menu, which the shared fixture
    ''' provides.
    ''' </summary>
    Public Sub New(ByVal start As StartFixture)
        Assert.True(start.Shown, "the main menu was not shown")
    End Sub

    ''' <summary>Presses the button of the message box once it asks this.</summary>
    Private Shared Sub Answer(ByVal asking As String, ByVal button As String)
        ' The message box is matched by the start of its text. The button is clicked on whatever
        ' form is active, so the wait must come first.
        Assert.True(WaitFor(Function() Shown().StartsWith(asking)), "not asked: " & asking & "; shown: " & Shown())
        Click(Pronto.FormReader.ActiveForm.pF, button)
    End Sub

    <Fact>
    Public Sub ExportXml_ImportsIntoEmptiedCalendar()
        Const file As String = "/Flashdisk/CALENDAR/h019.xml"
        ' The import must read the file this run writes, not one left from an earlier run.
        IO.File.Delete(file)
        ClickMainMenu("Calendar k+B9B7B8")
        Dim cal As Object = OnUi(Function() Application.OpenForms.OfType(Of Calendar).First)
        DoUi(Sub() CalTests.Load(CalTests.Sample()))
        Dim before As Object = OnUi(Function() CalTests.Walk(New Date(2030, 3, 1), 8))
        ' The log length marks where the messages of this export and import start.
        Dim log As Long = LogLength()
        Click(cal, "MI_Export")
        Dim exp As Object = M(cal, "frmExport")
        Dim name As TextBox = CType(Ctl(exp, "TB_Filename"), TextBox)
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm.pF Is exp), "the export dialog is not active")
        ' The caret is put at the end of the name so that the keyed backspaces remove "ics",
        ' leaving the dot for "xml".
        DoUi(Sub()
                 name.Text = "/Flashdisk/CALENDAR/h019.ics"
                 name.Focus()
                 name.SelectionStart = name.Text.Length
             End Sub)
        ' The user types .xml over .ics: three backspaces (dot 7), x, m, l.
        For Each chord As String In {"dots 7", "dots 7", "dots 7", "dots 1 3 4 6", "dots 1 3 4", "dots 1 2 3"}
            ProntoDevice.DeviceKeys.RunLine(chord)
        Next
        ' Device keys arrive asynchronously, so the test waits for the box to hold the full name
        ' before pressing OK.
        Assert.True(WaitFor(Function() name.Text = file), "the typed name is not in the box")
        Click(exp, "BT_OK")
        ' The counts come from Sample: one single appointment and one series.
        Answer("Export 1 appointments and 1 series", "BtYes")
        Assert.True(WaitFor(Function() LoggedSince(log).Contains("1 appointments and 1 series exported")), "not exported")

        Click(cal, "MI_Import")
        Dim imp As Object = M(cal, "frmImport")
        DoUi(Sub()
                 ' With CB_Delete checked, the import first empties the calendar, which is why the
                 ' confirmation asks to delete the same counts.
                 CType(M(imp, "CB_Delete"), CheckBox).Checked = True
                 Ctl(imp, "TB_File").Text = file
             End Sub)
        Click(imp, "BT_OK")
        Answer("Delete 1 appointments and 1 series and import", "BtYes")
        Assert.True(WaitFor(Function() LoggedSince(log).Contains("1 appointments and 1 series imported")), "not imported")
        ' The re-imported calendar must walk exactly as it did before the export.
        Assert.Equal(before, OnUi(Function() CalTests.Walk(New Date(2030, 3, 1), 8)))
    End Sub
End Class

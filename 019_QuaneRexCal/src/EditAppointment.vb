''' <summary>
''' A form for editing one calendar appointment, used to create a new one, change an existing one,
''' or edit a single occurrence of a recurring series as an exception. Show builds a private working
''' copy in app_edit and copies it into the controls with fill_lines. OK runs SaveAndExit, which
''' validates a clone through read_lines and the pattern test, then reports through the Done event,
''' sometimes only after a Yes/No confirmation whose callback raises Done. Recurrence editing is
''' handed to a reused EditRecurrence form whose done event replaces app_edit and refills the
''' controls. Validation failures are numeric codes 1 to 8: ShowMB turns a code into a localized
''' message and MB_done focuses the matching field. Show must run before any button is used, because
''' every handler works on app_edit, OrigOcc and the flags Show sets.
''' </summary>
Public Class EditAppointment
#Region " Properites, constructor, strings "
    ''' <summary>
    ''' Created in MyNew from this form; it localizes the controls and the strings object from
    ''' Calendar.xml and makes BT_OK and BT_Cancel the default and cancel buttons.
    ''' </summary>
    Private WithEvents FormReader As Pronto.FormReader
    ''' <summary>
    ''' A single EditRecurrence instance, created once in MyNew and reused for every recurrence
    ''' edit; its answer arrives in frmEditRec_done.
    ''' </summary>
    Private WithEvents frmEditRec As EditRecurrence
    ''' <summary>
    ''' English default texts that LocalizeStrings in MyNew can overwrite field by field. The tokens
    ''' _X_, _WEEKDAYS_, _DAYOFMONTH_, _Y_, _DATE_ and _MONTH_ are filled by plain String.Replace in
    ''' GetReccurrenceText, so a translation must keep them exactly or the value is not substituted.
    ''' </summary>
    Private Class EditAppointment_Strings
        Public NoEndDate As String = "no enddate"

        Public every_X_day As String = "every _X_. day"
        Public every_X_week_on_WEEKDAYS_ As String = "every _X_. week on _WEEKDAYS_"
        Public every_X_month_on_the_DAYOFMONTH_ As String = "every _X_. month on the _DAYOFMONTH_"
        Public every_X_month_on_the_Y__WEEKDAYS_ As String = "every _X_. month on the _Y_. _WEEKDAYS_"
        Public every_year_on_the_DATE_ As String = "every year on the _DATE_"
        Public every_year_in_MONTH_on_the_Y__WEEKDAYS_ As String = "every year in _MONTH_ on the _Y_. _WEEKDAYS_"

        ''' <summary>
        ''' ShowMB maps codes 1 to 8 onto these eight messages in the order they are declared here.
        ''' </summary>
        Public err_InvalidStartDate As String = "invalid startdate"
        Public err_InvalidStartTime As String = "invalid starttime"
        Public err_InvalidEndDate As String = "invalid enddate"
        Public err_InvalidEndTime As String = "invalid endtime"
        Public err_EndHasToBeLaterThanStart As String = "end has to be later than start"
        Public err_InvalidReminderTimespan As String = "invalid reminder-timespan"
        Public err_InvalidDuration As String = "duration has to be less than 31 days!"
        Public err_StartDateDoesntMatchPattern As String = "startdate doesn't match recurrence-pattern"

        Public MB_ExceptionsWillBeLost As String = "All ecxeptions of this series will be lost. OK?"

        ''' <summary>
        ''' Shown in place of the instance number when Rec.Instance is 5.
        ''' </summary>
        Public Instance_Last As String = "last"
        ''' <summary>
        ''' These four texts fill LB_BusyStatus in this order. ReadBusyStatus maps list indexes 0 to
        ''' 3 back to the enum, and fill_lines uses the enum's numeric value directly as the index,
        ''' so the list order must fit both.
        ''' </summary>
        Public BusyStatus_Free As String = "free"
        Public BusyStatus_Tentative As String = "tentative"
        Public BusyStatus_Busy As String = "busy"
        Public BusyStatus_OutOfOffice As String = "out of office"

    End Class
    ''' <summary>
    ''' Created in MyNew before localization and before the busy list is filled, so the list shows
    ''' the localized texts.
    ''' </summary>
    Private str As EditAppointment_Strings

    ''' <summary>
    ''' The occurrence passed to Show. Every Done event hands it back unchanged, and when an
    ''' existing item is saved its app serves as the original for the exception and pattern checks.
    ''' </summary>
    Private OrigOcc As Cal.Occ
    ''' <summary>
    ''' True when a single occurrence of a series is edited; fill_lines then disables the pattern
    ''' buttons, categories and the private flag.
    ''' </summary>
    Private EditException As Boolean
    ''' <summary>
    ''' Working copy that is never the caller's object, because Show clones it. It is replaced only
    ''' by a fully validated clone in SaveAndExit or by the recurrence dialog's result.
    ''' </summary>
    Private app_edit As Cal.App
    ''' <summary>
    ''' True both for a brand-new appointment and for the first exception made from a series;
    ''' SaveAndExit then raises save_new.
    ''' </summary>
    Private Mode_New As Boolean
    ''' <summary>
    ''' While True, edits to the start date or time move the end to start plus 30 minutes. Show sets
    ''' it only for new items, and typing in either end field clears it.
    ''' </summary>
    Private ChangeEndTime As Boolean

    ''' <summary>
    ''' Code of the message last shown by ShowMB, read by MB_done to decide which field gets focus.
    ''' </summary>
    Private MB_type As Integer

    ''' <summary>
    ''' Raised on save and on cancel. NewApp is Nothing on cancel. The last argument is True after
    ''' the user agrees to lose a series' exceptions, or whenever ChangedPattern reports a change on
    ''' an original that is not a recurring series with exceptions.
    ''' </summary>
    Public Event Done(ByVal result As enCalEditResult, ByVal NewApp As Cal.App, ByVal OrigOcc As Cal.Occ, ByVal EditException As Boolean, ByVal ChangedPattern As Boolean)

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'FÜgen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu

        MyNew()
    End Sub
    ''' <summary>
    ''' Order matters: str must exist before LocalizeStrings fills it, and it must be localized
    ''' before its busy texts go into the list.
    ''' </summary>
    Private Sub MyNew()
        str = New EditAppointment_Strings

        FormReader = New Pronto.FormReader(Me)
        With FormReader
            .LocalizeControls("Calendar.xml")
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_Cancel)
            .LocalizeStrings(str, "Calendar.xml")
        End With

        ' Makes the reminder box parse day/hour/minute durations, the same form that fill_lines
        ' writes and read_lines reads back.
        TB_ReminderTime.ParserControlData.specificType = Pronto.SpeechParser.enSpecificType.DurationDHM

        LB_BusyStatus.Items.Clear()
        LB_BusyStatus.Items.Add(str.BusyStatus_Free)
        LB_BusyStatus.Items.Add(str.BusyStatus_Tentative)
        LB_BusyStatus.Items.Add(str.BusyStatus_Busy)
        LB_BusyStatus.Items.Add(str.BusyStatus_OutOfOffice)

        frmEditRec = New EditRecurrence
    End Sub
#End Region

#Region " show/close, fill/save "
    ''' <summary>
    ''' Three entry cases. If app is Nothing, a fresh appointment is made. With EditException set,
    ''' an app that is already an exception is edited in place. With EditException set and a series
    ''' passed, a new exception is built for OrigOcc's date. In both exception cases the recurrence
    ''' text comes from the parent series, because the exception's own Rec is cleared.
    ''' </summary>
    Public Shadows Sub Show(ByVal app As Cal.App, ByVal Cookie_OrigOcc As Cal.Occ, ByVal EditException As Boolean)
        ' Cleared before fill_lines so that writing the start fields during the fill does not
        ' recompute the end; it is turned on only after filling.
        ChangeEndTime = False

        OrigOcc = Cookie_OrigOcc
        Me.EditException = EditException

        Dim RecurrenceText As String = ""
        Mode_New = False
        If app Is Nothing Then
            Mode_New = True
            app_edit = New Cal.App(True)
            app_edit.createID()

            ' Only the hour and minute of the current local time are used.
            Dim dt As Date = Pronto.DateTime.GetLocalTime
            ' make new start date
            Dim tmpDat As Date = Cal.C_ShownDateTime.Date
            ' Clamps the shown date to the years 1900 to 2199 that read_lines accepts; for
            ' example, a shown date in 2250 becomes the last day of 2199.
            If tmpDat < New Date(1900, 1, 1) Then tmpDat = New Date(1900, 1, 1)
            If tmpDat >= New Date(2200, 1, 1) Then tmpDat = New Date(2199, 12, 31)
            ' For example, if the shown day is at 00:00 and the local time is 14:37, the new item
            ' runs from 14:37 to 15:07 that day.
            tmpDat = tmpDat.AddHours(dt.Hour)
            tmpDat = tmpDat.AddMinutes(dt.Minute)

            app_edit.iStart = New Cal.iDate(tmpDat)
            app_edit.iEnd = app_edit.iStart.clone
            app_edit.iEnd.AddMinutes(30)
            app_edit.AllDayEvent = False
            app_edit.BusyStatus = Cal.enBusyStatus.Busy
        Else
            If EditException Then
                If app.IsException Then
                    app_edit = app.clone
                    ' The exception keeps the data it had, but with Rec cleared it is not treated
                    ' as a series itself.
                    app_edit.Rec = Nothing
                    RecurrenceText = GetReccurrenceText(app.Exc_parent)
                Else
                    ' Saving a first-time exception counts as a new item, so SaveAndExit raises
                    ' save_new rather than changed_existing.
                    Mode_New = True
                    ' app is the series!
                    app_edit = app.clone
                    app_edit.AppType = Cal.enAppType.RecurrenceException
                    app_edit.Rec = Nothing
                    ' The exception records which occurrence it replaces and its parent series;
                    ' correctDate then aligns the cloned series times with that occurrence's start
                    ' and end.
                    app_edit.Exc_refstart = OrigOcc.OccStart
                    app_edit.Exc_parent = OrigOcc.app
                    app_edit.iStart.correctDate(OrigOcc.OccStart)
                    app_edit.iEnd.correctDate(OrigOcc.OccEnd)
                    RecurrenceText = GetReccurrenceText(app)
                End If
            Else
                app_edit = app.clone
            End If
        End If
        ' fill_lines reads the EditException field, which is why it is assigned above before this
        ' call.
        fill_lines(app_edit, RecurrenceText)

        If Mode_New Then
            ' look for a change of the end-time, while the start-time is changed
            ChangeEndTime = True
        End If

        ' Opens the form without waiting; the outcome comes back only through the Done event.
        MyBase.Show()
        Me.BringToFront()
        TB_Subject.Focus()
    End Sub
    ''' <summary>
    ''' Copies every field of app into the controls. An empty RecurrenceText means the summary is
    ''' built from app itself, which yields "" for a non-recurring appointment.
    ''' </summary>
    Private Sub fill_lines(ByVal app As Cal.App, Optional ByVal RecurrenceText As String = "")
        TB_Subject.Text = app.Subject
        TB_Location.Text = app.Location
        CB_AllDay.Checked = app.AllDayEvent
        CB_Reminder.Checked = app.ReminderSet
        TB_ReminderTime.Enabled = CB_Reminder.Checked
        ' Minutes are turned into a TimeSpan before formatting; for example, 1500 minutes becomes
        ' a span of 1 day and 1 hour.
        TB_ReminderTime.Text = Pronto.DateTime.TimeSpanFn.ts2DHMstr(New TimeSpan(0, app.ReminderMinutesBeforeStart, 0), True, True)
        TB_StartTime.Enabled = Not CB_AllDay.Checked
        TB_EndTime.Enabled = Not CB_AllDay.Checked
        LB_BusyStatus.SelectedIndex = app.BusyStatus
        TB_Body.Text = app.Body
        TB_Categories.Text = app.Categories
        CB_Private.Checked = app.Sensitivity = Cal.enSensitivity.Private

        If RecurrenceText = "" Then
            TB_Recurring.Text = GetReccurrenceText(app)
        Else
            TB_Recurring.Text = RecurrenceText
        End If

        ' In this branch TB_Recurring stays enabled so the parent's pattern text can be read.
        If EditException Then
            ' no change of pattern possible
            TB_Recurring.Enabled = True
            BT_SetRecurrence.Enabled = False
            BT_ChangeRecurrence.Enabled = False
        Else
            If app.IsRecurring Then
                app.TestPatternStartDate(True)
                TB_Recurring.Enabled = True
                BT_ChangeRecurrence.Enabled = True
                If BT_SetRecurrence.Focused Then BT_ChangeRecurrence.Focus()
                BT_SetRecurrence.Enabled = False
            Else
                TB_Recurring.Enabled = False
                BT_SetRecurrence.Enabled = True
                If BT_ChangeRecurrence.Focused Then BT_SetRecurrence.Focus()
                BT_ChangeRecurrence.Enabled = False
            End If
        End If

        TB_StartDate.Text = Pronto.DateTime.Date2Str(app.start_)
        TB_StartTime.Text = Pronto.DateTime.Time2HMStr(app.start_)
        If app.AllDayEvent Then
            ' All-day ends are stored as the start of the following day, so the last covered day
            ' is shown here; read_lines adds that day back when saving.
            TB_EndDate.Text = Pronto.DateTime.Date2Str(app.end_.AddDays(-1))
        Else
            TB_EndDate.Text = Pronto.DateTime.Date2Str(app.end_)
        End If
        TB_EndTime.Text = Pronto.DateTime.Time2HMStr(app.end_)

        ' An exception cannot change the private flag or the categories, so those three controls
        ' are locked.
        If EditException Then
            CB_Private.Enabled = False
            TB_Categories.Enabled = False
            BT_SelectCategories.Enabled = False
        Else
            CB_Private.Enabled = True
            TB_Categories.Enabled = True
            BT_SelectCategories.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Maps the list index back to a status. No selection (-1) or any index outside 0 to 3 yields
    ''' Free.
    ''' </summary>
    Private Function ReadBusyStatus() As Cal.enBusyStatus
        Select Case LB_BusyStatus.SelectedIndex
            Case 0
                Return Cal.enBusyStatus.Free
            Case 1
                Return Cal.enBusyStatus.Tentative
            Case 2
                Return Cal.enBusyStatus.Busy
            Case 3
                Return Cal.enBusyStatus.OutOfOffice
            Case Else
                Return Cal.enBusyStatus.Free
        End Select
    End Function
    ''' <summary>
    ''' Fills the localized template for the appointment's AppType. A non-recurring app, or any
    ''' AppType outside the six listed, gives "".
    ''' </summary>
    Private Function GetReccurrenceText(ByVal App As Cal.App) As String
        If Not App.IsRecurring Then Return ""

        Dim Text As String = ""
        Dim rec As Cal.Rec = App.Rec
        Select Case App.AppType
            Case Cal.enAppType.Daily
                Text = str.every_X_day.Replace("_X_", rec.Interval.ToString)
            Case Cal.enAppType.Weekly
                Text = str.every_X_week_on_WEEKDAYS_.Replace("_X_", rec.Interval.ToString)
                Text = Text.Replace("_WEEKDAYS_", GetDayOfWeekText(rec.DaysOfWeek))
            Case Cal.enAppType.Monthly
                Text = str.every_X_month_on_the_DAYOFMONTH_.Replace("_X_", rec.Interval.ToString)
                Text = Text.Replace("_DAYOFMONTH_", rec.DayOfMonth.ToString)
            Case Cal.enAppType.MonthByNumber
                Text = str.every_X_month_on_the_Y__WEEKDAYS_.Replace("_X_", rec.Interval.ToString)
                ' An Instance of 5 means the last one. With an English culture, Interval 2,
                ' Instance 5 and Friday give "every 2. month on the last. Fri".
                If rec.Instance = 5 Then
                    Text = Text.Replace("_Y_", str.Instance_Last)
                Else
                    Text = Text.Replace("_Y_", rec.Instance.ToString)
                End If

                Text = Text.Replace("_WEEKDAYS_", GetDayOfWeekText(rec.DaysOfWeek))
            Case Cal.enAppType.Yearly
                Text = str.every_year_on_the_DATE_
                ' The year 2004 is a leap year, so a DayOfMonth of 29 in February still forms a
                ' valid date; only the day and month are printed.
                Text = Text.Replace("_DATE_", Pronto.DateTime.Date2DMStr(New Date(2004, rec.MonthOfYear, rec.DayOfMonth)))
            Case Cal.enAppType.YearByNumber
                ' AbbreviatedMonthNames is zero-based, so MonthOfYear 1 reads index 0.
                Text = str.every_year_in_MONTH_on_the_Y__WEEKDAYS_.Replace( _
                    "_MONTH_", Pronto.Strings.MyCultureInfo.DateTimeFormat.AbbreviatedMonthNames(rec.MonthOfYear - 1))
                If rec.Instance = 5 Then
                    Text = Text.Replace("_Y_", str.Instance_Last)
                Else
                    Text = Text.Replace("_Y_", rec.Instance.ToString)
                End If

                Text = Text.Replace("_WEEKDAYS_", GetDayOfWeekText(rec.DaysOfWeek))
        End Select

        Return Text
    End Function
    ''' <summary>
    ''' Lists the selected weekdays from Monday to Sunday, although AbbreviatedDayNames starts at
    ''' Sunday with index 0. For example, Monday or Sunday gives "Mon,Sun" in English, and an empty
    ''' mask gives "".
    ''' </summary>
    Private Function GetDayOfWeekText(ByVal m As Cal.enDaysOfWeek) As String
        Dim d As String = ""

        Dim DayNames() As String
        DayNames = Pronto.Strings.MyCultureInfo.DateTimeFormat.AbbreviatedDayNames

        If (m And Cal.enDaysOfWeek.Monday) <> CType(0, Cal.enDaysOfWeek) Then d &= DayNames(1) & ","
        If (m And Cal.enDaysOfWeek.Tuesday) <> CType(0, Cal.enDaysOfWeek) Then d &= DayNames(2) & ","
        If (m And Cal.enDaysOfWeek.Wednesday) <> CType(0, Cal.enDaysOfWeek) Then d &= DayNames(3) & ","
        If (m And Cal.enDaysOfWeek.Thursday) <> CType(0, Cal.enDaysOfWeek) Then d &= DayNames(4) & ","
        If (m And Cal.enDaysOfWeek.Friday) <> CType(0, Cal.enDaysOfWeek) Then d &= DayNames(5) & ","
        If (m And Cal.enDaysOfWeek.Saturday) <> CType(0, Cal.enDaysOfWeek) Then d &= DayNames(6) & ","
        If (m And Cal.enDaysOfWeek.Sunday) <> CType(0, Cal.enDaysOfWeek) Then d &= DayNames(0) & ","

        Return d.TrimEnd(","c)
    End Function
    ''' <summary>
    ''' All checks come before any assignment, so on a nonzero code app is left unchanged. The codes
    ''' line up with the err_ texts and with MB_done. The reminder limit depends on app's current
    ''' recurrence type, so callers must set that before calling.
    ''' </summary>
    Private Function read_lines(ByRef app As Cal.App) As Integer
        ' 0 -> OK
        ' 1 -> startdate invalid
        ' 2 -> starttime invalid
        ' 3 -> enddate invalid
        ' 4 -> endtime invalid
        ' 5 -> end before start
        ' 6 -> reminder timespan invalid
        ' 7 -> duration >= 31 days
        Dim dt_start, dt_end As Date
        Dim ts_rem As TimeSpan
        Dim OK As Boolean

        ' test start and end -> day part and full date
        dt_start = Pronto.DateTime.Str2Date(TB_StartDate.Text, OK)
        ' The year range 1900 to 2199 matches the clamp Show applies to new items.
        If (OK = False) OrElse (dt_start.Year < 1900) OrElse (dt_start.Year >= 2200) Then _
            Return 1
        dt_end = Pronto.DateTime.Str2Date(TB_EndDate.Text, OK)
        If (OK = False) OrElse (dt_end.Year < 1900) OrElse (dt_end.Year >= 2200) Then _
            Return 3
        ' Times are dropped first. An all-day end then becomes midnight after the last day, the
        ' same exclusive form that fill_lines undoes for display.
        dt_start = dt_start.Date
        dt_end = dt_end.Date
        If CB_AllDay.Checked Then dt_end = dt_end.AddDays(1)

        ' if not allday -> add time part, but within checks again
        If Not CB_AllDay.Checked Then
            Dim tmpdat As Date
            tmpdat = Pronto.DateTime.Str2Time(TB_StartTime.Text, OK)
            If Not OK Then Return 2
            ' Only the time of day from the parsed time is added, so the date part of Str2Time's
            ' result is ignored.
            dt_start = dt_start.Add(tmpdat.TimeOfDay)
            tmpdat = Pronto.DateTime.Str2Time(TB_EndTime.Text, OK)
            If Not OK Then Return 4
            dt_end = dt_end.Add(tmpdat.TimeOfDay)
        End If

        ' check if times are allright,...
        ' test end after start
        If dt_end.CompareTo(dt_start) < 0 Then Return 5
        ' duration < 31 days
        If dt_end.Subtract(dt_start).Days >= 31 Then Return 7
        ' Since the all-day end was pushed one day, the limit here is 30. For example, a shown
        ' start on day 1 and a shown end on day 30 give a span of 30 days and code 7. Equal start
        ' and end pass both checks.
        If CB_AllDay.Checked Then
            If dt_end.Subtract(dt_start).Days >= 30 Then Return 7
        End If

        ' if reminder-checkbox is set, get the reminder-timespan
        If CB_Reminder.Checked Then
            ts_rem = Pronto.DateTime.TimeSpanFn.DHMstr2ts(TB_ReminderTime.Text)

            ' 3) check reminder within allowed range
            Dim validRem As TimeSpan = New TimeSpan(45, 0, 0, 0)
            ' Limits: 1 day for daily, 7 for weekly, 28 for either monthly type, and 45 days for
            ' non-recurring and yearly items. A negative span is rejected too; for example, a
            ' weekly series with an 8-day reminder returns 6.
            If app.IsRecurring Then
                Select Case app.AppType
                    Case Cal.enAppType.Daily
                        validRem = New TimeSpan(1, 0, 0, 0)
                    Case Cal.enAppType.Weekly
                        validRem = New TimeSpan(7, 0, 0, 0)
                    Case Cal.enAppType.Monthly, Cal.enAppType.MonthByNumber
                        ' valid rem is 4 weeks instead of 1 month (since that's what outlook is also doing)
                        validRem = New TimeSpan(28, 0, 0, 0)
                End Select
            End If
            If ts_rem < TimeSpan.Zero OrElse ts_rem > validRem Then Return 6
        End If

        ' 5 => copy values, converting load into app...
        app.Subject = TB_Subject.Text
        app.Location = TB_Location.Text
        app.AllDayEvent = CB_AllDay.Checked
        app.ReminderSet = CB_Reminder.Checked
        ' The minutes are written only when the reminder is on; otherwise the earlier value stays
        ' in app.
        If app.ReminderSet Then app.ReminderMinutesBeforeStart = ts_rem.TotalMinutes
        app.BusyStatus = ReadBusyStatus()
        app.Body = TB_Body.Text

        app.Categories = TB_Categories.Text
        If CB_Private.Checked Then
            app.Sensitivity = Cal.enSensitivity.Private
        Else
            app.Sensitivity = Cal.enSensitivity.Normal
        End If

        ' 1) start and end-dates are filled in correctly
        app.iStart = New Cal.iDate(dt_start)
        app.iEnd = New Cal.iDate(dt_end)
        ' All-day items mark both dates as date-only, on top of the midnight times set above.
        If app.AllDayEvent Then
            app.iStart.datType = Cal.iDate.enDatType.dateOnly
            app.iEnd.datType = Cal.iDate.enDatType.dateOnly
        End If

        Return 0
    End Function
#End Region

#Region " helpers "
    ''' <summary>
    ''' Reports whether the edited app differs from the original in anything that defines its
    ''' pattern. A different AppType, including recurring against non-recurring, counts at once. Two
    ''' non-recurring apps of the same type never count. Otherwise the all-day flag, the Rec fields
    ''' each type uses, start, end and the pattern-end date are compared.
    ''' </summary>
    Private Function ChangedPattern(ByVal app As Cal.App, ByVal orig As Cal.App) As Boolean
        If app.AppType <> orig.AppType Then Return True

        If Not app.IsRecurring Then Return False

        Dim rec_app As Cal.Rec = app.Rec
        Dim rec_orig As Cal.Rec = orig.Rec

        ' allday-event changed
        If app.AllDayEvent <> orig.AllDayEvent Then Return True

        Select Case app.AppType
            Case Cal.enAppType.Daily
                If rec_app.Interval <> rec_orig.Interval Then Return True
            Case Cal.enAppType.Weekly
                If rec_app.Interval <> rec_orig.Interval Then Return True
                If rec_app.DaysOfWeek <> rec_orig.DaysOfWeek Then Return True
            Case Cal.enAppType.Monthly
                If rec_app.Interval <> rec_orig.Interval Then Return True
                If rec_app.DayOfMonth <> rec_orig.DayOfMonth Then Return True
            Case Cal.enAppType.MonthByNumber
                If rec_app.Interval <> rec_orig.Interval Then Return True
                If rec_app.Instance <> rec_orig.Instance Then Return True
                If rec_app.DaysOfWeek <> rec_orig.DaysOfWeek Then Return True
            Case Cal.enAppType.Yearly
                If rec_app.MonthOfYear <> rec_orig.MonthOfYear Then Return True
                If rec_app.DayOfMonth <> rec_orig.DayOfMonth Then Return True
            Case Cal.enAppType.YearByNumber
                If rec_app.MonthOfYear <> rec_orig.MonthOfYear Then Return True
                If rec_app.Instance <> rec_orig.Instance Then Return True
                If rec_app.DaysOfWeek <> rec_orig.DaysOfWeek Then Return True
        End Select

        ' Moving the series' start or end time also counts as a pattern change; the pattern end is
        ' compared by date only.
        If app.start_ <> orig.start_ Then Return True
        If app.end_ <> orig.end_ Then Return True
        If rec_app.PatternEnd.Date <> rec_orig.PatternEnd.Date Then Return True

        Return False
    End Function
#End Region

#Region " save, cancel "
    ''' <summary>
    ''' Hands the clone to the reused recurrence form; the answer arrives in frmEditRec_done.
    ''' </summary>
    Private Sub show_rec(ByVal app As Cal.App)
        frmEditRec.Show(app)
    End Sub
    ''' <summary>
    ''' Stores the code for MB_done and shows its text; a code outside 1 to 8 shows an empty
    ''' message.
    ''' </summary>
    Private Sub ShowMB(ByVal type As Integer)
        Dim txt_MB As String = ""
        MB_type = type

        Select Case type
            Case 1
                txt_MB = str.err_InvalidStartDate
            Case 2
                txt_MB = str.err_InvalidStartTime
            Case 3
                txt_MB = str.err_InvalidEndDate
            Case 4
                txt_MB = str.err_InvalidEndTime
            Case 5
                txt_MB = str.err_EndHasToBeLaterThanStart
            Case 6
                txt_MB = str.err_InvalidReminderTimespan
            Case 7
                txt_MB = str.err_InvalidDuration
            Case 8
                txt_MB = str.err_StartDateDoesntMatchPattern
        End Select

        Pronto.StandardDialogs.MsgBox.Show(txt_MB, Pronto.StandardDialogs.MsgBox.enButtons.OK, , AddressOf MB_done)
    End Sub
    ''' <summary>
    ''' Validation runs on a clone, so a failed check leaves app_edit and the form open for
    ''' correction. Code 8 is added after read_lines when the new start does not fit the recurrence
    ''' pattern.
    ''' </summary>
    Private Sub SaveAndExit()
        Dim app_test As Cal.App = app_edit.clone
        Dim res As Integer
        res = read_lines(app_test)
        If res = 0 Then
            ' check if start-date matches start- and end-date-pattern
            If app_test.TestPatternStartDate(False) = False Then _
                res = 8
        End If

        Select Case res
            Case 0
                ' app_edit is replaced only here, once every check has passed.
                app_edit = app_test
                TB_Subject.Focus()

                ' New appointments and new exceptions have no existing exceptions to keep, so the
                ' pattern-change flag is always False here.
                If Mode_New Then
                    RaiseEvent Done(enCalEditResult.save_new, app_edit, OrigOcc, EditException, False)
                Else
                    ' A whole series that already has exceptions: a changed pattern needs
                    ' confirmation through MB2_done, and an unchanged one keeps its exceptions.
                    If OrigOcc.app.IsRecurring AndAlso
                            EditException = False AndAlso
                            OrigOcc.app.Rec.exceptions.Count > 0 Then
                        If ChangedPattern(app_edit, OrigOcc.app) Then
                            ' ask for confirmation that all exceptions will be deleted
                            Pronto.StandardDialogs.MsgBox.Show(str.MB_ExceptionsWillBeLost, Pronto.StandardDialogs.MsgBox.enButtons.YesNo, , AddressOf MB2_done)
                        Else
                            ' copy exceptions
                            Dim ex As Cal.App
                            ' Each of the original series' exceptions is cloned into app_edit's
                            ' Rec, so the Done receiver gets the series together with them.
                            For Each ex In OrigOcc.app.Rec.exceptions
                                app_edit.Rec.exceptions.Add(ex.clone)
                            Next
                            RaiseEvent Done(enCalEditResult.changed_existing, app_edit, OrigOcc, EditException, False)
                        End If
                    Else
                        ' Covers a non-recurring original, an exception edit, or a series without
                        ' exceptions; the pattern flag is computed directly.
                        RaiseEvent Done(enCalEditResult.changed_existing, app_edit, OrigOcc, EditException, ChangedPattern(app_edit, OrigOcc.app))
                    End If
                End If
            ' No event is raised; the message callback only refocuses the faulty field.
            Case 1 To 8
                ShowMB(res)
        End Select
    End Sub
    ''' <summary>
    ''' Reports a cancel with no appointment; app_edit is not handed out.
    ''' </summary>
    Private Sub Cancel()
        RaiseEvent Done(enCalEditResult.cancel, Nothing, OrigOcc, EditException, False)
    End Sub
#End Region

#Region " event-handlers, controls etc. "
    ''' <summary>
    ''' Shared by both recurrence buttons. The clone is made recurring before read_lines, so the
    ''' reminder is checked against a recurring type. Default rule values are set after validation,
    ''' because only then does start_ hold the typed start. Code 8 cannot occur here, since no
    ''' pattern test runs.
    ''' </summary>
    Private Sub BT_EditRecurrence_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_SetRecurrence.Click, BT_ChangeRecurrence.Click
        Dim app_test As Cal.App = app_edit.clone()
        Dim convertedToRecurring As Boolean = False
        If Not app_test.IsRecurring Then
            app_test.ConvertToRecurring()
            convertedToRecurring = True
        End If

        Dim res As Integer
        res = read_lines(app_test)
        Select Case res
            Case 0
                If convertedToRecurring Then
                    app_test.SetDefaultRecValues(app_test.start_)
                End If
                show_rec(app_test)
            Case 1 To 7
                ShowMB(res)
        End Select
    End Sub
    Private Sub BT_SelectCategories_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_SelectCategories.Click
        ' Opens the category picker with the current text; the choice arrives in
        ' frmCategoryList_done.
        Calendar.frmCategoryList.Show(TB_Categories.Text, AddressOf frmCategoryList_done)
    End Sub
    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        SaveAndExit()
    End Sub
    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Cancel()
    End Sub
    Private Sub CB_reminder_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_Reminder.CheckedChanged
        TB_ReminderTime.Enabled = CB_Reminder.Checked
    End Sub
    Private Sub CB_AllDay_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_AllDay.CheckedChanged
        TB_StartTime.Enabled = Not CB_AllDay.Checked
        TB_EndTime.Enabled = Not CB_AllDay.Checked
    End Sub
    ''' <summary>
    ''' Set by AdaptEndTime around its own writes, so the end-field handlers do not take those
    ''' writes for user edits.
    ''' </summary>
    Private Flag_SuppressEvents As Boolean = False
    ''' <summary>
    ''' A user edit to the end date stops later automatic end-time changes; TB_EndTime_TextChanged
    ''' does the same for the end time.
    ''' </summary>
    Private Sub TB_EndDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_EndDate.TextChanged
        If Flag_SuppressEvents = True Then Exit Sub
        ChangeEndTime = False
    End Sub
    Private Sub TB_EndTime_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_EndTime.TextChanged
        If Flag_SuppressEvents = True Then Exit Sub
        ChangeEndTime = False
    End Sub
    ''' <summary>
    ''' Start date and start time edits both go through AdaptEndTime, which does nothing unless
    ''' ChangeEndTime is set.
    ''' </summary>
    Private Sub TB_StartTime_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_StartTime.TextChanged
        AdaptEndTime()
    End Sub
    Private Sub TB_StartDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_StartDate.TextChanged
        AdaptEndTime()
    End Sub
    ''' <summary>
    ''' Sets the end to start plus 30 minutes, but stops silently while the start date or start time
    ''' does not parse; the all-day flag is not consulted. For example, a start of 09:15 gives
    ''' 09:45, and 23:45 gives 00:15 on the next date.
    ''' </summary>
    Private Sub AdaptEndTime()
        If Not ChangeEndTime Then Exit Sub

        Dim dt_start, dt_end As Date

        ' test start and end -> day part and full date
        Dim tmp As Boolean = False
        dt_start = Pronto.DateTime.Str2Date(TB_StartDate.Text, tmp)
        If Not tmp Then Exit Sub

        ' if not allday -> add time part, but within checks again
        Dim tmpdat As Date
        tmpdat = Pronto.DateTime.Str2Time(TB_StartTime.Text, tmp)
        If Not tmp Then Exit Sub
        dt_start = dt_start.Date.Add(tmpdat.TimeOfDay)

        ' end-time += 30 minutes
        dt_end = dt_start.AddMinutes(30)

        ' Without this flag the two writes below would fire the end-field handlers and clear
        ' ChangeEndTime after the first automatic change.
        Flag_SuppressEvents = True
        TB_EndDate.Text = Pronto.DateTime.Date2Str(dt_end)
        TB_EndTime.Text = Pronto.DateTime.Time2HMStr(dt_end)
        Flag_SuppressEvents = False
    End Sub
#End Region

#Region " events from other forms/dialogs "
    ''' <summary>
    ''' OK adopts the dialog's appointment and refills all controls, with "" so the summary is
    ''' rebuilt from the new rule. Cancel keeps everything. None removes an existing recurrence from
    ''' app_edit.
    ''' </summary>
    Private Sub frmEditRec_done(ByVal result As System.Windows.Forms.DialogResult, ByVal a As Cal.App) Handles frmEditRec.done
        Select Case result
            Case Windows.Forms.DialogResult.OK ' save
                app_edit = a
                fill_lines(app_edit, "")
                TB_Recurring.Focus()
            Case Windows.Forms.DialogResult.Cancel ' cancel
            Case Windows.Forms.DialogResult.None
                ' Only the recurrence controls are reset; the other fields keep their values.
                If app_edit.IsRecurring Then
                    app_edit.ConvertToNotRecurring()
                    TB_Recurring.Text = ""
                    TB_Recurring.Enabled = False
                    BT_ChangeRecurrence.Enabled = False
                    BT_SetRecurrence.Enabled = True
                    BT_SetRecurrence.Focus()
                End If
        End Select
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Any result other than OK keeps the old text and announces the cancel by speech.
    ''' </summary>
    Private Sub frmCategoryList_done(ByVal result As System.Windows.Forms.DialogResult, ByVal Categories As String)
        Select Case result
            Case Windows.Forms.DialogResult.OK
                TB_Categories.Text = Categories
            Case Else
                Pronto.Audio.SpeakerSystem.speak(Calendar.strings.Canceled)
        End Select
        TB_Categories.Focus()
    End Sub
    ''' <summary>
    ''' The result is ignored. Focus goes to the field behind the last code: start date for 1 and 8,
    ''' and end date for 5 and 7, since those concern the end.
    ''' </summary>
    Private Sub MB_done(ByVal result As System.Windows.Forms.DialogResult)
        Select Case MB_type
            Case 1, 8
                TB_StartDate.Focus()
            Case 2
                TB_StartTime.Focus()
            Case 3, 5, 7
                TB_EndDate.Focus()
            Case 4
                TB_EndTime.Focus()
            Case 6
                TB_ReminderTime.Focus()
        End Select
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Any result other than Yes keeps the dialog open, and app_edit already holds the validated
    ''' values.
    ''' </summary>
    Private Sub MB2_done(ByVal result As System.Windows.Forms.DialogResult)
        Select Case result
            Case Windows.Forms.DialogResult.Yes
                ' Yes hands over app_edit without copying the original's exceptions and with the
                ' pattern-change flag set.
                RaiseEvent Done(enCalEditResult.changed_existing, app_edit, OrigOcc, EditException, True)
            Case Else
                Me.BringToFront()
        End Select
    End Sub
#End Region
End Class

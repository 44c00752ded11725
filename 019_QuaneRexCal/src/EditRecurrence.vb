' Provides a dialog for editing the recurrence pattern of a Cal.App appointment, which callers
' open through Show. Show loads the appointment's pattern into the controls with control events
' suppressed. After that, each committed edit is written straight into app.Rec, the end date is
' recalculated, and the end fields are refilled. Pressing OK validates only the enabled fields and
' checks the pattern against the start date. The dialog reports its outcome only through the done
' event, raising OK, Cancel or None (for delete), and the caller handles the rest.
Imports Pronto

Public Class EditRecurrence
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MyNew()
    End Sub

#End Region


    '***** private classes 
    Private Class EditRecurrence_Strings

        ''' <summary>
        ''' Default English texts, which LocalizeStrings in MyNew may overwrite. The field order
        ''' matches the list indices used by Fill_Listboxes and RecurrenceTypeInd.
        ''' </summary>
        Public Type_daily As String = "daily: every (x) days"
        Public Type_weekly As String = "weekly: every (x) weeks on weekdays ..."
        Public Type_monthly As String = "monthly(1): every (x) month on day (y)"
        Public Type_month_nth As String = "monthly(2): every (x) month on the (z) of weekday(s) .."
        Public Type_yearly As String = "yearly(1): every year in month (x) on day (y)"
        Public Type_year_nth As String = "yearly(2): every year in month (x) on the (z) of weekday(s) .."

        Public Instance_first As String = "on the first"
        Public Instance_second As String = "on the second"
        Public Instance_third As String = "on the third"
        Public Instance_fourth As String = "on the fourth"
        Public Instance_last As String = "on the last"

        Public Interval_daily As String = "every (x) day:"
        Public Interval_weekly As String = "every (x) week:"
        Public Interval_monthly As String = "every (x) month:"

        ''' <summary>
        ''' Indexed by ShowMB type codes 1 to 4, which are the error codes returned by read_lines.
        ''' Code 5 uses msg_CorrectStartDate.
        ''' </summary>
        Public err_InvalidInterval As String = "invalid interval (1..999)"
        Public err_InvalidMonthOfYear As String = "invalid month of year (1..12)"
        Public err_InvalidDayOfMonth As String = "invalid day of month (1..31)"
        Public err_InvalidDaysOfWeek As String = "invalid day-of-week-pattern (at least one has to be checked)"
        Public msg_CorrectStartDate As String = "Pattern doesn't match Start-date. Correct Start-Date?"
    End Class

    '***** private properties and vars 
    Private str As EditRecurrence_Strings
    Private app As Cal.App
    ''' <summary>
    ''' Set while Fill_EndDateFields writes the end text boxes, so their TextChanged handlers do not
    ''' mistake program output for user edits.
    ''' </summary>
    Private IgnorePatternEndChanges As Boolean
    ''' <summary>
    ''' Dirty flags for the two end fields. They are set on TextChanged and consumed on LostFocus,
    ''' so a field is only re-read when the user actually typed in it.
    ''' </summary>
    Private FlagTbOccTextChanged As Boolean
    Private FlagTbEndTextChanged As Boolean
    ''' <summary>
    ''' Suppresses all control handlers while Show loads the controls, so loading the type list does
    ''' not trigger the reset done in LB_Type_SelectedIndexChanged.
    ''' </summary>
    Private IgnoreControlEvents As Boolean
    ''' <summary>
    ''' Holds the code passed to ShowMB until the asynchronous MB_done callback runs.
    ''' </summary>
    Private MB_type As Integer  'MessageBox-type
    Private WithEvents FormReader As Pronto.FormReader
    ''' <summary>
    ''' Records which end field the user set last. True means the occurrence count is kept fixed
    ''' when the pattern changes; False means the typed end date is kept.
    ''' </summary>
    Private FlagEndDateSetByOcc As Boolean = True

    ''' <summary>
    ''' Returns Nothing until Show has assigned app, so handlers that can fire earlier check it
    ''' first.
    ''' </summary>
    Private ReadOnly Property rp() As Cal.Rec
        Get
            If app Is Nothing Then
                Return Nothing
            Else
                Return app.Rec
            End If
        End Get
    End Property

    ''' <summary>
    ''' Maps between AppType values and LB_Type indices, skipping AppType value 4. The getter turns
    ''' AppType 5 into index 4 and 6 into 5. The setter turns index 4 into 5 and 5 into 6. Any
    ''' result outside 0..6 becomes 0; for example, SelectedIndex -1 stays -1 and then falls to 0.
    ''' </summary>
    Private Property RecurrenceTypeInd() As Int32
        Get
            Dim ind As Int32 = app.AppType
            If ind > 4 Then ind = ind - 1
            Return ind
        End Get
        Set(ByVal value As Int32)
            If value >= 4 Then value = value + 1
            If value < 0 Or value > 6 Then value = 0
            app.AppType = CType(value, Cal.enAppType)
        End Set
    End Property

    '***** events
    Public Event done(ByVal result As System.Windows.Forms.DialogResult, ByVal app As Cal.App)

    '***** private methods 
    Private Sub MyNew()
        str = New EditRecurrence_Strings
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_Cancel)
            .LocalizeStrings(str, "Calendar.xml", "")
        End With
        Fill_Listboxes()
    End Sub

    ''' <summary>
    ''' Resets all edit flags for the new appointment. The previous app's state must not leak into
    ''' this session, because the form instance can be shown again.
    ''' </summary>
    Public Shadows Sub Show(ByVal a As Cal.App)
        app = a
        IgnorePatternEndChanges = False
        FlagTbEndTextChanged = False
        FlagTbOccTextChanged = False
        IgnoreControlEvents = False
        FlagEndDateSetByOcc = True

        ' Assigning LB_Type.SelectedIndex inside fill_lines raises SelectedIndexChanged, which
        ' would call SetDefaultRecValues and overwrite the loaded pattern.
        IgnoreControlEvents = True
        Me.fill_lines()
        IgnoreControlEvents = False

        Me.Focus()
        LB_Type.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub

    Private Sub Bt_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        SaveAndExit()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(Windows.Forms.DialogResult.Cancel, app)
    End Sub

    ''' <summary>
    ''' None tells the done subscriber that the user asked to delete the recurrence pattern.
    ''' </summary>
    Private Sub Bt_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_DeleteRecurrencePattern.Click
        RaiseEvent done(Windows.Forms.DialogResult.None, app)
    End Sub

    Private Sub Cb_NoEndDate_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_NoEndDate.CheckedChanged
        If IgnoreControlEvents Then Exit Sub
        If rp Is Nothing Then Exit Sub

        ' Nothing else here changes the checkbox, so Fill_EndDateFields re-setting it to the same
        ' value raises no second event.
        ChangeEndDateSettings(CB_NoEndDate.Checked)
    End Sub

    Private Sub CbWeekdays_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                                            Handles CB_Sa.CheckedChanged, _
                                                    CB_Su.CheckedChanged, _
                                                    CB_Th.CheckedChanged, _
                                                    CB_Fr.CheckedChanged, _
                                                    CB_Mo.CheckedChanged, _
                                                    CB_We.CheckedChanged, _
                                                    CB_Tu.CheckedChanged
        If IgnoreControlEvents Then Exit Sub

        ' The return value is ignored. If every box is unchecked, rp.DaysOfWeek keeps its previous
        ' pattern until OK reports error 4.
        Me.read_DaysOfWeek()
        Me.correctEndDate()
        Me.Fill_EndDateFields()
    End Sub

    Private Sub LB_Type_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Type.SelectedIndexChanged
        If IgnoreControlEvents Then Exit Sub
        If rp Is Nothing Then Exit Sub
        ' Changing the type calls SetDefaultRecValues before refilling, so the type-dependent
        ' fields show whatever values that call leaves in rp rather than the user's earlier
        ' entries.
        RecurrenceTypeInd = LB_Type.SelectedIndex
        app.SetDefaultRecValues(app.start_, True)

        Me.Fill_TypeDependentFields()
        Me.correctEndDate()
        Me.Fill_EndDateFields()
    End Sub

    ''' <summary>
    ''' The three numeric boxes share one pattern. A valid value goes into rp and the end date is
    ''' recalculated. An invalid value restores the last accepted value, beeps and keeps focus
    ''' there.
    ''' </summary>
    Private Sub Tb_Interval_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Interval.LostFocus
        Dim tempInt As Int32
        ' The range is inclusive. For example, "0" or "1000" fails, and so does non-numeric text,
        ' because Convert.ToInt32 throws.
        If ReadAndTest_Int32(tempInt, TB_Interval.Text, 1, 999) Then
            rp.Interval = tempInt
            Me.correctEndDate()
            Me.Fill_EndDateFields()
        Else
            TB_Interval.Text = rp.Interval.ToString
            Audio.beep(Audio.enBeep.err, False)
            TB_Interval.Focus()
        End If

    End Sub

    Private Sub Tb_MonthOfYear_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_MonthOfYear.LostFocus
        Dim tempInt As Int32
        If ReadAndTest_Int32(tempInt, TB_MonthOfYear.Text, 1, 12) Then
            rp.MonthOfYear = tempInt
            Me.correctEndDate()
            Me.Fill_EndDateFields()
        Else
            TB_MonthOfYear.Text = rp.MonthOfYear.ToString
            Audio.beep(Audio.enBeep.err, False)
            TB_MonthOfYear.Focus()
        End If
    End Sub

    Private Sub Tb_DayOfMonth_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_DayOfMonth.LostFocus
        Dim I As Int32
        If ReadAndTest_Int32(I, TB_DayOfMonth.Text, 1, 31) Then
            rp.DayOfMonth = I
            Me.correctEndDate()
            Me.Fill_EndDateFields()
        Else
            TB_DayOfMonth.Text = rp.DayOfMonth.ToString
            Audio.beep(Audio.enBeep.err, False)
            TB_DayOfMonth.Focus()
        End If
    End Sub


    Private Sub LB_Instances_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Instances.LostFocus
        ' List index 0..4 maps to Instance 1..5; for example, "on the last" at index 4 stores 5.
        ' Fill_TypeDependentFields reverses this with Instance - 1.
        rp.Instance = LB_Instances.SelectedIndex + 1
        Me.correctEndDate()
        Me.Fill_EndDateFields()
    End Sub

    Private Sub Tb_Occurrences_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Occurrences.TextChanged
        If IgnoreControlEvents Then Exit Sub
        If IgnorePatternEndChanges Then Exit Sub
        FlagTbOccTextChanged = True
    End Sub

    Private Sub Tb_Occurrences_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Occurrences.LostFocus
        ' Leaving the box without typing does nothing. This keeps the end date from being
        ' recalculated on every focus change.
        If Not FlagTbOccTextChanged Then Exit Sub

        Me.readAndSetOccurrences()
        FlagTbOccTextChanged = False

        Me.Fill_EndDateFields()
    End Sub

    Private Sub Tb_PatternEnd_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_PatternEnd.TextChanged
        If IgnoreControlEvents Then Exit Sub
        If IgnorePatternEndChanges Then Exit Sub
        FlagTbEndTextChanged = True
    End Sub

    Private Sub Tb_PatternEnd_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_PatternEnd.LostFocus
        If Not FlagTbEndTextChanged Then Exit Sub

        ' The box is only refilled after a successful parse. Unparseable text stays visible, and
        ' the dirty flag is still cleared below.
        If Me.readAndSetEnddate() Then
            Me.Fill_EndDateFields()
        End If
        FlagTbEndTextChanged = False
    End Sub


    'New - Procedures

    Private Sub Fill_Listboxes()
        ' Replaces items that must already exist in the designer lists: six types and five
        ' instances. Setting Items.Item(i) on a missing index throws.
        LB_Type.Items.Item(0) = str.Type_daily
        LB_Type.Items.Item(1) = str.Type_weekly
        LB_Type.Items.Item(2) = str.Type_monthly
        LB_Type.Items.Item(3) = str.Type_month_nth
        LB_Type.Items.Item(4) = str.Type_yearly
        LB_Type.Items.Item(5) = str.Type_year_nth

        LB_Instances.Items.Item(0) = str.Instance_first
        LB_Instances.Items.Item(1) = str.Instance_second
        LB_Instances.Items.Item(2) = str.Instance_third
        LB_Instances.Items.Item(3) = str.Instance_fourth
        LB_Instances.Items.Item(4) = str.Instance_last
    End Sub

    Private Sub fill_lines()
        LB_Type.SelectedIndex = RecurrenceTypeInd
        Fill_TypeDependentFields()
        Fill_EndDateFields()
    End Sub

    Private Sub Fill_TypeDependentFields()
        ' Which fields are enabled here also decides which fields read_lines validates on OK. Any
        ' change to this enabling must keep both in step.
        Select Case app.AppType
            Case Cal.enAppType.Yearly, Cal.enAppType.YearByNumber
                TB_Interval.Enabled = False
            Case Else
                TB_Interval.Enabled = True
                Select Case app.AppType
                    Case Cal.enAppType.Daily
                        L_Interval.Text = str.Interval_daily
                    Case Cal.enAppType.Weekly
                        L_Interval.Text = str.Interval_weekly
                    Case Cal.enAppType.Monthly, Cal.enAppType.MonthByNumber
                        L_Interval.Text = str.Interval_monthly
                End Select
                ' The interval text is only refreshed for types that use it. For yearly types the
                ' disabled box keeps its old text.
                TB_Interval.Text = rp.Interval.ToString
        End Select

        If app.AppType = Cal.enAppType.Yearly Or _
           app.AppType = Cal.enAppType.YearByNumber Then
            TB_MonthOfYear.Enabled = True
            TB_MonthOfYear.Text = rp.MonthOfYear.ToString
        Else
            TB_MonthOfYear.Enabled = False
        End If

        If app.AppType = Cal.enAppType.Monthly Or _
           app.AppType = Cal.enAppType.Yearly Then
            TB_DayOfMonth.Enabled = True
            TB_DayOfMonth.Text = rp.DayOfMonth.ToString
        Else
            TB_DayOfMonth.Enabled = False
        End If

        If app.AppType = Cal.enAppType.MonthByNumber Or _
           app.AppType = Cal.enAppType.YearByNumber Then
            LB_Instances.Enabled = True
            LB_Instances.SelectedIndex = rp.Instance - 1
        Else
            LB_Instances.Enabled = False
        End If

        If app.AppType = Cal.enAppType.Weekly Or _
           app.AppType = Cal.enAppType.MonthByNumber Or _
           app.AppType = Cal.enAppType.YearByNumber Then
            Fill_DayOfWeek(True)
        Else
            Fill_DayOfWeek(False)
        End If

    End Sub

    ''' <summary>
    ''' The parameter switches Enabled, not Visible. When the boxes are disabled their check states
    ''' are left untouched.
    ''' </summary>
    Private Sub Fill_DayOfWeek(ByVal visible As Boolean)
        CB_Mo.Enabled = visible
        CB_Tu.Enabled = visible
        CB_We.Enabled = visible
        CB_Th.Enabled = visible
        CB_Fr.Enabled = visible
        CB_Sa.Enabled = visible
        CB_Su.Enabled = visible
        If Not visible Then Exit Sub

        Dim DOW As Cal.enDaysOfWeek = rp.DaysOfWeek

        ' Each checkbox is set from one flag bit of DaysOfWeek. A non-zero AND means that day is
        ' part of the pattern.
        CB_Su.Checked = Not ((DOW And Cal.enDaysOfWeek.Sunday) = 0)
        CB_Mo.Checked = Not ((DOW And Cal.enDaysOfWeek.Monday) = 0)
        CB_Tu.Checked = Not ((DOW And Cal.enDaysOfWeek.Tuesday) = 0)
        CB_We.Checked = Not ((DOW And Cal.enDaysOfWeek.Wednesday) = 0)
        CB_Th.Checked = Not ((DOW And Cal.enDaysOfWeek.Thursday) = 0)
        CB_Fr.Checked = Not ((DOW And Cal.enDaysOfWeek.Friday) = 0)
        CB_Sa.Checked = Not ((DOW And Cal.enDaysOfWeek.Saturday) = 0)

    End Sub

    Private Sub Fill_EndDateFields()
        ' Setting the text boxes below raises their TextChanged events, and this flag keeps those
        ' events from setting the dirty flags.
        IgnorePatternEndChanges = True

        ' Date.MaxValue stands for "no end date". Setting Checked here raises CheckedChanged,
        ' and that handler is only skipped while IgnoreControlEvents is set.
        CB_NoEndDate.Checked = (rp.PatternEnd = Date.MaxValue)

        If rp.PatternEnd = Date.MaxValue Then
            TB_PatternEnd.Enabled = False
            TB_Occurrences.Enabled = False
        Else
            TB_PatternEnd.Enabled = True
            TB_Occurrences.Enabled = True
            TB_PatternEnd.Text = Pronto.DateTime.Date2Str(rp.PatternEnd)
            ' The occurrence count comes from app, so after a date edit the box shows the count
            ' implied by that date.
            TB_Occurrences.Text = app.GetNumOfOccurrences.ToString
        End If

        IgnorePatternEndChanges = False
    End Sub

    Private Sub readAndSetOccurrences()
        Try
            ' Parse failure throws and is swallowed, which leaves the pattern and
            ' FlagEndDateSetByOcc unchanged. The following Fill_EndDateFields then restores the
            ' box from app.
            Dim I As Int32 = Convert.ToInt32(TB_Occurrences.Text)
            ' Counts above 999 are capped, and zero or negative counts change nothing. Even so,
            ' FlagEndDateSetByOcc is still set to True for them.
            If I > 999 Then I = 999
            If I > 0 Then
                app.SetEndDate(I)
            End If

            FlagEndDateSetByOcc = True
        Catch ex As Exception
        End Try
    End Sub

    Private Function readAndSetEnddate() As Boolean
        Dim tempDate As Date
        Dim Valid As Boolean

        tempDate = Pronto.DateTime.Str2Date(TB_PatternEnd.Text, Valid)
        If Valid Then
            ' Only the date parts are compared, so an end on the start day is accepted. An earlier
            ' valid date still returns True without changes, and the caller's refill then shows
            ' the previous end date again.
            If tempDate.Date >= app.start_.Date Then

                app.SetEndDate(tempDate)
                FlagEndDateSetByOcc = False

            End If
            readAndSetEnddate = True
        Else
            readAndSetEnddate = False
        End If
    End Function

    ''' <summary>
    ''' Called after any pattern change, so the end stays consistent with whichever end field the
    ''' user edited last. Both branches re-read the text boxes, not rp, so the displayed values are
    ''' the source.
    ''' </summary>
    Private Sub correctEndDate()
        If rp.PatternEnd = Date.MaxValue Then Exit Sub
        If FlagEndDateSetByOcc Then
            readAndSetOccurrences()
        Else
            readAndSetEnddate()
        End If
    End Sub

    Private Sub ChangeEndDateSettings(ByVal NoEndDate As Boolean)
        If NoEndDate Then
            rp.PatternEnd = Date.MaxValue
        Else
            ' Switching an open-ended pattern back to a bounded one starts from ten occurrences.
            ' FlagEndDateSetByOcc is not changed here.
            app.SetEndDate(10)
        End If
        Fill_EndDateFields()
    End Sub

    '***** save and exit
    Private Sub SaveAndExit()
        ' The codes returned by read_lines double as ShowMB message codes, so 1 to 4 map straight
        ' to an error text.
        Dim ret As Int32 = read_lines()
        Select Case ret
            Case 0
                ' The False argument only tests the pattern. The same call with True is made later
                ' in MB_done, after the user agrees to correct the start date.
                If app.TestPatternStartDate(False) Then
                    RaiseEvent done(Windows.Forms.DialogResult.OK, app)
                Else
                    Me.ShowMB(5)
                End If
            Case 1, 2, 3, 4
                Me.ShowMB(ret)
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Checks the fields in order (interval, month, day, weekdays) and returns the first failing
    ''' code. Fields checked before a failure have already been written to rp.
    ''' </summary>
    Private Function read_lines() As Int32
        Dim tempInt As Int32
        If TB_Interval.Enabled Then
            If ReadAndTest_Int32(tempInt, TB_Interval.Text, 1, 999) Then
                rp.Interval = tempInt
            Else
                Return 1
            End If
        End If
        If TB_MonthOfYear.Enabled Then
            If ReadAndTest_Int32(tempInt, TB_MonthOfYear.Text, 1, 12) Then
                rp.MonthOfYear = tempInt
            Else
                Return 2
            End If
        End If
        If TB_DayOfMonth.Enabled Then
            If ReadAndTest_Int32(tempInt, TB_DayOfMonth.Text, 1, 31) Then
                rp.DayOfMonth = tempInt
            Else
                Return 3
            End If
        End If
        If LB_Instances.Enabled Then
            ' Not validated. A SelectedIndex of -1 stores Instance 0.
            rp.Instance = LB_Instances.SelectedIndex + 1
        End If
        ' CB_Su.Enabled stands in for all seven weekday boxes, because Fill_DayOfWeek enables or
        ' disables them together.
        If CB_Su.Enabled Then
            If Not read_DaysOfWeek() Then
                Return 4
            End If
        End If
        Return 0
    End Function

    Private Function read_DaysOfWeek() As Boolean
        ' Builds the day mask by OR-ing one flag per checked box. For example, Monday and Friday
        ' checked yields Monday Or Friday.
        Dim DOW As Cal.enDaysOfWeek = Cal.enDaysOfWeek.none
        If CB_Su.Checked Then DOW = DOW Or Cal.enDaysOfWeek.Sunday
        If CB_Mo.Checked Then DOW = DOW Or Cal.enDaysOfWeek.Monday
        If CB_Tu.Checked Then DOW = DOW Or Cal.enDaysOfWeek.Tuesday
        If CB_We.Checked Then DOW = DOW Or Cal.enDaysOfWeek.Wednesday
        If CB_Th.Checked Then DOW = DOW Or Cal.enDaysOfWeek.Thursday
        If CB_Fr.Checked Then DOW = DOW Or Cal.enDaysOfWeek.Friday
        If CB_Sa.Checked Then DOW = DOW Or Cal.enDaysOfWeek.Saturday
        ' An empty mask is rejected, and rp keeps its previous days in that case.
        If DOW <> Cal.enDaysOfWeek.none Then
            rp.DaysOfWeek = DOW
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' On a parse failure, i keeps whatever value the caller passed in. Callers only use i when the
    ''' result is True.
    ''' </summary>
    Private Function ReadAndTest_Int32(ByRef i As Int32, ByVal str As String, ByVal min As Int32, ByVal max As Int32) As Boolean
        Try
            i = Convert.ToInt32(str)
        Catch ex As Exception
            Return False
        End Try
        If i < min OrElse i > max Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub ShowMB(ByVal type As Integer)
        Dim s As String = ""
        ' The message box is callback-based, so the code is stored in a field for MB_done to
        ' branch on later.
        MB_type = type
        Select Case type
            Case 1
                s = str.err_InvalidInterval
            Case 2
                s = str.err_InvalidMonthOfYear
            Case 3
                s = str.err_InvalidDayOfMonth
            Case 4
                s = str.err_InvalidDaysOfWeek
            Case 5
                s = str.msg_CorrectStartDate
        End Select
        ' Only the start-date question offers Yes/No. Error messages get OK alone, and their
        ' result is used only to move focus.
        If type = 5 Then
            StandardDialogs.MsgBox.Show(s, StandardDialogs.MsgBox.enButtons.YesNo, _
                                        StandardDialogs.MsgBox.enDefaultBt.BtYes, _
                                        New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MB_done))
        Else
            StandardDialogs.MsgBox.Show(s, StandardDialogs.MsgBox.enButtons.OK, _
                                        StandardDialogs.MsgBox.enDefaultBt.BtOK, _
                                        New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MB_done))
        End If
    End Sub

    Private Sub MB_done(ByVal result As System.Windows.Forms.DialogResult)
        ' Returns focus to the field that failed validation. For weekday errors, CB_Mo gets focus.
        Select Case MB_type
            Case 1
                TB_Interval.Focus()
            Case 2
                TB_MonthOfYear.Focus()
            Case 3
                TB_DayOfMonth.Focus()
            Case 4
                CB_Mo.Focus()
        End Select
        Me.BringToFront()
        If MB_type = 5 Then
            If result = Windows.Forms.DialogResult.Yes Then
                ' With True, the pattern start date is corrected before the dialog reports OK.
                ' Pressing No keeps the dialog open on the type list, and any other result does
                ' nothing further.
                app.TestPatternStartDate(True)
                RaiseEvent done(Windows.Forms.DialogResult.OK, app)
            ElseIf result = Windows.Forms.DialogResult.No Then
                LB_Type.Focus()
            End If
        End If

    End Sub

End Class

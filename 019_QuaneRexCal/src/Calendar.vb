' Runs the main calendar form: it navigates through appointments, shows the current one in a text
' box and builds spoken output, and schedules appointment alarms. Menu handlers and global keys
' call small navigation or dialog-opening helpers. Each dialog reports back through a done event
' or callback, which updates the appointment data, recomputes alarms, saves a backup and finally
' calls show_act_appointment plus speak("ShownData"). Spoken text is queued in SpeakList and
' assembled in FormReader_ON_SpeechOut. Alarm scheduling depends on LastSignaledAlarmTime, which
' is persisted through CalendarUserSettings and advanced each time alarms fire.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports Pronto
Imports Pronto.ParserFunctions
Imports QuaneRexCal.Cal

Public Class Calendar

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()

    End Sub

#Region "vars"

    ''' <summary>
    ''' Holds the English defaults of every user-facing message; MyNew passes the instance to
    ''' FormReader.LocalizeStrings with "Calendar.xml". Tokens such as _APP_, _SER_, _FILE_ and
    ''' _DATE_ are placeholders that callers fill with String.Replace; for example, AppCnt 3 and
    ''' SerCnt 1 turn "_APP_ appointments and _SER_ series deleted." into "3 appointments and 1
    ''' series deleted.".
    ''' </summary>
    Friend Class Calendar_Strings
        Public SetToDefaults As String = "set to defaults"
        Public SettingsSaved As String = "settings saved"
        Public Canceled As String = "canceled"

        Public Err_NoAppSelected As String = "no appointment selected"
        Public DeleteApp As String = "Delete appointment?"
        Public DeleteSeries As String = "Delete series?"
        Public AppDeleted As String = "Appointment deleted."
        Public NoFurtherItemFound As String = "no further item found!"

        Public Sp_Calendar As String = "calendar"

        Public MB_AppointmentCouldNotBeSaved As String = "Appointment could not be saved."

        Public err_InvalidDate As String = "invalid date"

        Public Msg_Delete_APP_AppointmentsAnd_SER_SeriesOlderThan_DATE_ As String = "Delete _APP_ appointments and _SER_ series older than _DATE_?"
        Public Msg_Export_APP_AppointmentsAnd_SER_SeriesToFile_FILE_ As String = "Export _APP_ appointments and _SER_ series to file _FILE_?"
        Public Msg_OverwriteFile_FILE_With_APP_AppointmentsAnd_SER_Series As String = "Overwrite file _FILE_ with _APP_ appointments and _SER_ series?"
        Public Msg_Delete_DAPP_AppsAnd_DSER_SerAndImport_IAPP_AppsAnd_ISER_Ser As String = "Delete _DAPP_ appointments and _DSER_ series and import _IAPP_ appointments and _ISER_ series?"
        Public Msg_Import_IAPP_AppsAnd_ISER_Ser As String = "Import _IAPP_ appointments and _ISER_ series?"
        Public Msg_Importing As String = "importing..."
        Public Msg_Exporting As String = "exporting..."
        Public Msg_CleaningUp As String = "cleaning up..."
        Public Msg_Saving As String = "saving..."
        Public Msg_CalendarSaved As String = "Calendar saved."
        Public _APP_AppointmentsAnd_SER_SeriesDeleted As String = "_APP_ appointments and _SER_ series deleted."
        Public _APP_AppointmentsAnd_SER_SeriesExported As String = "_APP_ appointments and _SER_ series exported."
        Public _APP_AppointmentsAnd_SER_SeriesImported As String = "_APP_ appointments and _SER_ series imported."
        Public err_ExportToFile_FILE_failed As String = "Export to file _FILE_ failed!"
        Public err_FileNotFound As String = "File not found!"
        Public err_XMLError As String = "XML-error"
        Public err_SyntaxError As String = "Syntax-error in calendar-file!"
        Public err_NoAppointmentsToExport As String = "No appoinments selected for export!"

        Public CategoriesSaved As String = "categories saved"

        Public err_InvalidDateForJump As String = "Invalid date. Please enter a valid date between 1.1.1900 and 31.12.2200"
    End Class

    ''' <summary>
    ''' Per-user settings read in MyNew with FormReader.ReadUserData and written by save() to
    ''' "Calendar.xml". Both fields are stored as strings, so dates and category lists must be
    ''' converted before use.
    ''' </summary>
    Friend Class CalendarUserSettings
        Public LastSignaledAlarmTime As String = ""
        Public MyCategories As String = ""

        ''' <summary>
        ''' Converts the stored category string into a list through CategoryMngm; SaveCategoryList
        ''' does the reverse conversion.
        ''' </summary>
        Friend Function GetCategoryList() As ArrayList
            Return CategoryMngm.GetCategoryList(MyCategories)
        End Function

        ''' <summary>
        ''' Persists immediately, so the settings file is rewritten every time the category list is
        ''' saved.
        ''' </summary>
        Friend Sub SaveCategoryList(ByVal ar As ArrayList)
            MyCategories = CategoryMngm.GetCategoryString(ar)
            save()
        End Sub

        Friend Sub save()
            Pronto.FormReader.WriteUserData(Me, "Calendar.xml", "")
        End Sub
    End Class

    ''' <summary>
    ''' These four fields are Shared and are assigned in MyNew, so every reader of Calendar.strings,
    ''' Calendar.sett or the category forms sees the objects created by the most recent MyNew call.
    ''' </summary>
    Friend Shared frmCategoryMngm As CategoryMngm
    Friend Shared frmCategoryList As CategoryList
    Friend Shared strings As Calendar_Strings
    Friend Shared sett As CalendarUserSettings

    Private WithEvents FormReader As Pronto.FormReader
    Private WithEvents AppManager As Pronto.AppManager
    Private WithEvents frmEdit As EditAppointment
    Private WithEvents AlarmReminder As AlarmReminder

    Private WithEvents View As ShownParameters
    Private WithEvents frmInputDate As JumpToDate
    Private WithEvents frmReminderSettings As ReminderSettings
    Private WithEvents frmFind As Find
    Private WithEvents frmFilter As Filter
    Private WithEvents frmCleanup As CleanUp
    Private WithEvents frmExport As Export
    Private WithEvents frmImport As Import
    Private WithEvents frmEditElOrSer As EditElementOrSeries
    Private WithEvents frmDeleteElOrSer As DeleteElementOrSeries

    ''' <summary>
    ''' Queue of texts and tokens waiting to be spoken; the literal items "ShownData" and
    ''' "CalendarMessage" are expanded in FormReader_ON_SpeechOut, and the queue is cleared there.
    ''' </summary>
    Private SpeakList As ArrayList
    ''' <summary>
    ''' When True, the next Activated event skips announcing the form title. Dialog-done handlers
    ''' set it before control returns to this form, and AppCalendar_Activated resets it.
    ''' </summary>
    Private FlagIsReactivate As Boolean = False

    ''' <summary>
    ''' Last search parameters; frmFind_done replaces them and DoFindAgain reuses them.
    ''' </summary>
    Private FindPar As clsFindParam

    ''' <summary>
    ''' Alarms are scheduled from this moment onward. It is loaded from sett at start-up and
    ''' advanced in OnAlarm.
    ''' </summary>
    Private LastSignaledAlarmTime As System.DateTime

#End Region

#Region " the various new..initialization functions "

    ''' <summary>
    ''' The order matters here. strings and sett must exist before FormReader localizes and reads
    ''' into them. The alarm time must be loaded and range-checked before update_Alarms.
    ''' AlarmReminder must be created before update_Alarms, because that method calls
    ''' AlarmReminder.cleanup_reminderlist.
    ''' </summary>
    Private Sub MyNew()

        strings = New Calendar_Strings
        sett = New CalendarUserSettings
        SpeakList = New ArrayList()

        FindPar = New clsFindParam
        ' The filter is read from the "Calendar_Filter" section of Calendar.xml before any
        ' navigation uses MyFilter.
        MyFilter = New clsFilterParam("Calendar.xml", "Calendar_Filter")
        MyFilter.ReadFromXML()

        System.Threading.Thread.Sleep(50)

        prepare()
        System.Threading.Thread.Sleep(50)

        ' The three test menu entries start disabled, so their handlers run only if something
        ' enables them again.
        MI_CalTestFw.Enabled = False
        MI_CalTestBw.Enabled = False
        MI_CalTestFirst.Enabled = False

        AppManager = New Pronto.AppManager(Me)
        AppManager.AddMenuItem("Calendar k+B9B7B8", Pronto.AppManager.MenuSection.main, 1000)

        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .LocalizeStrings(strings, "Calendar.xml", "")
            Pronto.FormReader.ReadUserData(sett, "Calendar.xml", "")
        End With

        View = New ShownParameters

        frmEditElOrSer = New EditElementOrSeries
        frmDeleteElOrSer = New DeleteElementOrSeries

        frmFilter = New Filter
        frmCleanup = New CleanUp

        System.Threading.Thread.Sleep(50)
        frmExport = New Export
        frmImport = New Import

        frmCategoryMngm = New CategoryMngm
        frmCategoryList = New CategoryList

        ' The result of CheckLastSignaledAlarmTime is ignored here, so a corrected time is not
        ' written back to the settings at start-up.
        GetLastSignaledAlarmTime()
        CheckLastSignaledAlarmTime()

        AlarmReminder = New AlarmReminder()
        update_Alarms()

    End Sub

    ''' <summary>
    ''' Each activation refreshes the display. The form title is announced only when activation did
    ''' not come from closing one of this form's own dialogs.
    ''' </summary>
    Private Sub AppCalendar_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If FlagIsReactivate Then
            FlagIsReactivate = False
        Else
            speak("CalendarMessage")
        End If
        Me.show_act_appointment()
    End Sub

    ''' <summary>
    ''' Jumps to the first appointment of today and clears FlagIsReactivate, so the Activated event
    ''' that follows announces the calendar title.
    ''' </summary>
    Private Sub ShowMe()
        Me.jump_to(Pronto.DateTime.GetLocalTime().Date)
        FlagIsReactivate = False
        If Me.Visible = False Then
            Me.Show()
        End If
        Me.BringToFront()
    End Sub


#End Region

#Region "menu"

    ''' <summary>
    ''' Passing Nothing makes show_edit open the editor for a new appointment.
    ''' </summary>
    Private Sub MI_NewAppointment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NewAppointment.Click
        Me.show_edit(Nothing)
    End Sub

    Private Sub MI_OpenAppointment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_OpenAppointment.Click
        Me.show_edit_or_new()
    End Sub

    Private Sub MI_SaveCalendarAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SaveCalendarAs.Click
        Me.frmExport.SaveCalendarAs()
    End Sub

    Private Sub MI_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Import.Click
        Me.frmImport.Show()
    End Sub

    Private Sub MI_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Export.Click
        Me.frmExport.Show()
    End Sub

    Private Sub MI_DeleteAppointment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_DeleteAppointment.Click
        Me.ask_del()
    End Sub

    Private Sub MI_Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Find.Click
        Me.DoFind()
    End Sub

    Private Sub MI_FindAgain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FindAgain.Click
        Me.DoFindAgain()
    End Sub

    Private Sub MI_Now_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Now.Click
        ' Passes False so jump_to positions at the current time instead of at the first
        ' appointment of the day, which is what the Today item below does.
        Me.jump_to(Pronto.DateTime.GetLocalTime(), False)
    End Sub

    Private Sub MenuNavToday_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Today.Click
        Me.jump_to(Pronto.DateTime.GetLocalTime().Date)
    End Sub

    Private Sub MenuNavJump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_JumpTo.Click
        Me.show_inputDate(C_ShownDateTime.Date)
    End Sub

    Private Sub MI_NavAppFw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavAppFw.Click
        Me.next_appointment()
    End Sub

    Private Sub MI_NavAppBk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavAppBk.Click
        Me.prev_appointment()
    End Sub

    ''' <summary>
    ''' Only re-focuses the calendar box and repeats the current appointment; the position does not
    ''' change.
    ''' </summary>
    Private Sub MI_NavAppAct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavAppAct.Click
        Me.Focus()
        TB_Calendar.Focus()
        Me.speak("ShownData")
    End Sub

    Private Sub MI_NavDayFw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavDayFw.Click
        Me.jump_days(1)
    End Sub

    Private Sub MI_NavDayBk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavDayBk.Click
        Me.jump_days(-1)
    End Sub

    Private Sub MI_NavWeekFw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavWeekFw.Click
        Me.jump_days(7)
    End Sub

    Private Sub MI_NavWeekBk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavWeekBk.Click
        Me.jump_days(-7)
    End Sub

    ''' <summary>
    ''' Half-year and year moves reuse jump_month with 6 and 12 months, in the same way that week
    ''' moves reuse jump_days with 7.
    ''' </summary>
    Private Sub MI_NavMonthFw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavMonthFw.Click
        Me.jump_month(1)
    End Sub

    Private Sub MI_NavMonthBk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavMonthBk.Click
        Me.jump_month(-1)
    End Sub

    Private Sub MI_NavHYFw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavHY_Fw.Click
        Me.jump_month(6)
    End Sub

    Private Sub MI_NavHYBk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavHY_Bk.Click
        Me.jump_month(-6)
    End Sub

    Private Sub MI_NavYearFw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavYearFw.Click
        Me.jump_month(12)
    End Sub

    Private Sub MI_NavYearBk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NavYearBk.Click
        Me.jump_month(-12)
    End Sub
    Private Sub MI_Filter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Filter.Click
        Me.frmFilter.Show(Cal.MyFilter)
    End Sub

    Private Sub MI_ViewAppBrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ViewAppBrl.Click
        Me.View.init(ShownParameters.enListType.Appointments_braille)
        Me.View.Show()
    End Sub

    Private Sub MI_ViewAppSpeech_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ViewAppSpeech.Click
        Me.View.init(ShownParameters.enListType.Appointments_speech)
        Me.View.Show()
    End Sub

    Private Sub MI_ViewDateBrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ViewDateBrl.Click
        Me.View.init(ShownParameters.enListType.Date_braille)
        Me.View.Show()
    End Sub

    Private Sub MI_ViewDateSpeech_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ViewDateSpeech.Click
        Me.View.init(ShownParameters.enListType.Date_speech)
        Me.View.Show()
    End Sub

    ''' <summary>
    ''' Forces the filter to show everything, saving the filter only if ShowAll was off, and then
    ''' resets the view layout before redisplaying.
    ''' </summary>
    Private Sub MI_ViewSetDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ViewSetToDefaults.Click
        If Not Cal.MyFilter.ShowAll Then
            Cal.MyFilter.ShowAll = True
            Cal.MyFilter.SaveToXML()
        End If
        Me.View.SetAllToDefaults()
        Me.speak(strings.SetToDefaults)
        Me.show_act_appointment()
    End Sub

    Private Sub MI_ReminderSett_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ReminderSettings.Click
        Me.show_remindersett()
    End Sub

    Private Sub MI_CleanUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_CleanUp.Click
        Me.frmCleanup.Show()
    End Sub

    Private Sub MI_Categories_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Categories.Click
        ' Passes frmCategoryMngm_done as the completion callback, because this form is not
        ' attached through WithEvents.
        frmCategoryMngm.Show(New CategoryMngm.CatMngmDone(AddressOf frmCategoryMngm_done))
    End Sub

    Private Sub MI_CalTestFw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_CalTestFw.Click
        Test_fw()
    End Sub

    Private Sub MI_CalTestBw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_CalTestBw.Click
        Test_bw()
    End Sub

    Private Sub MI_CalTestFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_CalTestFirst.Click
        Test_first()
    End Sub

#End Region

#Region "navigate,find"

    ''' <summary>
    ''' Creates the find dialog on first use and reuses it afterwards, giving it the current FindPar
    ''' as its starting values.
    ''' </summary>
    Private Sub DoFind()
        If frmFind Is Nothing Then
            frmFind = New Find
        End If
        frmFind.Show(FindPar)
    End Sub

    ''' <summary>
    ''' Repeats the last search from the current position with the stored FindPar, in its stored
    ''' direction; the current item is announced whether or not a match was found.
    ''' </summary>
    Private Sub DoFindAgain()
        If Not find_app(FindPar) Then
            speak(strings.NoFurtherItemFound)
        End If
        show_act_appointment()
        speak("ShownData")
    End Sub

#End Region

#Region " Alarm Reminder "

    ''' <summary>
    ''' Uses the current time when the stored string is empty or cannot be parsed. The value is
    ''' written with DateTime.ToString in SaveLastSignaledAlarmTime, and both conversions use the
    ''' current culture.
    ''' </summary>
    Private Sub GetLastSignaledAlarmTime()
        Try
            LastSignaledAlarmTime = System.DateTime.Parse(sett.LastSignaledAlarmTime)
        Catch ex As Exception
            LastSignaledAlarmTime = Pronto.DateTime.GetLocalTime()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps LastSignaledAlarmTime within a plausible window. If it lies more than one day in the
    ''' past, or more than ten minutes in the future, it is reset to exactly one day before now.
    ''' Example: last signaled 30 hours ago gives last+1 day = 6 hours ago, which is earlier than
    ''' now, so it becomes now-24h. Returns True only when a reset happened; callers decide whether
    ''' to reschedule.
    ''' </summary>
    Private Function CheckLastSignaledAlarmTime() As Boolean

        Dim nowTime As System.DateTime
        Dim SaveSettings As Boolean

        nowTime = Pronto.DateTime.GetLocalTime()

        ' A time far in the past would make the next alarm list start too early, and one in the
        ' future would skip alarms; both cases reset to the same value.
        If LastSignaledAlarmTime.AddDays(1).CompareTo(nowTime) < 0 Then
            LastSignaledAlarmTime = nowTime.AddDays(-1)
            SaveSettings = True
        ElseIf nowTime.AddMinutes(10).CompareTo(LastSignaledAlarmTime) < 0 Then
            LastSignaledAlarmTime = nowTime.AddDays(-1)
            SaveSettings = True
        End If

        Return SaveSettings

    End Function


    Private Sub SaveLastSignaledAlarmTime()
        sett.LastSignaledAlarmTime = LastSignaledAlarmTime.ToString()
        sett.save()
    End Sub

#End Region

#Region " edit/new, copy, paste, delete, undo appointments "

    ''' <summary>
    ''' Recurring appointments and exceptions first ask whether to delete one element or the whole
    ''' series. Plain appointments get a Yes/No box that defaults to No. Both paths continue
    ''' asynchronously in a callback.
    ''' </summary>
    Private Sub ask_del()

        Dim shownOcc As Occ = C_ShownOcc
        If shownOcc Is Nothing Then
            speak(strings.Err_NoAppSelected)
            Return
        ElseIf shownOcc.app.IsRecurring Or shownOcc.app.IsException Then
            frmDeleteElOrSer.Show(AddressOf DlgDeleteElementOrSeries_Done, shownOcc)
        Else
            Pronto.StandardDialogs.MsgBox.Show(strings.DeleteApp, Pronto.StandardDialogs.MsgBox.enButtons.YesNo, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtNo, AddressOf AskDel_done)
        End If

    End Sub

#End Region

#Region "  navigate "

    ''' <summary>
    ''' C_nextApp is called with False for forward and True for backward, honoring MyFilter. A beep
    ''' signals that there is no further appointment, and the current position is announced either
    ''' way.
    ''' </summary>
    Private Sub next_appointment()
        If C_nextApp(False, Nothing, MyFilter) Then
            show_act_appointment()
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If
        speak("ShownData")
    End Sub

    Private Sub prev_appointment()
        If C_nextApp(True, Nothing, MyFilter) Then
            show_act_appointment()
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If
        speak("ShownData")
    End Sub

    ''' <summary>
    ''' n is a day count and may be negative; the week menu items pass 7 and -7.
    ''' </summary>
    Private Sub jump_days(ByVal n As Integer)
        C_JumpDays(n)
        show_act_appointment()
        speak("ShownData")
    End Sub

    Private Sub jump_month(ByVal n As Integer)

        C_JumpMonth(n)
        show_act_appointment()
        speak("ShownData")
    End Sub

    ''' <summary>
    ''' With FirstAppOfDay True, C_JumpTo is used to land on the day's first appointment. Otherwise
    ''' C_JumpToTime positions at the exact time given.
    ''' </summary>
    Private Sub jump_to(ByVal NewDate As System.DateTime, Optional ByVal FirstAppOfDay As Boolean = True)
        If FirstAppOfDay Then
            C_JumpTo(NewDate)
        Else
            C_JumpToTime(NewDate)
        End If
        show_act_appointment()
        speak("ShownData")
    End Sub
#End Region

#Region "display"

    ''' <summary>
    ''' Rebuilds the visible state from C_ShownDateTime and C_ShownOcc: the braille line from
    ''' View.BrlString, the total appointment count and the shown date. It also puts focus back on
    ''' TB_Calendar.
    ''' </summary>
    Private Sub show_act_appointment()

        TB_Calendar.Text = Me.View.BrlString(C_ShownDateTime, C_ShownOcc)
        Me.Focus()
        TB_Calendar.Focus()
        TB_AppointmentCount.Text = Apps.Count.ToString()
        TB_ShownDate.Text = Pronto.DateTime.Date2Str(C_ShownDateTime)
    End Sub

#End Region

#Region "edit, find, show calendar , other dialogs"

    Private Sub show_edit_or_new()
        Me.show_edit(C_ShownOcc)
    End Sub

    ''' <summary>
    ''' A Nothing occurrence opens an empty editor for a new appointment. Recurring items and
    ''' exceptions go through the element-or-series dialog first. A single appointment is edited
    ''' directly. The editor is created lazily and reused.
    ''' </summary>
    Private Sub show_edit(ByVal editOcc As Occ)
        If frmEdit Is Nothing Then
            frmEdit = New EditAppointment
        End If
        If editOcc Is Nothing Then
            'new appointment
            frmEdit.Show(Nothing, Nothing, False)

        ElseIf editOcc.app.IsRecurring OrElse editOcc.app.IsException Then
            Me.frmEditElOrSer.Show(AddressOf DlgEditElementOrSeries_Done, editOcc)
        Else
            frmEdit.Show(editOcc.app, editOcc, False)
        End If
    End Sub

    Private Sub show_remindersett()
        If frmReminderSettings Is Nothing Then
            frmReminderSettings = New ReminderSettings
        End If
        ' Hands the reminder's own settings object to the dialog, so the dialog works on
        ' AlarmReminder.sett directly.
        frmReminderSettings.Show(AlarmReminder.sett)
    End Sub

    Private Sub show_inputDate(ByVal defaultDate As System.DateTime)

        If frmInputDate Is Nothing Then
            frmInputDate = New JumpToDate
        End If
        frmInputDate.Show(defaultDate)
    End Sub

    ''' <summary>
    ''' Texts are not spoken immediately. They are queued and then FormReader.GotInfo is called, and
    ''' FormReader_ON_SpeechOut joins and clears the queue.
    ''' </summary>
    Private Sub speak(ByVal txt As String)
        SpeakList.Add(txt)
        FormReader.GotInfo()
    End Sub

    ''' <summary>
    ''' The parameter shadows the FindPar field. backw gives the direction, and the result is True
    ''' when an occurrence matching both the search and MyFilter became current.
    ''' </summary>
    Private Function find_app(ByVal FindPar As clsFindParam) As Boolean

        Dim f As Boolean = C_nextApp(FindPar.backw, FindPar, MyFilter)
        Return f
    End Function
#End Region

#Region " events from dialogs "


    ''' <summary>
    ''' Applies the editor's result to the appointment data, then re-selects the edited item. Cancel
    ''' changes nothing except the reactivate flag and the redisplay.
    ''' </summary>
    Private Sub frmEdit_Done(ByVal result As enCalEditResult, ByVal editedApp As App, ByVal OrigOcc As Occ, ByVal EditException As Boolean, ByVal ChangedPattern As Boolean) Handles frmEdit.Done

        FlagIsReactivate = True

        Dim appChanged As App = Nothing
        Dim occFounded As Occ
        ' Defaults to the shown time, so a recurring edit looks for an occurrence near where the
        ' user was.
        Dim OccDate As System.DateTime = C_ShownDateTime
        Dim FoundException As Boolean = False

        Select Case result
            Case enCalEditResult.changed_existing
                ' Alarms for the original appointment ID are removed before it is replaced;
                ' update_Alarms below rebuilds the full set anyway.
                If OrigOcc IsNot Nothing Then AlarmReminder.del(OrigOcc.app.ID)
                If OrigOcc Is Nothing Then
                    Debugger.Break()
                ElseIf EditException Then
                    ' Editing one element of a series swaps the old exception object for the
                    ' edited one inside the parent's exception list. The parent series then
                    ' becomes the app to re-select.
                    editedApp.Exc_parent.Rec.exceptions.Remove(OrigOcc.app)
                    editedApp.Exc_parent.Rec.exceptions.Add(editedApp)
                    appChanged = editedApp.Exc_parent
                    OccDate = editedApp.start_
                Else
                    ' A changed appointment is replaced rather than updated in place: the old
                    ' object is deleted and the edited one added.
                    DeleteApp(OrigOcc.app)
                    Apps.Add(editedApp)
                    appChanged = editedApp
                    ' For a recurring result, OccDate keeps the shown time and FoundException
                    ' marks that no occurrence may exist there.
                    If editedApp.IsRecurring Then
                        FoundException = True
                    Else
                        OccDate = editedApp.start_
                    End If
                End If
            Case enCalEditResult.save_new
                If EditException Then
                    editedApp.Exc_parent.Rec.exceptions.Add(editedApp)
                    appChanged = editedApp.Exc_parent
                    OccDate = editedApp.start_
                Else
                    Apps.Add(editedApp)
                    appChanged = editedApp
                    If editedApp.IsRecurring Then
                        ' Example: if the shown time is 15:00 on some day and the new series
                        ' starts at 09:30, the search looks for 09:30 on that shown day.
                        OccDate = OccDate.Date.Add(editedApp.start_.TimeOfDay)
                        FoundException = True
                    Else
                        OccDate = editedApp.start_
                    End If
                End If
            Case enCalEditResult.cancel
        End Select

        ' Any saving result reschedules alarms and writes a backup, so the data change is
        ' persisted even if re-selection fails below.
        If result <> enCalEditResult.cancel Then
            update_Alarms()
            backup.save()
        End If

        If Not appChanged Is Nothing Then
            ' Looks for an occurrence of the changed app at OccDate through MyFilter. If one is
            ' found, it becomes the current item and its start becomes the shown time.
            occFounded = appChanged.GetOcc(OccDate, MyFilter, True)
            If Not occFounded Is Nothing Then
                C_ShownOcc = occFounded
                C_ShownDateTime = occFounded.OccStart
            Else
                ' A single appointment that is hidden by the filter or not found moves the display
                ' to its date. For a series, the display moves only when nothing is currently
                ' shown, so the user's position is otherwise kept.
                If Not FoundException Then
                    C_ShownDateTime = OccDate
                    C_firstAppOfDay()
                ElseIf C_ShownOcc Is Nothing Then
                    C_ShownDateTime = OccDate
                    C_firstAppOfDay()
                End If
            End If
        End If

        Me.show_act_appointment()
        speak("ShownData")

        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' FlagIsReactivate is set after queuing the speech, so the activation that follows the pop-up
    ''' does not add the calendar title.
    ''' </summary>
    Private Sub AlarmReminder_done() Handles AlarmReminder.done
        ' This Sub is called when the pop up window is closed, either by Escape key
        ' or by double clicking on the relative list item.
        '
        ' At the dismissal of the pop up window, we don't check that the Calendar's Visible property
        ' is true: to possibly become visible again the Calendar needs to be invisible.
        '
        Me.speak("ShownData")
        FlagIsReactivate = True
    End Sub

    ''' <summary>
    ''' Opens the editor for the reminded occurrence. The occurrence is looked up without a filter,
    ''' so filtered-out items still open. If the ID is no longer known, foundOcc stays Nothing and
    ''' show_edit opens a new-appointment editor.
    ''' </summary>
    Private Sub AlarmReminder_RequestShowAppointment(ByVal AppID As String, ByVal OccStart As System.DateTime) Handles AlarmReminder.RequestShowAppointment
        Dim foundApp As App, foundOcc As Occ = Nothing

        foundApp = Cal.C_getApp(AppID)
        If foundApp IsNot Nothing Then
            foundOcc = foundApp.GetOcc(OccStart, Nothing, False)
        End If

        Me.show_edit(foundOcc)
    End Sub

    ''' <summary>
    ''' OK means the view settings changed, so the display is rebuilt before announcing. Cancel only
    ''' announces.
    ''' </summary>
    Private Sub View_done(ByVal result As System.Windows.Forms.DialogResult) Handles View.done
        FlagIsReactivate = True
        Select Case result
            Case Windows.Forms.DialogResult.OK
                speak(strings.SettingsSaved)
                Me.show_act_appointment()
            Case Windows.Forms.DialogResult.Cancel
                speak(strings.Canceled)
        End Select
        speak("ShownData")
        Me.BringToFront()

    End Sub

    ''' <summary>
    ''' A confirmed date jumps to the first appointment of that day; jump_to already queues the
    ''' shown data, so nothing more is spoken here.
    ''' </summary>
    Private Sub frmInputDate_done(ByVal result As System.Windows.Forms.DialogResult, ByVal newDate As System.DateTime) Handles frmInputDate.done
        FlagIsReactivate = True
        Select Case result
            Case Windows.Forms.DialogResult.OK
                Me.jump_to(newDate)
            Case Windows.Forms.DialogResult.Cancel
                speak(strings.Canceled)
        End Select
        Me.BringToFront()
    End Sub

    Private Sub frmReminderSettings_done(ByVal result As System.Windows.Forms.DialogResult) Handles frmReminderSettings.done
        Select Case result
            Case Windows.Forms.DialogResult.OK
                speak(strings.SettingsSaved)
            Case Windows.Forms.DialogResult.Cancel
                speak(strings.Canceled)
        End Select
        FlagIsReactivate = True
        speak("ShownData")
        Me.BringToFront()

    End Sub

    ''' <summary>
    ''' Only an OK result replaces the stored FindPar, so Find Again keeps using the last confirmed
    ''' search after a canceled dialog.
    ''' </summary>
    Private Sub frmFind_done(ByVal result As System.Windows.Forms.DialogResult, ByVal param As clsFindParam) Handles frmFind.done
        If result = Windows.Forms.DialogResult.OK Then
            Me.FindPar = param
            If Not find_app(param) Then
                speak(strings.NoFurtherItemFound)
            End If
        Else
            speak(strings.Canceled)
        End If
        FlagIsReactivate = True
        show_act_appointment()
        speak("ShownData")
        Me.BringToFront()

    End Sub

    ''' <summary>
    ''' Deletes whatever C_ShownOcc refers to when the answer arrives. This relies on the shown
    ''' occurrence not having changed while the message box was open.
    ''' </summary>
    Private Sub AskDel_done(ByVal result As System.Windows.Forms.DialogResult)
        FlagIsReactivate = True
        Select Case result
            Case Windows.Forms.DialogResult.Yes

                DeleteApp(C_ShownOcc.app)
                speak(strings.AppDeleted)

                ' Repositioning happens before update_Alarms and backup.save, so the display no
                ' longer points at the deleted item.
                JumpAfterDelete()

                update_Alarms()
                backup.save()

            Case Else
                speak(strings.Canceled)
        End Select

        Me.show_act_appointment()
        speak("ShownData")
    End Sub

    ''' <summary>
    ''' cookie is the occurrence passed to frmEditElOrSer.Show in show_edit. ThisElement edits the
    ''' occurrence as an exception (last argument True). WholeSeries edits the series, using the
    ''' parent when the occurrence is itself an exception. The accepted branches rely on
    ''' frmEdit_Done for the reactivate flag and the redisplay.
    ''' </summary>
    Private Sub DlgEditElementOrSeries_Done(ByVal result As EditElementOrSeries.DlgResult, ByVal cookie As Object)
        Dim selOcc As Occ = CType(cookie, Occ)
        Select Case result
            Case EditElementOrSeries.DlgResult.ThisElement
                Me.frmEdit.Show(selOcc.app, selOcc, True)

            Case EditElementOrSeries.DlgResult.WholeSeries
                If selOcc.app.IsException Then
                    Me.frmEdit.Show(selOcc.app.Exc_parent, selOcc, False)
                Else
                    Me.frmEdit.Show(selOcc.app, selOcc, False)
                End If

            Case EditElementOrSeries.DlgResult.Cancel
                FlagIsReactivate = True
                speak(strings.Canceled)
                Me.show_act_appointment()
                speak("ShownData")

        End Select
    End Sub

    ''' <summary>
    ''' cookie is the occurrence given in ask_del. Deleting one element never removes an object: it
    ''' marks an existing exception as deleted, or adds a new deleting exception to the series.
    ''' </summary>
    Private Sub DlgDeleteElementOrSeries_Done(ByVal result As DeleteElementOrSeries.DlgResult, ByVal cookie As Object)
        Dim selOcc As Occ = CType(cookie, Occ)

        FlagIsReactivate = True
        If result = DeleteElementOrSeries.DlgResult.Cancel Then
            speak(strings.Canceled)
        ElseIf result = DeleteElementOrSeries.DlgResult.ThisElement Then
            If selOcc.app.IsException Then
                selOcc.app.Exc_delete = True
            Else
                ' The new exception references the series and the start of the removed occurrence,
                ' so that one occurrence is suppressed.
                Dim newExc As New App(True)

                newExc.AppType = enAppType.RecurrenceException
                newExc.Exc_parent = selOcc.app
                newExc.Exc_refstart = selOcc.OccStart
                newExc.Exc_delete = True

                selOcc.app.Rec.exceptions.Add(newExc)
            End If

            ' The shown occurrence is cleared only when it is the very object being removed,
            ' before JumpAfterDelete picks a new position.
            If Object.ReferenceEquals(C_ShownOcc, selOcc) Then C_ShownOcc = Nothing
            JumpAfterDelete()

            speak(strings.AppDeleted)
        Else '.DeleteWholeSeries
            ' When the selected occurrence is an exception, deleting the whole series deletes its
            ' parent.
            If selOcc.app.IsException Then
                DeleteApp(selOcc.app.Exc_parent)
            Else
                DeleteApp(selOcc.app)
            End If

            JumpAfterDelete()
            speak(strings.AppDeleted)

        End If

        If result <> DeleteElementOrSeries.DlgResult.Cancel Then
            update_Alarms()
            backup.save()
        End If

        Me.show_act_appointment()
        speak("ShownData")
    End Sub

    ''' <summary>
    ''' The filter is saved only on OK, but the display is re-anchored in every case. It is
    ''' re-anchored to the start of the shown occurrence if one exists, and otherwise to the first
    ''' appointment of the shown day.
    ''' </summary>
    Private Sub frmFilter_done(ByVal result As System.Windows.Forms.DialogResult, ByVal param As clsFilterParam) Handles frmFilter.done
        If result = Windows.Forms.DialogResult.OK Then
            Cal.MyFilter.SaveToXML()
        End If

        Dim shownOcc As Occ = C_ShownOcc
        If Not shownOcc Is Nothing Then
            If shownOcc Is Nothing Then
            Else
                C_ShownDateTime = shownOcc.OccStart
                C_ShownOcc = shownOcc
            End If
        Else
            C_firstAppOfDay()
        End If

        FlagIsReactivate = True
        show_act_appointment()
        speak("ShownData")

    End Sub

    ''' <summary>
    ''' AppCnt and SerCnt are the numbers of deleted appointments and series, substituted into the
    ''' localized message. Alarms and the backup are refreshed only when deletions happened.
    ''' </summary>
    Private Sub frmCleanup_done(ByVal result As System.Windows.Forms.DialogResult, ByVal AppCnt As Integer, ByVal SerCnt As Integer) Handles frmCleanup.done
        If result = Windows.Forms.DialogResult.OK Then
            ' deletions were done
            speak(strings._APP_AppointmentsAnd_SER_SeriesDeleted.Replace("_APP_", AppCnt.ToString()).Replace("_SER_", SerCnt.ToString()))
            update_Alarms()
            backup.save()
        Else
            speak(strings.Canceled)
        End If
        FlagIsReactivate = True
        show_act_appointment()
        speak("ShownData")

    End Sub

    ''' <summary>
    ''' Three outcomes: OK reports the export counts, Yes reports that the whole calendar was saved
    ''' (the path started by SaveCalendarAs), and anything else is treated as canceled.
    ''' </summary>
    Private Sub frmExport_done(ByVal result As System.Windows.Forms.DialogResult, ByVal AppCnt As Integer, ByVal SerCnt As Integer) Handles frmExport.done
        If result = Windows.Forms.DialogResult.OK Then
            speak(strings._APP_AppointmentsAnd_SER_SeriesExported.Replace("_APP_", AppCnt.ToString()).Replace("_SER_", SerCnt.ToString()))
        ElseIf result = Windows.Forms.DialogResult.Yes Then
            speak(strings.Msg_CalendarSaved)
        Else
            speak(strings.Canceled)
        End If
        FlagIsReactivate = True
        show_act_appointment()
        speak("ShownData")

    End Sub

    ''' <summary>
    ''' Alarms and the backup are refreshed even when the import is canceled. If nothing is shown
    ''' afterwards, the first appointment of the shown day is selected.
    ''' </summary>
    Private Sub frmImport_done(ByVal result As System.Windows.Forms.DialogResult, ByVal AppCnt As Integer, ByVal SerCnt As Integer) Handles frmImport.done
        FlagIsReactivate = True

        If result = Windows.Forms.DialogResult.OK Then
            speak(strings._APP_AppointmentsAnd_SER_SeriesImported.Replace("_APP_", AppCnt.ToString()).Replace("_SER_", SerCnt.ToString()))
        Else
            speak(strings.Canceled)
        End If
        update_Alarms()
        backup.save()

        If C_ShownOcc Is Nothing Then
            C_firstAppOfDay()
        End If

        show_act_appointment()
        speak("ShownData")

    End Sub

    Private Sub frmCategoryMngm_done(ByVal result As System.Windows.Forms.DialogResult)
        If result = Windows.Forms.DialogResult.OK Then
            speak(strings.CategoriesSaved)
        Else
            speak(strings.Canceled)
        End If
        FlagIsReactivate = True
        show_act_appointment()
        speak("ShownData")

    End Sub

#End Region

#Region " Alarm Reminder "

    ''' <summary>
    ''' Rebuilds every alarm this form owns. Alarms registered with OnAlarm are cleared, then one
    ''' alarm is registered per pending item from LastSignaledAlarmTime onward, each with its list
    ''' item as cookie, between BeginUpdate and EndUpdate. Called after every data change, clock or
    ''' time-zone change, and after each alarm fires.
    ''' </summary>
    Private Sub update_Alarms()
        Dim AlarmListItem As clsAlarmListItem

        'List with choronologically ordered alarms within the chosen interval
        Dim AlarmList As List(Of clsAlarmListItem) = GetNextAlarmAppointments(LastSignaledAlarmTime)

        AlarmManager.BeginUpdate()
        'Clear entire application's alarms
        AlarmManager.ClearAlarms(AddressOf OnAlarm)

        For Each AlarmListItem In AlarmList
            AlarmManager.SetAlarm(AlarmListItem.AlarmDateTime, AddressOf OnAlarm, AlarmListItem)
        Next

        AlarmManager.EndUpdate()

        Me.AlarmReminder.cleanup_reminderlist()

        ' TB_NextAlarm shows the first list entry, which relies on the chronological order
        ' described above; an empty list clears the field.
        If AlarmList.Count > 0 Then
            TB_NextAlarm.Text = AlarmList(0).AlarmDateTime.ToString() + Space(1) + AlarmList(0).appointment.Subject
        Else
            TB_NextAlarm.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Receives the alarm items that fired. LastSignaledAlarmTime is advanced to the latest fired
    ''' alarm time and persisted at once. The collected items go to AlarmReminder. Alarms are then
    ''' rescheduled, so the next list is computed from the advanced time.
    ''' </summary>
    Private Sub OnAlarm(ByVal AlarmItems() As AlarmManager.clsAlarmItem)
        Dim alarmItem As AlarmManager.clsAlarmItem
        Dim AlarmListItem As clsAlarmListItem
        Dim AlarmsList(AlarmItems.GetUpperBound(0)) As clsAlarmListItem
        Dim AlarmCounter As Integer

        CheckLastSignaledAlarmTime()   'maybe not necessary but just in case

        For Each alarmItem In AlarmItems
            If TypeOf alarmItem.cookie Is clsAlarmListItem Then

                AlarmListItem = CType(alarmItem.cookie, clsAlarmListItem)

                'datetime of the last alarm provided in the list, if this Alarm is late then AlarmDateTime > LastSignaledAlarmTime

                If AlarmListItem.AlarmDateTime.CompareTo(LastSignaledAlarmTime) > 0 Then
                    LastSignaledAlarmTime = AlarmListItem.AlarmDateTime
                    SaveLastSignaledAlarmTime()
                End If

                AlarmsList(AlarmCounter) = AlarmListItem
                AlarmCounter += 1

            End If
        Next

        'Here we notify the dialog class so to fill up the listbox with available reminders
        AlarmReminder.add(AlarmsList, LastSignaledAlarmTime)

        update_Alarms()

    End Sub

#End Region

#Region " AppManager, FormReader "

    ''' <summary>
    ''' A long press of "S2" switches the device on and brings the calendar forward on today. A
    ''' single press opens the reminder window. consumed is set only for these two cases.
    ''' </summary>
    Private Sub AppManager_On_GlobalKeys(ByVal ie As Pronto.Keyboard.clsDeviceKeys, ByRef consumed As Boolean) Handles AppManager.On_GlobalKeys
        If ie.DeviceKeyString = "S2" AndAlso ie.IsPressedLong Then
            AppManager.SwitchOn()
            ShowMe()
            consumed = True
        ElseIf ie.DeviceKeyString = "S2" AndAlso ie.count = 1 Then
            AlarmReminder.ShowWindow()
            consumed = True
        End If
    End Sub

    Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
        ShowMe()
    End Sub

    ''' <summary>
    ''' After wake-up, alarms are rescheduled only if the stored alarm time was out of range and got
    ''' reset.
    ''' </summary>
    Private Sub AppManager_On_WakeUp() Handles AppManager.On_WakeUp
        If CheckLastSignaledAlarmTime() Then update_Alarms()
    End Sub

    Private Sub AppManager_On_ClockChanged() Handles AppManager.On_ClockChanged
        'nextAlarm is calculated starting from the last signaled appointment which as well is now moved
        'back or forward in time, so LastSignaledAlarmTime is simply set to now
        LastSignaledAlarmTime = Pronto.DateTime.GetLocalTime()
        update_Alarms()
    End Sub

    ''' <summary>
    ''' The appointment data is unchanged, but alarm times are recomputed for the new time zone.
    ''' </summary>
    Private Sub AppManager_On_TimezoneChanged() Handles AppManager.On_TimezoneChanged
        update_Alarms()
    End Sub

    Private Sub FormReader_ON_MenuClosed(ByVal manually As Boolean) Handles FormReader.ON_MenuClosed

        ' Ignore the ON_MenuClosed() event if the Calendar form is inactive.
        If FormReader.Active Then
            show_act_appointment()
            speak("ShownData")
        End If
    End Sub

    ''' <summary>
    ''' Builds the spoken text. For a focused-element message it speaks the current item prefixed
    ''' with the localized "calendar" word. Otherwise it joins the SpeakList queue: "ShownData" and
    ''' "CalendarMessage" expand at most once each, other items are used literally, and every item
    ''' is followed by a space. Example: queue canceled, ShownData, ShownData gives "canceled", then
    ''' the item, then two spaces. Dots become spaces in the generated item text.
    ''' </summary>
    Private Sub FormReader_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles FormReader.ON_SpeechOut
        Dim DateAlreadySpoken As Boolean, CalendarMessageSpoken As Boolean
        Dim SpokenItem As String

        If Pronto.FormReader.IsFocusedElementMessage Then
            label = ""
            content = Me.View.SpeechString(C_ShownDateTime, C_ShownOcc)
            content = content.Replace("."c, " "c)
            content = strings.Sp_Calendar + ": " + content

        Else
            DateAlreadySpoken = False
            CalendarMessageSpoken = False
            content = ""
            label = ""
            For Each SpokenItem In Me.SpeakList
                If SpokenItem = "ShownData" Then
                    If DateAlreadySpoken = False Then
                        content = content & View.SpeechString(C_ShownDateTime, C_ShownOcc)
                        content = content.Replace("."c, " "c)
                        DateAlreadySpoken = True
                    End If
                ElseIf SpokenItem = "CalendarMessage" Then
                    If Not CalendarMessageSpoken Then
                        content = content & Me.Text
                        CalendarMessageSpoken = True
                    End If
                Else
                    content = content & SpokenItem
                End If
                content = content & " "c
            Next
            ' Clearing here makes every queued item spoken once; speak() only adds to the queue.
            SpeakList.Clear()
        End If
    End Sub

    ''' <summary>
    ''' For the calendar text box the A output is blanked, while S is passed on unchanged.
    ''' </summary>
    Private Sub FormReader_ON_BrailleOut(ByVal C As Pronto.FormReader.clsControl, ByRef S As String, ByRef A As String) Handles FormReader.ON_BrailleOut
        If C.C Is TB_Calendar Then
            A = ""
        End If
    End Sub
#End Region

End Class

' Exports calendar appointments to a file, either a chosen subset or, through SaveCalendarAs, the
' whole calendar. Options load from Calendar.xml when the form is built. Show copies them into the
' controls, and the OK handler reads them back, writes them to Calendar.xml, collects single
' appointments and recurring series into two lists and asks for confirmation. A Yes answer runs
' DoWork under a status box, which records success or a failure code in last_error.
' StatusBox_Callback then reports the outcome through the done event and empties both lists, while
' IsSaveCalendarAs chooses the messages and result used in save-as mode.
Imports Pronto
Imports Pronto.StandardDialogs

Public Class Export

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Stored export options; dates are kept as separate year, month and day integers, which the
    ''' Date1 and Date2 properties combine and split.
    ''' </summary>
    Private Class Export_Settings
        Public Date1_Y As Integer = 1900
        Public Date1_M As Integer = 1
        Public Date1_D As Integer = 1

        Public Date2_Y As Integer = 2100
        Public Date2_M As Integer = 1
        Public Date2_D As Integer = 1

        ''' <summary>
        ''' Used whenever Calendar.xml supplies no filename.
        ''' </summary>
        Public Filename As String = "\Flashdisk\CALENDAR\ProntoCalendar.ics"

        ''' <summary>
        ''' 0 exports everything, 1 a date range, 2 a date range through the current filter, and any
        ''' other value only the occurrence currently shown.
        ''' </summary>
        Public SelectionType As Integer = 0 'all

        Public Property Date1() As Date
            Get
                Dim Result As Date
                ' New Date throws if the stored fields do not form a valid date, such as day 31 in
                ' month 2.
                Result = New Date(Me.Date1_Y, Me.Date1_M, Me.Date1_D)
                Return Result
            End Get
            Set(ByVal Value As Date)
                ' Only the calendar day is kept; any time of day in Value is dropped.
                Me.Date1_Y = Value.Year
                Me.Date1_M = Value.Month
                Me.Date1_D = Value.Day
            End Set
        End Property
        Public Property Date2() As Date
            Get
                Dim Result As Date
                Result = New Date(Me.Date2_Y, Me.Date2_M, Me.Date2_D)
                Return Result
            End Get
            Set(ByVal Value As Date)
                Me.Date2_Y = Value.Year
                Me.Date2_M = Value.Month
                Me.Date2_D = Value.Day
            End Set
        End Property
        ''' <summary>
        ''' True only for SelectionType 2; Bt_OK_Click forces MyFilter.ShowAll on while collecting
        ''' in every other case.
        ''' </summary>
        Public Function UseFilter() As Boolean
            If Me.SelectionType = 2 Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class
    Dim sett As Export_Settings
    ''' <summary>
    ''' Set by SaveCalendarAs and reset by Show; it chooses the messages in MsgBoxDone and the
    ''' result raised in StatusBox_Callback.
    ''' </summary>
    Private IsSaveCalendarAs As Boolean = False
    Private WithEvents SaveAs As SaveAsDlg

    ''' <summary>
    ''' result is Cancel with zero counts when nothing was written, OK after an export and Yes after
    ''' a save-as; the counts are the single appointments and series written.
    ''' </summary>
    Public Event done(ByVal result As DialogResult, ByVal AppCnt As Integer, ByVal SerCnt As Integer)
    ''' <summary>
    ''' Appointments waiting to be written, single ones here and recurring series in ExportedRApps;
    ''' both are emptied after every write attempt or refusal.
    ''' </summary>
    Private ExportedApps As New List(Of Cal.App)
    Private ExportedRApps As New List(Of Cal.App)

    ''' <summary>
    ''' 0 success, 1 write failed or threw, 2 removable medium not present; set by DoWork and read
    ''' by StatusBox_Callback.
    ''' </summary>
    Private last_error As Integer

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        sett = New Export_Settings
        FormReader.ReadUserData(sett, "Calendar.xml", "")
        Me.FormReader = New FormReader(CType(Me, Form), False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
        SaveAs = New SaveAsDlg
    End Sub

    Public Shadows Sub Show()
        Me.IsSaveCalendarAs = False
        Call Me.fillcontrols()
        Call updateVisability()
        LB_Selection.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub
    Public Sub SaveCalendarAs()
        Me.IsSaveCalendarAs = True
        ' Save-as mode skips the form: the save dialog opens on the last used folder and file
        ' name, and SaveAs_done carries on.
        SaveAs.Directory = IO.Path.GetDirectoryName(sett.Filename)
        Call SaveAs.Show(IO.Path.GetFileName(sett.Filename))
    End Sub
    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim result As Integer
        ' Readcontrols stores the valid values in sett even when it reports an error, and they are
        ' written before the error check.
        result = Readcontrols()
        FormReader.WriteUserData(sett, "Calendar.xml", "")
        Select Case result
            ' 0 goes on to collecting; 1 focuses the first date box, 2 and 3 the second, after
            ' fillcontrols has restored the stored values.
            Case 0
            Case 1
                Call fillcontrols()
                TB_Date1.Focus()
                Call MsgBox.Show(Calendar.strings.err_InvalidDate, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
                Exit Sub
            Case 2, 3
                Call fillcontrols()
                TB_Date2.Focus()
                Call MsgBox.Show(Calendar.strings.err_InvalidDate, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
                Exit Sub
        End Select
        ' ShowAll is saved and restored below, so forcing it on for unfiltered exports leaves the
        ' filter as it was.
        Dim bShowAll As Boolean = MyFilter.ShowAll
        If sett.UseFilter = False Then
            MyFilter.ShowAll = True
        End If
        Call Pronto.Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        ' Type 0 passes the full Date range, so only the filter limits the result.
        If sett.SelectionType = 0 Then
            ExportedApps = GetExpApps(Date.MinValue, Date.MaxValue, MyFilter)
            ExportedRApps = GetExpRApps(Date.MinValue, Date.MaxValue, MyFilter)
        ElseIf sett.SelectionType = 1 Or sett.SelectionType = 2 Then
            ExportedApps = GetExpApps(sett.Date1, sett.Date2, MyFilter)
            ExportedRApps = GetExpRApps(sett.Date1, sett.Date2, MyFilter)
        Else    'current
            If C_ShownOcc Is Nothing = False Then
                Dim App As Cal.App = C_ShownOcc.app
                If App.IsRecurring = True Then
                    ExportedRApps.Add(App)
                Else
                    ExportedApps.Add(App)
                End If
            End If
        End If
        MyFilter.ShowAll = bShowAll
        Call Pronto.Audio.BusyBeep_Stop(False)
        ' With nothing to export, the message's callback MsgBoxErr_Done ends the dialog as
        ' cancelled.
        If ExportedApps.Count = 0 AndAlso ExportedRApps.Count = 0 Then
            Call MsgBox.Show(Calendar.strings.err_NoAppointmentsToExport, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, AddressOf MsgBoxErr_Done)
            Exit Sub
        End If
        Dim s As String
        ' The placeholders take both counts and the bare file name, so
        ' "\Flashdisk\CALENDAR\ProntoCalendar.ics" appears as ProntoCalendar.
        If IO.File.Exists(sett.Filename) = True Then
            s = Calendar.strings.Msg_OverwriteFile_FILE_With_APP_AppointmentsAnd_SER_Series
        Else
            s = Calendar.strings.Msg_Export_APP_AppointmentsAnd_SER_SeriesToFile_FILE_
        End If
        s = s.Replace("_APP_", ExportedApps.Count.ToString)
        s = s.Replace("_SER_", ExportedRApps.Count.ToString)
        s = s.Replace("_FILE_", IO.Path.GetFileNameWithoutExtension(sett.Filename))
        ' No is the default; only Yes in MsgBoxDone starts the write.
        Call MsgBox.Show(s, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtNo, AddressOf MsgBoxDone)
    End Sub
    Private Sub BT_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Browse.Click
        SaveAs.Directory = IO.Path.GetDirectoryName(TB_Filename.Text)
        ' The name is proposed without its extension; SaveAs_done restores a valid one.
        Call SaveAs.Show(IO.Path.GetFileNameWithoutExtension(TB_Filename.Text))
    End Sub
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(DialogResult.Cancel, 0, 0)
        Hide()
    End Sub
    Private Sub LB_Selection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Selection.SelectedIndexChanged
        Call updateVisability()
    End Sub
    Private Sub MsgBoxDone(ByVal result As DialogResult)
        Dim bRes As Boolean = False
        Select Case result
            Case DialogResult.Yes
                If Me.IsSaveCalendarAs = True Then
                    ' Both modes run the same DoWork; only the caption differs.
                    Call StatusBox.Show(Calendar.strings.Msg_Saving, Calendar.strings.Msg_Saving, AddressOf DoWork, Nothing, AddressOf IsWorkDone, AddressOf StatusBox_Callback, 1500, 0, 500)
                Else
                    Call StatusBox.Show(Calendar.strings.Msg_Exporting, Calendar.strings.Msg_Exporting, AddressOf DoWork, Nothing, AddressOf IsWorkDone, AddressOf StatusBox_Callback, 1500, 0, 500)
                End If
            Case Else
                ' Declining discards the collected appointments and ends as cancelled, in either
                ' mode.
                ExportedApps.Clear()
                ExportedRApps.Clear()
                RaiseEvent done(DialogResult.Cancel, 0, 0)
                Hide()
        End Select
    End Sub
    Private Sub DoWork(ByVal cookie As Object)
        ' Reset so an error from an earlier run is not reported again.
        last_error = 0
        Call Pronto.Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        Try
            Dim path As String = ""
            ' For a removable medium its root comes back in path; if that folder is missing
            ' nothing is written.
            If Pronto.Strings.Pathes.IsRemovableStorageMedium(sett.Filename, path) = True Then
                If IO.Directory.Exists(path) = False Then
                    last_error = 2
                    Exit Sub
                End If
            End If
            ' CreateDirectory does nothing when the folder already exists, so the target folder is
            ' in place before writing.
            If IO.Directory.Exists(sett.Filename) = False Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sett.Filename))
            End If
            ' A False return and any exception both end as error 1.
            If ImportExport.WriteToFile(ExportedApps, ExportedRApps, sett.Filename) = False Then
                last_error = 1
                Exit Sub
            End If
        Catch ex As Exception
            last_error = 1
            Exit Sub
        End Try
    End Sub
    Private Function IsWorkDone() As Boolean
        ' Always reports the work as finished.
        Dim result As Boolean = True
        Return result
    End Function
    Private Sub StatusBox_Callback(ByVal result As DialogResult)
        ' Stops the busy sound started in DoWork.
        Call Pronto.Audio.BusyBeep_Stop(False)

        If last_error = 0 Then
            ' Save-as raises Yes and leaves the form as it is; an export raises OK and hides it.
            If Me.IsSaveCalendarAs = True Then
                RaiseEvent done(DialogResult.Yes, ExportedApps.Count, ExportedRApps.Count)
            Else
                RaiseEvent done(DialogResult.OK, ExportedApps.Count, ExportedRApps.Count)
                Me.Hide()
            End If
        Else
            Dim s As String = ""
            ' The medium root is queried again and its backslashes trimmed for the message.
            If last_error = 2 Then
                Dim strPath As String = ""
                Pronto.Strings.Pathes.IsRemovableStorageMedium(sett.Filename, strPath)
                s = Pronto.Strings.General.Msg_Storage_MEDIUM_NotAvailable.Replace("_MEDIUM_", strPath.Trim(CChar("\")))
            Else
                s = Calendar.strings.err_ExportToFile_FILE_failed.Replace("_FILE_", sett.Filename)
            End If
            ' After the error message, MsgBoxErr_Done raises done with Cancel and zero counts.
            Call MsgBox.Show(s, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, AddressOf MsgBoxErr_Done)
        End If
        ' Cleared in every outcome so the next run starts empty.
        ExportedApps.Clear()
        ExportedRApps.Clear()
    End Sub
    Private Sub MsgBoxErr_Done(ByVal result As DialogResult)
        RaiseEvent done(DialogResult.Cancel, 0, 0)
        Hide()
    End Sub
    Private Sub SaveAs_done(ByVal result As StandardDialogs.SaveAsDlg.enButton, ByVal fullname As String) Handles SaveAs.done
        Dim s As String
        If Me.IsSaveCalendarAs = True Then
            ' Only BtSave acts here; any other button ends without raising done.
            If result = StandardDialogs.SaveAsDlg.enButton.BtSave Then
                'complete calendar
                ExportedApps.Clear()
                ExportedRApps.Clear()
                ' The whole calendar is taken, ignoring selection type, dates and filter.
                For Each App As Cal.App In Cal.Apps
                    If App.IsRecurring = True Then
                        ExportedRApps.Add(App)
                    Else
                        ExportedApps.Add(App)
                    End If
                Next
                ' Only .ics, .xml and .bin are kept, compared without case; anything else or no
                ' extension becomes .ics, so "backup.txt" turns into "backup.ics".
                Select Case IO.Path.GetExtension(fullname).ToLower
                    Case ".ics", ".xml", ".bin"
                    Case Else
                        fullname = IO.Path.ChangeExtension(fullname, ".ics")
                End Select
                ' The chosen file becomes the stored default before writing.
                sett.Filename = fullname
                FormReader.WriteUserData(sett, "Calendar.xml", "")
                ' An existing file is confirmed through MsgBoxDone first; a new file is written at
                ' once.
                If IO.File.Exists(fullname) = True Then
                    s = Calendar.strings.Msg_OverwriteFile_FILE_With_APP_AppointmentsAnd_SER_Series
                    s = s.Replace("_APP_", ExportedApps.Count.ToString)
                    s = s.Replace("_SER_", ExportedRApps.Count.ToString)
                    s = s.Replace("_FILE_", IO.Path.GetFileNameWithoutExtension(sett.Filename))
                    Call MsgBox.Show(s, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtNo, AddressOf MsgBoxDone)
                Else
                    Call StatusBox.Show(Calendar.strings.Msg_Saving, Calendar.strings.Msg_Saving, AddressOf DoWork, Nothing, AddressOf IsWorkDone, AddressOf StatusBox_Callback, 1500, 0, 500)
                End If
            End If
        Else
            Select Case result
                Case StandardDialogs.SaveAsDlg.enButton.BtSave
                    ' Same extension rule, but only the text box changes; sett.Filename follows
                    ' when OK runs Readcontrols.
                    Dim ext As String = IO.Path.GetExtension(fullname).ToLower
                    If ext <> ".xml" And ext <> ".ics" And ext <> ".bin" Then
                        fullname = IO.Path.ChangeExtension(fullname, ".ics")
                    End If
                    TB_Filename.Text = fullname
                Case Else
                    ' Cancel is announced by speech and leaves the text box unchanged.
                    Call Pronto.Audio.SpeakerSystem.speak(Calendar.strings.Canceled, Nothing, False)
            End Select
            TB_Filename.Focus()
        End If
    End Sub
    Private Sub fillcontrols()
        Try
            ' Setting SelectedIndex can throw when the stored type is outside the list's range;
            ' the error is ignored.
            LB_Selection.SelectedIndex = sett.SelectionType
        Catch ex As Exception : End Try
        TB_Date1.Text = Pronto.DateTime.Date2Str(sett.Date1)
        TB_Date2.Text = Pronto.DateTime.Date2Str(sett.Date2)
        TB_Filename.Text = sett.Filename
    End Sub
    Private Function Readcontrols() As Integer
        'returns 0 (all ok) / 1 (invalid date 1) / 2 (invalid date 2) / 3 (invalid period)
        Dim Result As Integer = 0
        Dim d As Date
        Dim ok As Boolean

        ' With nothing selected, the previous SelectionType is kept.
        If Me.LB_Selection.SelectedIndex >= 0 Then sett.SelectionType = LB_Selection.SelectedIndex
        ' Dates are read only for the range types; other types leave the stored dates unchanged.
        If sett.SelectionType = 1 Or sett.SelectionType = 2 Then


            d = Pronto.DateTime.Str2Date(TB_Date1.Text, ok)
            If ok = True Then
                sett.Date1 = d
            Else
                ' Unparsable text leaves the stored date as it was; only the first error found is
                ' returned.
                Result = 1
            End If

            d = Pronto.DateTime.Str2Date(TB_Date2.Text, ok)
            If ok = True Then
                sett.Date2 = d
            Else
                If Result = 0 Then
                    Result = 2
                End If
            End If
            ' The check uses the stored dates, so after a failed parse it compares the older
            ' value; equal days fail too, as CompareTo gives 0 and the result becomes 3.
            If sett.Date2.CompareTo(sett.Date1) <= 0 Then
                If Result = 0 Then
                    Result = 3
                End If
            End If
        End If

        ' The file name is taken as typed, even when a date check fails.
        sett.Filename = TB_Filename.Text
        Return Result
    End Function
    Private Sub updateVisability()
        Dim Type As Integer = 0
        ' No selection counts as type 0, which disables both date boxes.
        If LB_Selection.SelectedIndex >= 0 Then Type = LB_Selection.SelectedIndex

        TB_Date1.Enabled = (Type = 1 Or Type = 2)
        TB_Date2.Enabled = (Type = 1 Or Type = 2)
    End Sub

End Class

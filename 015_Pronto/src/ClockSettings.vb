' Lets the user set date, time and time zone. Show fills the text boxes and the zone list, and
' while the form is active a 100 ms timer keeps the boxes current until the user edits them or
' moves within them. Picking a zone applies it at once through Clock.TimeZone. Cancel restores the
' zone saved at Show, while OK parses both boxes, sets the clock and notifies the application
' before hiding.
Imports Pronto.Controls
Imports ProntoLib
Imports System.Collections.Generic

Friend Class ClockSettings
    Inherits System.Windows.Forms.Form


#Region " DeclarationsM "

    ''' <summary>
    ''' Zone in effect when Show ran; Cancel restores it because list selection changes apply
    ''' immediately.
    ''' </summary>
    Private OldTimeZone As TimeZoneInformation
    Private WithEvents ClockTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Time of the last announcement for TB_Time; Date.MinValue means the next announcement keeps
    ''' its default text.
    ''' </summary>
    Private LastSpokenTime As Date = Date.MinValue
    Private DateTimePattern As DateTimeFormat

#End Region

#Region " New "

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu
        MyNew()
    End Sub

#End Region

#Region "FormReader"

    Public WithEvents FormReader As FormReader

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

#End Region

#Region " Methods "

    Friend Shadows Sub Show()
        MyBase.Show()
        Dim dt As Date = DateTime.GetLocalTime
        With TB_Date
            .Text = DateTime.Date2Str(dt)
            .SelectAll()
            ' An unmodified box with all its text selected is what ClockTimer_Tick treats as
            ' eligible for live refresh.
            .Modified = False
        End With
        With TB_Time
            .Text = DateTime.Time2HMStr(dt)
            .SelectAll()
            .Modified = False
        End With
        Dim TZCur As TimeZoneInformation = Clock.TimeZone
        OldTimeZone = TZCur
        LB_TimeZone.Items.Clear()
        Dim tz As TimeZoneInformation
        For Each tz In SortedTimezones()
            ' Zones with a positive DaylightBias are left out of the list.
            If tz.DaylightBias > 0 Then Continue For
            LB_TimeZone.Items.Add(tz)
            ' Matched by StandardName; if no listed zone matches, no item is selected.
            If TZCur.StandardName = tz.StandardName Then
                LB_TimeZone.SelectedIndex = LB_TimeZone.Items.Count - 1
            End If
        Next
        FormReader.SetInitialFocus(TB_Date)
    End Sub

    Private Function SortedTimezones() As TimeZoneCollection
        Dim tz As TimeZoneCollection = Clock.TimeZones
        tz.Sort(New MyComparer)
        Return tz
    End Function

    Private Class MyComparer
        Inherits Generic.Comparer(Of TimeZoneInformation)

        ''' <summary>
        ''' Orders by Bias descending, then by DisplayName. Example: x.Bias = -60 and y.Bias = 0
        ''' gives 0.CompareTo(-60) = 1, so the zone with bias 0 comes first.
        ''' </summary>
        Public Overrides Function Compare(ByVal x As TimeZoneInformation, ByVal y As TimeZoneInformation) As Int32
            Dim r As Integer = y.Bias.CompareTo(x.Bias)
            If r = 0 Then r = x.DisplayName.CompareTo(y.DisplayName)
            Return r
        End Function
    End Class

    Private Sub ClockSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ClockTimer.Interval = 100 'gut 10 mal pro sekunde, damit verpasst er keine minute.
        ' Runs only while the form is active; the Deactivate handler stops it.
        ClockTimer.Enabled = True
    End Sub

    Private Sub ClockSettings_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ClockTimer.Enabled = False
    End Sub

    Private Sub TB_Time_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Time.GotFocus
        LastSpokenTime = Date.MinValue 'damit die uhr angesagt wird.
    End Sub

    Private Sub BT_EditDateTimePattern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_DateTimePattern.Click
        If DateTimePattern Is Nothing Then DateTimePattern = New DateTimeFormat
        DateTimePattern.Show()
    End Sub

    Private Sub LB_TimeZone_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LB_TimeZone.SelectedValueChanged
        ' Applied immediately, before OK is pressed; BT_Cancel_Click reverts to OldTimeZone.
        Clock.TimeZone = LB_TimeZone.SelectedItem
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' 0 means set, 1 the time is unreadable, 2 the date is unreadable, and 3 an exception
        ' occurred while parsing or setting.
        Dim r As Integer = ReadDateTime()
        If r = 0 Then 'Uhrzeit eingelesen und gesetzt.
            Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
            ' The time zone notification is sent only when DateTime.SaveTimeZone returns True; the
            ' clock notification is sent on every successful read.
            If DateTime.SaveTimeZone Then
                Pronto.AppManager.Notify_TimezoneChanged()
            End If
            Pronto.AppManager.Notify_ClockChanged()
            Audio.BusyBeep_Stop(False)
            Me.Hide()
        Else
            If r = 1 Then
                TB_Time.Focus()
            Else
                TB_Date.Focus()
            End If
            Pronto.StandardDialogs.MsgBox.ShowMessage(Strings.DateTime.Msg_CouldntSetDateTime, Pronto.StandardDialogs.MsgBox.enMessageType.warning)
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Clock.TimeZone = OldTimeZone
        Me.Hide()
    End Sub

    Private Sub ClockTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClockTimer.Tick
        ' Static keeps the last written value across ticks, so the boxes are rewritten only when
        ' the local time value changes.
        Static LastSetDateTime As Date
        Dim dt As Date = DateTime.GetLocalTime
        If dt <> LastSetDateTime Then
            LastSetDateTime = dt
            With TB_Date
                ' Refreshes only an untouched box whose whole text is selected. Typing sets
                ' Modified, and moving the caret breaks the full selection; either one freezes the
                ' box.
                If Not .Modified And .SelectionStart = 0 And .SelectionLength >= .Text.Length Then
                    .Text = DateTime.Date2Str(dt)
                    .SelectAll()
                End If
            End With
            With TB_Time
                If Not .Modified And .SelectionStart = 0 And .SelectionLength >= .Text.Length Then
                    ' The tick writes seconds with Time2HMSStr, while Show uses hours and minutes
                    ' only.
                    .Text = DateTime.Time2HMSStr(dt)
                    .SelectAll()
                End If
            End With
        End If
    End Sub

    Private Function ReadDateTime() As Integer
        'Try to set the date/time
        Dim convertsuccessful As Boolean = True
        Try
            Dim Tim, Dat As Date
            Tim = DateTime.Str2Time(TB_Time.Text, convertsuccessful)
            If Not convertsuccessful Then Return 1
            Dat = DateTime.Str2Date(TB_Date.Text, convertsuccessful)
            If Not convertsuccessful Then Return 2
            ' Combines the parsed date and time by adding the time's hour, minute and second to
            ' Dat; for example, 14:05:30 adds 14 h, 5 min and 30 s.
            Dat = Dat.AddHours(Tim.Hour).AddMinutes(Tim.Minute).AddSeconds(Tim.Second)
            Clock.LocalTime = Dat
        Catch ex As Exception
            Return 3
        End Try
        ' On success both boxes return to the unmodified, fully selected state, so the timer
        ' resumes live refresh.
        TB_Date.Modified = False
        TB_Date.SelectAll()
        TB_Time.Modified = False
        TB_Time.SelectAll()
        Return 0
    End Function

    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        ' Only announcements for an unmodified time box are adjusted; edited text is spoken as
        ' usual.
        If C.C Is TB_Time Then
            If Not TB_Time.Modified Then
                Dim dt As Date = DateTime.GetLocalTime
                ' The first announcement after focus keeps the default speech, because GotFocus
                ' resets LastSpokenTime. Later ones are replaced with the current hours and
                ' minutes, without label, only when the minute has changed since the last
                ' announcement.
                If LastSpokenTime = Date.MinValue Then
                ElseIf LastSpokenTime.Minute <> dt.Minute Then
                    label = ""
                    content = DateTime.Time2HMStr(dt)
                End If
                ' Recorded on every unmodified announcement, so the minute check always compares
                ' against the previous one.
                LastSpokenTime = dt
            End If
        End If
    End Sub

#End Region

End Class

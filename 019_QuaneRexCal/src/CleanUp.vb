' Lets the user delete appointments and series older than a chosen day. CleanUp_Settings holds
' that cutoff and a filter flag, and is loaded from and saved to Calendar.xml user data. OK
' validates the date, saves the settings, collects matching items into two lists and asks for
' confirmation. The message-box callback then deletes both lists and raises done with the counts.
Imports Pronto

Public Class CleanUp_Settings
    ''' <summary>
    ''' Kept as three integers; OlderThan combines them into a Date, which needs a day that exists
    ''' in that month and year.
    ''' </summary>
    Public OlderThan_Year As Integer
    Public OlderThan_Month As Integer
    Public OlderThan_Day As Integer
    Public UseFilter As Boolean = True

    Public Property OlderThan() As Date
        Get
            Return New Date(OlderThan_Year, OlderThan_Month, OlderThan_Day)
        End Get
        Set(ByVal newval As Date)
            OlderThan_Year = newval.Year
            OlderThan_Month = newval.Month
            OlderThan_Day = newval.Day
        End Set
    End Property


    Public Sub New()
        Dim d1 As Date
        With Pronto.DateTime.GetLocalTime()
            ' The default cutoff is 20 days before today's local date, with the time part dropped.
            d1 = .Date.AddDays(-20)
            OlderThan_Year = d1.Year
            OlderThan_Month = d1.Month
            OlderThan_Day = d1.Day
        End With
    End Sub

End Class
Public Class CleanUp


#Region "events"
    Public Event done(ByVal result As DialogResult, ByVal AppCnt As Integer, ByVal SerCnt As Integer)
#End Region


#Region "Windows Form Designer generated code "

    Public Sub New()

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub

#End Region

    Private sett As CleanUp_Settings
    Private WithEvents FormReader As Pronto.FormReader


#Region "new"
    Private Sub MyNew()
        sett = New CleanUp_Settings
        Pronto.FormReader.ReadUserData(sett, "Calendar.xml", "")

        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

#End Region

    Public Overloads Sub Show()

        fillcontrols()

        TB_Date.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Both lists are filled in Bt_OK_Click and used later in MsgBoxDone, because the confirmation
    ''' answer arrives through a callback.
    ''' </summary>
    Private AppsToBeDeleted As List(Of Cal.App)
    Private RAppsToBeDeleted As List(Of Cal.App)
    Private AppCnt As Integer
    Private SerCnt As Integer

    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim olderthan As Date
        Dim msg As String
        ' Remembers the global filter state. If the user unticks the filter option, ShowAll is
        ' forced on so the searches see every item, and the old value is restored right after
        ' them.
        Dim UseCurrentFilterSetting As Boolean = Cal.MyFilter.ShowAll

        ' A nonzero result means the date did not parse; the controls are then refilled from the
        ' last valid settings.
        If readcontrols() Then
            fillcontrols()
            TB_Date.Focus()
            StandardDialogs.MsgBox.Show(Calendar.strings.err_InvalidDate, _
                StandardDialogs.MsgBox.enButtons.OK, _
                StandardDialogs.MsgBox.enDefaultBt.BtOK, _
                Nothing)
            Exit Sub
        End If

        ' Settings are saved before confirmation, so they stay saved even if the user answers No.
        Pronto.FormReader.WriteUserData(sett, "Calendar.xml", "")
        If Not sett.UseFilter Then
            Cal.MyFilter.ShowAll = True
        End If

        olderthan = sett.OlderThan


        Pronto.Audio.BusyBeep_Start(System.Threading.ThreadPriority.Highest, "Progress.wav", False)

        AppsToBeDeleted = Cal.GetOldApps(olderthan, Cal.MyFilter)
        RAppsToBeDeleted = Cal.GetOldRApps(olderthan, Cal.MyFilter)

        Pronto.Audio.BusyBeep_Stop(False)

        Cal.MyFilter.ShowAll = UseCurrentFilterSetting

        msg = Calendar.strings.Msg_Delete_APP_AppointmentsAnd_SER_SeriesOlderThan_DATE_
        msg = msg.Replace("_APP_", AppsToBeDeleted.Count.ToString)
        msg = msg.Replace("_SER_", RAppsToBeDeleted.Count.ToString)
        msg = msg.Replace("_DATE_", Pronto.DateTime.Date2Str(sett.OlderThan))

        ' No is the default answer; deletion happens only in MsgBoxDone.
        StandardDialogs.MsgBox.Show(msg, _
            StandardDialogs.MsgBox.enButtons.YesNo, _
            StandardDialogs.MsgBox.enDefaultBt.BtNo, _
            AddressOf MsgBoxDone)
    End Sub
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        ' Cancel only hides the form and raises no done event.
        Me.Hide()
    End Sub

    Private Sub MsgBoxDone(ByVal result As DialogResult)
        Select Case result
            Case DialogResult.Yes
                ' The reported counts come from DeleteApps' return values, not from the list sizes
                ' shown in the prompt.
                AppCnt = Cal.DeleteApps(AppsToBeDeleted)
                SerCnt = Cal.DeleteApps(RAppsToBeDeleted)
                Cal.JumpAfterDelete()
                RaiseEvent done(DialogResult.OK, AppCnt, SerCnt)
                Me.Hide()
            Case Else
                RaiseEvent done(DialogResult.Cancel, 0, 0)
                Me.Hide()
        End Select
    End Sub

    Private Sub fillcontrols()
        TB_Date.Text = Pronto.DateTime.Date2Str(sett.OlderThan)
        CB_UseFilter.Checked = sett.UseFilter
    End Sub
    ''' <summary>
    ''' Returns 1 when the text does not parse; on success it reaches End Function and returns the
    ''' Integer default 0. UseFilter is stored even when the date is rejected.
    ''' </summary>
    Private Function readcontrols() As Integer
        sett.UseFilter = CB_UseFilter.Checked

        Dim d1 As Date
        Dim OK As Boolean
        d1 = Pronto.DateTime.Str2Date(TB_Date.Text, OK)
        If Not OK Then Return 1
        sett.OlderThan = d1

    End Function
End Class

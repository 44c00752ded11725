' Imports calendar appointments and time zones from a file into the shared Apps and MyTimezones
' collections. Show loads the saved settings into the controls. OK saves them, parses the file
' into staging lists and asks a Yes/No/Cancel question whose text gives the counts to delete and
' import. The answer comes back later in MsgBoxDone, which merges or discards the staged
' appointments, raises done and hides the form. The staging lists are fields so they survive from
' the OK click until that callback.
Imports Pronto.StandardDialogs.MsgBox
Imports Pronto.StandardDialogs
Imports Pronto.Audio.clsSpeaker
Imports Pronto.Audio
Imports Cal
Imports System.IO
Public Class Import

    ''' <summary>
    ''' Holds the user's import choices. The initial values are set before MyNew lets ReadUserData
    ''' fill the instance from the user data of "Calendar.xml".
    ''' </summary>
    Private Class Import_Settings
        Public ClearActualAppointmentsBefore As Boolean = False
        Public Filename As String = "\Flashdisk\CALENDAR\ProntoCalendar.ics"
    End Class

#Region "properties and variables"
    Private WithEvents FormReader As Pronto.FormReader
    Private sett As Import_Settings
    ''' <summary>
    ''' AppCnt and SerCnt are the imported single appointments and series. Both are zero when the
    ''' import is abandoned.
    ''' </summary>
    Public Event done(ByVal result As DialogResult, ByVal AppCnt As Integer, ByVal SerCnt As Integer)
    Private WithEvents OpenFile As OpenFileDlg
    Private ImportedTimeZones As New List(Of myTimeZone)
    Private ImportedApps As List(Of App)
    Private ImportedRApps As List(Of App)
    ''' <summary>
    ''' The counts are copied in DoImport before the staging lists are cleared, so done can still
    ''' report them.
    ''' </summary>
    Private ImportedAppsCnt As Integer
    Private ImportedRappsCnt As Integer

#End Region

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        ' The settings must be loaded here because Show calls fillcontrols, which copies them into
        ' the controls.
        sett = New Import_Settings
        Pronto.FormReader.ReadUserData(sett, "Calendar.xml", "")
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml")
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With

        OpenFile = New OpenFileDlg
        ImportedApps = New List(Of App)
        ImportedRApps = New List(Of App)
    End Sub

#Region "entry"
    Public Overloads Sub Show()
        fillcontrols()
        CB_Delete.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub
#End Region

#Region "handlers"
    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim txt As String

        readcontrols()
        ' The choices are saved before parsing, so they persist even if the file turns out to be
        ' unreadable.
        Pronto.FormReader.WriteUserData(sett, "Calendar.xml")

        Pronto.Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, , False)
        Dim ErrCode As Integer = ImportExport.ReadFromFile(sett.Filename, ImportedTimeZones, ImportedApps, ImportedRApps)
        ' Code 0 continues to the question. Codes 1 to 3 stop the busy beep, show the matching
        ' error and return with focus on the path box so it can be corrected. Any other code also
        ' continues.
        Select Case ErrCode
            Case 0
            Case 1
                TB_File.Focus()
                Pronto.Audio.BusyBeep_Stop(False)
                MsgBox.Show(Calendar.strings.err_FileNotFound, MsgBox.enButtons.OK)
                Exit Sub
            Case 2
                TB_File.Focus()
                Pronto.Audio.BusyBeep_Stop(False)
                MsgBox.Show(Calendar.strings.err_XMLError, MsgBox.enButtons.OK)
                Exit Sub
            Case 3
                TB_File.Focus()
                Pronto.Audio.BusyBeep_Stop(False)
                MsgBox.Show(Calendar.strings.err_SyntaxError, MsgBox.enButtons.OK)
                Exit Sub
        End Select

        ' Existing appointments are counted only to fill the delete placeholders. For example, 3
        ' single appointments and 1 recurring one give _DAPP_ 3 and _DSER_ 1. With nothing stored,
        ' the plain import message is used.
        If sett.ClearActualAppointmentsBefore Then
            Dim AppCnt As Integer = 0
            Dim SerCnt As Integer = 0
            For Each App As App In Apps
                If App.IsRecurring Then SerCnt += 1 _
                Else AppCnt += 1
            Next
            If SerCnt + AppCnt > 0 Then
                txt = Calendar.strings.Msg_Delete_DAPP_AppsAnd_DSER_SerAndImport_IAPP_AppsAnd_ISER_Ser
                txt = txt.Replace("_DAPP_", AppCnt.ToString) _
                          .Replace("_DSER_", SerCnt.ToString)
            Else
                txt = Calendar.strings.Msg_Import_IAPP_AppsAnd_ISER_Ser
            End If
        Else
            txt = Calendar.strings.Msg_Import_IAPP_AppsAnd_ISER_Ser
        End If
        ' The imported counts fill whichever template was chosen above.
        txt = txt.Replace("_IAPP_", ImportedApps.Count.ToString) _
                 .Replace("_ISER_", ImportedRApps.Count.ToString)

        Pronto.Audio.BusyBeep_Stop(False)
        ' The second button is the default. Only a Yes result imports; any other result discards
        ' the parsed lists.
        MsgBox.Show(txt, MsgBox.enButtons.YesNoCancel, MsgBox.enDefaultBt.BtNo, AddressOf MsgBoxDone)
    End Sub

    Private Sub BT_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Browse.Click
        ' Browsing starts in the folder of the path currently typed in the box.
        OpenFile.Directory = Path.GetDirectoryName(TB_File.Text)
        OpenFile.FileFilter.FileSearchPattern = "*.xml,*.ics,*.bin"
        OpenFile.Show()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(System.Windows.Forms.DialogResult.Cancel, 0, 0)
        Hide()
    End Sub

    Private Sub MsgBoxDone(ByVal result As DialogResult)
        Select Case result
            Case DialogResult.Yes
                DoImport(Nothing)
                ' DoImport has already set the counts by the time this event is raised.
                RaiseEvent done(System.Windows.Forms.DialogResult.OK, ImportedAppsCnt, ImportedRappsCnt)
            Case Else
                ImportedApps.Clear()
                ImportedRApps.Clear()
                RaiseEvent done(System.Windows.Forms.DialogResult.Cancel, 0, 0)
        End Select
        Hide()

    End Sub

    Private Sub DoImport(ByVal cookie As Object)
        ' With the delete option set, time zones, appointments and the shown occurrence are
        ' cleared first, so the import replaces the data instead of adding to it.
        If sett.ClearActualAppointmentsBefore Then
            MyTimezones.Clear()
            Apps.Clear()
            C_ShownOcc = Nothing
        End If
        Apps.AddRange(ImportedApps)
        Apps.AddRange(ImportedRApps)
        MyTimezones.AddRange(ImportedTimeZones)
        ' This is called only after the imported time zones have been added.
        DeviceTimeZone(True)
        ImportedAppsCnt = ImportedApps.Count
        ImportedRappsCnt = ImportedRApps.Count

        ImportedApps.Clear()
        ImportedRApps.Clear()
    End Sub

    Private Sub OpenFile_done(ByVal result As OpenFileDlg.enButton, ByVal fullname As String) Handles OpenFile.done
        Select Case result
            Case OpenFileDlg.enButton.BtOpen
                TB_File.Text = fullname
            Case Else
                ' Cancelling the browse keeps the old path and only announces the cancel aloud.
                SpeakerSystem.speak(Calendar.strings.Canceled)
        End Select
        TB_File.Focus()
    End Sub
#End Region

    Private Sub fillcontrols()
        CB_Delete.Checked = sett.ClearActualAppointmentsBefore
        TB_File.Text = sett.Filename
    End Sub

    ''' <summary>
    ''' Copies the controls back into sett. The result is always 0.
    ''' </summary>
    Private Function readcontrols() As Integer
        sett.ClearActualAppointmentsBefore = CB_Delete.Checked
        sett.Filename = TB_File.Text

        Return 0
    End Function

End Class

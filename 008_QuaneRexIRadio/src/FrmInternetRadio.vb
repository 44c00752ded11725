' Main window of an internet radio player. It registers itself in an app manager's menu, localizes
' its controls and strings from an XML resource, and hands every player command to a
' stations-manager form that owns the station list and playback. Seek, preset and URL handlers
' first pick a station in the manager, then call PlayCurrentStation and show the text it returns
' in tbInfo. Suspend requests stop playback, and losing focus pauses it unless the shared
' preferences allow background play. Manager events reset the auto power-off counter and refresh
' the info text when that window closes.
Imports Pronto

Public Class FrmInternetRadio

    Private WithEvents fr As FormReader
    Private WithEvents mng As AppManager
    ''' <summary>
    ''' Shared so other code can reach it through the class name; it is only assigned in the
    ''' constructor, so nothing may read it before the first instance exists.
    ''' </summary>
    Friend Shared localizationStrings As LocalizationStrings
    Private WithEvents formManageRadioStations As New FrmRadioStationsManager
    Private WithEvents formLoadURL As New FrmLoadURL
    Private formPreferences As New FrmPreferences

    Public Sub New()
        InitializeComponent()
        ' The manager and reader are built after InitializeComponent because both take this form
        ' and its controls.
        mng = New AppManager(Me)
        fr = New FormReader(Me, False)
        mng.AddMenuItem(Me.Text, AppManager.MenuSection.main, 1000)

        ' The strings object must exist before LocalizeStrings fills it from the same XML file
        ' used for the controls.
        localizationStrings = New LocalizationStrings
        fr.LocalizeControls("IRadio.xml", Nothing)
        fr.LocalizeStrings(localizationStrings, "IRadio.xml", "")

    End Sub

    Private Sub fr_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl) Handles fr.ON_SpeechOut
        ' For the info box only the content is spoken, with no label before it.
        If C.C Is tbInfo Then label = ""
    End Sub

    Private Sub mng_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles mng.On_MenuItemClick
        ' The busy sound plays only while the connectivity check runs and is stopped before any
        ' message appears; when offline, the form is not shown.
        Pronto.Audio.BusyBeep_Start(Threading.ThreadPriority.Normal, "Progress.wav", False)
        Dim connected As Boolean = Util.IsConnectedToInternet
        Pronto.Audio.BusyBeep_Stop(False)
        If Not connected Then
            Dim msg = localizationStrings.msg_InternetConnectionIsNotAvailable
            Pronto.StandardDialogs.MsgBox.ShowMessage(msg, msg, StandardDialogs.MsgBox.enMessageType.Error)
            Return
        End If
        If Not Me.Visible Then Me.Show()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' deny is never set here, so suspend goes ahead; playback is only stopped first.
    ''' </summary>
    Private Sub mng_On_RequestSuspend(ByRef deny As Boolean) Handles mng.On_RequestSuspend
        formManageRadioStations.PlayerStop()
    End Sub

    Private Sub miScanForRadioStations_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miScanForRadioStations.Click
        formManageRadioStations.Show()
    End Sub

    Private Sub miTogglePlayPauseResume_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTogglePlayPauseResume.Click
        formManageRadioStations.PlayerTogglePlayPauseResume()
    End Sub

    Private Sub miStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miStop.Click
        formManageRadioStations.PlayerStop()
    End Sub

    Private Sub miSeekUP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSeekUP.Click
        ' A False result means there is nowhere to move, so the displayed text is kept and an
        ' error beep plays.
        If formManageRadioStations.MoveToNextStation Then
            tbInfo.Text = formManageRadioStations.PlayCurrentStation
        Else
            Pronto.Audio.beep(Pronto.Audio.enBeep.err, False)
        End If
    End Sub
    Private Sub miSeekDN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSeekDN.Click
        If formManageRadioStations.MoveToPreviousStation Then
            tbInfo.Text = formManageRadioStations.PlayCurrentStation
        Else
            Pronto.Audio.beep(Pronto.Audio.enBeep.err, False)
        End If
    End Sub

    Private Sub tbInfo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbInfo.LostFocus
        ' playInBackground is read from the manager's shared preferences, so leaving the info box
        ' pauses playback only when that option is off.
        If Not FrmRadioStationsManager.preferences.playInBackground Then
            formManageRadioStations.PlayerPause()
        End If
    End Sub

    Private Sub FrmInternetRadio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tbInfo.Text = localizationStrings.msg_PressStartMessage
    End Sub

    Private Sub formManageRadioStations_OnResetSuspendTime() Handles formManageRadioStations.OnResetSuspendTime
        mng.AutoPowerOff_ResetCounter()
    End Sub

    ''' <summary>
    ''' When the manager window closes, its current station is played and its text replaces the info
    ''' box.
    ''' </summary>
    Private Sub formManageRadioStations_StationsManagerClosed() Handles formManageRadioStations.StationsManagerClosed
        tbInfo.Text = formManageRadioStations.PlayCurrentStation
    End Sub

    Private Sub miLoadURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miLoadURL.Click
        formLoadURL.txtStationName.Focus()
        formLoadURL.Show()
    End Sub

    Private Sub miAutomaticPreset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAutomaticPreset.Click
        formManageRadioStations.AutomaticPreset()
    End Sub

    ''' <summary>
    ''' Maps the clicked quick-store item to 1 to 10 and passes a zero-based slot, e.g. miQSS03
    ''' gives n = 3 and stores into slot 2.
    ''' </summary>
    Private Sub presetStationsStore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miQSS01.Click, miQSS02.Click, miQSS03.Click, miQSS04.Click, miQSS05.Click _
    , miQSS06.Click, miQSS07.Click, miQSS08.Click, miQSS09.Click, miQSS10.Click
        Dim mi = TryCast(sender, MenuItem)
        If mi Is Nothing Then Return
        Dim n As Integer = 0
        If mi Is miQSS01 Then
            n = 1
        ElseIf mi Is miQSS02 Then
            n = 2
        ElseIf mi Is miQSS03 Then
            n = 3
        ElseIf mi Is miQSS04 Then
            n = 4
        ElseIf mi Is miQSS05 Then
            n = 5
        ElseIf mi Is miQSS06 Then
            n = 6
        ElseIf mi Is miQSS07 Then
            n = 7
        ElseIf mi Is miQSS08 Then
            n = 8
        ElseIf mi Is miQSS09 Then
            n = 9
        ElseIf mi Is miQSS10 Then
            n = 10
        End If
        formManageRadioStations.QuickStoreCurrentStation(n - 1)
    End Sub

    ''' <summary>
    ''' Same mapping as the quick-store handler, but here the slot becomes the current preset index.
    ''' </summary>
    Private Sub presetStation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPRS01.Click, miPRS02.Click, miPRS03.Click, miPRS04.Click, miPRS05.Click _
    , miPRS06.Click, miPRS07.Click, miPRS08.Click, miPRS09.Click, miPRS10.Click
        Dim mi = TryCast(sender, MenuItem)
        If mi Is Nothing Then Return
        Dim n As Integer = 0
        If mi Is miPRS01 Then
            n = 1
        ElseIf mi Is miPRS02 Then
            n = 2
        ElseIf mi Is miPRS03 Then
            n = 3
        ElseIf mi Is miPRS04 Then
            n = 4
        ElseIf mi Is miPRS05 Then
            n = 5
        ElseIf mi Is miPRS06 Then
            n = 6
        ElseIf mi Is miPRS07 Then
            n = 7
        ElseIf mi Is miPRS08 Then
            n = 8
        ElseIf mi Is miPRS09 Then
            n = 9
        ElseIf mi Is miPRS10 Then
            n = 10
        End If

        ' The index is set and presetMode is turned on before PlayCurrentStation, so playback
        ' follows the preset list.
        FrmRadioStationsManager.preferences.presetStations.currentStationIndex = n - 1
        formManageRadioStations.presetMode = True
        tbInfo.Text = formManageRadioStations.PlayCurrentStation

    End Sub

    Private Sub miPreferences_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPreferences.Click
        formPreferences.Show()
    End Sub

    Private Sub miPreviousStoredRadioStation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPreviousStoredRadioStation.Click
        ' presetMode is switched on even when the move fails, leaving the manager in preset mode.
        formManageRadioStations.presetMode = True
        If FrmRadioStationsManager.preferences.presetStations.MoveToPreviousPresetStation Then
            tbInfo.Text = formManageRadioStations.PlayCurrentStation
        Else
            Pronto.Audio.beep(Pronto.Audio.enBeep.err, False)
        End If

    End Sub

    Private Sub miNextStoredRadioStation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNextStoredRadioStation.Click
        formManageRadioStations.presetMode = True
        If FrmRadioStationsManager.preferences.presetStations.MoveToNextPresetStation Then
            tbInfo.Text = formManageRadioStations.PlayCurrentStation
        Else
            Pronto.Audio.beep(Pronto.Audio.enBeep.err, False)
        End If

    End Sub

    Private Sub formLoadURL_NewStationAdded(ByVal sta As Station) Handles formLoadURL.NewStationAdded

        ' Duplicates are found by URL, ignoring case and surrounding spaces; the message shows a
        ' one-based position, e.g. the item at index 4 is reported as 5.
        For Each s As Station In formManageRadioStations.lstRadioStations.Items
            If s.url.ToLower.Trim = sta.url.ToLower.Trim Then
                Dim msg = System.String.Format(localizationStrings.msg_ThisStationIsAlreadyPresentInTheList, formManageRadioStations.lstRadioStations.Items.IndexOf(s) + 1)
                Pronto.StandardDialogs.MsgBox.Show(msg, msg, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
                Return
            End If
        Next

        ' A new station goes to the top and is selected, and presetMode is cleared so the selected
        ' list entry, not a preset, is what plays.
        formManageRadioStations.lstRadioStations.Items.Insert(0, sta)
        formManageRadioStations.lstRadioStations.SelectedIndex = 0
        formManageRadioStations.presetMode = False
        tbInfo.Text = formManageRadioStations.PlayCurrentStation
    End Sub

End Class

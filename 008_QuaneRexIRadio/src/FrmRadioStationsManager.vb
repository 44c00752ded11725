' Lets the user search an online radio directory for stations by name, genre and bitrate, page
' through the results, play them, and store them as presets. Genre and station requests use
' Begin/End asynchronous calls. Their callbacks hand the results back to the UI thread with
' BeginInvoke, and a shared busy flag keeps a second request from starting while one is running.
' StartIndex holds the paging offset; changing any filter resets it to zero, so the next fetch
' replaces the list instead of appending to it. Playback is deferred: PlayCurrentStation stops the
' player and arms tStartPlay, whose tick plays either the selected list station or the current
' preset, depending on presetMode. Player state events update PlayerStatus and switch
' tmr_NoSuspend, which raises OnResetSuspendTime while audio is playing.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports OpenNETCF.Threading
Imports System.Xml
Imports Pronto
Imports Pronto.Controls
Imports Pronto.StandardDialogs
Imports Microsoft.Win32

Public Class FrmRadioStationsManager

    ''' <summary>
    ''' Shared, so every instance reads the same preferences, loaded when the class is first used;
    ''' preset changes are written back through SaveToFile.
    ''' </summary>
    Friend Shared preferences As Preferences = preferences.FromFile()
    Friend Shared radioDirectory As New RadioDirectory.RadioService
    Private infoBox As New FrmInfoBox

    ''' <summary>
    ''' Offset of the next page to request from the directory; zero means the next fetch starts over
    ''' and clears the station list.
    ''' </summary>
    Private startIdx As Integer = 0
    Dim crtGenre As String = ""
    Dim crtBitrate As Integer = 0
    ''' <summary>
    ''' Chooses the playback source: True plays the current preset, False plays the selected list
    ''' item. Both MoveTo functions clear it.
    ''' </summary>
    Friend presetMode As Boolean = False

    Public Event OnResetSuspendTime()

#Region "Player"

    Public WithEvents player As New Player()
    Dim genresList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Set just before a Begin call and cleared in the UI-thread completion handler or on a failed
    ''' start. Genre and station fetches share it, so one blocks the other.
    ''' </summary>
    Private busy As Boolean = False

    Public Enum enPlayerStatus
        free = 0
        playing
        paused
    End Enum
    ''' <summary>
    ''' Changed only by the player event handlers, never by the PlayerPlay, PlayerPause or
    ''' PlayerResume calls themselves.
    ''' </summary>
    Dim playerStat As enPlayerStatus = enPlayerStatus.free
    Public Property PlayerStatus() As enPlayerStatus
        Get
            Return playerStat
        End Get
        Set(ByVal value As enPlayerStatus)
            playerStat = value
        End Set
    End Property
    ''' <summary>
    ''' Does not update PlayerStatus directly; the status follows once the player raises
    ''' onStatusChanges.
    ''' </summary>
    Public Sub PlayerPlay(ByVal url As String)
        If String.IsNullOrEmpty(url) Then Exit Sub
        player.Filename = url
        player.Play()
    End Sub
    Public Sub PlayerStop()
        ' Disarms any pending deferred start before the free check, so a queued play is cancelled
        ' even when nothing is playing yet.
        tStartPlay.Enabled = False
        If PlayerStatus = enPlayerStatus.free Then Exit Sub
        player.Stop()
    End Sub
    Public Sub PlayerPause()
        If PlayerStatus <> enPlayerStatus.playing Then Exit Sub
        player.Pause()
    End Sub
    Public Sub PlayerResume()
        If PlayerStatus <> enPlayerStatus.paused Then Exit Sub
        player.Resume()
    End Sub
    ''' <summary>
    ''' From free this starts a deferred play through PlayCurrentStation; from playing it pauses;
    ''' from paused it resumes.
    ''' </summary>
    Public Sub PlayerTogglePlayPauseResume()
        If PlayerStatus = enPlayerStatus.free Then
            PlayCurrentStation()
        ElseIf PlayerStatus = enPlayerStatus.playing Then
            PlayerPause()
        ElseIf PlayerStatus = enPlayerStatus.paused Then
            PlayerResume()
        End If
    End Sub

#End Region

#Region "Constructor"

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        fr = New FormReader(Me, False)
        fr.LocalizeControls("IRadio.xml", Nothing)
        fr.SetDefaultButton(Me.btnFetchRadioStations)
        fr.SetCancelButton(Me.btnClose)
        fr.SetInitialFocus(Me.txtFilterByName)

    End Sub

#End Region

    Public Property StartIndex() As Integer
        Get
            Return startIdx
        End Get
        Set(ByVal value As Integer)
            startIdx = value
        End Set
    End Property
    ''' <summary>
    ''' Resets paging only on a real change. For example, going from 128 to 64 sets StartIndex to 0,
    ''' while reselecting 128 keeps the current page position.
    ''' </summary>
    Public Property CurrentBitrate() As Integer
        Get
            Return crtBitrate
        End Get
        Set(ByVal value As Integer)
            If crtBitrate <> value Then
                StartIndex = 0
            End If
            crtBitrate = value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as CurrentBitrate: a different genre restarts paging from the first result.
    ''' </summary>
    Public Property CurrentGenre() As String
        Get
            Return crtGenre
        End Get
        Set(ByVal value As String)
            If crtGenre <> value Then
                StartIndex = 0
            End If
            crtGenre = value
        End Set
    End Property
    Public ReadOnly Property CurrentStationInfo() As String
        Get
            If lstRadioStations.Items.Count > 0 AndAlso _
                lstRadioStations.SelectedIndex > -1 AndAlso _
                TypeOf lstRadioStations.SelectedItem Is Station Then
                ' Position is 1-based. The third of 20 items gives "3/20 " followed by the station
                ' text.
                Return String.Format("{0}/{1} {2}", lstRadioStations.SelectedIndex + 1, lstRadioStations.Items.Count, TryCast(lstRadioStations.SelectedItem, Station).ToString)
            Else
                Return FrmInternetRadio.localizationStrings.msg_RadioStationNotAvailable
            End If
        End Get
    End Property
    Public ReadOnly Property CurrentPresetStationInfo() As String
        Get
            Dim prf As PresetStations
            prf = preferences.presetStations
            If prf.CurrentStation IsNot Nothing Then
                ' currentStationIndex is zero-based, so one is added for display.
                Return String.Format(FrmInternetRadio.localizationStrings.msg_PresetStationsInfoString, prf.currentStationIndex + 1, prf.CurrentStation.ToString)
            Else
                Return FrmInternetRadio.localizationStrings.msg_RadioStationNotAvailable
            End If
        End Get
    End Property
    Public Event StationsManagerClosed()

#Region "Show"

    Public Overloads Sub Show()
        presetMode = False
        PlayerStop()
        ' Focuses the name filter for a fresh search, or the fetch button when there are more
        ' pages to load.
        If StartIndex = 0 Then
            txtFilterByName.Focus()
        Else
            btnFetchRadioStations.Focus()
        End If
        MyBase.Show()
        Me.BringToFront()
        ' Genres are requested again on every Show; the bitrate list is filled only once.
        LoadGenres()
        LoadBitratesList()
    End Sub

#End Region

#Region "AutoPreset & QuickStore"

    ''' <summary>
    ''' Copies the first stations of the list, at most ten, into preset slots 0 to 9 in order. Here
    ''' ok becoming True signals a failure. After the loop, idx is the number of slots attempted:
    ''' with 4 stations the loop ends with idx 4, with 25 stations it exits at idx 10, and a failed
    ''' store at slot k leaves idx at k.
    ''' </summary>
    Public Sub AutomaticPreset()
        Dim msg As String = ""
        If lstRadioStations.Items.Count = 0 Then
            msg = FrmInternetRadio.localizationStrings.msg_NoRadioStationsAvailable
            MsgBox.ShowMessage(msg, msg, MsgBox.enMessageType.[error])
            Exit Sub
        End If
        Dim ok As Boolean = False
        Dim idx As Integer
        For idx = 0 To lstRadioStations.Items.Count - 1
            If idx > 9 Then Exit For
            If Not preferences.presetStations.StoreStation(TryCast(lstRadioStations.Items(idx), Station), idx) Then
                ok = True
                Exit For
            End If
        Next
        ' Skipped when the very first store failed, leaving idx at 0.
        If idx > 0 Then
            If Not preferences.SaveToFile() Then
                ok = True
            End If
        End If
        If ok = True Then
            msg = FrmInternetRadio.localizationStrings.msg_UnableToSaveRadioStations
            MsgBox.ShowMessage(msg, msg, MsgBox.enMessageType.[error])
        Else
            msg = String.Format(FrmInternetRadio.localizationStrings.msg_NStationsWerePreset, idx)
            MsgBox.ShowMessage(msg, msg, MsgBox.enMessageType.hint)
        End If
    End Sub
    ''' <summary>
    ''' qsNbr is passed straight through as the preset slot index. The guard returns early only when
    ''' the list is empty and nothing is selected.
    ''' </summary>
    Public Sub QuickStoreCurrentStation(ByVal qsNbr As Integer)
        If lstRadioStations.Items.Count = 0 AndAlso lstRadioStations.SelectedIndex = -1 Then
            MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_RadioStationNotAvailable, FrmInternetRadio.localizationStrings.msg_RadioStationNotAvailable, MsgBox.enMessageType.[error])
            Exit Sub
        End If
        If Not preferences.presetStations.StoreStation(TryCast(lstRadioStations.SelectedItem, Station), qsNbr) Then
            MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_UnableToSaveRadioStations, FrmInternetRadio.localizationStrings.msg_UnableToSaveRadioStations, MsgBox.enMessageType.[error])
        Else
            ' A successful store is persisted at once and confirmed with a beep instead of a
            ' dialog.
            preferences.SaveToFile()
            Audio.beep(Audio.enBeep.ok, False)
        End If
    End Sub

#End Region

#Region "Load Data"

    Private Sub LoadGenres()
        ' The wait box is shown before the busy check. If a request is already running, the box
        ' stays up until that request's completion handler hides it.
        infoBox.Show(FrmInternetRadio.localizationStrings.msg_PleaseWait)
        If busy = False Then
            Try
                busy = True
                radioDirectory.BeginGetGenres(AddressOf OnGetGenres, Nothing)
            Catch ex As Exception
                busy = False
                infoBox.Hide()
                MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_UnableToFetchGenresList, FrmInternetRadio.localizationStrings.msg_UnableToFetchGenresList, MsgBox.enMessageType.[error])
            End Try
        End If
    End Sub
    Private Delegate Sub LoadGenresListDelegate(ByVal genres() As String)
    ''' <summary>
    ''' Runs on a worker thread. Any exception from EndGetGenres is swallowed and leaves genres as
    ''' Nothing, which LoadGenresList reports as "no genre available". BeginInvoke moves the work to
    ''' the UI thread, because the controls may only be touched there.
    ''' </summary>
    Private Sub OnGetGenres(ByVal ar As IAsyncResult)
        Dim genres() As String = Nothing
        Try
            genres = radioDirectory.EndGetGenres(ar)
        Catch ex As Exception

        End Try
        Me.BeginInvoke(New LoadGenresListDelegate(AddressOf LoadGenresList), New Object() {genres})
    End Sub
    Private Sub LoadGenresList(ByVal genres() As String)
        busy = False
        infoBox.Hide()
        lstGenres.Items.Clear()
        genresList.Clear()
        If genres Is Nothing OrElse genres.Length = 0 Then
            MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_NoGenreAvailable, FrmInternetRadio.localizationStrings.msg_NoGenreAvailable, MsgBox.enMessageType.[error])
            Exit Sub
        End If
        genresList.AddRange(genres)
        ' Sorted alphabetically. The earlier genre is reselected if it is still in the list,
        ' otherwise the first genre is chosen. Either selection raises
        ' lstGenres_SelectedIndexChanged, which updates CurrentGenre when the genre filter is
        ' checked.
        genresList.Sort()
        For Each genre As String In genresList
            lstGenres.Items.Add(genre)
        Next
        If Not String.IsNullOrEmpty(CurrentGenre) Then
            lstGenres.SelectedItem = CurrentGenre
        End If
        If lstGenres.SelectedIndex = -1 Then
            lstGenres.SelectedIndex = 0
        End If
    End Sub

    Private Delegate Sub LoadStationsDelegate(ByVal stations() As RadioDirectory.radioStation)
    ''' <summary>
    ''' Same pattern as OnGetGenres: a failed call yields Nothing, and the result is marshalled to
    ''' the UI thread.
    ''' </summary>
    Private Sub OnLoadStations(ByVal ar As IAsyncResult)
        Dim stations() As RadioDirectory.radioStation = Nothing
        Try
            stations = radioDirectory.EndGetStationsWithNameByBitrateAndGenre(ar)
        Catch ex As Exception

        End Try
        Me.BeginInvoke(New LoadStationsDelegate(AddressOf LoadStations), New Object() {stations})
    End Sub
    Private Sub LoadStations(ByVal stations() As RadioDirectory.radioStation)
        busy = False
        infoBox.Hide()
        ' When StartIndex is zero the list is replaced; otherwise the new page is appended to the
        ' stations already shown.
        If StartIndex = 0 Then
            lstRadioStations.Items.Clear()
        End If
        Dim msg As String = ""
        If stations Is Nothing OrElse stations.Length = 0 Then
            txtFilterByName.Focus()
            msg = String.Format(FrmInternetRadio.localizationStrings.msg_FetchedNStations, 0)
        Else
            Dim rs As RadioDirectory.radioStation
            Dim station As Station
            For Each rs In stations
                station = New Station(rs.name, rs.url, rs.genre, rs.bitrate, False)
                lstRadioStations.Items.Add(station)
            Next
            If StartIndex = 0 Then
                lstRadioStations.SelectedIndex = 0
            Else
                ' StartIndex equals the number of items present before this page, so this selects
                ' the first new station. For example, after a first page of 20 the next page fills
                ' indices 20 to 39, index 20 is selected, and StartIndex becomes 40.
                lstRadioStations.SelectedIndex = StartIndex
            End If
            ' An empty result leaves StartIndex unchanged, so the next request asks for the same
            ' offset again.
            StartIndex += stations.Count
            lstRadioStations.Focus()
            msg = String.Format(FrmInternetRadio.localizationStrings.msg_FetchedNStations, stations.Count)
        End If
        MsgBox.ShowMessage(msg, msg, MsgBox.enMessageType.hint)
    End Sub

    ''' <summary>
    ''' Parses the comma-separated preferences.listOfBitrates with spaces removed, so "64, 128"
    ''' becomes the items "64" and "128". Once filled, the list is never rebuilt.
    ''' </summary>
    Private Sub LoadBitratesList()
        If lstBitRates.Items.Count > 0 Then
            Exit Sub
        End If
        Dim listToParse As String
        listToParse = preferences.listOfBitrates
        listToParse = listToParse.Replace(" ", "")
        Dim bitRates() As String = listToParse.Split(","c)
        For Each bitrate As String In bitRates
            lstBitRates.Items.Add(bitrate)
        Next
        ' Defaults the selection to 128.
        lstBitRates.SelectedItem = "128"
    End Sub

#End Region

#Region "Sotia Button & Remote Control"

    ''' <summary>
    ''' Returns False only when the last item is already selected outside preset mode; in every
    ''' other case it returns True, including for an empty list. presetMode is always cleared, so
    ''' the list becomes the playback source. Does not start playback itself.
    ''' </summary>
    Public Function MoveToNextStation() As Boolean
        Dim retVal As Boolean = True
        If lstRadioStations.Items.Count = 0 OrElse lstRadioStations.SelectedIndex = -1 Then
            presetMode = False
            Return True
        End If
        If (lstRadioStations.SelectedIndex + 1) < lstRadioStations.Items.Count Then
            lstRadioStations.SelectedIndex = lstRadioStations.SelectedIndex + 1
        Else
            If presetMode = False Then
                retVal = False
            End If
        End If
        presetMode = False
        Return retVal
    End Function

    ''' <summary>
    ''' Mirror of MoveToNextStation, returning False only at the first item outside preset mode.
    ''' </summary>
    Public Function MoveToPreviousStation() As Boolean
        Dim retVal As Boolean = True
        If lstRadioStations.Items.Count = 0 OrElse lstRadioStations.SelectedIndex = -1 Then
            presetMode = False
            Return True
        End If
        If (lstRadioStations.SelectedIndex - 1) > -1 Then
            lstRadioStations.SelectedIndex = lstRadioStations.SelectedIndex - 1
        Else
            If presetMode = False Then
                retVal = False
            End If
        End If
        presetMode = False
        Return retVal
    End Function

#End Region

#Region "PlayCurrentStation & OnPlayStation"

    ''' <summary>
    ''' Returns the text describing what will play, or an error message. The audio itself starts
    ''' later, when tStartPlay ticks.
    ''' </summary>
    Public Function PlayCurrentStation() As String

        PlayerStop()
        If presetMode = False Then
            If lstRadioStations.Items.Count = 0 OrElse lstRadioStations.SelectedIndex = -1 Then
                Return FrmInternetRadio.localizationStrings.msg_NoRadioStationsAvailable
            End If
            tStartPlay.Enabled = True
            Return CurrentStationInfo
        Else

            ' In preset mode, an empty url means nothing is stored at this slot.
            If String.IsNullOrEmpty(preferences.presetStations.CurrentStation.url) Then
                Return String.Format(FrmInternetRadio.localizationStrings.msg_NoPresetRadioAtThisPosition, preferences.presetStations.currentStationIndex + 1)
            End If
            tStartPlay.Enabled = True
            Return CurrentPresetStationInfo
        End If

    End Function

    ''' <summary>
    ''' The source is read when the timer fires, so a selection changed after scheduling and before
    ''' the tick is the one that plays.
    ''' </summary>
    Private Sub OnPlayStation()
        If presetMode Then
            PlayerPlay(preferences.presetStations.CurrentStation.url)
        Else
            If lstRadioStations.Items.Count > 0 AndAlso lstRadioStations.SelectedIndex > -1 Then
                PlayerPlay(TryCast(lstRadioStations.SelectedItem, Station).url)
            End If
        End If
    End Sub

#End Region

#Region "ON_SPEECHOUT - to set the label of btnFetchStation according to the current state: fetch first, fetch next"

    Private WithEvents fr As FormReader
    ''' <summary>
    ''' For the fetch button, the spoken content is replaced by its current text, which GotFocus
    ''' switches between the "first" and "next" wording.
    ''' </summary>
    Private Sub fr_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles fr.ON_SpeechOut
        If C.C Is btnFetchRadioStations Then
            content = btnFetchRadioStations.Text
        End If
    End Sub

#End Region

#Region "Player Events"

    Private Sub tmr_NoSuspend_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_NoSuspend.Tick
        ' This timer runs only while audio is playing, so suspend resets stop during pause, stop
        ' or error.
        RaiseEvent OnResetSuspendTime()
    End Sub
    Private Sub tStartPlay_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tStartPlay.Tick
        ' Disabled first so each armed PlayCurrentStation produces exactly one play.
        tStartPlay.Enabled = False
        OnPlayStation()
    End Sub
    Private Sub player_OnPlayerError(ByVal err As ProntoLib.Mp3PlayerEx.PlayerError) Handles player.OnPlayerError
        tmr_NoSuspend.Enabled = False
        ' Marks the player free so the next toggle starts a new play instead of trying to resume.
        PlayerStatus = enPlayerStatus.free
        MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_UnableToPlayTheSelectedStation, FrmInternetRadio.localizationStrings.msg_UnableToPlayTheSelectedStation, MsgBox.enMessageType.[error])
    End Sub
    Private Sub player_onStatusChanges(ByVal nState As ProntoLib.Mp3PlayerEx.PlayerState) Handles player.onStatusChanges
        Select Case nState
            Case ProntoLib.Mp3PlayerEx.PlayerState.Paused
                PlayerStatus = enPlayerStatus.paused
                tmr_NoSuspend.Enabled = False
            Case ProntoLib.Mp3PlayerEx.PlayerState.Playing
                PlayerStatus = enPlayerStatus.playing
                tmr_NoSuspend.Enabled = True
            Case ProntoLib.Mp3PlayerEx.PlayerState.Stopped
                PlayerStatus = enPlayerStatus.free
                tmr_NoSuspend.Enabled = False
        End Select
    End Sub

#End Region

    Private Sub chkFilterByGenre_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilterByGenre.CheckedChanged
        ' Restarts paging and enables the genre list only while the filter is checked. If no genre
        ' is selected, SelectedItem is Nothing and the catch falls back to an empty genre.
        StartIndex = 0
        lstGenres.Enabled = chkFilterByGenre.Checked
        Try
            If chkFilterByGenre.Checked Then
                CurrentGenre = lstGenres.SelectedItem.ToString
            Else
                CurrentGenre = ""
            End If
        Catch ex As Exception
            CurrentGenre = ""
        End Try
    End Sub

    Private Sub chkFilterByBitRate_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilterByBitRate.CheckedChanged
        StartIndex = 0
        lstBitRates.Enabled = chkFilterByBitRate.Checked
        Try
            If chkFilterByBitRate.Checked Then
                ' Converts the item text, for example "128", to an integer. A failed conversion
                ' lands in the catch and sets 0, the same value used when the filter is off.
                CurrentBitrate = CInt(lstBitRates.SelectedItem)
            Else
                CurrentBitrate = 0
            End If
        Catch ex As Exception
            CurrentBitrate = 0
        End Try
    End Sub
    ''' <summary>
    ''' The CurrentBitrate setter resets paging only when the converted value actually differs.
    ''' </summary>
    Private Sub lstBitRates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBitRates.SelectedIndexChanged
        Try
            If chkFilterByBitRate.Checked Then
                CurrentBitrate = CInt(lstBitRates.SelectedItem)
            Else
                CurrentBitrate = 0
            End If
        Catch ex As Exception
            CurrentBitrate = 0
        End Try
    End Sub
    Private Sub lstGenres_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGenres.SelectedIndexChanged
        Try
            If chkFilterByGenre.Checked Then
                CurrentGenre = lstGenres.SelectedItem.ToString
            Else
                CurrentGenre = ""
            End If
        Catch ex As Exception
            CurrentGenre = ""
        End Try
    End Sub
    Private Sub txtFilterByName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterByName.TextChanged
        ' Any edit to the name filter makes the next fetch start from the first result.
        StartIndex = 0
    End Sub
    Private Sub lstRadioStations_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRadioStations.LostFocus
        ' Leaving the station list stops playback and cancels any pending deferred start.
        PlayerStop()
    End Sub
    Private Sub btnFetchRadioStations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFetchRadioStations.Click
        PlayerStop()
        ' The list is cleared for a fresh search even when a request is already running, because
        ' the busy check comes afterwards.
        If StartIndex = 0 Then lstRadioStations.Items.Clear()
        If busy = True Then Exit Sub

        Dim genre As String = "", bitRate As Integer = 0
        If chkFilterByGenre.Checked Then
            genre = CurrentGenre
        End If
        bitRate = 0
        If chkFilterByBitRate.Checked Then
            bitRate = CurrentBitrate
        End If

        infoBox.Show(FrmInternetRadio.localizationStrings.msg_PleaseWait & " " & FrmInternetRadio.localizationStrings.msg_ScanningForRadioStations)
        Try
            busy = True
            ' Genre and bitrate are sent only when their checkboxes are checked. StartIndex and
            ' the page size from preferences select which page the directory returns.
            radioDirectory.BeginGetStationsWithNameByBitrateAndGenre(txtFilterByName.Text, genre, bitRate, StartIndex, preferences.fetchAtOnceThisNumberOfRadioStations, AddressOf OnLoadStations, Nothing)
        Catch ex As Exception
            busy = False
            infoBox.Hide()
            MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_UnableToFetchRadioStations, FrmInternetRadio.localizationStrings.msg_UnableToFetchRadioStations, MsgBox.enMessageType.[error])
        End Try
    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        PlayerStop()
        Me.Hide()
        ' Hides the form instead of closing it, so its state and paging offset survive the next
        ' Show.
        RaiseEvent StationsManagerClosed()
    End Sub

    Private Sub btnFetchRadioStations_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFetchRadioStations.GotFocus
        ' The label names the page size and says "next" once a page has already been fetched.
        If StartIndex > 0 Then
            btnFetchRadioStations.Text = String.Format(FrmInternetRadio.localizationStrings.msg_FetchNextNStations, preferences.fetchAtOnceThisNumberOfRadioStations)
        Else
            btnFetchRadioStations.Text = String.Format(FrmInternetRadio.localizationStrings.msg_FetchFirstNStations, preferences.fetchAtOnceThisNumberOfRadioStations)
        End If
    End Sub
End Class

' Plays audio files through a Pronto MP3Player, using the playlist held by PlsDlg to decide which
' song is current and what comes next. Songs enter from the open-file dialog, from files the
' AppManager offers, from loaded m3u lists and from the last-played record in MediaPlayer.xml.
' Menu commands and player events then share one path: they select a song in the playlist and call
' StartPlayback. When the player returns to the free state, OnStatusChanged either reports the
' stop or advances according to the playlist options. The state flag, bStopCalled and
' isFileOffered are shared between the handlers. The tmPosWatch timer persists the current song
' and the audio levels, which Load and miResLastPlayed later read back.
#Region " Imports "

Imports System.IO

Imports Pronto
Imports Pronto.Audio
Imports Pronto.StandardDialogs
Imports Pronto.Strings
#End Region

Namespace Mp3Player
Partial Public Class Mp3App

    ''' <summary>
    ''' InitializeComponent must run before Init, because Init localizes the designer controls and
    ''' enables tmPosWatch.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init()
    End Sub

#Region " Private Declarations "

    ''' <summary>
    ''' These section names are keys in MediaPlayer.xml. The main section drives control
    ''' localization, and the LastMedia section holds the MediaFile that the timer writes and that
    ''' Load and miResLastPlayed read.
    ''' </summary>
    Private Const sMainSection As String = "Player"
    Private Const sLastMediaSection As String = "LastMedia"

    Private WithEvents oFileDlg As OpenFileDlg
    Private WithEvents oMng As AppManager
    Private WithEvents oFR As Pronto.FormReader
    Private WithEvents oPlsDlg As PlsDlg
    Private WithEvents oPlayer As Pronto.Audio.MP3Player
    Private WithEvents oEqDlg As EqDlg
    Private oInfoDlg As InfoDlg
    Private oSet As Options
    Private WithEvents oAudio As Audio

    ''' <summary>
    ''' The flag starts as Initialized in Init. It drops to Unintialized if the player or the
    ''' playlist dialog throws while being built, and it then gates the menu entry and file offers.
    ''' </summary>
    Private Enum PlayerState
        Initialized
        Unintialized
    End Enum

    ''' <summary>
    ''' Set on any file offer that arrives while the player is initialized, so that Load keeps the
    ''' offered selection instead of restoring the last-played song.
    ''' </summary>
    Private isFileOffered As Boolean = False
#End Region

#Region " Program settings "
    Private WithEvents oJumpDlg As JumpDlg
    Private state As PlayerState

    ''' <summary>
    ''' Strings are localized before anything can report. If MP3Player or PlsDlg construction
    ''' throws, that field stays Nothing and only the state flag records the failure.
    ''' </summary>
    Private Sub Init()
        oSet = New Options
        oMng = New AppManager(Me)
        oFR = New FormReader(Me, False)
        state = PlayerState.Initialized

        ' Registers this player in the manager's main menu. Choosing the entry raises
        ' On_MenuItemClick.
        oMng.AddMenuItem("Media Player", AppManager.MenuSection.main, 1000)

        oFR.LocalizeControls("MediaPlayer.xml", Me.sMainSection)
        oFR.LocalizeStrings(oSet.Strings, "MediaPlayer.xml", "Strings")

        Try
            oPlayer = New Pronto.Audio.MP3Player(Pronto.Audio.MP3Player.MP3Technology.DIRECTSHOW, Pronto.Audio.enPriority.BACKGROUND)
        Catch Ex As Exception
            state = PlayerState.Unintialized
        End Try

        Try
            oPlsDlg = New PlsDlg(oSet)
        Catch Ex As Exception
            state = PlayerState.Unintialized
        End Try

        oInfoDlg = New InfoDlg(oSet)
        oEqDlg = New EqDlg
        oEqDlg.LoadFromFile()
        oJumpDlg = New JumpDlg

        oFileDlg = New OpenFileDlg
        oFileDlg.FileFilter.FileSearchPattern = "*.*"
        ' The browser opens in the options' MP3 folder on the storage card and lists every file.
        ' The done handler filters by extension afterwards.
        oFileDlg.Directory = Path.Combine(Pathes.StorageCard, oSet.PlaylistOptions.Mp3Folder)

        oAudio = New Audio(oFR)
        oAudio.Load("MediaPlayer.xml")
        ' oPlayer can be Nothing here, so stored levels are applied and the position timer started
        ' only after both constructions succeeded.
        If state = PlayerState.Initialized Then
            oPlayer.Volume = oAudio.Volume
            oPlayer.Balance = oAudio.Balance
            tmPosWatch.Enabled = True
        End If

    End Sub

    Public Sub Terminate()
    End Sub

#End Region

#Region " Menu commands "

    Private Sub miOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miOpenFile.Click
        oFileDlg.Show()
    End Sub

    Private Sub miPlayPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPlayPause.Click
        PlayPause()
    End Sub

    Private Sub miStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miStop.Click
        StopPlayback()
    End Sub

    Private Sub miPlayNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPlayNext.Click
        PlayNextFile()
    End Sub

    Private Sub miPlayPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPlayPrev.Click
        PlayPreviousFile()
    End Sub

    Private Sub miPlayFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPlayFirst.Click
        PlayFirstFile()
    End Sub

    Private Sub miPlayLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPlayLast.Click
        PlayLastFile()
    End Sub

    Private Sub miPlaylist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPlaylist.Click
        oPlsDlg.Show()
        oPlsDlg.lsFiles.Focus()
    End Sub

    ''' <summary>
    ''' Moves 10 ahead but never past the last whole second. For example, Position 175 with Duration
    ''' 180 gives 185, which is clamped to 179.
    ''' </summary>
    Private Sub miFastForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFastForward.Click
        If oPlsDlg.Playlist.CurrentSong Is Nothing Then Exit Sub
        Dim i As Integer = oPlsDlg.Playlist.CurrentSong.Position + 10
        If i >= (oPlsDlg.Playlist.CurrentSong.Duration - 1) Then _
                i = oPlsDlg.Playlist.CurrentSong.Duration - 1
        oPlayer.Seek(i)
    End Sub

    ''' <summary>
    ''' Moves 10 back and clamps at the start. For example, Position 4 gives -6, which becomes 0.
    ''' </summary>
    Private Sub miRewind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRewind.Click
        If oPlsDlg.Playlist.CurrentSong Is Nothing Then Exit Sub
        Dim i As Integer = oPlsDlg.Playlist.CurrentSong.Position - 10
        If i < 0 Then i = 0
        oPlayer.Seek(i)
    End Sub

    ''' <summary>
    ''' An empty Path after reading means no last-played record exists. A song already in the
    ''' playlist is selected rather than added again, to avoid a duplicate. Play then uses whatever
    ''' song is current, and Seek restores the stored position only after playback has started.
    ''' </summary>
    Private Sub miResLastPlayed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miResLastPlayed.Click
        Dim nSongIndex As Integer
        Dim oMF As New MediaFile(String.Empty, String.Empty)
        FormReader.ReadUserData(oMF, "MediaPlayer.xml", sLastMediaSection)
        If oMF.Path = String.Empty Then
            ReportText(oSet.Strings.msg_no_last_media, True)
            Exit Sub
        End If

        nSongIndex = oPlsDlg.Playlist.FindSong(oMF)
        If nSongIndex > -1 Then
            oPlsDlg.Playlist.SelectAt(nSongIndex)
        Else
            oPlsDlg.Playlist.AddSong(oMF, True)
        End If

        oPlayer.Play(oPlsDlg.Playlist.CurrentSong.Path, False)
        oPlayer.Seek(oMF.Position)
    End Sub

    ''' <summary>
    ''' A duration of zero or less is refused before the jump dialog opens, since the dialog is
    ''' given the duration as its range.
    ''' </summary>
    Private Sub miJumpToTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miJumpToTime.Click
        If oPlsDlg.Playlist.CurrentSong Is Nothing Then Exit Sub

        If oPlsDlg.Playlist.CurrentSong.Duration <= 0 Then
            ReportText(oSet.Strings.msg_invalid_media_duration, True)
            Exit Sub
        End If

        oJumpDlg.Show(JumpDlg.FormType.TIME_JUMP, oPlsDlg.Playlist.CurrentSong.Duration)
    End Sub

    ''' <summary>
    ''' Same guard as the time jump, with the dialog opened in percent mode.
    ''' </summary>
    Private Sub miJumpToPerc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miJumpToPerc.Click
        If oPlsDlg.Playlist.CurrentSong Is Nothing Then Exit Sub
        If oPlsDlg.Playlist.CurrentSong.Duration <= 0 Then
            ReportText(oSet.Strings.msg_invalid_media_duration, True)
            Exit Sub
        End If
        oJumpDlg.Show(JumpDlg.FormType.PERCENT_JUMP, oPlsDlg.Playlist.CurrentSong.Duration)
    End Sub

    Private Sub miSongInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSongInfo.Click
        Me.oInfoDlg.Show()
        Me.oInfoDlg.lsInfo.Focus()
    End Sub

    Private Sub miEq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEq.Click
        Me.oEqDlg.Show()
        Me.oEqDlg.cbEnableEq.Focus()
    End Sub

    ''' <summary>
    ''' Changing the step raises OnVolumeChanged, and its handler pushes the new value to the
    ''' player.
    ''' </summary>
    Private Sub miVolUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miVolUp.Click
        oAudio.VolumeStep += 1
    End Sub

    Private Sub miVolDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miVolDown.Click
        oAudio.VolumeStep -= 1
    End Sub

    Private Sub miBalLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBalLeft.Click
        nCount += 1
        oAudio.BalanceStep -= 1
    End Sub

    Private Sub miBalRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBalRight.Click
        nCount += 1
        oAudio.BalanceStep += 1
    End Sub

    ''' <summary>
    ''' Assigns the balance step directly instead of stepping it. The change still reaches the
    ''' player through OnBalanceChanged.
    ''' </summary>
    Private Sub miBalCent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBalCent.Click
        oAudio.BalanceStep = 20
    End Sub
#End Region

#Region " Async events"

#Region " App Manager events "

    ''' <summary>
    ''' Shows the form only if it is hidden, then raises it above other windows in either case.
    ''' </summary>
    Private Sub ShowMe()
        If Me.Visible = False Then Me.Show()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' While the player is not initialized, the menu entry shows a message box instead of the form.
    ''' </summary>
    Private Sub oMng_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles oMng.On_MenuItemClick
        If state = PlayerState.Initialized Then
            ShowMe()
        Else
            MsgBox.Show(oSet.Strings.msg_server_not_initialized, _
                        oSet.Strings.msg_server_not_initialized, _
                        MsgBox.enButtons.OK, _
                        MsgBox.enDefaultBt.no, _
                        Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The extension is lowercased, so ".MP3" matches too. For the audio types, every marked file
    ''' is added when more than one is marked, otherwise only the selected one. The playlist is then
    ''' saved to default.m3u and the current song played. An m3u offer counts as consumed only if
    ''' Load returns True. Any exception it throws leaves the offer unconsumed.
    ''' </summary>
    Private Sub oMng_On_FileOffered(ByVal SelectedFile As String, ByVal MarkedFiles As ArrayList, ByRef consumed As Boolean) Handles oMng.On_FileOffered
        If state <> PlayerState.Initialized Then Exit Sub
        Dim sExt As String = Path.GetExtension(SelectedFile.ToLower)

        Me.isFileOffered = True

        Select Case sExt
            Case ".aac", _
                 ".m4a", ".mp3", _
                 ".mp4", ".wav", _
                 ".wma", ".flac", _
                 ".ogg"
                consumed = True

                If MarkedFiles.Count > 1 Then
                    Dim o As IEnumerator = MarkedFiles.GetEnumerator
                    Do While o.MoveNext()
                        oPlsDlg.Playlist.AddSong(New MediaFile(CStr(o.Current), Nothing), True)
                    Loop
                Else
                    oPlsDlg.Playlist.AddSong(New MediaFile(SelectedFile, Nothing), True)
                End If
                oPlsDlg.Playlist.Save("\Storage Card\default.m3u")
                ShowMe()
                oPlayer.Play(oPlsDlg.Playlist.CurrentSong.Path, False)
            Case ".m3u"
                Try
                    consumed = oPlsDlg.Playlist.Load(SelectedFile, True)
                    If consumed Then
                        ShowMe()
                        StartPlayback()
                    End If
                Catch ex As Exception
                    consumed = False
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Marks a stop as intentional, as opposed to the end of a track. It is set by StopPlayback and
    ''' by a suspend request, and cleared by the free-state handler, which then reports instead of
    ''' advancing.
    ''' </summary>
    Dim bStopCalled As Boolean = False
    ''' <summary>
    ''' The suspend is never denied. Only a playing or paused player is marked, so its coming free
    ''' event is treated as a stop.
    ''' </summary>
    Private Sub oMng_On_RequestSuspend(ByRef deny As Boolean) Handles oMng.On_RequestSuspend
        If oPlayer Is Nothing Then Exit Sub
        If oPlayer.Status = Pronto.Audio.MP3Player.enMP3Status.playing Or _
           oPlayer.Status = Pronto.Audio.MP3Player.enMP3Status.paused Then
            bStopCalled = True
        End If
    End Sub

    Private Sub oMng_On_WakeUp() Handles oMng.On_WakeUp
    End Sub
#End Region

#Region " Form Manager events "

    ''' <summary>
    ''' The status box goes to braille without its label, only with its text.
    ''' </summary>
    Private Sub oFR_ON_BrailleOut(ByVal C As Pronto.FormReader.clsControl, ByRef txt As String, ByRef label As String) Handles oFR.ON_BrailleOut
        If C.C Is Me.tbStatus Then
            label = ""
        End If
    End Sub

    ''' <summary>
    ''' Status changes are spoken explicitly through ReportText, so the reader's own output for
    ''' tbStatus is blanked unless the message comes from focusing the element.
    ''' </summary>
    Private Sub oFR_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, _
                                 ByRef content As String, _
                                 ByRef label As String, _
                                 ByRef ContentSpeechControl As Pronto.ParserControl) Handles oFR.ON_SpeechOut
        If C.C Is Me.tbStatus Then
            If FormReader.IsFocusedElementMessage = False Then
                content = String.Empty
                label = String.Empty
            End If
        End If
    End Sub

#End Region

#Region " Form events "

    ''' <summary>
    ''' A non-empty PlaylistStatus describes a playlist problem and is announced instead of the song
    ''' line. Any exception is ignored, so activation itself cannot fail.
    ''' </summary>
    Private Sub clsPlayer_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            If oPlsDlg.PlaylistStatus <> "" Then
                ReportText(oPlsDlg.PlaylistStatus, True)
            Else
                ShowCurrentSong()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Unless a file was offered first, this restores the last-played song as the selection without
    ''' starting playback. If no record exists, it announces that and skips the song line.
    ''' </summary>
    Private Sub Mp3App_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim oMF As New MediaFile(String.Empty, String.Empty)
            If Me.isFileOffered = False Then
                FormReader.ReadUserData(oMF, "MediaPlayer.xml", sLastMediaSection)
                If oMF.Path = String.Empty Then
                    ReportText(oSet.Strings.msg_no_last_media, True)
                    Exit Sub
                End If

                Dim nSongIndex As Integer = oPlsDlg.Playlist.FindSong(oMF)
                If nSongIndex > -1 Then
                    oPlsDlg.Playlist.SelectAt(nSongIndex)
                Else
                    oPlsDlg.Playlist.AddSong(oMF, True)
                End If
            End If
            ShowCurrentSong()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Player events "

    ''' <summary>
    ''' Each timecode updates the current song's position and duration and refreshes the status text
    ''' without speaking it. Resetting the power-off counter keeps the device awake during playback.
    ''' </summary>
    Private Sub oPlayer_OnTimecode(ByVal nSec As Integer, _
                                   ByVal nTotalTime As Integer) Handles oPlayer.OnTimecode
        If oPlsDlg.Playlist.CurrentSong Is Nothing = False Then
            oPlsDlg.Playlist.CurrentSong.SetPos(nSec, nTotalTime)
            ShowCurrentSong()
        End If
        oMng.AutoPowerOff_ResetCounter()
    End Sub

    ''' <summary>
    ''' The info dialog receives the tags, the song name and the playlist place, for example "3/12".
    ''' </summary>
    Private Sub oPlayer_OnInfoAvailable(ByVal oInfo As Pronto.Audio.MP3Player.Info) Handles oPlayer.OnInfoAvailable
        If oPlsDlg.Playlist.CurrentSong Is Nothing Then Exit Sub

        Me.oInfoDlg.SetInfo(oInfo, _
                               oPlsDlg.Playlist.CurrentSong.Name, _
                               oPlsDlg.Playlist.Position.ToString + "/" + oPlsDlg.Playlist.Length.ToString)
    End Sub

    ''' <summary>
    ''' Only free and paused are handled. In free, the song position is first reset to 0. After
    ''' that, an intentional stop, or automatic advance being off, reports "stopped". At the last
    ''' song, continuous play restarts with a random or the first song, otherwise it reports. Before
    ''' the last song, playback goes to a random or the next song. With a single-song playlist,
    ''' PlayRandom and PlayFirstFile both exit, so nothing repeats.
    ''' </summary>
    Private Sub oPlayer_OnStateChanged(ByVal nState As Pronto.Audio.MP3Player.enMP3Status) Handles oPlayer.OnStatusChanged
        Select Case nState
            Case Pronto.Audio.MP3Player.enMP3Status.playing
            Case Pronto.Audio.MP3Player.enMP3Status.free
                If oPlsDlg.Playlist.CurrentSong Is Nothing = False Then
                    oPlsDlg.Playlist.CurrentSong.SetPos(0, 0)
                End If

                If bStopCalled Then
                    bStopCalled = False
                    ReportText(GetStatusString(nState), True)
                    ShowCurrentSong()
                    Exit Select
                End If

                If oSet.PlaylistOptions.AutomaticAdvance = False Then
                    ReportText(GetStatusString(nState), True)
                    ShowCurrentSong()
                    Exit Select
                End If

                If oPlsDlg.Playlist.IsLast Then
                    If oSet.PlaylistOptions.ContinuousPlay Then
                        If oSet.PlaylistOptions.RandomPlayback Then
                            PlayRandom()
                        Else
                            PlayFirstFile()
                        End If
                        Exit Select
                    Else
                        ReportText(GetStatusString(nState), True)
                        ShowCurrentSong()
                        Exit Select
                    End If
                Else ' not last item
                    If oSet.PlaylistOptions.RandomPlayback Then
                        PlayRandom()
                        Exit Select
                    Else
                        PlayNextFile()
                        Exit Select
                    End If
                End If
            Case Pronto.Audio.MP3Player.enMP3Status.paused
                ReportText(GetStatusString(nState), True)
                ShowCurrentSong()
        End Select
    End Sub

    ''' <summary>
    ''' Only Open with a supported audio extension adds the file, saves default.m3u and plays the
    ''' current song. Other files are ignored silently.
    ''' </summary>
    Private Sub oFileDlg_done(ByVal result As Pronto.StandardDialogs.OpenFileDlg.enButton, _
                              ByVal fullname As String) Handles oFileDlg.done
        If result <> OpenFileDlg.enButton.BtOpen Then Exit Sub
        Dim sExt As String = Path.GetExtension(fullname.ToLower)
        Select Case sExt
            Case ".aac", _
                 ".m4a", ".mp3", _
                 ".mp4", ".wav", _
                 ".wma", ".flac", _
                 ".ogg"
                oPlsDlg.Playlist.AddSong(New MediaFile(fullname, Nothing), True)
                oPlsDlg.Playlist.Save("\Storage Card\default.m3u")
                oPlayer.Play(oPlsDlg.Playlist.CurrentSong.Path, False)
        End Select
    End Sub

    ''' <summary>
    ''' The playlist dialog requests playback of its current selection.
    ''' </summary>
    Private Sub oPlsDlg_Play() Handles oPlsDlg.Play
        StartPlayback()
    End Sub

#End Region

#End Region

#Region " Sync events "

#Region " Player "
    ''' <summary>
    ''' A playlist problem message blocks playback, and a missing current song is a silent no-op. A
    ''' file that is gone from disk produces a message box instead of a player call.
    ''' </summary>
    Private Sub StartPlayback()
        If oPlsDlg.PlaylistStatus <> "" Then
            ReportText(oPlsDlg.PlaylistStatus, True)
            Exit Sub
        End If

        If oPlsDlg.Playlist.CurrentSong Is Nothing Then Exit Sub

        If File.Exists(oPlsDlg.Playlist.CurrentSong.Path) Then
            oPlayer.Play(oPlsDlg.Playlist.CurrentSong.Path, False)
        Else
            MsgBox.Show(oSet.Strings.msg_file_not_found, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Toggles based on the player's status: free starts the current song, paused resumes and
    ''' playing pauses.
    ''' </summary>
    Private Sub PlayPause()
        Select Case oPlayer.Status
            Case Pronto.Audio.MP3Player.enMP3Status.free
                StartPlayback()
            Case Pronto.Audio.MP3Player.enMP3Status.paused
                oPlayer.Resume()
            Case Pronto.Audio.MP3Player.enMP3Status.playing
                oPlayer.Pause()
        End Select
    End Sub

    ''' <summary>
    ''' bStopCalled is set before Stop so that the free event that follows sees the stop as
    ''' intentional.
    ''' </summary>
    Private Sub StopPlayback()
        Select Case oPlayer.Status
            Case Pronto.Audio.MP3Player.enMP3Status.playing, _
                 Pronto.Audio.MP3Player.enMP3Status.paused
                Me.bStopCalled = True
                oPlayer.Stop()
        End Select
    End Sub

    ''' <summary>
    ''' Needs at least two songs, so that a random pick can differ from the current one.
    ''' </summary>
    Private Sub PlayRandom()
        If oPlsDlg.Playlist.Length <= 1 Then Exit Sub
        oPlsDlg.Playlist.SelectRandom()
        StartPlayback()
    End Sub

    ''' <summary>
    ''' With three songs and the third current, continuous play selects the first, and without it
    ''' nothing happens. Random playback replaces the direction entirely. Lists of one song or none
    ''' are ignored.
    ''' </summary>
    Private Sub PlayNextFile()
        If oPlsDlg.Playlist.Length <= 1 Then Exit Sub
        If oPlsDlg.Playlist.IsLast Then
            If Not oSet.PlaylistOptions.ContinuousPlay Then Exit Sub
        End If
        If oSet.PlaylistOptions.RandomPlayback Then
            PlayRandom()
        Else
            If oSet.PlaylistOptions.ContinuousPlay AndAlso oPlsDlg.Playlist.IsLast Then
                oPlsDlg.Playlist.SelectFirst()
            Else
                oPlsDlg.Playlist.SelectNext()
            End If
            StartPlayback()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors PlayNextFile. At the first song, continuous play wraps to the last one, and
    ''' otherwise the call does nothing.
    ''' </summary>
    Private Sub PlayPreviousFile()
        If oPlsDlg.Playlist.Length <= 1 Then Exit Sub
        If oPlsDlg.Playlist.IsFirst Then
            If Not oSet.PlaylistOptions.ContinuousPlay Then Exit Sub
        End If
        If oSet.PlaylistOptions.RandomPlayback Then
            PlayRandom()
        Else
            If oSet.PlaylistOptions.ContinuousPlay AndAlso oPlsDlg.Playlist.IsFirst Then
                oPlsDlg.Playlist.SelectLast()
            Else
                oPlsDlg.Playlist.SelectPrevious()
            End If
            StartPlayback()
        End If
    End Sub

    ''' <summary>
    ''' When already at the first song, this restarts it only if continuous play is on.
    ''' </summary>
    Private Sub PlayFirstFile()
        If oPlsDlg.Playlist.Length <= 1 Then Exit Sub
        If oPlsDlg.Playlist.IsFirst Then
            If Not oSet.PlaylistOptions.ContinuousPlay Then Exit Sub
        End If
        oPlsDlg.Playlist.SelectFirst()
        StartPlayback()
    End Sub

    ''' <summary>
    ''' When already at the last song, this restarts it only if continuous play is on.
    ''' </summary>
    Private Sub PlayLastFile()
        If oPlsDlg.Playlist.Length <= 1 Then Exit Sub
        If oPlsDlg.Playlist.IsLast Then
            If Not oSet.PlaylistOptions.ContinuousPlay Then Exit Sub
        End If
        oPlsDlg.Playlist.SelectLast()
        StartPlayback()
    End Sub

#End Region

#Region " Helpers "

    ' Set status text and optionally speak it
    Private Sub ReportText(ByVal sText As String, Optional ByVal bSpeakAlso As Boolean = False)
        ' The text always goes to tbStatus. It is spoken only when requested.
        Me.tbStatus.Text = sText
        If bSpeakAlso Then SpeakerSystem.speak(sText, Nothing, False)
    End Sub

    ''' <summary>
    ''' Builds a line such as "07% &lt;MediaTime&gt; &lt;name&gt; 2/5". RelPos is padded to two
    ''' digits, so 7 becomes "07". Nothing is shown when no song is current.
    ''' </summary>
    Private Sub ShowCurrentSong()
        Dim oSB As New Text.StringBuilder

        If Me.oPlsDlg.Playlist.CurrentSong Is Nothing Then Exit Sub

        oSB.Append(oPlsDlg.Playlist.CurrentSong.RelPos.ToString("00"))
        oSB.Append("%")
        oSB.Append(" ")
        oSB.Append(oPlsDlg.Playlist.CurrentSong.MediaTime)
        oSB.Append(" ")
        oSB.Append(oPlsDlg.Playlist.CurrentSong.Name)
        oSB.Append(" ")
        oSB.Append(oPlsDlg.Playlist.Position.ToString)
        oSB.Append("/")
        oSB.Append(oPlsDlg.Playlist.Length.ToString)

        ReportText(oSB.ToString)
    End Sub

    ''' <summary>
    ''' Maps the three handled player states to localized messages. Any other status gives an empty
    ''' string.
    ''' </summary>
    Private Function GetStatusString(ByVal nStatus As Pronto.Audio.MP3Player.enMP3Status) As String
        Select Case nStatus
            Case Pronto.Audio.MP3Player.enMP3Status.free
                Return oSet.Strings.msg_playback_stopped
            Case Pronto.Audio.MP3Player.enMP3Status.playing
                Return oSet.Strings.msg_playback_playing
            Case Pronto.Audio.MP3Player.enMP3Status.paused
                Return oSet.Strings.msg_playback_paused
        End Select
        Return String.Empty
    End Function

#End Region

#End Region

    ''' <summary>
    ''' While playing, the current song (or MediaFile.Empty) is written to the LastMedia section on
    ''' every tick, which is where the resume and Load paths read it from. Volume and balance are
    ''' saved only when the Audio object flags them.
    ''' </summary>
    Private Sub tmPosWatch_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmPosWatch.Tick
        If oPlayer.Status = Pronto.Audio.MP3Player.enMP3Status.playing Then
            Dim tmpMF As MediaFile = MediaFile.Empty
            If oPlsDlg.Playlist.CurrentSong Is Nothing = False Then tmpMF = oPlsDlg.Playlist.CurrentSong
            FormReader.WriteUserData(tmpMF, "MediaPlayer.xml", sLastMediaSection)
        End If
        If oAudio.SaveVol Then oAudio.SaveVolumeLevels("MediaPlayer.xml")
        If oAudio.SaveBal Then oAudio.SaveBalanceLevels("MediaPlayer.xml")
    End Sub

    ''' <summary>
    ''' Forwards level changes from the Audio object to the player.
    ''' </summary>
    Private Sub oAudio_OnVolumeChanged(ByVal nValue As Integer) Handles oAudio.OnVolumeChanged
        oPlayer.Volume = nValue
    End Sub

    Private Sub oAudio_OnBalanceChanged(ByVal nValue As Integer) Handles oAudio.OnBalanceChanged
        oPlayer.Balance = nValue
    End Sub

    ''' <summary>
    ''' Forwards equalizer band values and the on/off state from the dialog to the player.
    ''' </summary>
    Private Sub oEqDlg_OnEqChanged(ByVal arBands As Integer()) Handles oEqDlg.OnEqChanged
        Me.oPlayer.SetEqualizerBands(arBands)
    End Sub

    Private Sub oEqDlg_OnEqStatusChange(ByVal bEnabled As Boolean) Handles oEqDlg.OnEqStatusChange
        Me.oPlayer.EqualizerEnabled = bEnabled
    End Sub

    ''' <summary>
    ''' Only OK with a current song seeks. The value is clamped to the last whole second, so 300
    ''' against a duration of 240 seeks to 239.
    ''' </summary>
    Private Sub jumpDlg_OnDialogResult(ByVal result As System.Windows.Forms.DialogResult, ByVal value As Integer) Handles oJumpDlg.OnDialogResult
        If result <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        If oPlsDlg.Playlist.CurrentSong Is Nothing Then Exit Sub
        Dim i As Integer = value
        If i >= (oPlsDlg.Playlist.CurrentSong.Duration - 1) Then _
                i = oPlsDlg.Playlist.CurrentSong.Duration - 1
        oPlayer.Seek(i)
    End Sub

    Dim nCount As Integer = 0
    ''' <summary>
    ''' The jump dialog signals input it could not accept, and the error is shown and spoken.
    ''' </summary>
    Private Sub jumpDlg_OnWrongValue() Handles oJumpDlg.OnWrongValue
        Me.ReportText(oSet.Strings.msg_invalid_time_value, True)
    End Sub
End Class
End Namespace

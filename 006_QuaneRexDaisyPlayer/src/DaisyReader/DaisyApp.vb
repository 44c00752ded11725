' Turns the form into the front end for a book player: menu clicks, device keys and dialog events
' become calls on the Player object, and Player events come back as text for the info box and for
' speech. Speech tied to a SpeechData cookie reports its start and end back to the player, so the
' player can sequence its spoken prompts. The audio channel is requested and released only when
' the player asks. The server starts on the first menu activation; a bookshelf change or exit goes
' through StopServer and then ServerStopped, where the restart flag decides between restarting and
' hiding. A timer shows a clock string in the info box once messages have been quiet for a while.
Imports QuaneRexDaisyPlayer.DaisyReader.Strings
Imports Pronto
Imports QuaneRexDaisyPlayer.DaisyReader.Player
Imports Pronto.Audio
Imports Pronto.Keyboard
Imports System.IO

Namespace DaisyReader
Partial Public Class DaisyApp
    'local variables
    Private WithEvents oMng As AppManager
    ''' <summary>
    ''' Localizes the controls and raises the key, speech and Braille events handled in the Form
    ''' Reader region.
    ''' </summary>
    Private WithEvents oFR As Pronto.FormReader
    ''' <summary>
    ''' Created last in Init; every handler except Terminate uses it without a null check, so events
    ''' must not arrive before Init finishes.
    ''' </summary>
    Private WithEvents oPlayer As QuaneRexDaisyPlayer.DaisyReader.Player.Player
    ''' <summary>
    ''' The four dialogs are built once in Init with the localization file and then reused through
    ''' Init, Show and BringToFront on each use.
    ''' </summary>
    Private WithEvents oBooks As BookListDlg
    Private WithEvents oGoto As GotoDlg
    Private WithEvents oSpeed As SpeedDlg
    Private WithEvents oFind As FindDlg

    ''' <summary>
    ''' Holds the bookshelf root and the remembered speed; SaveData is called after every change
    ''' made here.
    ''' </summary>
    Private oOpt As Options
    Private oStrings As DaisyStrings

    'local state variables
    Private cardInserted As Boolean
    Private playerActive As Boolean

    ''' <summary>
    ''' When True, the next spoken player message replaces the info box text instead of appending to
    ''' it, and the timer shows the clock on each tick.
    ''' </summary>
    Private bShowTime As Boolean

    Private Const sAppName As String = "Daisy Reader"
    ''' <summary>
    ''' Passed to the control and string localization and to every dialog constructor, so all of
    ''' them read the same file.
    ''' </summary>
    Public Const sLocFile As String = "DaisyReader.xml"

    ''' <summary>
    ''' InitializeComponent must run before Init, because Init localizes the controls it creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init()

        ' These two handlers have no Handles clause, so they are attached here by hand; without
        ' this, Exit and a bookshelf change would do nothing.
        AddHandler miExit.Click, AddressOf miExit_Click
        AddHandler dlgSet.OnBookshelfChanged, AddressOf dlgSet_OnBookshelfChanged
    End Sub

#Region "Initialization and localization"

    ''' <summary>
    ''' Relies on oFR and oStrings already existing, which Init ensures by creating both before
    ''' calling this.
    ''' </summary>
    Private Sub Localize()
        'localize Controls
        oFR.LocalizeControls(sLocFile, "clsDaisyReader")
        oFR.LocalizeStrings(oStrings, sLocFile, "")
    End Sub

    ''' <summary>
    ''' The order matters: oFR and oStrings must exist before Localize, and AudioInit must create
    ''' DRAudio before the player can raise SetAudio.
    ''' </summary>
    Private Sub Init()
        'Application manager
        oMng = New AppManager(Me)

        'Form reader
        oFR = New Pronto.FormReader(Me, False)

        'register on Deactivate event
        AddHandler Me.Deactivate, AddressOf clsDaisyReader_Deactivate


        'register in application manager
        oMng.AddMenuItem(sAppName, AppManager.MenuSection.main, 1000)

        'strings
        oStrings = New DaisyStrings()

        'localize 
        Localize()

        'dialogs
        oBooks = New BookListDlg(sLocFile)
        oSpeed = New SpeedDlg(sLocFile)
        oGoto = New GotoDlg(sLocFile)
        oFind = New FindDlg(sLocFile)

        'options
        oOpt = New Options(sLocFile)

        'Audio
        AudioInit()

        'reader
        oPlayer = New QuaneRexDaisyPlayer.DaisyReader.Player.Player()
        ' Stays False until the manager raises On_SwitchOn.
        oPlayer.isSuspendPerformed = False

    End Sub

    ''' <summary>
    ''' Stops playback before disposing the player, then gives back any audio channel still held.
    ''' </summary>
    Private Sub Terminate()
        'stop player
        If Not oPlayer Is Nothing Then
            oPlayer.StopPlaying()
            oPlayer.Dispose()
        End If
        AudioRelease()
    End Sub

#End Region

#Region " AppManaged events management "

    ''' <summary>
    ''' Each menu activation shows the form and calls StartingApplication, which does nothing when
    ''' the server is already running.
    ''' </summary>
    Private Sub oMng_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles oMng.On_MenuItemClick
        If Not Me.Visible Then
            Me.Show()
        End If
        Me.BringToFront()
        StartingApplication()
    End Sub

    Private Sub oMng_On_WakeUp() Handles oMng.On_WakeUp
    End Sub

    ''' <summary>
    ''' Stops playback and frees the channel before suspend; deny is never set, so suspend is never
    ''' refused here.
    ''' </summary>
    Private Sub oMng_On_RequestSuspend(ByRef deny As Boolean) Handles oMng.On_RequestSuspend
        oPlayer.StopPlaying()
        AudioRelease()
    End Sub

#End Region

    ''' <summary>
    ''' The welcome text is spoken without a cookie, so the player gets no notifications for it. The
    ''' server root is the bookshelf plus a fixed folder; for a bookshelf of "\SD" the path is
    ''' "\SD\Daisy". The saved speed is applied only when remembering it is enabled.
    ''' </summary>
    Private Sub StartingApplication()
        'determine whether we have already started the server.
        If oPlayer.ServerStarted = False Then
            'print Welcome
            Dim sWelcome As String = oStrings.GetVal("msg_welcome")
            tbInfo.Text = sWelcome
            SpeakText(sWelcome)

            'start server
            If oPlayer.StartServer(Path.Combine(oOpt.Bookshelf, "Daisy")) Then
                If (oOpt.SpeedValues.bRemSpeed) Then
                    oPlayer.Speed = oOpt.SpeedValues.nSpeed
                End If
            Else
                'handle error
                Pronto.StandardDialogs.MsgBox.Show(oStrings.msg_app_cannot_start_srv, Pronto.StandardDialogs.MsgBox.enButtons.OK)
            End If
        End If
    End Sub

#Region "Speaker methods"
    ''' <summary>
    ''' Start notifications tell the player that speech began. End and discarded notifications both
    ''' pass the cookie back through EndOfSpeech, so speech that was cut off counts as finished and
    ''' the player can go on.
    ''' </summary>
    Private Sub SpeakerCallback(ByVal oType As Pronto.Audio.clsSpeaker.SpeechNotifications.NotificationTypes, ByVal oCookie As Object)
        Dim speechData As SpeechData

        Select Case oType
            Case Pronto.Audio.clsSpeaker.SpeechNotifications.NotificationTypes.startOfSpeech
                oPlayer.StartOfSpeech()
                speechData = oCookie
            Case Pronto.Audio.clsSpeaker.SpeechNotifications.NotificationTypes.endOfSpeech
                speechData = oCookie
                oPlayer.EndOfSpeech(speechData)
            Case Pronto.Audio.clsSpeaker.SpeechNotifications.NotificationTypes.SpeechDiscarded
                speechData = oCookie
                oPlayer.EndOfSpeech(speechData)
        End Select
    End Sub

    ''' <summary>
    ''' Only when bEos is True are notifications registered, with oCookie carried through to
    ''' SpeakerCallback; plain messages play without any callback.
    ''' </summary>
    Private Sub SpeakText(ByVal sText As String, Optional ByVal bEos As Boolean = False, Optional ByVal oCookie As Object = Nothing)
        If bEos Then
            Pronto.Audio.SpeakerSystem.speak(sText, New Pronto.Audio.clsSpeaker.SpeechNotifications _
                    (AddressOf SpeakerCallback, Nothing, oCookie), False)
        Else
            Pronto.Audio.SpeakerSystem.speak(sText, Nothing, False)
        End If

    End Sub

#End Region

#Region "player events"
    ''' <summary>
    ''' Asks whether to restart; No is the default, and only Yes reaches StartingApplication through
    ''' RestartDialogCallback.
    ''' </summary>
    Private Sub oPlayer_OnServerStoped() Handles oPlayer.OnServerStoped
        tbInfo.Text = String.Empty
        Pronto.StandardDialogs.MsgBox.Show(oStrings.msg_app_dsy_server_error, oStrings.msg_app_dsy_server_error, Pronto.StandardDialogs.MsgBox.enButtons.YesNo, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtNo, AddressOf RestartDialogCallback)
    End Sub

    ''' <summary>
    ''' Silences speech at once and empties the info box to match.
    ''' </summary>
    Private Sub oPlayer_TTSShutup() Handles oPlayer.TTSShutup
        Pronto.Audio.ShutUp()
        tbInfo.Text = ""
    End Sub

    ''' <summary>
    ''' The player sends a string key that is translated through oStrings. A key with no entry,
    ''' where GetVal yields Nothing, is kept as literal text. The no-book key becomes the no-media
    ''' text when no card is inserted. The result is appended with a space: if the box holds
    ''' "Chapter 1" and the message is "Page 3", it shows "Chapter 1 Page 3". The result is then
    ''' spoken with spData as cookie, so its end goes back to the player.
    ''' </summary>
    Private Sub oPlayer_TTSTalk(ByVal spData As SpeechData) Handles oPlayer.TTSTalk
        Dim defaultText As String = spData.msg
        Select Case defaultText
            Case "msg_no_book_on_media"
                If oPlayer.CardInserted = False Then
                    spData.msg = oStrings.GetVal("msg_no_media")
                Else
                    spData.msg = oStrings.GetVal(spData.msg)
                End If

            Case Else
                Dim str As String = oStrings.GetVal(spData.msg)
                If str Is Nothing = False Then
                    spData.msg = str
                End If
        End Select
        If bShowTime Then
            tbInfo.Text = ""
            bShowTime = False
        End If
        If tbInfo.Text.Length > 0 Then tbInfo.Text &= " "
        tbInfo.Text &= spData.msg
        SpeakText(spData.msg, True, spData)
    End Sub

    ''' <summary>
    ''' The player decides when it needs sound; both helpers ignore repeated calls.
    ''' </summary>
    Private Sub oPlayer_SetAudio(ByVal [ON] As Boolean) Handles oPlayer.SetAudio
        If [ON] Then
            AudioRequest()
        Else
            AudioRelease()
        End If
    End Sub

    ''' <summary>
    ''' Arrives after RefreshBookList, so the dialog opens only once the list is ready.
    ''' </summary>
    Private Sub oPlayer_BooklistReady() Handles oPlayer.BooklistReady
        RunDlgBooklist()
    End Sub

    ''' <summary>
    ''' Yes or OK switches the bookshelf to the new path, which restarts the server. Any other
    ''' answer resumes playback if NewBooklistAvailable stopped it. Both shared fields are cleared
    ''' afterwards so a later dialog starts clean.
    ''' </summary>
    Private Sub OnSelectSMDone(ByVal res As DialogResult)
        If newMedia Is Nothing Then Exit Sub
        Select Case res
            Case DialogResult.Yes, DialogResult.OK
                dlgSet_OnBookshelfChanged(newMedia)
            Case Else
                'after dialog done resume playback if existing 
                If startPlayback Then oPlayer.Play()
        End Select
        newMedia = Nothing
        startPlayback = False
    End Sub

    ''' <summary>
    ''' Playback is stopped while the question is open and flagged for resuming; the path is kept in
    ''' newMedia because the dialog answers asynchronously through OnSelectSMDone.
    ''' </summary>
    Private Sub oPlayer_NewBooklistAvailable(ByVal path As String) Handles oPlayer.NewBooklistAvailable
        If oPlayer.Playing Then
            oPlayer.StopPlaying()
            startPlayback = True 'mark to resume after booklist creation
        End If

        Dim str As String = String.Format(oStrings.msg_brl_new_booklist, path)
        newMedia = path
        Pronto.StandardDialogs.MsgBox.Show(str, oStrings.msg_spk_new_booklist, Pronto.StandardDialogs.MsgBox.enButtons.YesNo, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtNo, AddressOf OnSelectSMDone)
    End Sub

#End Region

#Region "mnuitems handlers"
    Private Sub miUpdateBookshelf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miUpdateBookshelf.Click
        oPlayer.LoadBookShelf()
    End Sub

    Private Sub miPlayStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlayStop.Click
        PlayStop()
    End Sub

    Private Sub miShowBooklist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miShowBooklist.Click
        ShowBooklist()
    End Sub

    Private Sub miCloseBook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCloseBook.Click
        oPlayer.CloseBook()
    End Sub

    Private Sub mnitFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFind.Click
        RunDlgFind()
    End Sub

    ''' <summary>
    ''' The player is put into bookmark-goto mode first; the dialog then supplies the number through
    ''' GotoEvent.
    ''' </summary>
    Private Sub miGotoBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miGotoBookmark.Click
        oPlayer.GotoBookMark()
        RunDlg(GotoDlg.GotoType.GOTO_BOOKMARK)
    End Sub

    Private Sub miPreviousBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPreviousBookmark.Click
        oPlayer.PreviousBookmark()
    End Sub

    Private Sub miNextBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miNextBookmark.Click
        oPlayer.NextBookmark()
    End Sub

    ''' <summary>
    ''' Inserting needs no user input, so the action is confirmed at once.
    ''' </summary>
    Private Sub miInsertBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miInsertBookmark.Click
        oPlayer.InsertBookmark()
        oPlayer.ConfirmAction()
    End Sub

    Private Sub miRmBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRmBookmark.Click
        oPlayer.RemoveBookMark()
        RunDlg(GotoDlg.GotoType.REMOVE_BOOKMARK)
    End Sub

    Private Sub miRmAllBookmarks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRmAllBookmarks.Click
        oPlayer.ClearBookmarks()
    End Sub

    Private Sub mnitSpeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSpeed.Click
        RunDlgSpeed()
    End Sub

    Private Sub miPrevEl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPrevEl.Click
        oPlayer.ElementUp()
    End Sub

    Private Sub miNextEl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNextEl.Click
        oPlayer.ElementDown()
    End Sub

    ''' <summary>
    ''' While fast playback runs, the first navigation press only stops it and the move is skipped.
    ''' </summary>
    Private Sub miElLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miElLeft.Click
        If StopFastPlayback() Then Exit Sub
        oPlayer.PrevElement()
    End Sub

    Private Sub miElRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miElRight.Click
        If StopFastPlayback() Then Exit Sub
        oPlayer.NextElement()
    End Sub

    Private Sub miBookStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBookStart.Click
        If StopFastPlayback() Then Exit Sub
        oPlayer.GotoStart()
    End Sub

    Private Sub miBookEnd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBookEnd.Click
        If StopFastPlayback() Then Exit Sub
        oPlayer.GotoEnd()
    End Sub

    Private Sub miGotoPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miGotoPage.Click
        If StopFastPlayback() Then Exit Sub
        oPlayer.GotoPage()
        RunDlg(GotoDlg.GotoType.GOTO_PAGE)
    End Sub

    Private Sub miFastForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miFastForward.Click
        PlayStopFFW()
    End Sub

    Private Sub miFastRewind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miFastRewind.Click
        PlayStopFBW()
    End Sub

    Private Sub miBookInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBookInfo.Click
        oPlayer.BookInfo()
    End Sub

    Private Sub miWhereAmI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miWhereAmI.Click
        oPlayer.WhereAmI()
    End Sub

    Private Sub miHiddenSpeedUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miHiddenSpeedUp.Click
        oPlayer.IncreaseSpeed()
    End Sub

    Private Sub miHiddenSpeedDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miHiddenSpeedDown.Click
        oPlayer.DecreaseSpeed()
    End Sub

    Private Sub miHiddenConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miHiddenConfirm.Click
        ConfirmCommand()
    End Sub

    Private Sub miHiddenCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miHiddenCancel.Click
        CancelCommand()
    End Sub

    Public Sub CancelCommand()
        oPlayer.CancelAction()
    End Sub

    Public Sub ConfirmCommand()
        oPlayer.ConfirmAction()
    End Sub

    ''' <summary>
    ''' Returns True if a fast mode was stopped, and callers then drop their own action. If both
    ''' flags were set, the rewind message wins because it is assigned last.
    ''' </summary>
    Private Function StopFastPlayback() As Boolean
        Dim msg As String = String.Empty
        Dim ret As Boolean = False

        'Stop fast playing if necessary
        If FFWPlaying Then
            oPlayer.StopFF()
            FFWPlaying = False
            ret = True
            msg = oStrings.GetVal("msg_ff_stopped")
        End If

        If FBWPlaying Then
            oPlayer.StopREW()
            FBWPlaying = False
            ret = True
            msg = oStrings.GetVal("msg_rew_stopped")
        End If

        If ret = True Then
            tbInfo.Text = msg
            SpeakText(msg)
        End If
        Return ret

    End Function

    ''' <summary>
    ''' Works as a toggle: if either fast mode is running, it is stopped and forward play does not
    ''' start. During rewind, one press stops rewind and a second press starts fast forward.
    ''' </summary>
    Public Sub PlayStopFFW()
        Dim msg As String = oStrings.GetVal("msg_ff_started")
        If StopFastPlayback() Then Exit Sub
        oPlayer.PlayFF()
        FFWPlaying = True
        tbInfo.Text = msg
        SpeakText(msg)
    End Sub

    Public Sub PlayStopFBW()
        Dim msg As String = oStrings.GetVal("msg_rew_started")
        If StopFastPlayback() Then Exit Sub
        oPlayer.PlayREW()
        FBWPlaying = True
        tbInfo.Text = msg
        SpeakText(msg)
    End Sub

    ''' <summary>
    ''' A press during fast playback only ends the fast mode; otherwise the player toggles normal
    ''' play.
    ''' </summary>
    Public Sub PlayStop()
        If StopFastPlayback() Then Exit Sub
        oPlayer.PlayStop()
    End Sub

    ''' <summary>
    ''' With a card the list is refreshed, and the dialog appears later through BooklistReady;
    ''' without one the no-media message is shown and spoken.
    ''' </summary>
    Private Sub ShowBooklist()
        If oPlayer.CardInserted Then
            oPlayer.RefreshBookList()
        Else
            Dim str As String = oStrings.GetVal("msg_no_media")
            tbInfo.Text = str
            SpeakText(str)
        End If
    End Sub
#End Region

#Region "Dialogs"
    ''' <summary>
    ''' Reloads the dialog from the player's current list each time, so it reflects the latest
    ''' refresh.
    ''' </summary>
    Private Sub RunDlgBooklist()
        oBooks.Init(oPlayer.Booklist)
        oBooks.Show()
        oBooks.BringToFront()
    End Sub

    Private Sub oBooks_PlayTitle(ByVal b As Book) Handles oBooks.PlayTitle
        oPlayer.PlayTitle(b)
    End Sub

    Private Sub oBooks_BookSelected(ByVal b As Book) Handles oBooks.BookSelected
        oPlayer.OpenBook(b)
    End Sub

    ''' <summary>
    ''' One dialog serves page goto, bookmark goto and bookmark removal; the type selects its mode.
    ''' </summary>
    Private Sub RunDlg(ByVal dlgType As GotoDlg.GotoType)
        oGoto.Init(dlgType)
        oGoto.Show()
        oGoto.BringToFront()
    End Sub

    ''' <summary>
    ''' An empty entry cancels the pending player action; otherwise the number is sent and then
    ''' confirmed, in that order.
    ''' </summary>
    Private Sub oGoto_GotoEvent(ByVal nPos As String) Handles oGoto.GotoEvent
        If nPos = String.Empty Then
            oPlayer.CancelAction()
        Else
            oPlayer.SendNumber(nPos)
            oPlayer.ConfirmAction()
        End If
    End Sub

    ''' <summary>
    ''' Starts the dialog at the player's current speed within the player's range.
    ''' </summary>
    Private Sub RunDlgSpeed()
        oSpeed.Init(oPlayer.SpeedRange, oPlayer.Speed, True)
        oSpeed.Show()
        oSpeed.BringToFront()
    End Sub

    ''' <summary>
    ''' The remember flag is always saved, but nSpeed only when remembering, so unchecking keeps the
    ''' old stored value. The player gets the new speed either way.
    ''' </summary>
    Private Sub oSpeed_SpeedChanged(ByVal nSpeed As Integer, ByVal bRemSpeed As Boolean) Handles oSpeed.SpeedChanged
        oOpt.SpeedValues.bRemSpeed = bRemSpeed
        If oOpt.SpeedValues.bRemSpeed Then
            oOpt.SpeedValues.nSpeed = nSpeed
        End If
        oOpt.SaveData()
        oPlayer.Speed = nSpeed
    End Sub

    Private Sub RunDlgFind()
        oFind.Init()
        oFind.Show()
        oFind.BringToFront()
    End Sub

    ''' <summary>
    ''' Empty text is ignored; a successful search toggles the player into playback from the found
    ''' place.
    ''' </summary>
    Private Sub findDlg_FindEvent(ByVal Text As String, ByVal Titles As Boolean, ByVal Dir As FindDlg.Direction) Handles oFind.FindEvent
        If Text = "" Then Exit Sub
        If oPlayer.Find(Text, Dir, Titles) Then
            'go to playback
            oPlayer.PlayStop()
        End If
    End Sub
#End Region

    'Control reader handlers

#Region "Form Reader handlers"
    ''' <summary>
    ''' Enter is ignored. Any other key press, but not its release, shows the clock on the next
    ''' timer tick and clears the info box.
    ''' </summary>
    Private Sub oFR_ON_Key(ByVal C As Pronto.FormReader.clsControl, ByVal e As Pronto.Keyboard.clsPS2Keys) Handles oFR.ON_Key
        Select Case e.KeyCode
            Case Keys.Enter
            Case Else
                If e.IsMakeCode = True Then
                    nCounter = 0
                    bShowTime = True
                    tbInfo.Text = ""
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Every device key except the three listed codes has the same effect as a key press in
    ''' oFR_ON_Key.
    ''' </summary>
    Private Sub oFR_ON_DeviceKey(ByVal c As Pronto.FormReader.clsControl, ByVal ie As clsDeviceKeys, ByRef Consumed As Boolean) Handles oFR.ON_DeviceKey
        Dim DK As String = ie.DeviceKeyString()
        Dim key As Boolean = True
        Select Case DK
            Case "B935", "D2", "D5"
                key = False
        End Select

        If key = True Then
            bShowTime = True
            tbInfo.Text = ""
            nCounter = 0
        End If
    End Sub

    ''' <summary>
    ''' The info box text is already spoken through SpeakText, so the screen reader stays silent for
    ''' it unless the focused-element message is being read.
    ''' </summary>
    Private Sub oFR_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles oFR.ON_SpeechOut
        If C.C Is tbInfo AndAlso Pronto.FormReader.IsFocusedElementMessage = False Then
            'don't allow the screen reader to speak
            content = String.Empty
            label = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Only the text is shown in Braille, never the control label.
    ''' </summary>
    Private Sub oFR_ON_BrailleOut(ByVal C As Pronto.FormReader.clsControl, ByRef txt As String, ByRef Label As String) Handles oFR.ON_BrailleOut
        Label = String.Empty
    End Sub
#End Region

#Region "Audio handlers"
    ''' <summary>
    ''' Holds the granted channel number, or CH_EMPTY when none is held.
    ''' </summary>
    Private nChNum As Integer = CH_EMPTY
    ''' <summary>
    ''' Counts timer ticks without a clock display; keys and device keys reset it to zero.
    ''' </summary>
    Private nCounter As Integer = 0
    Const CH_EMPTY As Integer = -999 'empty channel identifier
    Private WithEvents DRAudio As Pronto.Audio.clsAudioIfc
    Private Sub AudioInit()
        nChNum = CH_EMPTY
        DRAudio = New Pronto.Audio.clsAudioIfc

    End Sub

    ''' <summary>
    ''' Requests only when no channel is held, so repeated calls keep a single channel.
    ''' </summary>
    Private Sub AudioRequest()
        If nChNum = CH_EMPTY Then
            nChNum = DRAudio.request(Pronto.Audio.enPriority.NORMAL, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Releases only a held channel and then marks it empty, so a second call does nothing.
    ''' </summary>
    Private Sub AudioRelease()
        If nChNum <> CH_EMPTY Then
            DRAudio.released(nChNum, True)
            nChNum = CH_EMPTY
        End If
    End Sub

    Private Sub Audio_StartAud(ByVal num As Integer) Handles DRAudio.StartAud
    End Sub

    ''' <summary>
    ''' Events for other channels are ignored; a stop or pause of this one ends playback but keeps
    ''' the channel number.
    ''' </summary>
    Private Sub Audio_StopAud(ByVal num As Integer) Handles DRAudio.StopAud
        If num = nChNum Then
            oPlayer.StopPlaying()
        End If
    End Sub

    Private Sub Audio_PauseAud(ByVal num As Integer) Handles DRAudio.PauseAud
        If num = nChNum Then
            oPlayer.StopPlaying()
        End If
    End Sub
#End Region

#Region "helper functions"
    ''' <summary>
    ''' The info box shows the default localized text followed by the local time in hours and
    ''' minutes.
    ''' </summary>
    Private Sub DisplayDefaultString()
        Dim sTime As String

        sTime = Pronto.DateTime.Time2HMStr(Pronto.DateTime.GetLocalTime)

        Dim sDefText As String = oStrings.GetVal("msg_app_brl_default") & " " & sTime

        tbInfo.Text = sDefText
    End Sub

#End Region

#Region "Timer event"
    ''' <summary>
    ''' Auto power-off is held off while the player plays or loads. After a message clears
    ''' bShowTime, five 3-second ticks raise nCounter to 5, and the next tick turns bShowTime on and
    ''' shows the clock. The clock then refreshes every 5 seconds until another message arrives.
    ''' Nothing changes while the player is inactive.
    ''' </summary>
    Private Sub tmShowTime_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmShowTime.Tick
        If oPlayer.Playing Or oPlayer.Loading Then
            oMng.AutoPowerOff_ResetCounter()
        End If

        If nCounter = 5 Then
            bShowTime = True
        End If

        If oPlayer.Active Then
            If bShowTime Then
                nCounter = 0
                tmShowTime.Interval = 5000
                DisplayDefaultString()
            Else
                tmShowTime.Interval = 3000
                nCounter += 1
            End If
        End If
    End Sub

#End Region

#Region "Daisy Form"

    Private Sub clsDaisyReader_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
    ''' <summary>
    ''' Active follows form activation; it gates the clock timer and the preparing-media status box.
    ''' </summary>
    Private Sub clsDaisyReader_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        oPlayer.Active = True
    End Sub
    Private Sub clsDaisyReader_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs)
        oPlayer.Active = False
    End Sub

    ''' <summary>
    ''' Only Yes restarts; any other answer leaves the server stopped.
    ''' </summary>
    Private Sub RestartDialogCallback(ByVal DlgResult As System.Windows.Forms.DialogResult)
        Select Case DlgResult
            Case DialogResult.Yes
                StartingApplication()
        End Select
    End Sub
#End Region

#Region "select media dialog"
    ''' <summary>
    ''' Created with the form; its bookshelf event is attached in the constructor.
    ''' </summary>
    Private WithEvents dlgSet As MediaDlg = New MediaDlg()
    Private Sub miSelectStorageMedia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSelectStorageMedia.Click
        dlgSet.Show()
        dlgSet.RefreshList(oOpt.Bookshelf)
    End Sub

    ''' <summary>
    ''' Set before StopServer and read in ServerStopped to choose between restarting and hiding.
    ''' </summary>
    Private restart As Boolean
    ''' <summary>
    ''' A new bookshelf is stored, and the server is stopped and started again on it in ServerStopped.
    ''' </summary>
    Private Sub dlgSet_OnBookshelfChanged(ByVal path As String)
        oOpt.Bookshelf = path
        oOpt.SaveData()
        restart = True
        StopServer(oStrings.msg_app_brl_player_restarting, oStrings.msg_app_spk_player_restarting)
    End Sub
    ''' <summary>
    ''' Clearing restart makes ServerStopped hide the form instead of starting the server again.
    ''' </summary>
    Private Sub miExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        restart = False
        StopServer(oStrings.msg_app_brl_stopping_server, oStrings.msg_app_spk_stopping_server)
    End Sub
    ''' <summary>
    ''' A status box waits until the server process has ended, then calls ServerStopped.
    ''' </summary>
    Private Sub StopServer(ByVal brlMsg As String, ByVal spkMsg As String)
        ' When no server is running, ServerStopped is called directly with OK, so the restart or
        ' hide step still happens.
        If oPlayer.ServerStarted Then
            Pronto.StandardDialogs.StatusBox.Show(brlMsg, spkMsg, AddressOf oPlayer.StopServer, Nothing, AddressOf oPlayer.IsServerStopped, AddressOf ServerStopped)
        Else
            ServerStopped(DialogResult.OK)
        End If
    End Sub
    ''' <summary>
    ''' On restart the speed is applied and the bookshelf reloaded only if the server starts;
    ''' restart is cleared either way. res is not read.
    ''' </summary>
    Private Sub ServerStopped(ByVal res As DialogResult)
        If restart Then
            If oPlayer.StartServer(Path.Combine(oOpt.Bookshelf, "Daisy")) Then
                If (oOpt.SpeedValues.bRemSpeed) Then
                    oPlayer.Speed = oOpt.SpeedValues.nSpeed
                End If
                'load book list
                oPlayer.LoadBookShelf()
            End If
            restart = False
        Else
            'hide form
            Me.Hide()
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Marks that the device was switched on again.
    ''' </summary>
    Private Sub oMng_On_SwitchOn() Handles oMng.On_SwitchOn
        oPlayer.isSuspendPerformed = True
    End Sub


#Region "preparing media"
    ''' <summary>
    ''' newMedia and startPlayback carry state from NewBooklistAvailable to its dialog callback.
    ''' </summary>
    Private newMedia As String = Nothing
    Private startPlayback As Boolean = False
    ''' <summary>
    ''' Shown only when the form is visible and active; the status box runs PreparingMedia_callback
    ''' while it waits.
    ''' </summary>
    Private Sub ShowMessageBox() Handles oPlayer.ShowMessage
        If Me.Visible And oPlayer.Active Then
            Pronto.StandardDialogs.StatusBox.Show(oStrings.msg_app_preparing_media, oStrings.msg_app_preparing_media, AddressOf PreparingMedia_callback, Nothing, Nothing, Nothing, 500, 0, 500)
        End If
    End Sub
    ''' <summary>
    ''' Polls every 100 ms until media is available or the timeout is used up; the default 3000
    ''' allows at most 30 sleeps, about 3 seconds.
    ''' </summary>
    Private Sub PreparingMedia_callback(ByVal cookie As Object, Optional ByVal timeout As Integer = 3000)
        Dim i As Integer = 0
        While oPlayer.IsMediaAvailable() = False And i < timeout
            Threading.Thread.Sleep(100)
            i += 100
        End While
    End Sub
#End Region

#Region "ff and rew fields"
    ''' <summary>
    ''' Set by PlayStopFFW and PlayStopFBW and cleared only in StopFastPlayback, so at most one is
    ''' set at a time through these paths.
    ''' </summary>
    Private FFWPlaying As Boolean = False
    Private FBWPlaying As Boolean = False
#End Region

End Class
End Namespace '////end of namespace/////////////////

Imports Pronto.Strings
Imports Pronto

Imports Microsoft.WindowsCE.Forms

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Threading

Imports ProntoLib

Namespace DaisyReader.Player
''' <summary>
''' VB Call exe-server name for Daisy Player, Library for developers
''' </summary>
''' <remarks>Create this only *once* in application, otherwise you will get only crash (can't hook)</remarks>
<CLSCompliant(False)> Public Class Player
    Inherits MessageWindow
    Private Const VR_CMD_CANCEL As Integer = 2
    Private Const VR_CMD_CONFIRM As Integer = 3
    Private Const VR_CMD_0 As Integer = 10
    Private Const VR_CMD_1 As Integer = 11
    Private Const VR_CMD_2 As Integer = 12
    Private Const VR_CMD_3 As Integer = 13
    Private Const VR_CMD_4 As Integer = 14
    Private Const VR_CMD_5 As Integer = 15
    Private Const VR_CMD_6 As Integer = 16
    Private Const VR_CMD_7 As Integer = 17
    Private Const VR_CMD_8 As Integer = 18
    Private Const VR_CMD_9 As Integer = 19

    Private Const VR_CMD_BOOKMARK As Integer = 20
    Private Const VR_CMD_BOOKMARK_GOTO As Integer = 21
    Private Const VR_CMD_BOOKMARK_INSERT As Integer = 22
    Private Const VR_CMD_BOOKMARK_LIST As Integer = 23
    Private Const VR_CMD_BOOKMARK_REMOVE As Integer = 24
    Private Const VR_CMD_BOOKMARK_REMOVE_ALL As Integer = 25
    Private Const VR_CMD_BKVOLATILE As Integer = 26
    Private Const VR_CMD_BKVOLATILEINS As Integer = 27

    Private Const VR_CMD_TEXTNOTE_GOTO As Integer = 28
    Private Const VR_CMD_TEXTNOTE_INSERT As Integer = 29
    Private Const VR_CMD_TEXTNOTE_LIST As Integer = 30
    Private Const VR_CMD_TEXTNOTE_REMOVE As Integer = 31
    Private Const VR_CMD_TEXTNOTE_REMOVE_ALL As Integer = 32

    Private Const VR_CMD_ANNOTATION_GOTO As Integer = 33
    Private Const VR_CMD_ANNOTATION_LIST As Integer = 34
    Private Const VR_CMD_ANNOTATION_REMOVE As Integer = 35
    Private Const VR_CMD_ANNOTATION_REMOVE_ALL As Integer = 36

    Private Const VR_CMD_BOOKMARK_PREV As Integer = 37
    Private Const VR_CMD_BOOKMARK_NEXT As Integer = 38
    Private Const VR_CMD_TEXTNOTE_PREV As Integer = 39
    Private Const VR_CMD_TEXTNOTE_NEXT As Integer = 40
    Private Const VR_CMD_ANNOTATION_PREV As Integer = 41
    Private Const VR_CMD_ANNOTATION_NEXT As Integer = 42

    Private Const VR_CMD_LIST_BOOK As Integer = 60

    Private Const VR_CMD_WHERE_AM_I As Integer = 80
    Private Const VR_CMD_INFO As Integer = 81

    Private Const VR_CMD_REW_START As Integer = 100
    Private Const VR_CMD_REW_STOP As Integer = 101
    Private Const VR_CMD_PLAY_STOP As Integer = 102
    Private Const VR_CMD_PLAY As Integer = 103
    Private Const VR_CMD_STOP As Integer = 104
    Private Const VR_CMD_FF_START As Integer = 105
    Private Const VR_CMD_FF_STOP As Integer = 106
    Private Const VR_CMD_STOP_PB_AND_MSG As Integer = 107
    Private Const VR_CMD_RESUME_PB_AND_MSG As Integer = 108

    Private Const VR_CMD_SPEED_UP As Integer = 130
    Private Const VR_CMD_SPEED_DOWN As Integer = 131
    Private Const VR_CMD_TONE_UP As Integer = 132
    Private Const VR_CMD_TONE_DOWN As Integer = 133

    Private Const VR_CMD_TM_BEGIN_OF_LINE As Integer = 150
    Private Const VR_CMD_TM_END_OF_LINE As Integer = 151
    Private Const VR_CMD_TM_NEXT_CHAR As Integer = 152
    Private Const VR_CMD_TM_PREV_CHAR As Integer = 153
    Private Const VR_CMD_TM_NEXT_LINE As Integer = 154
    Private Const VR_CMD_TM_PREV_LINE As Integer = 155
    Private Const VR_CMD_TM_NEXT_PARA As Integer = 156
    Private Const VR_CMD_TM_PREV_PARA As Integer = 157
    Private Const VR_CMD_TM_NEXT_WORD As Integer = 158
    Private Const VR_CMD_TM_PREV_WORD As Integer = 159
    Private Const VR_CMD_TM_NEXT_PAGE As Integer = 160
    Private Const VR_CMD_TM_PREV_PAGE As Integer = 161
    Private Const VR_CMD_TM_CURRENT_WORD As Integer = 162
    Private Const VR_CMD_TM_CURRENT_LINE As Integer = 163
    Private Const VR_CMD_TM_SPELL_WORD As Integer = 164

    Private Const VR_CMD_PAGE As Integer = 200
    Private Const VR_CMD_BOOK_BEGIN As Integer = 201
    Private Const VR_CMD_BOOK_END As Integer = 202
    Private Const VR_CMD_ELEMENT_UP As Integer = 203
    Private Const VR_CMD_ELEMENT_DOWN As Integer = 204
    Private Const VR_CMD_NEXT_ELEMENT As Integer = 205
    Private Const VR_CMD_PREVIOUS_ELEMENT As Integer = 206

    Private Const VR_CMD_DESCRIBER As Integer = 230

    Private Const VR_CMD_INVALID_KEY As Integer = 250

    Private Const CMD_LINE_FMT As String = "{0} ""{1}"" ""{2}"""
    Private Const SERVER_PATH As String = "\pronto\daisy\daisyserver.exe"
    Private Const DEFAULT_BOOKSHELF As String = "\Storage Card\Daisy\"

    Private Const UM_SEND_CMD As Integer = &H8064 ' Send VR cmd to speech server
    Private Const UM_START_OF_SPEECH As Integer = &H8065 ' Start OF SPeech cmd to speech server
    Private Const UM_END_OF_SPEECH As Integer = &H8066    ' End of current speech cmd to speech server
    Private Const UM_SENDME_BOOKS As Integer = &H8067
    Private Const UM_CLOSE_BOOK As Integer = &H8068    ' Close current book Msg to server
    Private Const UM_OPEN_BOOK_AT As Integer = &H8069    ' Open Book Title Msg to server
    Private Const UM_PLAY_TITLE_AT As Integer = &H806A    ' PLay Book at title level Msg to server
    Private Const UM_CARD_CHANGED As Integer = &H806B
    Private Const UM_SPEED_GET As Integer = &H806C
    Private Const UM_SPEED_SET As Integer = &H806D
    Private Const UM_FIND_IN_BOOK As Integer = &H806E

    Private Const PM_BOOKLIST_START As Integer = &H80C8 ' msg received from server - book list start transmit
    Private Const PM_BOOKLIST_BOOK As Integer = &H80C9  ' msg received from server - book data send
    Private Const PM_BOOKLIST_END As Integer = &H80CA ' msg received from server - book list end transmit
    Private Const PM_TTS_MSG As Integer = &H80CB ' msg received from server - command or message to TTS engine
    Private Const PM_SET_AUDIO As Integer = &H80CC ' msg received from server - audio status change
    Private Const PM_PLAYER_PLAYING As Integer = &H80CD ' Player started or stoped
    Private Const PM_TTS_STOP As Integer = &H80CE ' TTS stoped - to be used in future versions
    Private Const PM_TTS_SPK_INT As Integer = &H80CF ' Speech engine process TTS Message
    Private Const PM_TTS_SPK_DEAD As Integer = &H80D0 'Speech engine is dead

    Private Const CMD_DELAY As Integer = 200

    Public Event SetAudio(ByVal [ON] As Boolean)
    Public Event TTSTalk(ByVal spData As SpeechData)
    Public Event TTSShutup()
    Public Event BooklistReady()
    Public Event NewBooklistAvailable(ByVal path As String)

    Public Event OnServerStoped()
    Public Event ShowMessage()

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Gives the server up to 100 × 100 ms, about 10 s, to exit after StopServer, and kills it
    ''' after that.
    ''' </summary>
    Public Sub Dispose()
        If bSrvStarted Then
            StopServer(Nothing)
            'Wait for server to exit
            For n = 1 To 100
                If server.HasExited Then Exit For
                Thread.Sleep(100)
            Next
            If Not server.HasExited Then
                'Try nasty exit
                server.Kill()
            End If
        End If
        server.Dispose()
        MyBase.Dispose()
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
        MyBase.Finalize()
    End Sub
#Region "Server management functions"
    Function StartServer(Optional ByVal bookShelf As String = Nothing) As Boolean
        If bSrvStarted Then Return False
        If bookShelf IsNot Nothing Then
            Me.crtBookshelf = bookShelf
        End If
        bMediaAvailable = IsMediaAvailable()
        ' The server gets three arguments: this window handle, the user path with a trailing
        ' backslash, and the bookshelf, for example 1234 "userpath\\" "\Storage Card\Daisy\". The
        ' backslash before the closing quote is doubled, or it would escape the quote.
        Dim arguments As String = String.Format(CMD_LINE_FMT, Hwnd.ToInt32, Pathes.User & "\\", crtBookshelf)
        server.StartInfo.Arguments = arguments
        server.StartInfo.FileName = SERVER_PATH
        If Not server.Start Then
            Return False
        End If
        ' Waits up to 20 × 100 ms, about 2 s, for a "Dialog" window whose title equals the
        ' bookshelf path. Without such a window the function returns False, and the started
        ' process is not stopped here.
        For n = 1 To 20
            wndSrv = Win32.FindWindow("Dialog", crtBookshelf)
            If wndSrv.ToInt32 Then
                ' The media handler and the watchdog are attached only after the server window is
                ' found, and StopServer detaches them again.
                AddHandler ProntoInputEx.OnMediaChanged, AddressOf Me.OnMediaChanged
                serverWatchDog = New Threading.Timer(New TimerCallback(AddressOf CheckServer), Nothing, 1000, 1000)
                bSrvStarted = True
                Exit For
            End If
            Thread.Sleep(100)
        Next
        Return bSrvStarted
    End Function

    ''' <summary>
    ''' When IsDead is False and VR_CMD_6 cannot be posted, the method returns with the started flag
    ''' still True. The watchdog is disposed in either case.
    ''' </summary>
    Sub StopServer(ByVal oCookie As Object, Optional ByVal IsDead As Boolean = False)
        If serverWatchDog IsNot Nothing Then
            serverWatchDog.Dispose()
        End If
        If Not bSrvStarted Then Exit Sub
        If Not IsDead AndAlso Not PostSrvMsg(VR_CMD_6) Then Exit Sub
        wndSrv = IntPtr.Zero
        bSrvStarted = False
        bLoading = False
        RemoveHandler ProntoInputEx.OnMediaChanged, AddressOf Me.OnMediaChanged
    End Sub
    Function IsServerStopped() As Boolean
        Return Me.server.HasExited
    End Function
    ''' <summary>
    ''' Runs on a timer thread once a second. It does not stop the server itself; it posts
    ''' PM_TTS_SPK_DEAD to this window so that StopServer and OnServerStoped run on the window
    ''' thread.
    ''' </summary>
    Private Sub CheckServer(ByVal state As Object)
        Try
            If Win32.IsWindow(Me.wndSrv) = 0 Then
                serverWatchDog.Dispose()
                serverWatchDog = Nothing
                Dim msg As Message = Message.Create(Me.Hwnd, PM_TTS_SPK_DEAD, IntPtr.Zero, IntPtr.Zero)
                MessageWindow.PostMessage(msg)
            End If
        Catch ex As NullReferenceException
            'Just return
        End Try
    End Sub
    ''' <summary>
    ''' With delay True, a command is dropped when it comes within CMD_DELAY ms of the previous
    ''' delayed call. The timestamp is updated even for dropped calls, so presses at 0, 150 and 300
    ''' ms send only the first one: 150 and 150 are both under 200. One timestamp is shared by every
    ''' delayed command, so a speed change right after an element jump is also dropped.
    ''' </summary>
    Private Sub SendVRCommand(ByVal cmd As Integer, Optional ByVal lParam As Integer = 0, Optional ByVal delay As Boolean = False)
        If Win32.IsWindow(wndSrv) = 0 Then Exit Sub
        Dim tc As Integer = Environment.TickCount
        Dim dt As Integer
        If delay Then
            dt = tc - Me.ts
            ' ts is reset before the check, so a steady stream of calls faster than CMD_DELAY
            ' keeps being rejected until there is a 200 ms pause.
            ts = tc
            If dt < CMD_DELAY Then Exit Sub
        End If
        Dim msg As Message = Message.Create(Me.wndSrv, UM_SEND_CMD, New IntPtr(cmd), New IntPtr(lParam))
        MessageWindow.PostMessage(msg)
    End Sub
    ''' <summary>
    ''' Returns False only when the server window is gone. A True result means the message was
    ''' posted, not that it was handled.
    ''' </summary>
    Private Function PostSrvMsg(ByVal msg As Integer, Optional ByVal wParam As Integer = 0, Optional ByVal lParam As Integer = 0) As Boolean
        If Win32.IsWindow(wndSrv) = 0 Then Return False
        Dim msgstruct As Message = Message.Create(Me.wndSrv, msg, New IntPtr(wParam), New IntPtr(lParam))
        MessageWindow.PostMessage(msgstruct)
        Return True
    End Function
    ''' <summary>
    ''' Blocks until the server handles the message. result is changed only when the window exists.
    ''' </summary>
    Private Function SendSrvMsg(ByVal msg As Integer, Optional ByRef result As Integer = 0, Optional ByVal wParam As Integer = 0, Optional ByVal lParam As Long = 0) As Boolean
        If Win32.IsWindow(wndSrv) = 0 Then Return False
        Dim msgstruct As Message = Message.Create(Me.wndSrv, msg, New IntPtr(wParam), New IntPtr(lParam))
        MessageWindow.SendMessage(msgstruct)
        result = msgstruct.Result.ToInt32
        Return True
    End Function
#End Region
    ''' <summary>
    ''' Read only list of books exposed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Booklist() As List(Of Book)
        Get
            ' This is the same list instance that WndProc clears and fills, not a copy.
            Return lsBooks
        End Get
    End Property
    ''' <summary>
    ''' Retransmit list and notify to caller event when finished<br/>
    ''' The player is also messaged the StopPlay() command.
    ''' </summary>
    ''' <remarks></remarks>
    Sub RefreshBookList()
        CancelAction()
        StopPlaying()
        SendSrvMsg(UM_SENDME_BOOKS, 0)
    End Sub
    ''' <summary>
    ''' This is not used externally
    ''' </summary>
    ''' <remarks></remarks>
    Sub LoadBookShelf()
        SendVRCommand(VR_CMD_LIST_BOOK)
    End Sub
    ''' <summary>
    ''' Open a book to play from the first page to the last
    ''' </summary>
    ''' <param name="b">The book you want to play</param>
    ''' <remarks></remarks>
    Sub PlayTitle(ByVal b As Book)
        PostSrvMsg(UM_PLAY_TITLE_AT, 0, b.dwBookData)
    End Sub
    ''' <summary>
    ''' Opens the book but the player must start playing with play() method
    ''' </summary>
    ''' <param name="b">The book to open</param>
    ''' <remarks></remarks>
    Sub OpenBook(ByVal b As Book)
        PostSrvMsg(UM_OPEN_BOOK_AT, 0, b.dwBookData)
    End Sub
    ''' <summary>
    ''' Close the current playing book.<br/>
    ''' This is not notified to the client but some incoming event will confirm this operation
    ''' </summary>
    ''' <remarks></remarks>
    Sub CloseBook()
        PostSrvMsg(UM_CLOSE_BOOK)
    End Sub
    ''' <summary>
    ''' Send a number digit by digit to the player server
    ''' </summary>
    ''' <param name="Number">numer to be converted and send to server digit by digit</param>
    ''' <remarks></remarks>
    Sub SendNumber(ByVal Number As String)
        Dim c As Char
        Dim n As Integer
        For n = 0 To Number.Length - 1
            c = Number(n)
            Select Case Val(c)
                Case 0 : SendVRCommand(VR_CMD_0)
                Case 1 : SendVRCommand(VR_CMD_1)
                Case 2 : SendVRCommand(VR_CMD_2)
                Case 3 : SendVRCommand(VR_CMD_3)
                Case 4 : SendVRCommand(VR_CMD_4)
                Case 5 : SendVRCommand(VR_CMD_5)
                Case 6 : SendVRCommand(VR_CMD_6)
                Case 7 : SendVRCommand(VR_CMD_7)
                Case 8 : SendVRCommand(VR_CMD_8)
                Case 9 : SendVRCommand(VR_CMD_9)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Sends the OK command used to acknoledged some functions in the player
    ''' </summary>
    ''' <remarks></remarks>
    Sub ConfirmAction()
        SendVRCommand(VR_CMD_CONFIRM)
    End Sub

    ''' <summary>
    ''' Send the cancel command used by player in some conditions
    ''' </summary>
    ''' <remarks></remarks>
    Sub CancelAction()
        SendVRCommand(VR_CMD_CANCEL)
    End Sub

    Sub StartOfSpeech()

    End Sub
    ''' <summary>
    ''' WARNING: This code has to be invoked only from inside the TTSTalk event code!
    ''' </summary>
    ''' <param name="spData">Speech Data acknoledge returned</param>
    ''' <remarks></remarks>
    Sub EndOfSpeech(ByVal spData As SpeechData)
        PostSrvMsg(UM_END_OF_SPEECH, spData.spID, spData.textLen)
    End Sub

    ''' <summary>
    ''' Toggle stop - start playing
    ''' </summary>
    ''' <remarks></remarks>
    Sub PlayStop()
        SendVRCommand(VR_CMD_PLAY_STOP)
    End Sub

    ''' <summary>
    ''' Start playing Fast Forward
    ''' </summary>
    ''' <remarks></remarks>
    Sub PlayFF()
        SendVRCommand(VR_CMD_FF_START)
    End Sub

    ''' <summary>
    ''' Stop playing Fast Forward
    ''' </summary>
    ''' <remarks></remarks>
    Sub StopFF()
        SendVRCommand(VR_CMD_FF_STOP)
    End Sub

    ''' <summary>
    ''' Start playing Rewind
    ''' </summary>
    ''' <remarks></remarks>
    Sub PlayREW()
        SendVRCommand(VR_CMD_REW_START)
    End Sub

    ''' <summary>
    ''' Stop playing Rewind
    ''' </summary>
    ''' <remarks></remarks>
    Sub StopREW()
        SendVRCommand(VR_CMD_REW_STOP)
    End Sub

    ''' <summary>
    ''' Start playing (no test done, unknown effect!!)
    ''' </summary>
    ''' <remarks></remarks>
    Sub Play()
        SendVRCommand(VR_CMD_PLAY)
    End Sub

    ''' <summary>
    ''' Stop playing
    ''' </summary>
    ''' <remarks></remarks>
    Sub StopPlaying()
        SendVRCommand(VR_CMD_STOP_PB_AND_MSG)
    End Sub
    ''' <summary>
    ''' This method is still not implemented
    ''' </summary>
    ''' <remarks>Use instead InsertBookmark()</remarks>
    Sub ToggleBookMark()
        SendVRCommand(VR_CMD_BOOKMARK)
    End Sub
    ''' <summary>
    ''' Insert a bookmark a the current reading position
    ''' </summary>
    ''' <remarks>Use this instead of ToggleBookMark()</remarks>
    Sub InsertBookmark()
        SendVRCommand(VR_CMD_BOOKMARK_INSERT)
    End Sub
    ''' <summary>
    ''' Insert a bookmark a the current reading position
    ''' </summary>
    ''' <remarks>Use this instead of ToggleBookMark()</remarks>
    Sub InsertBookmark(ByVal bookMark As Integer)
        SendVRCommand(VR_CMD_BOOKMARK_INSERT)
        SendNumber(bookMark.ToString)
        SendVRCommand(VR_CMD_CONFIRM)
    End Sub

    Sub RemoveBookMark(ByVal bookMark As Integer)
        SendVRCommand(VR_CMD_BOOKMARK_REMOVE)
        SendNumber(bookMark.ToString)
        SendVRCommand(VR_CMD_CONFIRM)
    End Sub
    Sub RemoveBookMark()
        SendVRCommand(VR_CMD_BOOKMARK_REMOVE)
    End Sub

    Sub GotoBookMark()
        SendVRCommand(VR_CMD_BOOKMARK_GOTO)
    End Sub

    Sub GotoBookMark(ByVal bookMark As Integer)
        SendVRCommand(VR_CMD_BOOKMARK_GOTO)
        SendNumber(bookMark.ToString)
        SendVRCommand(VR_CMD_PLAY)
    End Sub
    ''' <summary>
    ''' Play next bookmark
    ''' </summary>
    ''' <remarks></remarks>
    Sub NextBookmark()
        SendVRCommand(VR_CMD_BOOKMARK_NEXT, delay:=True)
    End Sub
    ''' <summary>
    ''' Play previous bookmark
    ''' </summary>
    ''' <remarks></remarks>
    Sub PreviousBookmark()
        SendVRCommand(VR_CMD_BOOKMARK_PREV, delay:=True)
    End Sub
    ''' <summary>
    ''' Remove all bookmarks in the book
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearBookmarks()
        SendVRCommand(VR_CMD_BOOKMARK_REMOVE_ALL)
    End Sub

    ''' <summary>
    ''' Send command to goto to a page. Must send number than confirm()
    ''' </summary>
    ''' <remarks></remarks>
    Sub GotoPage()
        SendVRCommand(VR_CMD_PAGE)
    End Sub

    ''' <summary>
    ''' Goto to a specific page
    ''' </summary>
    ''' <param name="Page"></param>
    ''' <remarks></remarks>
    Sub GotoPage(ByVal Page As Integer)
        SendVRCommand(VR_CMD_PAGE)
        SendNumber(Page.ToString)
        SendVRCommand(VR_CMD_CONFIRM)
    End Sub

    ''' <summary>
    ''' Goto start of book
    ''' </summary>
    ''' <remarks></remarks>
    Sub GotoStart()
        SendVRCommand(VR_CMD_BOOK_BEGIN, 0, True)
    End Sub
    ''' <summary>
    ''' Goto the end of the book
    ''' </summary>
    ''' <remarks></remarks>
    Sub GotoEnd()
        SendVRCommand(VR_CMD_BOOK_END, 0, True)
    End Sub

    Sub ElementUp()
        SendVRCommand(VR_CMD_ELEMENT_UP, 0, True)
    End Sub

    Sub ElementDown()
        SendVRCommand(VR_CMD_ELEMENT_DOWN, 0, True)
    End Sub

    Sub PrevElement()
        SendVRCommand(VR_CMD_PREVIOUS_ELEMENT, 0, True)
    End Sub

    Sub NextElement()
        SendVRCommand(VR_CMD_NEXT_ELEMENT, 0, True)
    End Sub

    Sub WhereAmI()
        SendVRCommand(VR_CMD_WHERE_AM_I)
    End Sub

    Sub BookInfo()
        SendVRCommand(VR_CMD_INFO)
    End Sub

    Sub KeyDescriber()
        SendVRCommand(VR_CMD_DESCRIBER)
    End Sub

    ReadOnly Property SpeedRange() As SpeedData
        Get
            Dim sd As SpeedData
            ' Each limit is a separate synchronous request. A field stays 0 when the server window
            ' is missing.
            SendSrvMsg(UM_SPEED_GET, sd.nMinSpd, ScaleType.SPEED_SCALE_DEFAULT, SpeedParam.SPD_MIN)
            SendSrvMsg(UM_SPEED_GET, sd.nNrmSpd, ScaleType.SPEED_SCALE_DEFAULT, SpeedParam.SPD_NORM)
            SendSrvMsg(UM_SPEED_GET, sd.nMaxSpd, ScaleType.SPEED_SCALE_DEFAULT, SpeedParam.SPD_MAX)
            Return sd
        End Get
    End Property

    Property Speed() As Integer
        Get
            Dim crtSpd As Integer = 0
            ' Returns 0 when the server window is missing.
            If Me.SendSrvMsg(UM_SPEED_GET, crtSpd, ScaleType.SPEED_SCALE_DEFAULT, SpeedParam.SPD_CRT) Then
                Return crtSpd
            End If
        End Get
        Set(ByVal value As Integer)
            ' Posted, so the new speed is not confirmed and the getter may still show the old
            ' value just after this.
            PostSrvMsg(UM_SPEED_SET, ScaleType.SPEED_SCALE_DEFAULT, value)
        End Set
    End Property
    ''' <summary>
    ''' Increase Playback Speed by delta value
    ''' </summary>
    ''' <remarks></remarks>
    Sub IncreaseSpeed()
        SendVRCommand(VR_CMD_SPEED_UP, 0, True)
    End Sub
    ''' <summary>
    ''' Decrease playback Speed by delta value
    ''' </summary>
    ''' <remarks></remarks>
    Sub DecreaseSpeed()
        SendVRCommand(VR_CMD_SPEED_DOWN, 0, True)
    End Sub

    ''' <summary>
    ''' Find text in current book
    ''' </summary>
    ''' <param name="Text">Text to be found</param>
    ''' <param name="Direction"> specifies the search direction, 0 = up or 1 = down.</param>
    ''' <param name="titlesOnly">If true search only in titles, not in pages</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Find(ByVal Text As String, ByVal Direction As Integer, ByVal titlesOnly As Boolean) As Boolean
        ' Sends the search as WM_COPYDATA with dwData UM_FIND_IN_BOOK and this window handle as
        ' wParam.
        Dim cds As Win32.COPYDATASTRUCT
        cds.dwData = UM_FIND_IN_BOOK
        Dim fd As FindData
        ' The titles-only flag is sent as -1 for True and 0 for False.
        fd.bTitlesOnly = IIf(titlesOnly, -1, 0)
        fd.nDirection = Direction
        ' At most 1023 characters of the search text are sent; longer text is cut.
        If Text.Length < 1024 Then
            fd.szText = Text
        Else
            fd.szText = Text.Substring(0, 1023)
        End If
        cds.cbData = Marshal.SizeOf(GetType(FindData))
        cds.lpData = Marshal.AllocHGlobal(cds.cbData)
        Marshal.StructureToPtr(fd, cds.lpData, False)
        Dim foundText As Boolean
        Dim ptrCDS As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Win32.COPYDATASTRUCT)))
        Marshal.StructureToPtr(cds, ptrCDS, False)
        Dim result As Integer = 0
        SendSrvMsg(Win32.WM_COPYDATA, result, Hwnd.ToInt32, ptrCDS.ToInt64)
        foundText = result <> 0
        ' Both unmanaged blocks can be freed here because SendMessage returns only after the
        ' server has handled the data.
        Marshal.FreeHGlobal(cds.lpData)
        Marshal.FreeHGlobal(ptrCDS)
        Return foundText
    End Function

    ''' <summary>
    ''' Handler that catches memory card insetion or removal and change book list accordingly
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="inserted"></param>
    ''' <remarks></remarks>
    Private Sub OnMediaChanged(ByVal path As String, ByVal inserted As Boolean)
        ' The first media change after isSuspendPerformed is set raises ShowMessage once and
        ' clears the flag.
        If Me.isSuspendPerformed Then
            RaiseEvent ShowMessage()
            Me.isSuspendPerformed = False
        End If
        Dim status As String = "removed: "
        If inserted Then status = "inserted: "
        Dim newShelf As String = IO.Path.Combine(path, "Daisy")
        ' A card path that is not the current bookshelf only raises NewBooklistAvailable, and only
        ' when it was inserted, has a Daisy folder and the player is active.
        If String.Compare(newShelf, crtBookshelf) <> 0 Then
            ' Us our prefered shelf notify if new content become available
            If inserted AndAlso Directory.Exists(newShelf) AndAlso bPlayerActive Then
                RaiseEvent NewBooklistAvailable(path)
            End If
            Exit Sub
        End If
        ' It's our bookshelf
        If bMediaAvailable AndAlso (inserted) Then
            Exit Sub
        End If
        bMediaAvailable = inserted
        Dim insFlg As Integer = 0
        If inserted Then insFlg = 1
        ' The server is told about the card and asked for a new list only while Active is True.
        ' CardInserted is updated either way.
        If bPlayerActive Then
            SendSrvMsg(UM_CARD_CHANGED, 0, 0, insFlg)
            If inserted Then LoadBookShelf()
        End If
    End Sub

    Function IsMediaAvailable() As Boolean
        Return Directory.Exists(crtBookshelf)
    End Function

    ''' <summary>
    ''' Return wether the server is started or not (does not check if it is stoped, use in this case the event notification)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ServerStarted() As Boolean
        Get
            Return bSrvStarted
        End Get
    End Property

    ReadOnly Property Loading() As Boolean
        Get
            Return Me.bLoading
        End Get
    End Property

    ReadOnly Property Playing() As Boolean
        Get
            Return bPlaying
        End Get
    End Property
    Property Active() As Boolean
        Get
            Return bPlayerActive
        End Get
        Set(ByVal value As Boolean)
            bPlayerActive = value
        End Set
    End Property

    ReadOnly Property CardInserted() As Boolean
        Get
            Return Me.bMediaAvailable
        End Get
    End Property

    ''' <summary>
    ''' Messages from the server arrive here on the window thread. The handlers return from WndProc
    ''' early when they have set m.Result themselves.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        Dim sData As Win32.COPYDATASTRUCT
        Select Case m.Msg
            Case PM_TTS_SPK_DEAD
                StopServer(Nothing, True)
                RaiseEvent OnServerStoped()
            Case PM_TTS_SPK_INT
                ' Items come out in the order PM_TTS_MSG queued them, one per posted
                ' PM_TTS_SPK_INT.
                Dim spData As SpeechData = Me.speechQueue.Dequeue
                If spData Is Nothing Then Exit Sub
                RaiseEvent TTSTalk(spData)
                Exit Sub
            Case Win32.WM_COPYDATA
                sData = CType(Marshal.PtrToStructure(m.LParam, GetType(Win32.COPYDATASTRUCT)), Win32.COPYDATASTRUCT)
                Select Case sData.dwData
                    ' Each speech text gets a new id. The id is returned to the server as the
                    ' result of its SendMessage, and the same id must come back through
                    ' EndOfSpeech.
                    Case PM_TTS_MSG
                        Dim msg As String = Marshal.PtrToStringUni(sData.lpData)
                        ' Only the exact text "msg_loading_book" turns Loading on. Any other
                        ' speech message turns it off again.
                        If msg = "msg_loading_book" Then
                            bLoading = True
                        ElseIf bLoading Then
                            bLoading = False
                        End If
                        nCrtSpIDCnt += 1
                        m.Result = New IntPtr(nCrtSpIDCnt)
                        speechQueue.Enqueue(New SpeechData(nCrtSpIDCnt, msg.Length, msg))
                        ' TTSTalk is raised later from a posted PM_TTS_SPK_INT, not inside this
                        ' handler, so event code runs after the server's SendMessage call has
                        ' returned.
                        Dim spkMsg As Message = Message.Create(Me.Hwnd, PM_TTS_SPK_INT, New IntPtr(nCrtSpIDCnt), IntPtr.Zero)
                        MessageWindow.PostMessage(spkMsg)
                        System.Threading.Thread.Sleep(5)
                        Exit Sub
                    Case PM_BOOKLIST_BOOK
                        ' Each book arrives as its own WM_COPYDATA and is appended. The list is
                        ' emptied by PM_BOOKLIST_START and announced by PM_BOOKLIST_END, both of
                        ' which arrive as plain messages.
                        Dim book As Book = CType(Marshal.PtrToStructure(sData.lpData, GetType(Book)), Book)
                        Me.lsBooks.Add(book)
                        m.Result = New IntPtr(1) ' returns 1 = less than 2gb of mem, ok
                        Exit Sub
                    ' Nothing is done for this code inside WM_COPYDATA. BooklistReady is raised
                    ' only by the outer PM_BOOKLIST_END case.
                    Case PM_BOOKLIST_END
                        'Downloading list done
                End Select
            Case PM_TTS_STOP
                RaiseEvent TTSShutup()

            Case PM_SET_AUDIO
                'This msg is received only when VR_CMD_KEYBOARD_ON_OFF is transmited
                RaiseEvent SetAudio(CType(m.LParam, Integer) <> 0)

            Case PM_PLAYER_PLAYING
                bPlaying = CType(m.LParam, Integer) <> 0
            Case PM_BOOKLIST_START
                Me.lsBooks.Clear()
            Case PM_BOOKLIST_END
                RaiseEvent BooklistReady()
        End Select
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Counter for speech ids, incremented before use, so the first id is 1.
    ''' </summary>
    Private nCrtSpIDCnt As UInteger = 0

    Private server As New Process
    Private crtBookshelf As String = DEFAULT_BOOKSHELF
    Private serverWatchDog As Threading.Timer
    Private wndSrv As IntPtr

    ''' <summary>
    ''' Evaluated at construction against DEFAULT_BOOKSHELF. StartServer evaluates it again with the
    ''' chosen shelf.
    ''' </summary>
    Private bMediaAvailable As Boolean = IsMediaAvailable()
    Private bPlayerActive As Boolean
    Public isSuspendPerformed As Boolean
    Private lsBooks As New List(Of Book)
    Private bPlaying As Boolean = False
    Private bSrvStarted As Boolean = False
    Private bLoading As Boolean = False

    ''' <summary>
    ''' Holds speech texts between PM_TTS_MSG and the posted PM_TTS_SPK_INT that raises TTSTalk.
    ''' </summary>
    Private speechQueue As New Queue(Of SpeechData)(10)

    Private ts As Integer = Environment.TickCount
End Class

''' <summary>
''' Currently processed Play request or status general speech informations about the current playing text.
''' </summary>
''' <remarks>Read only change data triggers try bug!!</remarks>
<CLSCompliant(False)> Public Class SpeechData
    Public spID As UInt32
    Public textLen As Integer
    Public msg As String

    Public Sub New(ByVal spID As UInt32, ByVal textLen As Integer, ByVal msg As String)
        Me.spID = spID
        Me.textLen = textLen
        Me.msg = msg
    End Sub
End Class
End Namespace

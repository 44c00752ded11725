' Wraps an external player server process, "\Pronto\xasrv.exe", in a hidden message window that
' controls it with window messages. The constructor starts the server, passing this window's
' handle, then polls until the server's own window appears, and keeps that handle in pSrvHnd.
' Control calls post or send messages to that handle. The server reports back to this window, and
' WndProc turns those replies into events. Volume, balance and equalizer settings are cached
' locally, so their getters never query the server.
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices

Public Class Mp3PlayerEx
    Inherits MessageWindow

#Region "Externals"

    Public Declare Function FindWindow Lib "coredll" (ByVal ClassName As String, ByVal WindowName As String) As IntPtr

    ''' <summary>
    ''' The lParam is declared as String, so Play can pass a file path directly as WM_SETTEXT text.
    ''' </summary>
    Public Declare Function SendMsg Lib "coredll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal nMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As IntPtr

    Public Declare Sub PostMsg Lib "coredll" Alias "PostMessage" (ByVal hWnd As IntPtr, ByVal nMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer)

#End Region

#Region "Messages"
    Public Const WM_APP As Integer = &H8000
    Public Const WM_CLOSE As Integer = &H10
    Public Const WM_QUIT As Integer = &H12
    Public Const WM_SETTEXT As Integer = &HC
    Public Const WM_COPYDATA As Integer = &H4A  ' Win32: 0x0000004A

    ''' <summary>
    ''' Messages the server posts back to this window; WndProc matches them.
    ''' </summary>
    Private Enum XAMsg
        TimeCode = WM_APP + 21
        StateChanged = WM_APP + 22
        Info = WM_APP + 23
        Volume = WM_APP + 24
        Balance = WM_APP + 25
        [Error] = WM_APP + 26
    End Enum

#End Region

#Region "Types"
    Public Enum PlayerError
        CannotStartPlayback
    End Enum

    Public Enum PlayerState
        Playing
        Paused
        Stopped
    End Enum


    Public Class Range
        Public nMin, nMax As Integer
        Public Sub New(ByVal nMin As Integer, ByVal nMax As Integer)
            Me.nMin = nMin : Me.nMax = nMax
        End Sub
    End Class

    ''' <summary>
    ''' Sequential layout so PtrToStructure can fill the four Int32 fields, in this order, from the
    ''' block the server sends.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Class Info
        Public nDuration As Integer
        Public nBitrate As Integer
        Public nChannels As Integer
        Public nFrequency As Integer
    End Class

    ''' <summary>
    ''' Mirrors the Win32 COPYDATASTRUCT that arrives through the lParam of WM_COPYDATA.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Class COPYDATASTRUCT
        Public dwData As Integer
        Public cbData As Integer
        Public lpData As IntPtr
    End Class

#End Region

#Region "Events"
    Public Event OnStateChanged(ByVal nState As PlayerState)
    Public Event OnTimeCode(ByVal nSecs As Integer, ByVal nTime As Integer)
    Public Event OnVolumeChanged(ByVal nVolume As Integer)
    Public Event OnBalanceChanged(ByVal nBalance As Integer)
    Public Event OnInfoAvailable(ByVal oInfo As Info)
    Public Event OnPlayerError(ByVal err As PlayerError)
#End Region

#Region "Constants"
    Private Const sXaSrvPath As String = "\Pronto\xasrv.exe"
    Private Const EQ_BANDS As Integer = 10
    Private Const UM_PAUSE As Integer = WM_APP + 1    ' Pause
    Private Const UM_RESUME As Integer = WM_APP + 2   ' Resume
    Private Const UM_STOP As Integer = WM_APP + 3     ' Stop
    Private Const UM_SEEK As Integer = WM_APP + 4     ' seek to UM_SEEK in sec
    Private Const UM_SET_VOL As Integer = WM_APP + 5  ' Set player volume to UM_SET_VOL(0 to 100)
    Private Const UM_GET_VOL As Integer = WM_APP + 6  ' Get player volume; returns UM_GET_VOL(0 to 100)
    Private Const UM_SET_BAL As Integer = WM_APP + 7  ' Set player balance to UM_SET_BAL(0 to 100)
    Private Const UM_GET_BAL As Integer = WM_APP + 8  ' Get player balance; returns UM_GET_BAL(0 to 100)
    Private Const UM_TOGG_EQ As Integer = WM_APP + 9  ' Toggle equalizer; WPARAM > 0 is ON, <=0 is OFF
    Private Const UM_SET_EQ_BAND As Integer = WM_APP + 10 ' Set equalizer; WPARAM is band number, LPARAM is gain
    Private Const UM_SET_RATE As Integer = WM_APP + 110
    Private Const UM_GET_RATE As Integer = WM_APP + 111
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Zero means no server window, and every sender except the Rate setter checks it before
    ''' messaging.
    ''' </summary>
    Private pSrvHnd As System.IntPtr
    Private oVolRange As Range
    Private oBalRange As Range
    Private nVolume As Integer
    Private nBalance As Integer
    Private bEqEnabled As Boolean
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Technology is compared case-insensitively, and unknown values get the same " 0" suffix as
    ''' "DIRECTSHOW".
    ''' </summary>
    Public Sub New(Optional ByVal Technology As String = "DIRECTSHOW")

        Dim sWinHandle As String
        Select Case UCase$(Technology)
            ' For a window handle of 1234, the argument becomes "1234 0" (or "1234 1" for
            ' "XAUDIO"), and the same string is later searched for as the server window's title.
            Case "DIRECTSHOW" : sWinHandle = Me.Hwnd.ToInt64.ToString & " 0"
            Case "XAUDIO"     : sWinHandle = Me.Hwnd.ToInt64.ToString & " 1"
            Case Else         : sWinHandle = Me.Hwnd.ToInt64.ToString & " 0"
        End Select

        Dim oProc As System.Diagnostics.Process = System.Diagnostics.Process.Start(sXaSrvPath, sWinHandle)

        ' wait for player startup
        Threading.Thread.Sleep(100)

        Me.pSrvHnd = System.IntPtr.Zero
        ' Polls up to 500 times at 10 ms intervals after the initial 100 ms, so it gives up after
        ' roughly 5.1 seconds plus FindWindow time.
        For nTry As Integer = 1 To 500
            Me.pSrvHnd = FindWindow("Dialog", sWinHandle)
            If Me.pSrvHnd.ToInt32 <> 0 Then Exit For
            Threading.Thread.Sleep(10)
        Next

        ' throw exception in case of failure
        If Me.pSrvHnd.ToInt32 = 0 Then
            If oProc IsNot Nothing Then
                Try : oProc.Kill() : Catch : End Try
                oProc.Dispose()
            End If
            Throw New Exception("XASrv window not found!")
        End If
        If oProc IsNot Nothing Then oProc.Dispose()

        ' set initials
        Me.oVolRange = New Range(0, 100)
        Me.oBalRange = New Range(0, 100)

        ' The setters post the starting state to the now-known server: equalizer off, volume 100,
        ' balance 50.
        Me.Eq = False
        Me.Volume = 100
        Me.Balance = 50

    End Sub

    ''' <summary>
    ''' Posting WM_QUIT asks the server's message loop to end. Finalization is suppressed because
    ''' cleanup already ran.
    ''' </summary>
    Public Sub Dispose()
        If Me.pSrvHnd.ToInt32 <> 0 Then PostMsg(Me.pSrvHnd, WM_QUIT, 0, 0)
        MyBase.Dispose()
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Finalize()
        Dispose()
    End Sub

#End Region

#Region "Public Methods"
    Public Sub Play(ByVal sFile As String)
        ' This is synchronous, unlike the other commands, because SendMessage must hand over the
        ' string while it is still valid.
        If Me.pSrvHnd.ToInt32 <> 0 Then SendMsg(Me.pSrvHnd, WM_SETTEXT, 0, sFile)
    End Sub

    Public Sub Pause()
        If Me.pSrvHnd.ToInt32 <> 0 Then PostMsg(Me.pSrvHnd, UM_PAUSE, 0, 0)
    End Sub

    Public Sub [Resume]()
        If Me.pSrvHnd.ToInt32 <> 0 Then PostMsg(Me.pSrvHnd, UM_RESUME, 0, 0)
    End Sub

    Public Sub [Stop]()
        If Me.pSrvHnd.ToInt32 <> 0 Then PostMsg(Me.pSrvHnd, UM_STOP, 0, 0)
    End Sub

    ''' <summary>
    ''' The seek position in seconds travels in wParam.
    ''' </summary>
    Public Sub SeekToTime(ByVal nSec As Integer)
        If Me.pSrvHnd.ToInt32 <> 0 Then PostMsg(Me.pSrvHnd, UM_SEEK, nSec, 0)
    End Sub

    Public Sub SetEqBands(ByVal arBands As Integer())
        ' The Static array remembers the last gains sent, so only changed bands are posted.
        ' Because it starts at zero, a first call with all zeros posts nothing. arBands needs at
        ' least EQ_BANDS entries.
        Static arMyBands(EQ_BANDS) As Integer
        For nBand As Integer = 0 To EQ_BANDS - 1
            If arMyBands(nBand) <> arBands(nBand) Then
                arMyBands(nBand) = arBands(nBand)
                If Me.pSrvHnd.ToInt32 = 0 Then Exit For
                PostMsg(Me.pSrvHnd, UM_SET_EQ_BAND, nBand, arMyBands(nBand))
            End If
        Next
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Fixed at 0..100 in the constructor; the setters do not enforce it.
    ''' </summary>
    Public ReadOnly Property VolumeRange() As Range
        Get
            Return Me.oVolRange
        End Get
    End Property
    Public ReadOnly Property BalanceRange() As Range
        Get
            Return Me.oBalRange
        End Get
    End Property
    ''' <summary>
    ''' The setter caches the value first, so the getter returns the last requested volume even when
    ''' no message is sent.
    ''' </summary>
    Public Property Volume() As Integer
        Get
            Return Me.nVolume
        End Get
        Set(ByVal value As Integer)
            Me.nVolume = value
            If Me.pSrvHnd.ToInt32 <> 0 Then PostMsg(Me.pSrvHnd, UM_SET_VOL, value, 0)
        End Set
    End Property
    Public Property Balance() As Integer
        Get
            Return Me.nBalance
        End Get
        Set(ByVal value As Integer)
            Me.nBalance = value
            If Me.pSrvHnd.ToInt32 <> 0 Then PostMsg(Me.pSrvHnd, UM_SET_BAL, value, 0)
        End Set
    End Property
    Public Property Eq() As Boolean
        Get
            Return Me.bEqEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.bEqEnabled = value
            ' The Boolean is converted to wParam 1 or 0, since the server treats wParam > 0 as on.
            Dim i As Integer = 0 : If value Then i = 1 Else i = 0
            If Me.pSrvHnd.ToInt32 <> 0 Then PostMsg(Me.pSrvHnd, UM_TOGG_EQ, i, 0)
        End Set
    End Property
    Public Property Rate As Integer
        Get
            Dim nRate As Integer
            Return nRate
        End Get
        Set(ByVal s As Integer)
            PostMsg(Me.pSrvHnd, UM_SET_RATE, s, 0)
        End Set
    End Property
#End Region

#Region "Overrides"
    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        ' Each message is first cast to XAMsg. Values outside the enum, except WM_COPYDATA, fall
        ' through untouched to the base handler.
        Select Case CType(m.Msg, XAMsg)
            ' wParam carries the enum value for error and state messages, and the raw number for
            ' volume and balance.
            Case XAMsg.Error : RaiseEvent OnPlayerError(CType(m.WParam.ToInt32, PlayerError))
            Case XAMsg.StateChanged : RaiseEvent OnStateChanged(CType(m.WParam.ToInt32, PlayerState))
            Case XAMsg.TimeCode : RaiseEvent OnTimeCode(m.WParam.ToInt32, m.LParam.ToInt32)
            Case XAMsg.Volume : RaiseEvent OnVolumeChanged(m.WParam.ToInt32)
            Case XAMsg.Balance : RaiseEvent OnBalanceChanged(m.WParam.ToInt32)
            ' Unpacking takes two steps: lParam points to a COPYDATASTRUCT, and its lpData points
            ' to the Info fields.
            Case WM_COPYDATA
                Dim cpdata As New COPYDATASTRUCT
                Dim oInfo As New Info
                Marshal.PtrToStructure(m.LParam, cpdata)
                Marshal.PtrToStructure(cpdata.lpData, oInfo)
                RaiseEvent OnInfoAvailable(oInfo)
                ' A result of 1 tells the sending server that the copied data was processed.
                m.Result = New System.IntPtr(1)
        End Select
        ' The base handler runs for every message, including those already turned into events.
        MyBase.WndProc(m)
    End Sub
#End Region

End Class

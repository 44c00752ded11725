' Wraps a native recording helper library and a DirectShow-backed MP3 player behind one message
' window. The constructors create the player and give this window's handle to the native library.
' The library then posts begin, progress, complete and pause messages, which wndProc turns into
' events; its max-time and end-of-file messages instead trigger a native stop. Recording goes
' through the native library. Playback, pause, resume, rate and volume go to the player, whose
' state changes are relayed as the same begin, paused and complete events. Instance lazily creates
' one shared object, and Dispose or the finalizer stop and terminate the native side once.
Imports System.Runtime.InteropServices
Public Class SoundRecorder
    Inherits Microsoft.WindowsCE.Forms.MessageWindow

    ''' <summary>
    ''' Message numbers the native library posts to this window; for the progress messages wParam
    ''' and lParam are raised as elapsed and maximum time.
    ''' </summary>
    Private Const UM_REC_BEGIN As Int16 = &H401S
    Private Const UM_REC_MAX_TIME As Int16 = &H402S
    Private Const UM_REC_PROGRESS As Int16 = &H403S
    Private Const UM_REC_COMPLETE As Int16 = &H404S
    Private Const UM_PLAY_BEGIN As Int16 = &H405S
    Private Const UM_PLAY_EOF As Int16 = &H406S
    Private Const UM_PLAY_PROGRESS As Int16 = &H407S
    Private Const UM_PLAY_COMPLETE As Int16 = &H408S
    Private Const UM_PAUSE As Int16 = &H409S
    Public Delegate Sub OnRecordingBeginEventHandler()
    Public Event OnRecordingBegin As OnRecordingBeginEventHandler
    Public Delegate Sub OnRecordingCompleteEventHandler()
    Public Event OnRecordingComplete As OnRecordingCompleteEventHandler
    Public Delegate Sub OnPlayBeginEventHandler()
    Public Event OnPlayBegin As OnPlayBeginEventHandler
    Public Delegate Sub OnPlayCompleteEventHandler()
    Public Event OnPlayComplete As OnPlayCompleteEventHandler
    Public Delegate Sub OnPausedEventHandler()
    Public Event OnPaused As OnPausedEventHandler
    Public Delegate Sub OnRecordingProgressEventHandler(ByVal ElapsedTime As Integer, ByVal MaxTime As Integer)
    Public Event OnRecordingProgress As OnRecordingProgressEventHandler
    Public Delegate Sub OnPlaybackProgressEventHandler(ByVal ElapsedTime As Integer, ByVal MaxTime As Integer)
    Public Event OnPlaybackProgress As OnPlaybackProgressEventHandler
    Private disposed As Boolean = False
    Private AudioDevice As String

    ''' <summary>
    ''' Device numbers follow ChangeDevice and the constructors: 0 for internal, 1 for USB, 2 for
    ''' Bluetooth.
    ''' </summary>
    Private Declare Function SRGetChannels Lib "NativeHelpers" (ByVal deviceID As Integer) As Integer
    Private Declare Function SRAudioSetGain Lib "NativeHelpers" (ByVal gainVal As Integer, ByVal dividerVal As Integer, ByVal deviceID As Integer) As Boolean
    Private Declare Function SRAudioGetGain Lib "NativeHelpers" (ByVal deviceID As Integer) As Integer
    Private Declare Function SRCheckRecord Lib "NativeHelpers" (ByVal device As Integer) As Integer
    Private Declare Function SRChangeDevice Lib "NativeHelpers" (ByVal inputDevice As Integer, ByVal outputDevice As Integer) As Integer
    Private Declare Function SRInitialize Lib "NativeHelpers" (ByVal Hwnd As Integer) As Integer
    Private Declare Function SRInitializeEx2 Lib "NativeHelpers" (ByVal inputDevice As Integer, ByVal outputDevice As Integer, ByVal Hwnd As Integer) As Boolean
    Private Declare Function SRTerminate Lib "NativeHelpers" () As Integer
    Private Declare Function SRRecord Lib "NativeHelpers" (ByVal Format As Int16, ByVal Stereo As Int16, ByVal BPS As Int16, ByVal SampleRate As Integer, ByVal BitRate As Integer, ByVal FileName As String, ByVal MaxTime As Integer, ByVal Encoding As String) As Integer
    Private Declare Function SRPlayback Lib "NativeHelpers" (ByRef FileName As String) As Integer
    Private Declare Function SRStop Lib "NativeHelpers" () As Integer
    Private Declare Function SRPausePlayback Lib "NativeHelpers" () As Integer
    Private Declare Function SRResumePlayback Lib "NativeHelpers" () As Integer
    Private Declare Function SRSetPlaybackRate Lib "NativeHelpers" (ByRef Percent As Double) As Integer
    Private Declare Function SRSetPlaybackVolume Lib "NativeHelpers" (ByRef Percent As Double) As Integer

#Region "MessagePump"

    ''' <summary>
    ''' Only unrecognised messages reach the base handler; the handled ones are consumed here.
    ''' </summary>
    Protected Overrides Sub wndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        Select Case m.Msg
            Case UM_REC_PROGRESS
                RaiseEvent OnRecordingProgress(m.WParam.ToInt32(), m.LParam.ToInt32())
                Exit Select
            Case UM_PLAY_PROGRESS
                RaiseEvent OnPlaybackProgress(m.WParam.ToInt32(), m.LParam.ToInt32())
                Exit Select
            Case UM_REC_BEGIN
                RaiseEvent OnRecordingBegin()
                Exit Select
            Case UM_REC_COMPLETE
                RaiseEvent OnRecordingComplete()
                Exit Select
            Case UM_PLAY_BEGIN
                RaiseEvent OnPlayBegin()
                Exit Select
            ' These two messages raise no event themselves; they only call the native stop.
            Case UM_REC_MAX_TIME
                SRStop()
                Exit Select
            Case UM_PLAY_EOF
                SRStop()
                Exit Select
            Case UM_PLAY_COMPLETE
                RaiseEvent OnPlayComplete()
                Exit Select
            Case UM_PAUSE
                RaiseEvent OnPaused()
                Exit Select
            Case Else
                MyBase.wndProc(m)
                Exit Select
        End Select
    End Sub

#End Region
#Region "SoundRecorder instance"
    '   Instantiates us as a singleton, so that when it is passed to native code, 
    '       it doesn't get lost and become unrecognized (and result in memory failure)
    Private Shared [lock] As Object = New Object()
    Private Shared _sr As SoundRecorder = Nothing
    ''' <summary>
    ''' Created on first read under a shared lock so concurrent callers get the same object; it uses
    ''' the parameterless constructor, so the input device is 0.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As SoundRecorder
        Get
            SyncLock [lock]
                If _sr Is Nothing Then
                    _sr = New SoundRecorder()
                End If
                Return _sr
            End SyncLock
        End Get
    End Property
#End Region

    'This call blocks record until Stop() is called
    Public Sub Record(ByVal FileName As String, Optional ByVal MaxTime As Integer = 0, Optional ByVal SampleRate As Integer = 8000, Optional ByVal BitRate As Integer = 64, Optional ByVal Encoding As String = "MP3", Optional ByVal format As Int16 = 1, Optional ByVal Stereo As Int16 = 0, Optional ByVal BPS As Int16 = 16)
        ' For MP3 the sample rate must be 44100 or 48000: the default 8000 becomes 44100, while
        ' 48000 is kept. Other encodings pass the rate unchanged.
        If Encoding = "MP3" AndAlso SampleRate <> 44100 AndAlso SampleRate <> 48000 Then SampleRate = 44100
        ' The native call takes format, channel count and bits per sample first, in a different
        ' order from this method's parameters.
        SRRecord(format, Stereo, BPS, SampleRate, BitRate, FileName, MaxTime, Encoding)
    End Sub

    ''' <summary>
    ''' Playback uses the MP3 player rather than the native library; its begin, pause and completion
    ''' arrive through mp3player_OnStateChanged.
    ''' </summary>
    Public Sub Playback(ByVal FileName As String)
        player.Play(FileName)
    End Sub

    ''' <summary>
    ''' Stops both the player and any native recording, so it ends whichever one is active.
    ''' </summary>
    Public Sub [Stop]()
        player.Stop()
        SRStop()
    End Sub

    Public Sub PausePlayback()
        player.Pause()
    End Sub

    Public Sub ResumePlayback()
        player.Resume()
    End Sub

    ''' <summary>
    ''' Passed to the player unchanged; no range is enforced here, unlike PlaybackVolume.
    ''' </summary>
    Public WriteOnly Property PlaybackRate() As Integer
        Set(ByVal value As Integer)
            player.Rate = value
        End Set
    End Property

    Public WriteOnly Property PlaybackVolume() As Integer
        Set(ByVal value As Integer)
            ' Clamped to 0 through 100, so 150 becomes 100 and -5 becomes 0.
            If value < 0 Then value = 0
            If value > 100 Then value = 100
            player.Volume = value
        End Set
    End Property

    ''' <summary>
    ''' Only "USB", in any case, is handled. It returns the channel count when SRCheckRecord(1)
    ''' reports 1, and 0 otherwise. Other names leave the Select without a Return, so the property
    ''' yields the Integer default 0.
    ''' </summary>
    Public ReadOnly Property GetMicChannels(Optional ByVal Device As String = "USB") As Integer
        Get
            Select Case UCase(Device)
                Case "USB"
                    If SRCheckRecord(1) = 1 Then
                        Return SRGetChannels(1)
                    End If
                    Return 0
                Case Else

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Gain is read and written only for device number 1, with 10 passed as the divider. Other
    ''' names do nothing on set and give 0 on get.
    ''' </summary>
    Public Property MicrophoneVolume(Optional ByVal Device As String = "USB") As Integer
        Get
            Select Case UCase(Device)
                Case "USB"
                    Return SRAudioGetGain(1)
                Case Else

            End Select
        End Get
        Set(ByVal value As Integer)
            Select Case UCase(Device)
                Case "USB"
                    SRAudioSetGain(value, 10, 1)
                Case Else

            End Select
        End Set
    End Property

    Public ReadOnly Property DeviceCheckRecord(ByVal device As Integer) As Integer
        Get
            Return SRCheckRecord(device)
        End Get
    End Property

    ''' <summary>
    ''' Stores the upper-cased name and switches only the input device; the output device stays 0.
    ''' Unknown names fall back to input 0, the same as "INTERNAL".
    ''' </summary>
    Public Sub ChangeDevice(ByVal Device As String)
        AudioDevice = UCase(Device)
        Select Case AudioDevice
            Case "USB"
                SRChangeDevice(1, 0)
            Case "BLUETOOTH"
                SRChangeDevice(2, 0)
            Case "INTERNAL"
                SRChangeDevice(0, 0)
            Case Else
                SRChangeDevice(0, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Hwnd is passed so the native library can post its UM_ messages back to this window.
    ''' </summary>
    Public Sub New()
        player = New Mp3PlayerEx("DIRECTSHOW")
        SRInitializeEx2(0, 0, Hwnd.ToInt32())
    End Sub

    ''' <summary>
    ''' The input device follows the upper-cased name; "INTERNAL" and unknown names both use 0.
    ''' </summary>
    Public Sub New(ByVal Device As String)
        player = New Mp3PlayerEx("DIRECTSHOW")
        AudioDevice = UCase(Device)
        Select Case AudioDevice
            Case "USB"
                SRInitializeEx2(1, 0, Hwnd.ToInt32())
            Case "BLUETOOTH"
                SRInitializeEx2(2, 0, Hwnd.ToInt32())
            Case Else
                SRInitializeEx2(0, 0, Hwnd.ToInt32())
        End Select
    End Sub

    ''' <summary>
    ''' The disposed flag makes native teardown and base Dispose run once.
    ''' </summary>
    Public Overloads Sub Dispose()
        If Not disposed Then
            If player IsNot Nothing Then player.Dispose()
            SRStop()
            SRTerminate()
            Select Case AudioDevice
                Case "USB"
                Case "BLUETOOTH"
                Case Else
            End Select
            disposed = True
            MyBase.Dispose()
            ' After a full Dispose the finalizer no longer runs, so SRStop and SRTerminate are not
            ' repeated.
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' Reached only when Dispose was not called; it stops and terminates the native side but leaves
    ''' the player alone.
    ''' </summary>
    Protected Overrides Sub Finalize()
        If Not disposed Then
            SRStop()
            SRTerminate()
            disposed = True
        End If
        MyBase.Finalize()
    End Sub

    Dim WithEvents player As Mp3PlayerEx

    ''' <summary>
    ''' Maps player states to this class's events, so player playback raises the same OnPlayBegin,
    ''' OnPaused and OnPlayComplete events that the native messages raise.
    ''' </summary>
    Private Sub mp3player_OnStateChanged(ByVal nState As ProntoLib.Mp3PlayerEx.PlayerState) Handles player.OnStateChanged
        Select Case nState
            Case Mp3PlayerEx.PlayerState.Stopped
                RaiseEvent OnPlayComplete()
            Case Mp3PlayerEx.PlayerState.Paused
                RaiseEvent OnPaused()
            Case Mp3PlayerEx.PlayerState.Playing
                RaiseEvent OnPlayBegin()
        End Select
    End Sub
End Class

' Plays a sound file through the native PlaySound call on a thread-pool worker, and reports start
' and finish as events on the window's own thread. Play builds the flags and queues InternalPlay.
' InternalPlay posts a start message and plays the file. For synchronous playback it then posts a
' done message and clears the playing flag. Stop halts output and, for looped playback, posts the
' done message itself, because asynchronous PlaySound returns at once. WndProc turns the posted
' messages into PlaybackStart and PlaybackDone events.
Imports System.Threading

Imports Microsoft.WindowsCE.Forms

Public Class SoundPlayer
    Inherits MessageWindow
    ''' <summary>
    ''' Private message numbers posted to this window's handle; WndProc maps each one to an event.
    ''' </summary>
    Const MSG_PLAYBACK_START As Integer = &H8001
    Const MSG_PLAYBACK_DONE As Integer = &H8002

    Public Delegate Sub PlaybackStartEventHandler()
    Public Event PlaybackStart As PlaybackStartEventHandler
    Public Delegate Sub PlaybackDoneEventHandler()
    Public Event PlaybackDone As PlaybackDoneEventHandler
    Dim playing As Boolean = False
    Dim looping As Boolean

    Public Sub InternalPlay(ByVal state As Object)
        Dim postMessage As Message

        postMessage = Message.Create(Hwnd, MSG_PLAYBACK_START, IntPtr.Zero, IntPtr.Zero)
        MessageWindow.PostMessage(postMessage)

        Dim pb As PlaybackData = CType(state, PlaybackData)
        NativeMethods.PlaySound(pb.File, IntPtr.Zero, pb.Flags) 'blocking
        ' Looped playback uses the async flag, so PlaySound has already returned here; only
        ' synchronous playback has really finished at this point.
        If (pb.Flags And NativeConstants.SoundFlags.Async) <> NativeConstants.SoundFlags.Async Then
            postMessage = Message.Create(Hwnd, MSG_PLAYBACK_DONE, IntPtr.Zero, IntPtr.Zero)
            MessageWindow.PostMessage(postMessage)

            SyncLock (Me)
                playing = False
            End SyncLock
        End If

    End Sub
    ''' <summary>
    ''' Returns False without queuing anything while an earlier sound is still flagged as playing.
    ''' </summary>
    Public Function Play(ByVal fileName As String, Optional ByVal [loop] As Boolean = False) As Boolean
        If (playing = True) Then
            Return False
        End If

        SyncLock (Me)
            Dim flags As NativeConstants.SoundFlags = NativeConstants.SoundFlags.FileName
            If ([loop]) Then
                flags = flags Or NativeConstants.SoundFlags.Loop Or NativeConstants.SoundFlags.Async
                looping = True
            Else
                flags = flags Or NativeConstants.SoundFlags.Sync
            End If
            Dim playbackData As New PlaybackData
            playbackData.File = fileName
            playbackData.Flags = flags
            ThreadPool.QueueUserWorkItem(AddressOf InternalPlay, playbackData)
            playing = True
        End SyncLock

        Return True
    End Function

    Public Sub [Stop]()
        If (playing = True) Then
            ' Passing a null sound name to PlaySound stops whatever sound is currently playing.
            NativeMethods.PlaySound(IntPtr.Zero, IntPtr.Zero, NativeConstants.SoundFlags.FileName)
            playing = False
            If (looping = True) Then
                looping = False
                Dim postMessage As Message = Message.Create(Hwnd, MSG_PLAYBACK_DONE, IntPtr.Zero, IntPtr.Zero)
                MessageWindow.PostMessage(postMessage)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on the thread that owns the window, so handlers see these events there rather than on
    ''' the pool worker.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case (m.Msg)
            Case (MSG_PLAYBACK_START)
                RaiseEvent PlaybackStart()
                Exit Select

            Case (MSG_PLAYBACK_DONE)
                RaiseEvent PlaybackDone()
                Exit Select
        End Select
        MyBase.WndProc(m)
    End Sub

    Private Class PlaybackData
        Public File As String
        Public Flags As NativeConstants.SoundFlags
    End Class

End Class

' Wraps Mp3PlayerEx behind a channel from Pronto.Audio.clsAudioIfc. Play only requests a
' background channel and stores its number in nChNum. The MP3 player is created and started with
' Filename only inside the StartAud handler, so Filename must be set before that event arrives.
' Stop, a player error, or the player reporting Stopped gives the channel back and resets nChNum
' to the CH_EMPTY sentinel.
#Region " Imports "

Imports Pronto
Imports ProntoLib

#End Region

Public Class Player
    Private WithEvents oPlayer As Mp3PlayerEx
    Private fName As String
    Public Event OnPlayerError(ByVal err As Mp3PlayerEx.PlayerError)
    Public Event onStatusChanges(ByVal nState As Mp3PlayerEx.PlayerState)
    Public Property Filename() As String
        Get
            Return fName
        End Get
        Set(ByVal value As String)
            fName = value
        End Set
    End Property
    Sub New()
        AudioInit()
    End Sub
    Public Sub Play()
        AudioRequest()
    End Sub
    Public Sub [Stop]()
        AudioRelease()
    End Sub
    Public Sub Pause()
        If oPlayer IsNot Nothing Then oPlayer.Pause()
    End Sub
    Public Sub [Resume]()
        If oPlayer IsNot Nothing Then oPlayer.Resume()
    End Sub
#Region "Audio Control & Getting Access? Set. Stop?"
    Private WithEvents DRAudio As Pronto.Audio.clsAudioIfc
    Const CH_EMPTY As Integer = -999
    ''' <summary>
    ''' CH_EMPTY means no channel is held, which makes repeated Play or Stop calls no-ops.
    ''' </summary>
    Private nChNum As Integer = CH_EMPTY
    ' initialization - called by constructor
    Private Sub AudioInit()
        nChNum = CH_EMPTY
        DRAudio = New Pronto.Audio.clsAudioIfc
    End Sub
    ' acquire the audio resource
    Private Sub AudioRequest()
        If nChNum = CH_EMPTY Then
            nChNum = DRAudio.request(Pronto.Audio.enPriority.BACKGROUND, False, False, Nothing)
        End If
    End Sub

    ' release the audio resource
    Private Sub AudioRelease()
        ' This stops the player but keeps the object; only StopPlayer disposes it and clears it.
        If oPlayer IsNot Nothing Then oPlayer.Stop()
        If nChNum <> CH_EMPTY Then
            DRAudio.released(nChNum, True)
            nChNum = CH_EMPTY
        End If
    End Sub

    ' audio - System.Event hndlr - audio may start
    Private Sub Audio_StartAud(ByVal num As Integer) Handles DRAudio.StartAud
        ' An existing player means playback was already started, so a repeated StartAud is
        ' ignored.
        If oPlayer IsNot Nothing Then Return
        oPlayer = New Mp3PlayerEx("XAUDIO")
        oPlayer.Play(Filename)
    End Sub

    ' audio - System.Event hndlr - audio must stop
    Private Sub Audio_StopAud(ByVal num As Integer) Handles DRAudio.StopAud
        ' Only a stop request for the channel this instance holds is obeyed.
        If num = nChNum Then
            If oPlayer Is Nothing Then Return
            oPlayer.Stop()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Callers must make sure that oPlayer is set, because Dispose is called on it unchecked.
    ''' </summary>
    Private Sub StopPlayer()
        oPlayer.Dispose()
        oPlayer = Nothing
        AudioRelease()
    End Sub
    Private Sub oPlayer_OnPlayerError(ByVal err As ProntoLib.Mp3PlayerEx.PlayerError) Handles oPlayer.OnPlayerError
        RaiseEvent OnPlayerError(err)
        StopPlayer()
    End Sub

    Private Sub oPlayer_OnStateChanged(ByVal nState As ProntoLib.Mp3PlayerEx.PlayerState) Handles oPlayer.OnStateChanged
        ' On Stopped, the player is disposed and the channel is released before listeners are
        ' told.
        If nState = Mp3PlayerEx.PlayerState.Stopped Then
            If oPlayer IsNot Nothing Then
                oPlayer.Stop()
                StopPlayer()
            End If
            RaiseEvent onStatusChanges(nState)
        Else
            RaiseEvent onStatusChanges(nState)
        End If
    End Sub
End Class

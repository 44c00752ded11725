' Manages one shared sound recorder on behalf of callers that want to play or record a file, with
' access granted through an audio request interface. Calls to playback or record queue an SrData
' entry in dataList and request a slot; the interface later raises StartAud, PauseAud or StopAud
' with the slot number, and the handlers drive the recorder. The recorder's begin and complete
' events update the IsPlaying and IsRecording flags, run any stop that was deferred, drop the
' finished entry and release the slot. A five-second timer stands in for the begin and complete
' events when playback never reports that it has begun.
Imports System.IO

Public Class SoundRecorder
    Public WithEvents sr As ProntoLib.SoundRecorder
    Private WithEvents ifc As Pronto.Audio.clsAudioIfc
    Private _vol As Int32 'volume used for playback
    ''' <summary>
    ''' Queue of SrData entries waiting to start or currently running, matched to interface events
    ''' by their num.
    ''' </summary>
    Private dataList As ArrayList
    ''' <summary>
    ''' Slot number of the entry now playing or recording; 0 means nothing is active.
    ''' </summary>
    Private _is_playing_num As Int32
    Friend IsRecording As Boolean = False
    Friend IsPlaying As Boolean = False
    ''' <summary>
    ''' Set when a stop arrives before the recorder has reported begin; the begin handlers then stop
    ''' at once.
    ''' </summary>
    Private StopPending As Boolean = False

    Private WithEvents Timeout As System.Windows.Forms.Timer

    REM kontrola aby se toto neinstancovalo vicekrat
    Private Shared instantiated As Boolean = False
    Public Sub New()
        ' The shared flag is never reset, so a second construction breaks into an attached
        ' debugger and then continues.
        If instantiated Then System.Diagnostics.Debugger.Break()
        instantiated = True

        sr = ProntoLib.SoundRecorder.Instance
        ifc = New Pronto.Audio.clsAudioIfc
        dataList = New ArrayList
        is_playing_num = 0
        _vol = 95

        Timeout = New System.Windows.Forms.Timer
        Timeout.Enabled = False
        ' Timeout is enabled only when a new clip starts playing and disabled again by
        ' sr_OnPlayBegin.
        Timeout.Interval = 5000
    End Sub
    Private Property is_playing_num() As Integer
        Get
            Return _is_playing_num
        End Get
        Set(ByVal Value As Integer)
            _is_playing_num = Value
        End Set
    End Property
    Public Sub playback(ByVal fname As String, Optional ByVal unerasable As Boolean = False)
        ' A missing file is ignored silently, so no slot is requested and no events follow.
        If File.Exists(fname) = False Then Exit Sub

        ' num stays 0 until request returns; get_data can claim the entry by that 0 if StartAud
        ' fires first.
        Dim data As SrData = New SrData(fname, 0)

        REM pridani do seznamu
        dataList.Add(data)

        REM start playing
        data.num = ifc.request(Pronto.Audio.enPriority.NORMAL, unerasable, False, data)
    End Sub
    Public Sub record(ByVal fname As String, ByVal maxtime As Int32, ByVal SampleRate As Integer, ByVal BitRate As Integer, ByVal sEncoding As String, Optional ByVal stereo As Int16 = 0)
        Dim data As SrData = New SrData(fname, 0)

        data.rec = True
        data.rec_maxtime = maxtime
        data.nBitRate = BitRate
        data.nSampleRate = SampleRate
        data.sEncoding = sEncoding
        data.stereo = stereo

        REM pridani do seznamu
        dataList.Add(data)


        REM start recording
        data.num = ifc.request(Pronto.Audio.enPriority.NORMAL, False, False, data)
    End Sub

    Public Sub stop_recording()
        ' Without an active slot there is nothing to stop, and no stop is deferred.
        If is_playing_num = 0 Then Exit Sub
        If IsRecording Then
            sr.Stop()
        Else
            StopPending = True
        End If
    End Sub
    Private Function pending_rec_task() As Boolean
        For Each data As SrData In dataList
            If data.rec Then Return True
        Next
        Return False

    End Function
    ''' <summary>
    ''' An exact num match wins; otherwise the first entry still holding 0 takes this num. With
    ''' entries numbered 7 and 0, a call with 9 renumbers the second entry to 9 and returns it.
    ''' </summary>
    Private Function get_data(ByVal num As Int32) As SrData
        For Each data As SrData In dataList
            If data.num = num Then Return data
        Next

        For Each data As SrData In dataList
            If data.num = 0 Then
                data.num = num
                Return data
            End If
        Next

        Return Nothing
    End Function
    Private Sub del_rec_tasks()
        ' The list is scanned again after each removal instead of being removed from inside a For
        ' Each, which would break the enumeration.
        Do
            Dim ci As SrData = find_rec_tasks()
            If ci Is Nothing Then Exit Do
            ifc.released(ci.num, True)
            dataList.Remove(ci)
        Loop
    End Sub
    Private Function find_rec_tasks() As SrData
        For Each data As SrData In dataList
            If data.rec = True Then Return data
        Next

        Return Nothing
    End Function

    REM
    REM interface signal handlers
    REM
    Private Sub ifc_StartAud(ByVal num As Int32) Handles ifc.StartAud
        Dim data As SrData = get_data(num)
        If data Is Nothing Then
            ifc.released(num, True) : Exit Sub
        End If

        ' Entries queued before the granted one are discarded; if the match is at index 2, entries
        ' 0 and 1 are dropped and the match moves to index 0.
        Dim iii As Integer = dataList.IndexOf(data)
        dataList.RemoveRange(0, iii)


        is_playing_num = data.num

        If data.rec Then
            REM startrecording
            If sr.DeviceCheckRecord(ProntoLib.SoundChip.SoundValuesEnum.RecordUsbMic) = 1 Then
                ' The USB path records with data.stereo; the internal path always passes 0 there.
                sr.MicrophoneVolume("USB") = ProntoLib.SoundChip.USBMicrophoneVolume
                sr.ChangeDevice("USB")
                sr.record(data.fname, data.rec_maxtime, data.nSampleRate, data.nBitRate, data.sEncoding, 1, data.stereo, 16)
            Else
                sr.ChangeDevice("INTERNAL")
                sr.record(data.fname, data.rec_maxtime, data.nSampleRate, data.nBitRate, data.sEncoding, 1, 0, 16)
                ' Assigning the property to itself runs its setter again with the current value.
                ProntoLib.SoundChip.MicrophoneVolume = ProntoLib.SoundChip.MicrophoneVolume 'aby se vypnula pripadne usb mikrofon
            End If

        Else
            REM start playing
            sr.PlaybackRate = 100
            sr.PlaybackVolume = _vol
            ' A paused entry resumes where it stopped instead of restarting the file.
            If data.paused Then
                REM resume playing
                sr.ResumePlayback()
                data.paused = False
            Else
                REM play new clip
                sr.Playback(data.fname)
                Timeout.Enabled = True
            End If
        End If
    End Sub
    Private Sub ifc_PauseAud(ByVal num As Int32) Handles ifc.PauseAud
        Dim data As SrData = get_data(num)
        If data Is Nothing Then
            ifc.released(num, True)
            Exit Sub
        ElseIf num = is_playing_num Then
            REM pause
            sr.PausePlayback()
            ' Only the active entry can be paused; a queued one is released without being removed.
            data.paused = True
        Else
            ifc.released(num, False)
        End If
    End Sub
    Private Sub ifc_StopAud(ByVal num As Int32) Handles ifc.StopAud
        Dim data As SrData = get_data(num)
        If data Is Nothing Then
            ifc.released(num, True)
            Exit Sub
        ElseIf num = is_playing_num Then
            REM stop current recording / playback
            If data.rec = False And IsPlaying = True Or data.rec = True And IsRecording = True Then
                sr.Stop()
            Else
                StopPending = True
            End If
        Else
            ifc.released(num, False)
        End If
    End Sub
    Private Sub ifc_SetVolume(ByVal num As Int32, ByVal vol As Int32) Handles ifc.SetVolume
        ' The slot number is ignored, and the volume takes effect the next time playback starts.
        _vol = vol
    End Sub
    REM
    REM parser signal handlers
    REM
    Private Sub sr_OnPaused() Handles sr.OnPaused
        REM release command which is in process
        REM aby se treba nic neprehravalo
        If is_playing_num = 0 Then Exit Sub
        ' Releases the slot with False while keeping its entry, so a later StartAud for the same
        ' num can resume it.
        ifc.released(is_playing_num, False)

        REM we should throw an exception if data=nothing (=no item in list)
        REM 2005-02-19: but it can occur and it is oki
        Dim data As SrData = get_data(is_playing_num)
        If Not data Is Nothing Then
            data.paused = True
        End If
    End Sub
    Private Sub sr_OnPlayRecComplete() Handles sr.OnRecordingComplete, sr.OnPlayComplete
        REM obecne handlovani
        REM release command which is in process

        IsRecording = False
        IsPlaying = False

        ' When is_playing_num is 0, the completion does not match an active slot, so nothing is
        ' removed or released.
        Dim canceled_play_num As Int32 = is_playing_num

        REM disposing. Only if playing is not pending
        If canceled_play_num <> 0 Then 'not pending
            REM dispose data info
            Dim data As SrData = get_data(canceled_play_num)
            If Not data Is Nothing Then dataList.Remove(data)

            is_playing_num = 0
            ' is_playing_num is cleared and the entry removed before the release, so handlers
            ' raised by the release see no active job.
            ifc.released(canceled_play_num, True) 'ma probehnout po dispose
        End If
    End Sub
    Private Sub sr_OnPlayBegin() Handles sr.OnPlayBegin
        Timeout.Enabled = False

        IsPlaying = True
        ' Runs a stop that arrived before playback had begun.
        If StopPending Then
            StopPending = False
            sr.Stop()
        End If
    End Sub
    Private Sub sr_OnRecordingBegin() Handles sr.OnRecordingBegin
        IsRecording = True
        If StopPending Then
            StopPending = False
            sr.Stop()
        End If
    End Sub

    Private Sub Timeout_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timeout.Tick
        'some soundcards don't use interrupts - so OnPlayBegin is not raised => Hang
        Timeout.Enabled = False
        ' Simulating begin and then completion frees the slot and clears the flags, so the queue
        ' does not hang waiting for events that never arrive.
        sr_OnPlayBegin()
        sr_OnPlayRecComplete()

    End Sub
End Class 'SoundRecorder

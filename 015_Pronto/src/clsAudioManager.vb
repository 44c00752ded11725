''' <summary>
''' Keeps a queue of audio tasks and decides which may play. Background tasks run alongside
''' everything else, while at most one foreground task runs at a time, with HIGHEST chosen before
''' NORMAL. Clients enter through request, which returns a task number, and report back through
''' released; kill cancels tasks by priority. After each change, check_state starts what may run,
''' switches the speaker on or schedules it off, and publishes busy states. A HIGHEST request halves
''' background volume and pauses running NORMAL tasks.
''' </summary>
Friend Class clsAudioManager

#Region " private classes "

    ''' <summary>
    ''' One queued task: num is the number handed back to the client, and running, paused and kill
    ''' track its state.
    ''' </summary>
    Private Class clsAudData
        Public ifc As Audio.clsAudioIfc
        Public num As Integer
        Public pri As Audio.enPriority

        Public unerasable As Boolean
        Public SpeakVolumeChanges As Boolean

        Public running As Boolean
        Public paused As Boolean
        ''' <summary>
        ''' Set once the task is finished or cancelled; the scheduling and status loops ignore such
        ''' entries, and the next request removes them once they are no longer running.
        ''' </summary>
        Public kill As Boolean
        Public cookie As Object

        Public Sub New(ByVal ifc As Audio.clsAudioIfc, _
                       ByVal priority As Audio.enPriority, _
                       ByVal number As Integer, _
                       ByVal cookie As Object, _
                       ByVal unerasable As Boolean, _
                       ByVal SpeakVolumeChanges As Boolean)
            With Me
                .ifc = ifc
                .num = number
                .pri = priority
                .running = False
                .kill = False
                .paused = False
                .cookie = cookie
                .unerasable = unerasable
                .SpeakVolumeChanges = SpeakVolumeChanges
            End With
        End Sub
    End Class

#End Region

#Region " private fields"

    ''' <summary>
    ''' Holds entries in request order; because new entries are appended, the scheduling loops pick
    ''' the oldest eligible task first.
    ''' </summary>
    Dim AudList As New ArrayList
    Dim sortnum As Integer = 1

    Private WithEvents AudioOff_timer As Timer

#End Region

    Friend Sub init_after_suspend()
        ' Drops all entries without telling their interfaces, so tasks queued before the suspend
        ' are forgotten; sortnum keeps counting.
        AudList.Clear()
        'Codec Treble or default setting
        Audio.SetCodec_BassTreble()

        If Not config.DeviceHasBrailleLine Then
            Audio.clsSpeaker.common.mute = False 'unmute because speakvolumeChanges is everytime true
        End If

    End Sub

#Region " request "

    Friend Function request(ByVal ifc As Audio.clsAudioIfc, _
                            ByVal priority As Audio.enPriority, _
                            ByVal unerasable As Boolean, _
                            ByVal SpeakVolumeChanges As Boolean, _
                            ByVal cookie As Object) As Integer

        ' Purging first means the empty-list test below sees only live entries, or killed ones
        ' still running.
        del_killed_tasks()

        ' Numbers wrap only when no entry remains, so a reused number cannot match a queued one:
        ' sortnum 1001 with an empty list restarts at 1, but with one entry left it goes on to
        ' 1001, 1002 and so on.
        If Me.AudList.Count = 0 AndAlso sortnum > 1000 Then
            sortnum = 1
        End If

        Dim data As New clsAudData(ifc, priority, sortnum, cookie, unerasable, SpeakVolumeChanges)

        Me.AudList.Add(data)
        sortnum += 1

        ' The NORMAL tasks are only asked to pause; they stay marked running until their interface
        ' calls released.
        If (data.pri = Audio.enPriority.HIGHEST) Then
            set_background_volume(50)
            pause_normal_priority_tasks()
        End If

        ' Starting may happen inside this call, so the interface can receive start before the
        ' caller has the returned number.
        check_state()

        Return data.num
    End Function

#End Region

#Region " release "

    ''' <summary>
    ''' complete=True ends the task, and for the last live HIGHEST task it restores background volume
    ''' to 100. Otherwise the task stays queued as paused and can be restarted later.
    ''' </summary>
    Friend Sub released(ByVal num As Integer, _
                        ByVal complete As Boolean)

        ' get_data also finds killed entries; an unknown number changes nothing, but check_state
        ' still runs.
        Dim data As clsAudData = get_data(num)

        If data IsNot Nothing Then
            data.running = False

            If complete Then
                data.kill = True
                ' kill is set first, so highest_task_left no longer counts this entry: with two
                ' HIGHEST tasks, volume stays at 50 until the second one is released.
                If data.pri = Audio.enPriority.HIGHEST AndAlso Not highest_task_left() Then
                    set_background_volume(100)
                End If
            Else
                data.paused = True
            End If
        End If

        check_state()
    End Sub

    ''' <summary>
    ''' Queued matches are marked killed and told via note_del; running ones are only asked to _stop
    ''' and keep running until released is called with complete=True. Matches are collected before
    ''' any interface call is made.
    ''' </summary>
    Friend Sub kill(ByVal pri As Audio.enPriority, Optional ByVal kill_running_only As Boolean = False)
        Dim Data As clsAudData

        Dim n As Integer = AudList.Count
        Dim list As New ArrayList()

        For Each Data In Me.AudList
            If (Data.pri = pri) Then
                If Not Data.unerasable AndAlso Not Data.kill Then
                    If (Not kill_running_only) OrElse Data.running Then
                        list.Add(Data)
                    End If
                End If
            End If
        Next

        For Each Data In list
            If (Data.running) Then
                Data.ifc._stop(Data.num)
            Else
                Data.kill = True
                Data.ifc.note_del(Data.num)
            End If
        Next

        ' Only busy states are refreshed; the next task starts when check_state runs again, for
        ' example from released.
        checkBusyStatus()

    End Sub

    ''' <summary>
    ''' Gives False if any live, unpaused task forbids spoken volume changes, and True for an empty
    ''' queue; one NORMAL task set to False next to a paused one set to True gives False.
    ''' </summary>
    Friend Function SpeakVolumeChanges() As Boolean
        Dim Data As clsAudData
        For Each Data In AudList
            If Not Data.kill AndAlso Not Data.paused Then
                If Not Data.SpeakVolumeChanges Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Friend Sub SetSpeakVolumeChanges(ByVal num As Integer, ByVal SpeakVolumeChanges As Boolean)
        Dim Data As clsAudData
        For Each Data In AudList
            If Not Data.kill Then
                If Data.num = num Then
                    Data.SpeakVolumeChanges = SpeakVolumeChanges
                    Return
                End If
            End If
        Next
    End Sub
#End Region

#Region " COR_running"
    Friend Function COR_running() As Boolean
        For Each d As clsAudData In AudList
            If Not d.kill AndAlso d.cookie IsNot Nothing Then

                ' The test compares only the simple type name, so the cookie class's namespace is
                ' not checked.
                If d.cookie.GetType.Name = "clsSpData" Then 'workaround (geht nicht mit type of)

                    Dim sp As Audio.clsSpeaker.clsSpData = CType(d.cookie, Audio.clsSpeaker.clsSpData)
                    If Not sp.notify Is Nothing Then
                        If sp.notify.SpeechMode = Audio.clsSpeaker.SpeechNotifications.enSpeechMode.ContinousRead OrElse _
                           sp.notify.SpeechMode = Audio.clsSpeaker.SpeechNotifications.enSpeechMode.BlockRead Then
                            Return True
                        End If
                    End If
                End If
            End If
        Next
        Return False
    End Function
#End Region

#Region " checkstate "

    Friend Sub check_state()
        start_background_task()

        ' Only one non-background task may run; newly queued foreground tasks wait while one is
        ' running.
        If Not foreground_busy() Then
            start_next_AudTask()
        End If

        checkBusyStatus()
    End Sub

#End Region

#Region " get_data "

    Private Function get_data(ByVal num As Integer) As clsAudData

        For Each Data As clsAudData In AudList
            If Data.num = num Then
                Return Data
            End If
        Next

        Return Nothing

    End Function

#End Region

#Region " foreground_busy"

    ''' <summary>
    ''' A task asked to pause still counts here until released has been called for it.
    ''' </summary>
    Private Function foreground_busy() As Boolean

        For Each Data As clsAudData In AudList
            If (Not Data.kill AndAlso _
                Data.running AndAlso _
                Data.pri <> Audio.enPriority.BACKGROUND) Then
                Return True
            End If
        Next

        Return False

    End Function

#End Region

#Region " start_next_audTask "

    ''' <summary>
    ''' Picks the oldest live HIGHEST task, else the oldest live NORMAL one; a paused task is
    ''' resumed through the same start call.
    ''' </summary>
    Private Sub start_next_AudTask()

        Dim next_task_data As clsAudData = Nothing

        For Each Data As clsAudData In AudList
            If Not Data.kill AndAlso Data.pri = Audio.enPriority.HIGHEST Then
                next_task_data = Data
                Exit For
            End If
        Next

        If next_task_data Is Nothing Then
            For Each Data As clsAudData In AudList
                If Not Data.kill AndAlso Data.pri = Audio.enPriority.NORMAL Then
                    next_task_data = Data
                    Exit For
                End If
            Next
        End If

        ' Audio is switched off only when no live task of any priority is left, so queued or
        ' running background tasks keep the speaker on.
        If next_task_data Is Nothing Then
            'no more tasks
            Dim n As Integer = 0
            For Each Data As clsAudData In AudList
                If Not Data.kill Then
                    n += 1
                End If
            Next
            If n = 0 Then
                Audio_off()
            End If
            Return
        End If

        Audio_on()
        next_task_data.running = True
        next_task_data.paused = False
        next_task_data.ifc.start(next_task_data.num)

    End Sub

#End Region

#Region " start_background_task "
    ''' <summary>
    ''' Several background tasks may run at once; paused ones are skipped.
    ''' </summary>
    Private Sub start_background_task()

        For Each Data As clsAudData In AudList
            If Not (Data.kill OrElse Data.paused) Then
                If Not Data.running Then
                    If Data.pri = Audio.enPriority.BACKGROUND Then
                        Audio_on()
                        Data.running = True
                        Data.ifc.start(Data.num)
                    End If
                End If
            End If
        Next

    End Sub

#End Region

#Region " set_background_volume"

    Private Sub set_background_volume(ByVal vol As Integer)

        For Each Data As clsAudData In AudList
            If (Not Data.kill) AndAlso _
                 Data.pri = Audio.enPriority.BACKGROUND Then
                Data.ifc.SetVol(Data.num, vol)
            End If
        Next

    End Sub

    Private Function highest_task_left() As Boolean
        For Each d As clsAudData In AudList
            If Not d.kill AndAlso d.pri = Audio.enPriority.HIGHEST Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " pause_normal_priority_tasks"

    ''' <summary>
    ''' Only signals the interface; running stays True until released reports the task paused.
    ''' </summary>
    Private Sub pause_normal_priority_tasks()

        For Each Data As clsAudData In AudList
            If Not Data.kill AndAlso Data.running AndAlso Data.pri = Audio.enPriority.NORMAL Then
                Data.ifc.pause(Data.num)
            End If
        Next

    End Sub

#End Region

#Region " del_killed_tasks "

    ''' <summary>
    ''' One entry is removed per pass, with the search restarting each time, because an ArrayList
    ''' cannot change while a For Each enumerates it.
    ''' </summary>
    Private Sub del_killed_tasks()
        While True
            Dim Data As clsAudData = AudData_to_kill()

            If Data Is Nothing Then
                Return
            End If

            Me.AudList.Remove(Data)
        End While
    End Sub

#End Region

#Region " AudData_to_kill"

    Private Function AudData_to_kill() As clsAudData

        For Each Data As clsAudData In AudList
            If Data.kill And Not Data.running Then
                Return Data
            End If
        Next

        Return Nothing

    End Function

#End Region

#Region " checkBusyStatus"

    ''' <summary>
    ''' Counts live tasks per priority as running or pending (queued or paused), with running taking
    ''' precedence: one running background task and two pending ones give busy.
    ''' </summary>
    Private Sub checkBusyStatus()
        'make list of running/pending audio tasks

        Dim FG_task_pending As Integer = 0
        Dim FG_task_running As Integer = 0

        Dim BK_task_pending As Integer = 0
        Dim BK_task_running As Integer = 0

        Dim SY_task_pending As Integer = 0
        Dim SY_task_running As Integer = 0

        For Each d As clsAudData In AudList
            If Not d.kill Then
                Select Case d.pri
                    Case Audio.enPriority.BACKGROUND
                        If d.running Then
                            BK_task_running += 1
                        Else
                            BK_task_pending += 1
                        End If
                    Case Audio.enPriority.NORMAL
                        If d.running Then
                            FG_task_running += 1
                        Else
                            FG_task_pending += 1
                        End If

                    Case Audio.enPriority.HIGHEST
                        If d.running Then
                            SY_task_running += 1
                        Else
                            SY_task_pending += 1
                        End If
                End Select
            End If
        Next

        With New Pronto.busy

            If BK_task_running > 0 Then
                .AudioBackground = Pronto.enBusyStatus.busy
            ElseIf BK_task_pending > 0 Then
                .AudioBackground = Pronto.enBusyStatus.pending
            Else
                .AudioBackground = Pronto.enBusyStatus.free
            End If

            If FG_task_running > 0 Then
                .AudioForeground = Pronto.enBusyStatus.busy
            ElseIf FG_task_pending > 0 Then
                .AudioForeground = Pronto.enBusyStatus.pending
            Else
                .AudioForeground = Pronto.enBusyStatus.free
            End If

            If SY_task_running > 0 Then
                .AudioSystem = Pronto.enBusyStatus.busy
            ElseIf SY_task_pending > 0 Then
                .AudioSystem = Pronto.enBusyStatus.pending
            Else
                .AudioSystem = Pronto.enBusyStatus.free
            End If

        End With

    End Sub

#End Region

#Region " Audio Off "

    ''' <summary>
    ''' The speaker goes off only after one second; an Audio_on within that second disables the
    ''' timer, so tasks queued back to back do not toggle the speaker.
    ''' </summary>
    Private Sub Audio_off()
        If Me.AudioOff_timer Is Nothing Then
            Me.AudioOff_timer = New Timer
        End If
        With Me.AudioOff_timer
            .Interval = 1000
            .Enabled = True
        End With
    End Sub

    Private Sub AudioOff_timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AudioOff_timer.Tick
        Me.AudioOff_timer.Enabled = False
        codec.Speaker = False

    End Sub
#End Region

#Region " Audio On "
    Private Sub Audio_on()
        If Not Me.AudioOff_timer Is Nothing Then
            Me.AudioOff_timer.Enabled = False
        End If
        codec.Speaker = True

        ' Without a hardware volume control, the master volume is restored from the mixer setting
        ' each time audio turns on.
        If Not config.DeviceHasVolumeControl Then
            ProntoLib2.Utilities.MasterVolume() = Audio.Mixer.MasterVolume
        End If
    End Sub
#End Region

End Class

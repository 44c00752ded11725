''' <summary>
''' Plays silent pauses of a given length as NORMAL-priority audio tasks, so they queue between
''' other sounds. pause records the pause and requests a task; when the task starts, a timer runs
''' for the pause length. The timer's expiry, a stop or pause signal, or a deletion then calls the
''' optional callback with its cookie, removes the record and raises finished_or_killed.
''' is_speaking_num holds the running pause, with 0 meaning none.
''' </summary>
Class clsAudioPause

    Private is_speaking_num As Integer
    Private WithEvents timer1 As Timer
    Private WithEvents ifc As New Audio.clsAudioIfc

#Region " inherited class"

    Private Class clsPauseData
        Public time As Integer
        Public num As Integer
        Public Callback As Audio.Callback
        Public CallbackCookie As Object


        Public Sub New(ByVal time As Integer, _
                       ByVal num As Integer, _
                       ByVal finished As Audio.Callback, _
                       ByVal Cookie As Object)
            Me.time = time
            Me.num = num
            Me.Callback = finished
            Me.CallbackCookie = Cookie
        End Sub
    End Class

#End Region

#Region " private fields "

    Private dataList As New ArrayList()

#End Region

    Public Sub pause(ByVal time As Integer, _
                     Optional ByVal finished As Audio.Callback = Nothing, _
                     Optional ByVal unerasable As Boolean = False, _
                     Optional ByVal CallbackCookie As Object = Nothing)

        ' The record is listed with number 0 before request, because the task may start during
        ' request, before its number is known.
        Dim data As New clsPauseData(time, 0, finished, CallbackCookie)
        dataList.Add(data)

        data.num = ifc.request(Audio.enPriority.NORMAL, unerasable, True, data)

    End Sub

#Region " get_data  "

    Private Function get_data(ByVal num As Integer) As clsPauseData

        For Each d As clsPauseData In dataList
            If d.num = num Then
                Return d
            End If
        Next

        ' A number not yet stored is given to the first record still at 0, the one whose pause
        ' call is waiting for request to return.
        For Each d As clsPauseData In dataList
            If d.num = 0 Then
                d.num = num
                Return d
            End If
        Next

        Return Nothing

    End Function

#End Region

#Region " ifc"

    Public Event finished_or_killed()

    Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
        Dim data As clsPauseData = Me.get_data(num)

        If data Is Nothing Then
            Return
        End If

        ' Records queued ahead of the started one are dropped without a callback.
        Dim i As Integer = dataList.IndexOf(data)
        dataList.RemoveRange(0, i)

        is_speaking_num = data.num

        Me.timer1 = New Timer
        timer1.Interval = data.time + 1 'das +1 soll garantieren, dass es auf keinen fall vor dem ablauf oder ganz kurz darauf stoppt
        timer1.Enabled = True

    End Sub
    Private Sub ifc_PauseOrStopAud(ByVal num As Integer) Handles ifc.PauseAud, ifc.StopAud

        ' Pausing or stopping the running pause ends it at once, as if its time were up; a known
        ' queued record is released as paused so it can start later.
        If num = Me.is_speaking_num Then
            Me.timer1_stop()
        Else
            If get_data(num) Is Nothing Then
                Me.ifc.released(num, True) 'cleanup in case of leak of callback happens
            Else
                Me.ifc.released(num, False)
            End If
        End If
    End Sub
    Private Sub ifc_SetVolume(ByVal num As Integer, ByVal vol As Integer) Handles ifc.SetVolume

    End Sub

#End Region

    Private Sub timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer1.Tick
        Me.timer1_stop()
    End Sub

    Private Sub timer1_stop()
        Dim d As clsPauseData
        Dim num As Integer = is_speaking_num

        ' Timer, record and number are cleared before released, because released can start the
        ' next pause at once and set a new timer and is_speaking_num.
        timer1.Enabled = False
        Me.timer1 = Nothing

        d = Me.get_data(is_speaking_num)

        If Not d Is Nothing Then
            If Not d.Callback Is Nothing Then
                d.Callback(d.CallbackCookie)
            End If
            Me.dataList.Remove(d)
        End If

        is_speaking_num = 0
        RaiseEvent finished_or_killed()
        ifc.released(num, True)

    End Sub

    ''' <summary>
    ''' A pause deleted before it started still gets its callback, just like a finished one.
    ''' </summary>
    Private Sub ifc_note_delete(ByVal num As Integer) Handles ifc.note_delete
        Dim d As clsPauseData = Me.get_data(num)

        If Not d Is Nothing Then

            If Not d.Callback Is Nothing Then
                d.Callback(d.CallbackCookie)
            End If
            Me.dataList.Remove(d)

        End If
        RaiseEvent finished_or_killed()

        Return
    End Sub

    Public Sub New()
        is_speaking_num = 0
    End Sub


End Class

''' <summary>
''' Puts the device to sleep and brings it back, runs an inactivity countdown, and sums up what is
''' keeping the device busy. prepare marks Power.Status as SuspendRequested and checks alarms,
''' application cancellation, the status box, zip work and the busy flags. Any obstacle re-arms
''' SuspendRequestTimer, whose tick calls prepare again until the status returns to ProntoIsOn. When
''' nothing blocks, suspending notifies applications, may play a switch-off sound, blocks in the
''' platform suspend call, then reinitializes keyboard, audio, power and display before sending the
''' wakeup event. AutoPowerOff counts seconds down to prepare, and busy combines flags from other
''' components into one status.
''' </summary>
Friend Class Suspend

#Region "properties / methods"

    Private Shared WithEvents SuspendRequestTimer As Timer
    Private Shared IPSM_Mutex As System.IntPtr

    ''' <summary>
    ''' ProntoWasOn is set only from ProntoIsOn or WokeUp, so across retries it keeps the value from
    ''' the first call; it decides whether the switch-off sound plays.
    ''' </summary>
    Public Shared Sub prepare()
        debugsci.write("prepare for suspend")
        Static ProntoWasOn As Boolean = False
        If Power.Status = Power.enStatus.ProntoIsOn Then
            ProntoWasOn = True
        ElseIf Power.Status = Power.enStatus.WokeUp Then
            ProntoWasOn = False
        End If
        Power.Status = Power.enStatus.SuspendRequested

        'suspend-request
        If SuspendRequestTimer Is Nothing Then SuspendRequestTimer = New Timer
        ' Starts disabled, and each early exit below enables it, at 100 ms, or 2 s when an alarm
        ' is due.
        SuspendRequestTimer.Interval = 100
        SuspendRequestTimer.Enabled = False
        Dim cancel As Boolean = False

        ' Polling mode stays entered across retries and is left in DoSuspend, or when the tick
        ' finds the status back at ProntoIsOn.
        AlarmManager.EnterPollingMode()
        If AlarmManager.PollAlarms(True) = True Then
            SuspendRequestTimer.Interval = 2000
            SuspendRequestTimer.Enabled = True
            Exit Sub
        End If

        ' A cancel value of True after this call postpones the suspend.
        AppManager.SendRequestSuspendEvent(cancel)
        If cancel = True Then
            SuspendRequestTimer.Enabled = True
            Exit Sub
        End If
        If Pronto.StandardDialogs.StatusBox.IsFree = False Then
            SuspendRequestTimer.Enabled = True
            Exit Sub
        End If
        If Pronto.Tools.Zip.Busy Then
            SuspendRequestTimer.Enabled = True
            Exit Sub
        End If
        ' Background audio is stopped first; after that any non-free status, busy or pending,
        ' postpones the suspend.
        Audio.Manager.kill(Audio.enPriority.BACKGROUND, False)
        If busy.status <> enBusyStatus.free Then
            debugsci.write(busy.status_msg)
            SuspendRequestTimer.Enabled = True
            Exit Sub
        End If

        suspending(ProntoWasOn)
    End Sub
    ''' <summary>
    ''' Toggling Enabled restarts a running timer's interval, pushing the next retry back; a stopped
    ''' timer is left alone.
    ''' </summary>
    Friend Shared Sub Reset_SuspendRequestTimer()
        If SuspendRequestTimer Is Nothing Then Exit Sub
        If SuspendRequestTimer.Enabled = False Then Exit Sub
        SuspendRequestTimer.Enabled = False
        SuspendRequestTimer.Enabled = True
    End Sub
    Private Shared Sub SuspendRequestTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SuspendRequestTimer.Tick
        Dim cond1 As Boolean = (Power.Status = Power.enStatus.WokeUp)
        ' cond2 is an Integer, so the And below is bitwise: True (-1) And 1 is nonzero, and
        ' anything And 0 is zero. The result is a 100 ms wait after wakeup while a form other than
        ' ProntoMenu, or none, is active.
        Dim cond2 As Integer = If(FormReader.ActiveForm IsNot Nothing AndAlso FormReader.ActiveForm.pF Is Globals.ProntoMenu, 0, 1)
        If cond1 And cond2 Then
            SuspendRequestTimer.Interval = 100
            Exit Sub
        End If

        ' After wakeup with ProntoMenu in front, the status is WokeUp rather than ProntoIsOn, so
        ' the device goes back through prepare.
        If Power.Status = Power.enStatus.ProntoIsOn Then
            AlarmManager.ExitPollingMode()
            SuspendRequestTimer.Enabled = False
            Exit Sub
        Else
            prepare()
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Runs only after prepare found nothing blocking, and returns once the device has woken.
    ''' </summary>
    Private Shared Sub suspending(ByVal ProntoWasOn As Boolean)
        debugsci.write("suspending...")
        Power.Status = Power.enStatus.Suspending

        AppManager.SendSuspendingEvent()

        Dim wav As String = "\Pronto\Beep\switchoff.WAV"
        ' The speaker is switched on 100 ms before playing and stays on for 300 ms after the call
        ' returns.
        If ProntoWasOn AndAlso System.IO.File.Exists(wav) Then
            Globals.Codec.Speaker = True
            System.Threading.Thread.Sleep(100)
            Dim plr As New ProntoLib2.SoundPlayer()
            plr.Play(wav)
            System.Threading.Thread.Sleep(300)
            Globals.Codec.Speaker = False
        End If

        Pronto.Tools.Cleanup.WM_Hibernate()
        Globals.ProntoMenu.BringToFront()
        ' The wake-up key mask depends on whether the keyboard is locked.
        ProntoLib2.ProntoInputEx.SetSKeyWakeupMask(Keyboard.IsLocked)

        Braille.clear_braille()
        If Config.LogActiveWindows Then Pronto.Tools.Logfile.write("suspending...")

        Dim suspended As Boolean = True
        ' Blocks until wakeup.
        DoSuspend()

        Keyboard.init_after_suspend()
        Audio.Manager.init_after_suspend()
        ' Clears the battery countdown, so a count left from before the suspend does not request
        ' another one.
        Power.init_after_suspend()

        Power.Status = Power.enStatus.WokeUp
        ' Re-armed for the post-wake check in SuspendRequestTimer_Tick.
        SuspendRequestTimer.Interval = ShowApplication_Timeout
        SuspendRequestTimer.Enabled = True

        Visual_Display.init()

        If Config.LogActiveWindows Then
            If suspended Then
                Pronto.Tools.Logfile.write("wakeup from suspend.")
            Else
                Pronto.Tools.Logfile.write("exited before suspend.")
            End If
        End If

        AppManager.SendWakeupEvent()
        AppManager.MediaChanged.InitAfterSuspend()
    End Sub

    ''' <summary>
    ''' Environment.TickCount at the last wakeup, in milliseconds since system start.
    ''' </summary>
    Friend Shared WakeUpTime As Integer = 0

    Private Declare Function CreateMutexW Lib "coredll.dll" (ByVal Attr As Integer, ByVal Owner As Integer, ByVal Name As String) As System.IntPtr
    Private Declare Function WaitForSingleObject Lib "coredll.dll" (ByVal Handle As System.IntPtr, ByVal Timeout As Integer) As Integer
    Private Declare Function ReleaseMutex Lib "coredll.dll" (ByVal Handle As System.IntPtr) As Integer

    ''' <summary>
    ''' Read from Config once, when the shared fields are initialized.
    ''' </summary>
    Private Shared ShowApplication_Timeout As Integer = Config.ShowApplication_Timeout

    Private Shared Sub DoSuspend()
        ' Leaves the polling mode that prepare entered.
        AlarmManager.ExitPollingMode()

        debugsci.write("Suspend")
        ProntoLib.Power.Suspend(ProntoLib.Power.RESUME_FLAGS.RF_SYSTEM_KEYS)
        debugsci.write("wokeup")

        WakeUpTime = System.Environment.TickCount
    End Sub

    ''' <summary>
    ''' Polls every 100 ms until an S key is pressed or an alarm is due.
    ''' </summary>
    Private Shared Sub PseudoSuspend()
        Do
            System.Threading.Thread.Sleep(100)
            Dim skeys As Integer = 0
            If SKeyPressed(skeys) OrElse AlarmManager.PollAlarms(False) Then Exit Do
        Loop
        AlarmManager.ExitPollingMode()
    End Sub
    Private Shared Sub FetchIPSMMutex()
        Dim bInheritHandle, lpsa As Integer
        Dim sMutexName As String = "Flash Control"
        IPSM_Mutex = CreateMutexW(bInheritHandle, lpsa, sMutexName)
        ' A timeout of 0 makes the call return at once instead of waiting for the mutex.
        WaitForSingleObject(IPSM_Mutex, 0)
    End Sub
    Private Shared Sub ReleaseIPSMMutex()
        ReleaseMutex(IPSM_Mutex)
    End Sub

    ''' <summary>
    ''' When the keyboard is locked, only the value 4 counts, e.g. skeys = 2 returns False;
    ''' otherwise any of the low four bits (mask 15) counts. A read failure counts as no key.
    ''' </summary>
    Private Shared Function SKeyPressed(ByRef skeys As Integer) As Boolean
        Try
            skeys = ProntoLib2.ProntoInputEx.ReadSKeys_sync
        Catch
            skeys = 0
        End Try
        If Keyboard.IsLocked Then
            If (skeys And 4) <> 0 Then Return True
        Else
            If (skeys And 15) <> 0 Then Return True
        End If
        Return False
    End Function

#End Region

End Class

Friend Class AutoPowerOff
    Private Shared counter As Integer
    Private Shared WithEvents PowerOffTimer As Timer
    Public Shared Sub ResetCounter()
        ' Minutes are converted to seconds, so the default 10 gives 600 one-second ticks.
        counter = Power.PowerSettings.AutoPowerOffMinutes * 60
        If PowerOffTimer Is Nothing Then
            PowerOffTimer = New Timer
            PowerOffTimer.Interval = 1000
        End If
        PowerOffTimer.Enabled = Power.PowerSettings.AutoPowerOffEnabled
    End Sub
    Private Shared Sub timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PowerOffTimer.Tick
        If Not Power.PowerSettings.AutoPowerOffEnabled Then
            ResetCounter()
            Exit Sub
        End If
        ' Sync, zip and MTP activity matter only in the last ten seconds, where they restart the
        ' full countdown.
        If counter < 10 AndAlso Tools.ActiveSync.IsActive() Then
            ResetCounter()
            Exit Sub
        End If
        If counter < 10 AndAlso Tools.Zip.Busy Then
            ResetCounter()
            Exit Sub
        End If
        If counter < 10 AndAlso ProntoLib.Power.OnGoingMtpTransfer Then
            ResetCounter()
            Exit Sub
        End If
        counter -= 1
        ' With 600 seconds, the counter reaches 5 down to 1 with a beep each time, and the 600th
        ' tick reaches 0 and calls prepare; a zero-minute setting calls prepare on the first tick.
        If counter <= 5 Then
            If counter > 0 Then
                If Power.PowerSettings.AutoPowerOffBeep Then Audio.beep(Audio.enBeep.busy, False)
            Else
                Suspend.prepare()
                ResetCounter()
            End If
        End If
    End Sub
End Class

Friend Class busy
    Public Shared ProntoInputTimer As Boolean = False
    Public Shared AudioForeground As enBusyStatus = enBusyStatus.free
    Public Shared AudioBackground As enBusyStatus = enBusyStatus.free
    Public Shared AudioSystem As enBusyStatus = enBusyStatus.free
    Public Shared ambient As enBusyStatus = enBusyStatus.free
    Public Shared OutlookDatabaseTransfer As enBusyStatus = enBusyStatus.free

    Friend Shared DeviceKeys As NT_keys = NT_keys.None

    ''' <summary>
    ''' Busy if system audio is not free or foreground audio is busy, pending for any other listed
    ''' activity; And binds tighter than Or, so DeviceKeys counts only when it is neither None nor
    ''' FNd.
    ''' </summary>
    Friend Shared Function status() As enBusyStatus
        Dim n As enBusyStatus = enBusyStatus.free
        If AudioSystem <> enBusyStatus.free Or AudioForeground = enBusyStatus.busy Then
            n = enBusyStatus.busy
        ElseIf ProntoInputTimer Or AudioForeground <> enBusyStatus.free Or _
        AudioBackground <> enBusyStatus.free Or _
        ambient <> enBusyStatus.free Or _
        DeviceKeys <> NT_keys.None And DeviceKeys <> NT_keys.FNd Or _
        OutlookDatabaseTransfer <> enBusyStatus.free Then
            n = enBusyStatus.pending
        End If
        Return n
    End Function

    ''' <summary>
    ''' Lists each non-free source for the debug log that prepare writes before retrying.
    ''' </summary>
    Friend Shared Function status_msg() As String
        Dim s As String = "busy-status: "
        If AudioSystem <> enBusyStatus.free Then
            s &= "AudioSystem=" & AudioSystem.ToString & " "
        End If
        If AudioForeground <> enBusyStatus.free Then
            s &= "AudioForeground=" & AudioForeground.ToString & " "
        End If
        If AudioBackground <> enBusyStatus.free Then
            s &= "AudioBackground=" & AudioBackground.ToString & " "
        End If
        If ambient <> enBusyStatus.free Then
            s &= "ambient=" & ambient.ToString & " "
        End If
        If OutlookDatabaseTransfer <> enBusyStatus.free Then
            s &= "OutlookDatabaseTransfer=" & OutlookDatabaseTransfer.ToString & " "
        End If
        If DeviceKeys <> NT_keys.None And DeviceKeys <> NT_keys.FNd Then
            s &= "DeviceKeys=" & DeviceKeys.ToString
        End If
        Return s
    End Function
End Class

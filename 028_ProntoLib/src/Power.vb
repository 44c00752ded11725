Public Class Power

    Public Shared Property DevicePowerState(DeviceName As String) As NativeConstants.CEDEVICE_POWER_STATE
        Get
            ' Starts as UNSPECIFIED, and that is what the caller gets if the call below does not
            ' fill it in. The call's own result is not checked.
            Dim chk As NativeConstants.CEDEVICE_POWER_STATE = NativeConstants.CEDEVICE_POWER_STATE.UNSPECIFIED
            NativeMethods.GetDevicePower(DeviceName, 4096, chk)
            Return chk
        End Get
        Set(value As NativeConstants.CEDEVICE_POWER_STATE)
            NativeMethods.SetDevicePower(DeviceName, 4097, value)
        End Set
    End Property

    Public Shared ReadOnly Property OnGoingMtpTransfer As Boolean
        Get
            ' Only the existence of the named event is tested, not whether it is signalled. If it
            ' can be opened, some other party has created it, which is taken as a transfer in
            ' progress.
            Dim ResultHandle As IntPtr = NativeMethods.OpenEvent(NativeConstants.EVENT_ALL_ACCESS, _
                                                                 False, _
                                                                 "OngoingTransfer")
            If ResultHandle <> IntPtr.Zero Then
                ' The handle is needed only for the test, so it is closed at once so that each
                ' read does not leak it.
                NativeMethods.CloseHandle(ResultHandle)
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ' The Resume Master Mask
    Public Enum RESUME_FLAGS
        ''' <summary>
        ''' Resume Mask For system and power keys.
        ''' </summary>
        RF_SYSTEM_KEYS = 0
        ''' <summary>
        ''' Resume Mask For Braille and scroll keys.
        ''' </summary>
        RF_BRAILLE_KEYS
        ''' <summary>
        ''' Resume Mask For Dispaly Keys.
        ''' </summary>
        RF_DISPALY_KEYS
        ''' <summary>
        ''' Resume Mask For Audio Event.
        ''' </summary>
        RF_AUDIO_EVENT
        ''' <summary>
        ''' Resume mask for battery event notifications (Pronto 4000+).
        ''' </summary>
        RF_BATTERY_EVENT
        ''' <summary>
        ''' Resume mask for RTC alarm notifications (periodical reports) (Pronto 4000+).
        ''' </summary>
        RF_RTC_ALARM
        ''' <summary>
        ''' Resume Mask for usb device event - needs wait before suspend.
        ''' </summary>
        RF_USB_DEVICE_EVENT
    End Enum


    ''' <summary>
    ''' May be used in order to activate suspend in a timely fashion.
    ''' ResumeMask defines configured wake up events.
    ''' </summary>
    Public Shared Sub Suspend(Optional ByVal ResumeMask As RESUME_FLAGS = RESUME_FLAGS.RF_SYSTEM_KEYS)
        ' The lines after this run on wake-up.
        DriverAPI.Suspend()
        Threading.Thread.Sleep(1)
        ' Writing each microphone value back to itself re-applies it to the sound chip after
        ' resume. These lines are not no-ops.
        Audio.SetVolFromPot()
        SoundChip.MicrophoneGain = SoundChip.MicrophoneGain
        SoundChip.MicrophoneVolume = SoundChip.MicrophoneVolume
    End Sub

    ''' <summary>
    ''' Does a Restart in 5000 milliseconds.
    ''' </summary>
    Public Shared Sub Restart()
        DriverAPI.Restart(5000, False)
    End Sub

    ''' <summary>
    ''' Does a Shutdown
    ''' </summary>
    Public Shared Sub ShutDown()
        DriverAPI.ShutDown()
    End Sub

    Public Shared Property USBHostPower() As Boolean
        Get
            Return DriverAPI.USBHostPower
        End Get
        Set(ByVal value As Boolean)
            DriverAPI.USBHostPower = value
        End Set
    End Property


End Class

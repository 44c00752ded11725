''' <summary>
''' Notification Mask(Wakeup Options, Suspend Options, Enabled S-Keys)
''' </summary>
''' <remarks></remarks>
Public Class DeviceNotificationMask

    ''' <summary>
    ''' Shared cache of the driver's mask, read once when the class is first used; the getters never
    ''' re-read the driver, so they return the last value read or set through this class.
    ''' </summary>
    Private Shared devicemsk As NativeStructures.DEVICE_MASK = DriverAPI.NotificationMask

    ''' <summary>
    ''' Flag values combine with Or, so AllSKeys is 1+2+4+8 = 15.
    ''' </summary>
    <Flags()> _
    Public Enum DeviceKeys
        None = 0
        S1 = 1
        S2 = 2
        S3 = 4
        S4 = 8
        AllSKeys = S1 Or S2 Or S3 Or S4
    End Enum

    <Flags()> _
    Public Enum WakeUpEvents
        None = 0
        Keyboard = 1
        BrailleKeys = 2
        SystemKeys = 4
        Joystick = 8
        AmbientData = 16
        CompassData = 32
        StatusChanged = 64
        RuntimeError = 128
        ''' <summary>
        ''' All sets all eight bits, giving 255, the largest value a byte holds.
        ''' </summary>
        All = Keyboard Or BrailleKeys Or SystemKeys Or Joystick Or AmbientData Or CompassData Or StatusChanged Or RuntimeError
    End Enum

    Public Shared Property WakeUpOptions() As WakeUpEvents
        Get
            Try
                ' Converting the byte to the enum keeps any set bit, including bits with no named
                ' member.
                Return CType(devicemsk.notification_mask, WakeUpEvents)
            Catch ex As Exception
                Throw New Exception("Failed to get notification mask!")
            End Try
        End Get
        Set(ByVal value As WakeUpEvents)
            Try
                ' All eight flags fit one byte, so the values 0-255 are valid. Anything else
                ' makes CByte throw, which is reported as the generic failure. The cached
                ' field changes only after the driver call succeeds.
                Dim newmsk As NativeStructures.DEVICE_MASK = devicemsk
                newmsk.notification_mask = CByte(value)
                DriverAPI.NotificationMask = newmsk
                devicemsk = newmsk
            Catch ex As Exception
                Throw New Exception("Failed to set notification mask!")
            End Try
        End Set
    End Property

    Public Shared Property EnabledDeviceKeys() As DeviceKeys
        Get
            Try
                Return CType(devicemsk.s_keys_mask, DeviceKeys)
            Catch ex As Exception
                Throw New Exception("Failed to get s-keys mask!")
            End Try
        End Get
        Set(ByVal value As DeviceKeys)
            Try
                ' The new s-keys byte goes to the driver together with the cached notification
                ' byte, so setting one mask sends the other unchanged; the cache is updated only
                ' after the driver call succeeds.
                Dim newmsk As NativeStructures.DEVICE_MASK = devicemsk
                newmsk.s_keys_mask = CByte(value)
                DriverAPI.NotificationMask = newmsk
                devicemsk = newmsk
            Catch ex As Exception
                Throw New Exception("Failed to set s-keys mask!")
            End Try
        End Set
    End Property

End Class

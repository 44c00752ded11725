' ReadSKeys_sync returns 0, and the two mask writers ignore their argument, so SetSKeyWakeupMask
' is the only member here that changes device state, through ProntoLib.DeviceNotificationMask.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace ProntoLib2
Public  Class ProntoInputEx

    Friend Shared Function ReadSKeys_sync() As Integer
        Return 0
    End Function

    Friend Shared Sub WriteSKeyMask(ByVal mask As Byte)
    End Sub


    Friend Shared Sub WriteSKeyWakeupMask(ByVal mask As Byte)
    End Sub


    Friend Shared Sub SetSKeyWakeupMask(ByVal KeyboardLock As Boolean)

        ' Wake-up options are reset to all events on every call before the key set is chosen, so
        ' both branches leave every wake-up event enabled.
        ProntoLib.DeviceNotificationMask.WakeUpOptions = ProntoLib.DeviceNotificationMask.WakeUpEvents.All
        If KeyboardLock Then 'Wakeup with S3 only
            debugsci.write("SetSKeyMask(S3 only)")
            ProntoLib.DeviceNotificationMask.EnabledDeviceKeys = ProntoLib.DeviceNotificationMask.DeviceKeys.S3
        Else 'Wakeup with S1-S4
            debugsci.write("SetSKeyMask(S1-S4)")
            ProntoLib.DeviceNotificationMask.EnabledDeviceKeys = ProntoLib.DeviceNotificationMask.DeviceKeys.AllSKeys
        End If
    End Sub

End Class
End Namespace

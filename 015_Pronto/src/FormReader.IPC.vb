Partial Public Class FormReader
    Friend Class IPC
        ''' <summary>
        ''' Wraps a form control of type "IPC", whose content another process presents: it is
        ''' localized like the other controls, and keys stay with the control itself.
        ''' </summary>
        Friend Class clsIPCControl
            Inherits clsControl
            Friend Overrides Sub GotDeviceKeyInfo(ByVal ie As clsDeviceKeys, ByRef consumed As Boolean)
            End Sub
            Friend Overrides Sub GotPS2Key(ByVal e As clsPS2Keys)
            End Sub
        End Class
    End Class
End Class

Partial Public Class FormReader
    Friend Class IPC
        ''' <summary>
        ''' Wraps a form control of type "IPC", whose content another process presents: it is
        ''' localized like the other controls, and keys stay with the control itself.
        ''' </summary>
        Friend Class clsIPCControl
            Inherits clsControl
            Friend Overrides Sub GotDeviceKeyInfo(ByVal ie As clsDeviceKeys, ByRef consumed As Boolean)
                ' The joystick centre goes to the control as the Return key, as the device's keyboard hands it to the focused window.
                If ie.IsCommand(Keyboard.Commands.Button_ActivateDefaultButton) Then
                    Dim m As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(C.Handle, &H100, New IntPtr(13), IntPtr.Zero)
                    Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(m)
                End If
            End Sub
            Friend Overrides Sub GotPS2Key(ByVal e As clsPS2Keys)
            End Sub
        End Class
    End Class
End Class

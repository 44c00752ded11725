''' <summary>
''' The rest of DriverAPI: what a reader registers its event queue for.
''' </summary>
Partial Public Class DriverAPI

    ''' <summary>
    ''' Registration options (NativeStructures.IO_OPTIONS) of the event readers: the device input
    ''' reader gets every event, whichever window has the focus.
    ''' </summary>
    Friend Enum REGISTER_ID As Integer
        DEVICE_INPUT = NativeStructures.IO_OPTIONS.IOO_RECEIVE_EVT_ALWAYS
    End Enum

End Class

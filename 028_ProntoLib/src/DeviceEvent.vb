''' <summary>
''' Wraps one driver event: a fixed EVENT_HEADER followed directly by a payload whose type
''' depends on the id.
''' </summary>
Friend Class DeviceEvent

    ''' <summary>
    ''' Header copied from unmanaged memory by FromIntPtr; both Id and TimeStamp read from it, so
    ''' neither means anything on an instance made only through New.
    ''' </summary>
    Private hdr As NativeStructures.EVENT_HEADER
    ''' <summary>
    ''' Payload for the header's id. PtrToStructure returns Object, which is cast to EventData here
    ''' at run time, so every structure chosen below must be convertible to EventData or the cast
    ''' throws and the Catch discards the event.
    ''' </summary>
    Private evData As EventData

    ''' <summary>
    ''' Starts with an empty header and no payload; FromIntPtr fills both fields, and it is the only
    ''' place in this class that does.
    ''' </summary>
    Public Sub New()
        hdr = Nothing
        evData = Nothing
    End Sub

    ''' <summary>
    ''' This value alone selects which payload structure FromIntPtr reads, so callers can switch on
    ''' it before casting Data.
    ''' </summary>
    Public ReadOnly Property Id() As NativeConstants.DRV_EVENT_ID
        Get
            Return hdr.id
        End Get
    End Property

    ''' <summary>
    ''' Returned exactly as the driver wrote it in the header, with no unit conversion or
    ''' adjustment.
    ''' </summary>
    Public ReadOnly Property TimeStamp() As Integer
        Get
            Return hdr.time_stamp
        End Get
    End Property

    ''' <summary>
    ''' The concrete type depends on Id; it is Nothing for ids without a case below.
    ''' </summary>
    Public ReadOnly Property Data() As EventData
        Get
            Return evData
        End Get
    End Property

    ''' <summary>
    ''' evPtr must point at a header directly followed by the payload for its id.
    ''' </summary>
    Public Shared Function FromIntPtr(ByVal evPtr As IntPtr) As DeviceEvent
        ' Built empty and then filled field by field, so a failure partway through would leave a
        ' partial object; the Catch below replaces it instead of returning it.
        Dim de As New DeviceEvent
        Try
            ' The header is read first because its id decides how the bytes that follow are
            ' interpreted; PtrToStructure copies the data into a managed value.
            de.hdr = Runtime.InteropServices.Marshal.PtrToStructure( _
                                  evPtr, GetType(NativeStructures.EVENT_HEADER))
            ' The payload starts right after the header. If the header marshals to 8 bytes and
            ' evPtr is 4096, data is read from 4104. ToInt64, so 64-bit addresses do not overflow.
            Dim evDataPtr As New IntPtr(evPtr.ToInt64 + _
               Runtime.InteropServices.Marshal.SizeOf(GetType(NativeStructures.EVENT_HEADER)))
            ' An id not listed leaves Data as Nothing, while Id and TimeStamp still come from
            ' the header.
            Select Case de.hdr.id
                ' Every case reads from the same evDataPtr and differs only in the structure
                ' layout applied, so supporting a new id means adding one case that pairs it with
                ' its structure.
                Case NativeConstants.DRV_EVENT_ID.EVID_ERROR
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                 NativeStructures.ERROR_EV_DATA))
                ' Same pattern as the error case: copies the payload that follows the header using
                ' the keyboard layout, then casts it to EventData.
                Case NativeConstants.DRV_EVENT_ID.EVID_KEYBOARD
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                NativeStructures.KEYBOARD_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_BRAILLE_KEYS
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                NativeStructures.BRAILLE_KEYS_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_SYSTEM_KEYS
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                 NativeStructures.SYSTEM_KEYS_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_JOYSTICK
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                 NativeStructures.JOYSTICK_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_AMBIENT_DATA
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                               NativeStructures.AMBIENT_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_COMPASS_DATA
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                               NativeStructures.COMPASS_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_POTENTIOMETER
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                NativeStructures.POT_EV_DATA))
                ' Copies the payload with the audio layout. A layout larger than what the driver
                ' wrote would read past the event's end, so each structure must match the driver's
                ' data for that id.
                Case NativeConstants.DRV_EVENT_ID.EVID_AUDIO
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                 NativeStructures.AUDIO_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_POWER
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                NativeStructures.POWER_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_NDISUIO
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                 NativeStructures.NDIS_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_WZC
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                 NativeStructures.WZC_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_BT
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                 NativeStructures.BT_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_BRL_EMU
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                 NativeStructures.BRLDISP_MODE_EV_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_EXTERNAL_CARD
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                NativeStructures.EXTERNAL_CARD_EVENT_DATA))
                Case NativeConstants.DRV_EVENT_ID.EVID_INPUT_CHANGED
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                NativeStructures.INPUT_CHANGED_EV_DATA))
                ' Last listed id; any id after this point falls out of the Select with evData
                ' still Nothing.
                Case NativeConstants.DRV_EVENT_ID.EVID_BT_HID_SIM_MSG
                    de.evData = Runtime.InteropServices.Marshal. _
                                PtrToStructure(evDataPtr, GetType( _
                                NativeStructures.HID_MSG_DATA))
            End Select
        Catch ex As Exception
            ' Any marshalling failure returns Nothing instead of a half-filled event, so
            ' callers must check for Nothing.
            de = Nothing
        End Try
        ' Either a fully read event, or Nothing when reading the header or the payload, or casting
        ' the payload to EventData, threw.
        Return de
    End Function

End Class

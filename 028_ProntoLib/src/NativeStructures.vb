' Defines managed mirrors of native driver data so values can be marshaled between managed code
' and the driver. It has two kinds of types. Event payload classes inherit EventData and use
' sequential layout. Value structures serve as parameter blocks. Many native flags are stored as
' Int32 or Byte fields and exposed through Boolean properties where any nonzero value reads as
' True. Explicit-layout structures overlay several members at offset 0 to stand in for C unions,
' and they sit after an eventID and padding in the event classes. Because the marshaled layout
' follows field order and field sizes, reordering, retyping or removing a field changes the binary
' layout.
#If Compact_Framework Then
Imports Microsoft.WindowsCE.Forms
#End If
Imports System.Runtime.InteropServices

''' <summary>
''' Holds only nested types and has no members of its own, so it acts purely as a namespace-like
''' container for the interop definitions.
''' </summary>
Public Class NativeStructures

#Region "Event Data"
    ' Event data
    <StructLayout(LayoutKind.Sequential)> _
    Friend Class EVENT_HEADER
        Inherits EventData
        ' Event ID
        Public id As NativeConstants.DRV_EVENT_ID
        ' Event time stamp
        Public time_stamp As Int32
    End Class

    ' ERROR_EV_DATA
    <StructLayout(LayoutKind.Sequential)> _
    Friend Class ERROR_EV_DATA
        Inherits EventData
        ' error code
        Public error_code As Int32
    End Class

    ''' <summary>
    ''' Delivers one keyboard scan code as a 32-bit integer placed after whatever the EventData base
    ''' contributes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Class KEYBOARD_EV_DATA
        Inherits EventData
        ' scan code
        Public scan_code As Int32
    End Class

    ''' <summary>
    ''' The four key bytes are separate Byte fields, so the payload stays exactly four bytes and
    ''' each byte can be read without shifting; BRAILLE_KEYS_BDM_DATA carries the same width as one
    ''' UInt32.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Class BRAILLE_KEYS_EV_DATA
        Inherits EventData
        Public keys_0 As Byte
        Public keys_1 As Byte
        Public keys_2 As Byte
        Public keys_3 As Byte
    End Class

    ''' <summary>
    ''' Key state arrives as one 32-bit value; the matching SYSTEM_KEYS_BDM_DATA holds the same
    ''' width as UInt32.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Class SYSTEM_KEYS_EV_DATA
        Inherits EventData
        Public keys As Int32
    End Class

    ''' <summary>
    ''' Public, unlike the keyboard and braille payloads, so it can be exposed outside the library;
    ''' the direction is a raw Int32.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class JOYSTICK_EV_DATA
        Inherits EventData
        ' direction
        Public direction As Int32
    End Class

    ''' <summary>
    ''' The two UInt16 fields pack into four bytes; each needs CLSCompliant(False) because unsigned
    ''' types are not CLS compliant and the class is public.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class AMBIENT_EV_DATA
        Inherits EventData
        ' pressure
        <CLSCompliant(False)> _
        Public pressure As UInt16
        ' temperature
        <CLSCompliant(False)> _
        Public temperature As UInt16
    End Class

    ''' <summary>
    ''' Field order is part of the layout, so cy comes first in memory and cx second; swapping the
    ''' declarations would swap the values read.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class COMPASS_EV_DATA
        Inherits EventData
        ' y value
        Public cy As Int16
        ' x value
        Public cx As Int16
    End Class

    ''' <summary>
    ''' Carries a single 32-bit potentiometer reading.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class POT_EV_DATA
        Inherits EventData
        ' Pot value
        Public value As Int32
    End Class

    ''' <summary>
    ''' The enum field is marshaled as its underlying integer type, so the native value must match
    ''' one of the AUDIO_DATA_FLAGS values or combinations of them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class AUDIO_EV_DATA
        Inherits EventData
        ' Audio data flags
        Public Flags As NativeConstants.AUDIO_DATA_FLAGS
    End Class

    ''' <summary>
    ''' Same shape as AUDIO_EV_DATA, with a single flags enum as the whole payload.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class POWER_EV_DATA
        Inherits EventData
        Public Flags As NativeConstants.POWER_DATA_FLAGS
    End Class

    ''' <summary>
    ''' Only a count of pressed keys is delivered, not which keys they are.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Class INPUT_CHANGED_EV_DATA
        Inherits EventData
        Public pressedKeyCount As Int32
    End Class

    ''' <summary>
    ''' Both fields are enums marshaled as their underlying integers, and they are laid out one
    ''' after the other.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class NDIS_EV_DATA
        Inherits EventData
        ''' <summary>
        ''' Contains the notification that triggered this event.
        ''' </summary>
        Public notification As NativeConstants.NDISUIO_NOTIFICATIONS
        ''' <summary>
        ''' For DeviceNotification and BindingNotification, contains
        ''' the device that triggered the event.
        ''' </summary>
        Public device As NativeConstants.NDIS_DEVICE
    End Class

    ''' <summary>
    ''' CharSet.Unicode makes the ByValTStr SSID an inline buffer of 33 UTF-16 characters, whose
    ''' last slot the marshaler uses for the null terminator.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Class WZC_EV_DATA
        Inherits EventData

        ''' <summary>
        ''' The MAC address is carried inside a 64-bit integer rather than a byte array.
        ''' </summary>
        Public Mac As Int64
        Public wzcLogID As NativeConstants.WZC_NOTIFICATION
        Public device As NativeConstants.NDIS_DEVICE
        ''' <summary>
        ''' Longer strings are cut to fit the 33-character buffer when marshaled to native code.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=33)> _
        Public SSID As String

    End Class

    ''' <summary>
    ''' It has no StructLayout attribute, so the VB default of sequential layout applies and the
    ''' Int64 bta is aligned after dwSize.
    ''' </summary>
    Friend Structure BT_ROLE_SWITCH_EVENT
        Public dwSize As Int32
        Public bta As Int64
        Private role As Int32
        Public ReadOnly Property Master() As Boolean
            Get
                ' Only the lowest bit of role decides the result: role 3 gives True and role 2
                ' gives False.
                Return (role And 1) = 1
            End Get
        End Property
    End Structure

    ' RFCOMM and HCI events use the same structure for their event additional data.
    ' This allows the Driver to decide which event notification mechanisim is used.
    <StructLayout(LayoutKind.Sequential)> _
    Friend Class BT_EV_DATA
        Inherits EventData
        Public eventID As NativeConstants.BT_EVENT_ID
        ''' <summary>
        ''' This pads the 4-byte eventID so the union, whose members hold Int64 addresses, starts
        ''' eight bytes after eventID instead of four.
        ''' </summary>
        Private padding As Int32
        ''' <summary>
        ''' The bytes in this union are read through whichever member matches the kind of event;
        ''' each member reinterprets the same memory.
        ''' </summary>
        Public btEvent As BT_EVENT_UNION
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Friend Class BRLDISP_MODE_EV_DATA
        Inherits EventData
        Public eventID As NativeConstants.BRLDISP_MODE_EVID
        ''' <summary>
        ''' Keeps internalData, which can hold an Int64 through BRLDISP_MODE_CHAN_DATA, eight bytes
        ''' past eventID.
        ''' </summary>
        Private padding1 As Int32

        ' Awful hack to deal with overlapping structures. Structures cannot include system types
        ' e.g Enum or NativeConstants.DRV_EVENT_ID etc, otherwise the translation layer will
        ' corrupt the Interop operation. Struct always have to revert to native types.
        ' The work around is to replace Small Union or Structures with native types.
        ' Upper layer user code will just use the appropriate native types when calling 
        ' the driver or parsing the Event data.
        Public internalData As BRLDISP_MODE_EV_INTERNAL_DATA
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Public Class EXTERNAL_CARD_EVENT_DATA
        Inherits EventData
        ' cardInserted is an int here to circumvent a mistake in the .NET Compact Framework
        ' that causes the JIT compiler to crash when using a bool in an interop structure
        ' It will be converted to a real bool with the ReadOnly property Inserted
        Private cardInserted As Int32
        ''' <summary>
        ''' Any nonzero native value counts as inserted, so both 1 and -1 give True.
        ''' </summary>
        Public ReadOnly Property Inserted() As Boolean
            Get
                Return (Me.cardInserted <> 0)
            End Get
        End Property
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Friend Class HID_MSG_DATA
        Inherits EventData
        ''' <summary>
        ''' Only a message identifier is carried; any further HID data would need another structure.
        ''' </summary>
        Public messageID As Int32
    End Class

#End Region


#Region "Enums and Structs"

    ''' <summary>
    ''' Native code sees a 32-bit integer, while managed callers use the Boolean Value property.
    ''' </summary>
    Friend Structure POWER_PARAMS
        ' Pause Power Source
        Private nativeValue As Int32
        ''' <summary>
        ''' Reading treats any nonzero as True, but writing always stores exactly 1 or 0.
        ''' </summary>
        Public Property Value As Boolean
            Get
                Return Me.nativeValue <> 0
            End Get
            Set(ByVal Value As Boolean)
                If Value Then
                    Me.nativeValue = 1
                Else
                    Me.nativeValue = 0
                End If
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Four Int16 values (8 bytes) plus four bytes give a 12-byte block; the trailing padding byte
    ''' rounds the flag bytes up to a 4-byte boundary.
    ''' </summary>
    Friend Structure BATTERY_PARAMS
        Public Voltage As Int16
        Public Current As Int16
        Public Capacity As Int16
        Public Charge As Int16
        ''' <summary>
        ''' The flags are kept as bytes rather than Booleans so each occupies one native byte; the
        ''' read-only properties below convert them.
        ''' </summary>
        Private _ACConnected As Byte
        Private _Charging As Byte
        Private _BatteryEmpty As Byte
        Private padding As Byte
        Public ReadOnly Property ACConnected As Boolean
            Get
                Return Me._ACConnected <> 0
            End Get
        End Property
        Public ReadOnly Property Charging As Boolean
            Get
                Return Me._Charging <> 0
            End Get
        End Property
        Public ReadOnly Property BatteryEmpty As Boolean
            Get
                Return Me._BatteryEmpty <> 0
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Eight one-byte flags make an 8-byte block; there are no setters, so it is meant only to
    ''' receive status from native code.
    ''' </summary>
    Friend Structure BATTERY_CALIBRATION_PARAMS
        Private _BatteryFull As Byte
        Private _VoltageReferenceCalibrated As Byte
        Private _MonitoringChipCalibrationComplete As Byte
        Private _MonitoringChipCalibrationRunning As Byte
        Private _BatteryLearningCapacityProcessRunning As Byte
        Private _BatteryLearningCapacityProcessComplete As Byte
        Private _BatteryDischargeProcessRunning As Byte
        Private _BatteryDischargeProcessComplete As Byte

        ''' <summary>
        ''' Each property in this structure reports True for any nonzero byte, not only for 1.
        ''' </summary>
        Public ReadOnly Property BatteryFull As Boolean
            Get
                Return _BatteryFull <> 0
            End Get
        End Property

        Public ReadOnly Property VoltageReferenceCalibrated As Boolean
            Get
                Return _VoltageReferenceCalibrated <> 0
            End Get
        End Property

        Public ReadOnly Property MonitoringChipCalibrationComplete As Boolean
            Get
                Return _MonitoringChipCalibrationComplete <> 0
            End Get
        End Property

        Public ReadOnly Property MonitoringChipCalibrationRunning As Boolean
            Get
                Return _MonitoringChipCalibrationRunning <> 0
            End Get
        End Property

        Public ReadOnly Property BatteryLearningCapacityProcessRunning As Boolean
            Get
                Return _BatteryLearningCapacityProcessRunning <> 0
            End Get
        End Property

        Public ReadOnly Property BatteryLearningCapacityProcessComplete As Boolean
            Get
                Return _BatteryLearningCapacityProcessComplete <> 0
            End Get
        End Property

        Public ReadOnly Property BatteryDischargeProcessRunning As Boolean
            Get
                Return _BatteryDischargeProcessRunning <> 0
            End Get
        End Property

        Public ReadOnly Property BatteryDischargeProcessComplete As Boolean
            Get
                Return _BatteryDischargeProcessComplete <> 0
            End Get
        End Property
    End Structure

    Friend Structure BATTERY_CALIBRATION_PROCESS
        ''' <summary>
        ''' Public so the raw value can be read, because the Start property below has no getter.
        ''' </summary>
        Public _Start As Int32
        Public WriteOnly Property Start As Boolean
            Set(ByVal Value As Boolean)
                ' True is written as -1 (all bits set), unlike POWER_PARAMS which writes 1; native
                ' code that tests for nonzero accepts either.
                Me._Start = If(Value, -1, 0)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' CharSet.Unicode makes nativeName an inline buffer of 200 UTF-16 characters following the
    ''' 32-bit Length.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Friend Structure BT_NAME
        ''' <summary>
        ''' Length changes only through the Name setter, so writing nativeName any other way would
        ''' leave it stale.
        ''' </summary>
        Public Length As Int32
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=200)> _
        Private nativeName As String
        Public Property Name() As String
            Get
                Return nativeName
            End Get
            Set(ByVal value As String)
                Me.nativeName = value
                ' Length counts UTF-16 characters, not bytes; assigning Nothing throws here
                ' because .Length is read on a null string.
                Me.Length = nativeName.Length
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The eight 16-bit fields follow the order of the Win32 SYSTEMTIME structure, making 16 bytes
    ''' in total.
    ''' </summary>
    <Serializable()> _
    Public Structure SYSTIME
        Public wYear As Short
        Public wMonth As Short
        Public wDayOfWeek As Short
        Public wDay As Short
        Public wHour As Short
        Public wMinute As Short
        Public wSecond As Short
        Public wMilliseconds As Short

        ''' <summary>
        ''' InitData must hold at least Offset + 16 bytes or the indexing throws; each field is read
        ''' from two bytes, low byte first.
        ''' </summary>
        Public Sub New(ByRef InitData As Byte(), ByVal Offset As Integer)
            ' Shifting the high byte left by 24 and then arithmetically right by 16 puts it in
            ' bits 8 to 15 and sign-extends it. For example, bytes &H34, &H12 give &H1234 = 4660.
            ' Bytes &H01, &HFF give 1 + (-256) = -255, which fits in a Short. Without the sign
            ' extension the value &HFF01 = 65281 would overflow the conversion.
            wYear = CType(InitData(Offset + 0) + ((CType(InitData(Offset + 1), Int32) << 24) >> 16), Short)
            wMonth = CType(InitData(Offset + 2) + ((CType(InitData(Offset + 3), Int32) << 24) >> 16), Short)
            wDayOfWeek = CType(InitData(Offset + 4) + ((CType(InitData(Offset + 5), Int32) << 24) >> 16), Short)
            wDay = CType(InitData(Offset + 6) + ((CType(InitData(Offset + 7), Int32) << 24) >> 16), Short)
            wHour = CType(InitData(Offset + 8) + ((CType(InitData(Offset + 9), Int32) << 24) >> 16), Short)
            wMinute = CType(InitData(Offset + 10) + ((CType(InitData(Offset + 11), Int32) << 24) >> 16), Short)
            wSecond = CType(InitData(Offset + 12) + ((CType(InitData(Offset + 13), Int32) << 24) >> 16), Short)
            wMilliseconds = CType(InitData(Offset + 14) + ((CType(InitData(Offset + 15), Int32) << 24) >> 16), Short)
        End Sub

        ''' <summary>
        ''' This is the inverse of the byte constructor, writing each field low byte first into a
        ''' 16-byte array, so a round trip keeps every value.
        ''' </summary>
        Public Function ToByteArray() As Byte()
            Dim Result(15) As Byte
            Result(0) = CType(wYear And &HFF, Byte)
            ' Shifting a Short right by 8 is arithmetic, and the &HFF mask keeps only the high
            ' byte: -255 (&HFF01) yields &H01 for the low byte and &HFF for the high byte.
            Result(1) = CType(((wYear >> 8) And &HFF), Byte)
            Result(2) = CType(wMonth And &HFF, Byte)
            Result(3) = CType(((wMonth >> 8) And &HFF), Byte)
            Result(4) = CType(wDayOfWeek And &HFF, Byte)
            Result(5) = CType(((wDayOfWeek >> 8) And &HFF), Byte)
            Result(6) = CType(wDay And &HFF, Byte)
            Result(7) = CType(((wDay >> 8) And &HFF), Byte)
            Result(8) = CType(wHour And &HFF, Byte)
            Result(9) = CType(((wHour >> 8) And &HFF), Byte)
            Result(10) = CType(wMinute And &HFF, Byte)
            Result(11) = CType(((wMinute >> 8) And &HFF), Byte)
            Result(12) = CType(wSecond And &HFF, Byte)
            Result(13) = CType(((wSecond >> 8) And &HFF), Byte)
            Result(14) = CType(wMilliseconds And &HFF, Byte)
            Result(15) = CType(((wMilliseconds >> 8) And &HFF), Byte)
            Return Result
        End Function
    End Structure

    ''' <summary>
    ''' The four calibration words are opaque 16-bit values passed to or from the driver unchanged.
    ''' </summary>
    Friend Structure AMBIENT_CAL_PARAMS
        Public cal_data_0 As Int16
        Public cal_data_1 As Int16
        Public cal_data_2 As Int16
        Public cal_data_3 As Int16
    End Structure

    Friend Structure BASEBAND_CONNECTION
        Public hConnection As Int32
        ''' <summary>
        ''' This filler keeps baAddress at offset 8 after the 32-bit handle.
        ''' </summary>
        Public dummy As Int32
        Public baAddress As Int64
        Public cDataPacketsPending As Int32
        Public Flags As Int32
    End Structure

    Friend Structure BATTERY_VOLTAGE_PARAMS
        Public Voltage As Int32
    End Structure

    ''' <summary>
    ''' The BDM packets pair an EV_HEADER value with a payload structure, giving a fixed two-part
    ''' layout without the EventData inheritance used by the event classes.
    ''' </summary>
    Friend Structure BDM_BRAILLE_KEYS
        Public hdr As EV_HEADER
        Public keyData As BRAILLE_KEYS_BDM_DATA
    End Structure

    Friend Structure BDM_JOYSTICK_KEYS
        Public hdr As EV_HEADER
        Public keyData As JOYSTICK_BDM_DATA
    End Structure

    Friend Structure BDM_SYSTEM_KEYS
        Public hdr As EV_HEADER
        Public keyData As SYSTEM_KEYS_BDM_DATA
    End Structure

    Friend Structure BRAILLE_CALIBRATION_DATA
        ''' <summary>
        ''' Size is a plain field that the caller fills in; the two calibration bytes follow it
        ''' directly.
        ''' </summary>
        Public Size As Int32
        Public Calibration_160V As Byte
        Public Calibration_200V As Byte
    End Structure

    ' Braille display structures
    Friend Structure BRAILLE_DATA
        ' dot matrices
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=40)> _
        Public dots As Byte()
        ' Text
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=40)> _
        Public text As String
    End Structure

    Friend Structure BRAILLE_DOT_STRENGTH
        Public Value As Int32
    End Structure

    Friend Structure BRAILLE_KEYS_BDM_DATA
        ''' <summary>
        ''' Holds the braille key bits as one unsigned 32-bit value.
        ''' </summary>
        Public keyBytes As System.UInt32
    End Structure

    Friend Structure BRLDISP_MODE_CHANGE_CHANNEL
        Public UserChannel As BrailleDisplayMode.Channels
    End Structure

    ''' <summary>
    ''' padding1 follows the 4-byte Channel so that extraData, an Int64, starts at offset 8.
    ''' </summary>
    Friend Structure BRLDISP_MODE_CHAN_DATA
        Public Channel As BrailleDisplayMode.Channels
        Private padding1 As Int32
        Public extraData As Int64
    End Structure

    Friend Structure BRLDISP_MODE_DEV_MAP
        Public UserChannel As BrailleDisplayMode.Channels
        ''' <summary>
        ''' SwapChannels is an Int32 rather than a Boolean so its native size is fixed at four
        ''' bytes.
        ''' </summary>
        Public SwapChannels As Int32
        Public BTAddress As Int64
    End Structure

    ' Awful hack to deal with overlapping structures. Structures cannot include system types
    ' otherwise the translation layer corrupts the Interop operation. Struct always have to
    ' revert to native types.
    <StructLayout(LayoutKind.Explicit)> _
    Friend Structure BRLDISP_MODE_EV_INTERNAL_DATA
        ''' <summary>
        ''' Both members start at offset 0, so customShortcut reinterprets the first four bytes of
        ''' channelData, which is where Channel is stored; writing one overwrites part of the other.
        ''' </summary>
        <FieldOffset(0)> Public channelData As BRLDISP_MODE_CHAN_DATA
        <FieldOffset(0)> Public customShortcut As Int32
    End Structure

    ''' <summary>
    ''' Three protocol selections, a channel and a 32-bit keys value are laid out in that order.
    ''' </summary>
    Friend Structure BRLDISP_MODE_SETUP
        Public UsbHidProtocol As BrailleDisplayMode.Protocol
        Public SerialProtocol As BrailleDisplayMode.Protocol
        Public BtHidProtocol As BrailleDisplayMode.Protocol
        Public Channel As BrailleDisplayMode.Channels
        Public keys As System.Int32
    End Structure

    Friend Structure BRLDISP_MODE_STATUS
        Public ConnectedChannels As BrailleDisplayMode.Channels
        Public CurrentChannel As BrailleDisplayMode.Channels
    End Structure

    Friend Structure BRL_EMU_REG_DATA
        Public channel As BrailleDisplayMode.Channels
    End Structure

    ''' <summary>
    ''' The three single-byte page-scan fields after the Int16 clock_offset keep sizes that match
    ''' the native fields byte for byte.
    ''' </summary>
    Friend Structure BTHINQUIRYRESULT
        Public ba As Int64
        Public cod As Int32
        Public clock_offset As Int16
        Public page_scan_mode As Byte
        Public page_scan_period_mode As Byte
        Public page_scan_repetition_mode As Byte
    End Structure

    Friend Structure BT_AUTH_REQUEST_EVENT
        Public bta As Int64
    End Structure

    Friend Structure BT_AVDP_STATE_CHANGE_EVENT
        Public dwSize As Int32
        Public bta As Int64
        ''' <summary>
        ''' The enum is marshaled as its underlying integer after the Int64 address.
        ''' </summary>
        Public dwState As NativeConstants.AVDTP_STATE
    End Structure

    Friend Structure BT_CONNECT_EVENT
        Public dwSize As Int32
        Public hConnection As Int16
        ''' <summary>
        ''' pad1 fills the gap after the 16-bit handle so bta starts eight bytes into the structure.
        ''' </summary>
        Private pad1 As Int16
        Public bta As Int64
        Public ucLinkType As Byte
        Public ucEncryptMode As Byte
        ''' <summary>
        ''' pad2 and pad3 fill out the space after the two single-byte fields.
        ''' </summary>
        Private pad2 As Int16
        Private pad3 As Int32
    End Structure

    Public Structure BT_DISCONNECT_EVENT
        Public dwSize As Int32
        Public hConnection As Int16
        Public ucReason As Byte
    End Structure

    ' Awful hack to deal with overlapping structures. Structures cannot include system types
    ' otherwise the translation layer corrupts the Interop operation. Struct always have to
    ' revert to native types.
    ' Rule of thumb is relpace small union type or structures with their native
    ' counter part in system type. For huge union, we just hope we will never have to deal
    ' with weird corruption.
    <StructLayout(LayoutKind.Explicit)> _
    Friend Structure BT_EVENT_UNION
        ''' <summary>
        ''' Every member begins at offset 0, so the union is as large as its largest member; reading
        ''' a member other than the one matching the event reinterprets another event's bytes.
        ''' </summary>
        <FieldOffset(0)> Public connectEvent As BT_CONNECT_EVENT
        <FieldOffset(0)> Public disconnectEvent As BT_DISCONNECT_EVENT
        <FieldOffset(0)> Public roleSwitchEvent As BT_ROLE_SWITCH_EVENT
        <FieldOffset(0)> Public modeChangeEvent As BT_MODE_CHANGE_EVENT
        <FieldOffset(0)> Public linkKeyEvent As BT_LINK_KEY_EVENT
        <FieldOffset(0)> Public avdtpStateChangedEvent As BT_AVDP_STATE_CHANGE_EVENT
        <FieldOffset(0)> Public panConnectionsEvent As BT_PAN_CONNECTIONS_EVENT
        <FieldOffset(0)> Public authRequestEvent As BT_AUTH_REQUEST_EVENT
    End Structure

    Friend Structure BT_LINK_KEY_EVENT
        Public dwSize As Int32
        Public bta As Int64
        ''' <summary>
        ''' The link key is held as four 32-bit words, 16 bytes in total, followed by its type byte.
        ''' </summary>
        Public link_key0 As Int32
        Public link_key1 As Int32
        Public link_key2 As Int32
        Public link_key3 As Int32
        Public key_type As Byte
    End Structure

    Friend Structure BT_MODE_CHANGE_EVENT
        Public dwSize As Int32
        ''' <summary>
        ''' Unlike BT_CONNECT_EVENT there is no explicit padding, so the gaps before bta and
        ''' usInterval come from the default sequential alignment.
        ''' </summary>
        Public hConnection As Int16
        Public bta As Int64
        Public bMode As Byte
        Public usInterval As Int16
    End Structure

    Friend Structure BT_PAN_CONNECTIONS_EVENT
        Public dwSize As Int32
        Public NumConnections As Int32
    End Structure

    Friend Structure CONSUMER_KEY_PACKET
        Public hdr As EV_HEADER
        Public keyData As CONSUMER_KEY_REPORT
    End Structure

    Friend Structure CONSUMER_KEY_REPORT
        ''' <summary>
        ''' The consumer report is two bytes inline; CONSUMER_KEY_PACKET places it after the
        ''' EV_HEADER.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> _
        Public report As Byte()
    End Structure

    Friend Structure DEVICE_INFO_PARAMS
        Public drv_version As Int32
        ''' <summary>
        ''' boot_version is 16-bit between 32-bit fields, so sequential layout adds alignment
        ''' padding before os_version.
        ''' </summary>
        Public boot_version As UInt16
        Public os_version As Int32
        Public os_crc As Int32
        Public hw_type As Int32
        Public hw_revision_cm As Int32
        Public hw_revision_mb As Int32
        Public pc_type As Int32
        Public pc_fw_version As Int32
        ''' <summary>
        ''' Each ByValArray field is an inline fixed-length byte block inside the structure, not a
        ''' pointer.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public cpu_id As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public boot_sd_cid As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public pcb_sn As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public device_sn As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public bluetooth_mac As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public wlan_mac As Byte()
    End Structure

    Friend Structure DEVICE_MASK
        ''' <summary>
        ''' Two one-byte masks with no padding make a 2-byte structure.
        ''' </summary>
        Public notification_mask As Byte
        Public s_keys_mask As Byte
    End Structure

    Friend Structure DEVICE_SERIAL_NUMBER
        ''' <summary>
        ''' Size comes before an inline 8-byte value; PCB_SERIAL_NUMBER has the identical layout.
        ''' </summary>
        Public Size As Int32
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public Value As Byte()
    End Structure

    Friend Structure DEV_KEYS
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=20)> _
        Public Keys As Byte()
    End Structure

    Public Structure EEPROM_DATA
        ''' <summary>
        ''' The whole 8192-byte block is embedded inline, so each marshal of this structure copies 8
        ''' KB.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8192)> _
        Public Value As Byte()
    End Structure


    ' Common structures found in struct: EVENT_DATA
    Friend Structure EV_HEADER
        ''' <summary>
        ''' This is the value-type twin of EVENT_HEADER, used where the header is embedded inside a
        ''' packet structure rather than inherited.
        ''' </summary>
        Public id As NativeConstants.DRV_EVENT_ID
        Public time_stamp As Int32
    End Structure

    Friend Structure FILECHANGEINFO
        Public cbSize As Int32
        Public wEventId As Int32
        Public uFlags As Int32
        Public dwItem1 As Int32
        Public dwItem2 As Int32
        Public dwAttributes As Int32
        ''' <summary>
        ''' The nested FILETIME embeds two 32-bit halves inline here.
        ''' </summary>
        Public ftModified As FILETIME
        Public nFileSize As Int32
    End Structure

    Friend Structure FILECHANGENOTIFY
        Public dwRefCount As Int32
        ''' <summary>
        ''' Embeds a full FILECHANGEINFO value directly after the reference count.
        ''' </summary>
        Public fci As FILECHANGEINFO
    End Structure

    Friend Structure FILETIME
        ''' <summary>
        ''' As in the Win32 FILETIME, the full 64-bit value is highDateTime shifted left by 32
        ''' combined with lowDateTime taken as unsigned.
        ''' </summary>
        Public lowDateTime As Int32
        Public highDateTime As Int32
    End Structure

    Friend Structure HID_CMD
        Public hdr As EV_HEADER
        ''' <summary>
        ''' The command id follows the header; its values come from HID_CMD_ID.
        ''' </summary>
        Public cmd_id As Int32
    End Structure

    Public Enum HID_CMD_ID
        ''' <summary>
        ''' The implicit values are STOP_CONNECTION = 0 and START_CONNECTION = 1, so reordering the
        ''' members would change what the driver receives.
        ''' </summary>
        STOP_CONNECTION
        START_CONNECTION
    End Enum

    Friend Structure HID_KEYS_DATA
        Public descriptor As Byte
        Public report_id As Byte
        Public modifier As Byte
        Public reserved As Byte
        ''' <summary>
        ''' Four single-byte header fields are followed by six inline key bytes, ten bytes in all.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> _
        Public keys As Byte()
    End Structure

    Friend Structure HID_KEY_PACKET
        Public hdr As EV_HEADER
        Public keyData As HID_KEY_REPORT
    End Structure

    Friend Structure HID_KEY_REPORT
        ''' <summary>
        ''' Eight report bytes are embedded inline after the EV_HEADER in HID_KEY_PACKET.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public report As Byte()
    End Structure

    ' act as general options to both driver open and event registration mechanisms
    Friend Enum IO_OPTIONS
        ''' <summary>
        ''' The nonzero values are distinct single bits, so they can be combined with Or even
        ''' without a Flags attribute; IOO_DEFAULT (0) means no option is set.
        ''' </summary>
        IOO_DEFAULT = &H0
        IOO_RECEIVE_EVT_ON_FOCUS = &H1
        IOO_RECEIVE_EVT_ALWAYS = &H2
        IOO_BRAILLE_EMULATION_DRIVER = &H4
        IOO_BRAILLE_MONITORING_DRIVER = &H8
    End Enum

    Friend Structure JOYSTICK_BDM_DATA
        Public direction As System.UInt32
    End Structure

    ' Keyboard structures
    Friend Structure KBD_MODE_DATA
        ''' <summary>
        ''' The keyboard mode is marshaled as the underlying integer of Keyboard.KeyboardMode.
        ''' </summary>
        Public mode As Keyboard.KeyboardMode
    End Structure

    Friend Enum KB_MODES
        ''' <summary>
        ''' The implicit values are 0, 1 and 2 in declaration order.
        ''' </summary>
        KM_NORMAL
        KM_FN_KEY
        KM_BRAILLE
    End Enum

    Friend Structure PCB_SERIAL_NUMBER
        Public Size As Int32
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public Value As Byte()
    End Structure

    <CLSCompliant(False)> _
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure POT2VOLTABLE_DATA
        ''' <summary>
        ''' The table has 256 inline UInt16 entries, 512 bytes in total, and it is marked
        ''' non-CLS-compliant for its unsigned element type.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)> _
        Public value() As UInt16
    End Structure

    Friend Structure RD_EEP_PARAMS
        ''' <summary>
        ''' Address and count are signed 16-bit values, so each is limited to 32767.
        ''' </summary>
        Public StartAddress As Int16
        Public ByteCount As Int16
    End Structure

    Friend Structure RD_PC_BUFF_PARAMS
        Public StartAddress As Int16
        Public ByteCount As Int16
    End Structure

    Friend Structure RD_PC_REG_PARAMS
        ''' <summary>
        ''' Names a register and its size in bytes; WR_PC_REG_PARAMS adds the value after these two
        ''' fields.
        ''' </summary>
        Public reg As Byte
        Public reg_size As Byte
    End Structure

    Friend Structure REGISTER_IO_PARAMS
        ''' <summary>
        ''' msg_queue is a native handle sized to the platform pointer, so the offsets of the fields
        ''' after it depend on pointer size.
        ''' </summary>
        Public msg_queue As IntPtr
        Public options As Int32
        Public data As REGISTRATION_DATA
    End Structure

    <StructLayout(LayoutKind.Explicit)> _
    Friend Structure REGISTRATION_DATA
        ''' <summary>
        ''' The only member sits at offset 0, so the union's size is exactly that of
        ''' BRL_EMU_REG_DATA.
        ''' </summary>
        <FieldOffset(0)> Public BrlEmuData As BRL_EMU_REG_DATA
    End Structure

    Friend Structure SHCHANGENOTIFYENTRY
        Public dwEventMask As Int32
        ''' <summary>
        ''' LPWStr marshals the directory as a pointer to a null-terminated UTF-16 string, not as
        ''' inline characters.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> _
        Public pszWatchDir As String
        ''' <summary>
        ''' Holds a native 32-bit BOOL, with 0 for false and nonzero for true.
        ''' </summary>
        Public fRecursive As Int32
    End Structure

    Friend Structure SYSTEM_KEYS_BDM_DATA
        Public keys As System.UInt32
    End Structure

    <Flags()> _
    Friend Enum USB_MODE
        ''' <summary>
        ''' Flags lets the modes combine: ACTIVE_SYNC Or MTP gives 5.
        ''' </summary>
        ACTIVE_SYNC = &H1
        HID = &H2
        MTP = &H4 ' Media Transfer Protocol
    End Enum

    Friend Structure USB_MODE_PARAMS
        Public Mode As USB_MODE
    End Structure

    Friend Structure VOLTAGE_REFERENCE_VALUE
        Public Size As Int32
        ''' <summary>
        ''' Size comes before the 32-bit reference value in the same size-then-value pattern as the
        ''' serial-number structures.
        ''' </summary>
        Public Value As Int32
    End Structure

    Friend Structure WR_EEP_PARAMS
        Public StartAddress As Int16
        Public ByteCount As Int16
        ''' <summary>
        ''' SizeConst 1 gives the marshaled layout room for only one data byte after the two Int16
        ''' fields, whatever the array's managed length.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1, ArraySubType:=UnmanagedType.I1)> _
        Public Data As Byte()
    End Structure

    Friend Structure WR_PC_BUFF_PARAMS
        Public StartAddress As Int16
        Public ByteCount As Int16
        ''' <summary>
        ''' As in WR_EEP_PARAMS, only one inline byte of Data is reserved in the marshaled layout.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1, ArraySubType:=UnmanagedType.I1)> _
        Public Data As Byte()
    End Structure

    Friend Structure WR_PC_REG_PARAMS
        Public reg As Byte
        Public reg_size As Byte
        ''' <summary>
        ''' With SizeConst 1, the marshaled register value takes one byte after reg and reg_size.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1, ArraySubType:=UnmanagedType.I1)> _
        Public reg_val As Byte()
    End Structure
#End Region
End Class

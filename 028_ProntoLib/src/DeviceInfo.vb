Imports System

''' <summary>
''' Informations about the pronto device and driver
''' </summary>
''' <remarks></remarks>
Public Class DeviceInfo

    ''' <summary>
    ''' Every property reads this one snapshot, taken from the driver when the class is first
    ''' used. Only WLANMac re-reads it, and the serial number setters update it. An exception in
    ''' this initializer reaches callers as a TypeInitializationException.
    ''' </summary>
    Private Shared info As NativeStructures.DEVICE_INFO_PARAMS = DriverAPI.DeviceInfo

    ''' <summary>
    ''' Pronto Devices
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ProntoDeviceTypes
        ''' <summary>
        ''' The members are numbered from 0 in order. DeviceType only ever returns UNKNOWN,
        ''' PRONTO_18NT or PRONTO_40.
        ''' </summary>
        UNKNOWN     '0
        BOOTLOADER
        PRONTO_18
        PRONTO_QS
        PRONTO_40
        PRONTO_BS
        POCKET_PC
        PRONTO_18NT
        VPN
        ProntoBSS3
        ProntoClassic
        Pronto3G__zagros_
        MobileBraille_
        MK2000
        DbPlayer
        PANTHER10
        PANTHER10_BRAILLE_BOX
        PRONTO_18_BRAILLE_BOX_18
        PRONTO_70
        PRONTO_UNDEFINED
    End Enum

    Public Enum ControllerType
        ATMEL = 1
        CPLD = 2
    End Enum

    ''' <summary>
    ''' Device Type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DeviceType() As ProntoDeviceTypes
        Get
            Dim devtype As ProntoDeviceTypes = ProntoDeviceTypes.UNKNOWN

            ' Only hardware types &H60 and &H50 are mapped. Any other value leaves devtype as
            ' UNKNOWN.
            Select Case info.hw_type
                Case &H60 : devtype = ProntoDeviceTypes.PRONTO_18NT
                Case &H50 : devtype = ProntoDeviceTypes.PRONTO_40
            End Select

            Return devtype
        End Get
    End Property

    ''' <summary>
    ''' Has Volume Control ?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property HasVolumeControl() As Boolean
        Get
            ' A type not listed here falls out of the Select, and the property returns the
            ' Boolean default False.
            Select Case DeviceType
                Case DeviceInfo.ProntoDeviceTypes.PRONTO_18, ProntoDeviceTypes.PRONTO_18NT
                    Return False
                Case DeviceInfo.ProntoDeviceTypes.PRONTO_QS, DeviceInfo.ProntoDeviceTypes.PRONTO_40
                    Return True
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Has Braille Keyboard ?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property HasBrailleKeyboard() As Boolean
        Get
            ' Types not listed, including UNKNOWN, return the default False.
            Select Case DeviceType
                Case DeviceInfo.ProntoDeviceTypes.PRONTO_18, ProntoDeviceTypes.PRONTO_18NT
                    Return True
                Case DeviceInfo.ProntoDeviceTypes.PRONTO_QS
                    Return False
                Case DeviceInfo.ProntoDeviceTypes.PRONTO_40
                    Return True
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Has QWERTY Keyboard ?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property HasQWERTYKeyboard() As Boolean
        Get
            ' Types not listed, including UNKNOWN, return the default False.
            Select Case DeviceType
                Case DeviceInfo.ProntoDeviceTypes.PRONTO_18, ProntoDeviceTypes.PRONTO_18NT
                    Return False
                Case DeviceInfo.ProntoDeviceTypes.PRONTO_QS
                    Return True
                Case DeviceInfo.ProntoDeviceTypes.PRONTO_40
                    Return True
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Bootloader Version Major
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property BootloaderVersionMajor() As Integer
        Get
            ' Major is bits 8-11 and minor is bits 0-3, so bits 4-7 and 12-15 are ignored. For
            ' example, &H0312 gives major 3 and minor 2.
            Return CUShort((info.boot_version >> 8)) And &HF
        End Get
    End Property

    ''' <summary>
    ''' Bootloader Version Minor
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property BootloaderVersionMinor() As Integer
        Get
            Return info.boot_version And &HF
        End Get
    End Property

    ''' <summary>
    ''' Bootloader Version
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property BootloaderVersion() As String
        Get
            Return String.Format("{0}.{1}", BootloaderVersionMajor, BootloaderVersionMinor)
        End Get
    End Property

    ''' <summary>
    ''' Driver Version Major
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DriverVersionMajor() As Integer
        Get
            ' drv_version packs major, minor, revision and build as bytes, from high to low.
            ' The mask keeps each part in 0-255 even when the top bit is set.
            Return (info.drv_version >> 24) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' Driver Version Minor
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DriverVersionMinor() As Integer
        Get
            Return (info.drv_version >> 16) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' Driver Version Revision
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DriverVersionRevision() As Integer
        Get
            Return (info.drv_version >> 8) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' Driver Version Build
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DriverVersionBuild() As Integer
        Get
            Return info.drv_version And &HFF
        End Get
    End Property

    ''' <summary>
    ''' Driver Version
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DriverVersion() As String
        Get
            Return String.Format("{0}.{1}.{2}.{3}", DriverVersionMajor, DriverVersionMinor, DriverVersionRevision, DriverVersionBuild)
        End Get
    End Property


    Public Shared ReadOnly Property HardwareRevisionModule() As Integer
        Get
            Return info.hw_revision_cm
        End Get
    End Property

    Public Shared ReadOnly Property HardwareRevisionMainboard() As Integer
        Get
            Return info.hw_revision_mb
        End Get
    End Property

    ''' <summary>
    ''' Peripheral Controller Type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property PeripheralControllerType() As ControllerType
        Get
            ' CType does not check the value. Anything other than 1 or 2 comes back as an
            ' undefined ControllerType.
            Return CType(info.pc_type, ControllerType)
        End Get
    End Property

    ''' <summary>
    ''' Firmware Version Major
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property FirmwareVersionMajor() As Integer
        Get
            ' Same byte layout as the driver version. The lowest byte is not exposed, so
            ' FirmwareVersion has only three parts.
            Return (info.pc_fw_version >> 24) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' Firmware Version Minor
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property FirmwareVersionMinor() As Integer
        Get
            Return (info.pc_fw_version >> 16) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' Firmware Version Revision
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property FirmwareVersionRevision() As Integer
        Get
            Return (info.pc_fw_version >> 8) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' Firmware Version
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property FirmwareVersion() As String
        Get
            ' For example, pc_fw_version &H02050100 gives "2.5.1".
            Return String.Format("{0}.{1}.{2}", FirmwareVersionMajor, FirmwareVersionMinor, FirmwareVersionRevision)
        End Get
    End Property

    ''' <summary>
    ''' CPU Id
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property CpuId() As Byte()
        Get
            ' Returns the cached array itself, so changing its contents changes the snapshot.
            Return info.cpu_id
        End Get
    End Property

    ''' <summary>
    ''' boot sd card Id
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property BootSDCId() As Byte()
        Get
            Return info.boot_sd_cid
        End Get
    End Property

    ''' <summary>
    ''' PCB Serial Number
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property PCBSerialNumber() As Byte()
        Get
            ' Byte(6) has 7 elements, so the eighth stored byte (always 0 after the setter) is
            ' dropped. The copy keeps callers from changing the cache. Array.Copy throws if
            ' pcb_sn has fewer than 7 bytes.
            Dim sn() As Byte = New Byte(6) {}
            Array.Copy(info.pcb_sn, 0, sn, 0, sn.Length)

            Return sn
        End Get
        Friend Set(ByVal value() As Byte)
            ' The buffer holds 8 bytes, but at most 7 are copied and the rest stay zero. For
            ' example, a 10-byte input keeps bytes 0-6, and byte 7 is 0. A Nothing value
            ' throws on value.Length.
            Dim sn() As Byte = New Byte(7) {}
            Array.Copy(value, 0, sn, 0, Math.Min(value.Length, sn.Length - 1))
            sn(7) = 0

            ' The driver is written first, so if it throws, the cached snapshot keeps the old
            ' serial.
            DriverAPI.PCBSerialNumber = sn
            info.pcb_sn = sn
        End Set
    End Property

    ''' <summary>
    ''' Device Serial Number
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property DeviceSerialNumber() As Byte()
        Get
            ' Returns the cached array directly, unlike PCBSerialNumber.
            Return info.device_sn
        End Get
        Friend Set(ByVal value() As Byte)
            ' All 8 bytes can carry data and no terminator is forced. A shorter input is
            ' padded with zeros, so 5 bytes gives 3 trailing zeros.
            Dim sn() As Byte = New Byte(7) {}
            Array.Copy(value, 0, sn, 0, Math.Min(value.Length, sn.Length))

            DriverAPI.DeviceSerialNumber = sn
            info.device_sn = sn
        End Set
    End Property

    ''' <summary>
    ''' Bluetooth Mac Address
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property BTMac() As Byte()
        Get
            Return info.bluetooth_mac
        End Get
    End Property

    ''' <summary>
    ''' WiFi Mac Address
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property WLANMac() As Byte()
        Get
            ' An empty or all-zero MAC counts as empty.
            Dim isEmpty As Boolean = True

            ' probe if wlan_mac is empty
            If (info.wlan_mac.Length > 0) Then
                Dim b As Byte

                For Each b In info.wlan_mac
                    If (Not b = &H0) Then
                        isEmpty = False
                    End If
                Next
            End If

            ' re-read device info
            If (isEmpty = True) Then
                ' Replaces the whole snapshot, not just the MAC, so every other property now
                ' reflects the fresh driver read. While the MAC stays all zero, every call
                ' reads from the driver again.
                info = DriverAPI.DeviceInfo
            End If

            Return info.wlan_mac
        End Get
    End Property

    ''' <summary>
    ''' CRC32 of flash OS
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property OSCRC() As Integer
        Get
            Return info.os_crc
        End Get
    End Property

    ''' <summary>
    ''' OS Version Major
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property OSVersionMajor() As Integer
        Get
            ' Same layout as the firmware version; the lowest byte is ignored. For example,
            ' &H05000200 gives "5.0.2".
            Return (info.os_version >> 24) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' OS Version Minor
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property OSVersionMinor() As Integer
        Get
            Return (info.os_version >> 16) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' OS Version Revision
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property OSVersionRevision() As Integer
        Get
            Return (info.os_version >> 8) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' OS Version
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property OSVersion() As String
        Get
            Return String.Format("{0}.{1}.{2}", OSVersionMajor, OSVersionMinor, OSVersionRevision)
        End Get
    End Property

    ''' <summary>
    ''' dumps the eeprom
    ''' </summary>
    ''' <remarks>modify properties instead</remarks>
    Friend Shared Function ReadEEPROM() As Byte()
        ' Goes to the driver on every call and does not use the cached snapshot.
        Return DriverAPI.ReadEERPOM()
    End Function


End Class

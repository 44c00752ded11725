''' <summary>
''' The rest of NativeConstants: the driver's control codes built from the IOCTL_BPD function numbers,
''' and the CreateFile and SetSystemPowerState flags DriverAPI passes.
''' </summary>
Partial Public Class NativeConstants

    ''' <summary>
    ''' The device-type field of every control code in the IOCTL enum.
    ''' </summary>
    Friend Const FILE_DEVICE_UNKNOWN As Integer = &H22

    ''' <summary>
    ''' CTL_CODE(FILE_DEVICE_UNKNOWN, function, METHOD_BUFFERED, FILE_ANY_ACCESS) of the PTO1: driver's
    ''' functions.
    ''' </summary>
    Public Enum IOCTL As Integer
        ''' <summary>
        ''' Each member is CTL_CODE(device, function, METHOD_BUFFERED = 0, FILE_ANY_ACCESS = 0),
        ''' which is (device &lt;&lt; 16) Or (function &lt;&lt; 2). Function 1 would give
        ''' &amp;H220004. A function number must fit in 12 bits; larger values shift into the access
        ''' bits at 14 and up and change the code's meaning.
        ''' </summary>
        registerIO = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_REGISTER_IO << 2)
        unregisterIO = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_UNREGISTER_IO << 2)
        getDeviceInfo = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_DEVICE_INFO << 2)
        getDeviceSerialNumber = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_DEVICE_SERIAL_NUMBER << 2)
        setDeviceSerialNumber = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SET_DEVICE_SERIAL_NUMBER << 2)
        getPCBSerialNumber = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_PCB_SERIAL_NUMBER << 2)
        setPCBSerialNumber = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SET_PCB_SERIAL_NUMBER << 2)
        getEEPROMData = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_READ_EEPROM << 2)
        ''' <summary>
        ''' Power controls. Most come as get/set pairs of separate function numbers; Braille display
        ''' power and audio mute have only one code each.
        ''' </summary>
        setBrailleDisplayPower = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRAILLE_SET_POWER << 2)
        setAudioMute = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_AUDIO_TOGGLE_MUTE << 2)
        getUSBhostPower = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_USB_HOST_GET_POWER << 2)
        setUSBhostPower = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_USB_HOST_SET_POWER << 2)
        getBluetoothPower = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BLUETOOTH_GET_POWER << 2)
        setBluetoothPower = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BLUETOOTH_SET_POWER << 2)
        getWLanpower = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_WLAN_GET_POWER << 2)
        setWLanpower = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_WLAN_SET_POWER << 2)
        ''' <summary>
        ''' Shutdown, normal restart, recovery restart and suspend each use their own function
        ''' number.
        ''' </summary>
        ShutDown = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SHUT_DOWN << 2)
        ResetNormal = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_RESTART << 2)
        ResetRecovery = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_RESTART_IN_RECOVERY_MODE << 2)
        Suspend = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SUSPEND << 2)
        ''' <summary>
        ''' Braille cell calibration and dot pressure. The user and production pressures are
        ''' separate settings, each with its own get/set pair.
        ''' </summary>
        getBrailleCalibrationData = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_BRAILLE_CALIBRATION_DATA << 2)
        setBrailleCalibrationData = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SET_BRAILLE_CALIBRATION_DATA << 2)
        getBrailleUserDotPressure = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRAILLE_GET_USER_DOT_PRESSURE << 2)
        setBrailleUserDotPressure = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRAILLE_SET_USER_DOT_PRESSURE << 2)
        getBrailleProductionDotPressure = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRAILLE_GET_PRODUCTION_DOT_PRESSURE << 2)
        setBrailleProductionDotPressure = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRAILLE_SET_PRODUCTION_DOT_PRESSURE << 2)
        ''' <summary>
        ''' The writeInput* names map to the BRAILLE_OUTPUT functions. The two variants differ only
        ''' in the function number, async versus synchronous.
        ''' </summary>
        writeInputAsync = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRAILLE_OUTPUT_ASYNC << 2)
        writeInputSync = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRAILLE_OUTPUT << 2)
        ''' <summary>
        ''' Ambient sensor and compass requests, followed by the voltage reference calibration.
        ''' </summary>
        getAmbientCalibrationParameters = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_AMBIENT_CAL_PARAMS << 2)
        requestAmbientSensorData = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_REQ_AMBIENT_DATA << 2)
        requestCompass = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_REQ_COMPASS_DATA << 2)
        setVoltageReferenceValue = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SET_VOLTAGE_CALIBRATION_DATA << 2)
        ''' <summary>
        ''' Notification mask, key state, keyboard mode, and the pot-to-volume table.
        ''' </summary>
        getNotificationMask = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_DEVICE_MASK_GET << 2)
        setNotificationMask = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_DEVICE_MASK_SET << 2)
        getKeys = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_DEV_KEYS << 2)
        getKbdMode = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_KBD_MODE << 2)
        setKbdMode = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SET_KBD_MODE << 2)
        getPot2VolTable = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_POT_TO_VOL_TABLE << 2)
        setPot2VolTable = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SET_POT_TO_VOL_TABLE << 2)
        SetVolFromPot = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SET_VOL_FROM_POT << 2)
        ''' <summary>
        ''' Battery readings, calibration status, the two voltage thresholds, and discharge.
        ''' </summary>
        getBatteryParameters = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_GET_BATTERY_PARAMS << 2)
        setBatteryDischarge = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BATTERY_SET_DISCHARGE << 2)
        getBatteryCalibration = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BATTERY_GET_CALIBRATION_PARAMS << 2)
        getBatteryEmptyVoltage = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BATTERY_GET_EMPTY_VOLTAGE << 2)
        setBatteryEmptyVoltage = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BATTERY_SET_EMPTY_VOLTAGE << 2)
        getBatterySuspendVoltage = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BATTERY_GET_SUSPEND_VOLTAGE << 2)
        setBatterySuspendVoltage = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BATTERY_SET_SUSPEND_VOLTAGE << 2)
        ''' <summary>
        ''' The learning and calibration codes are toggles, even though the member names say set;
        ''' one code serves both starting and stopping.
        ''' </summary>
        setBatteryLearningProcess = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BATTERY_TOGGLE_LEARNING << 2)
        setBatteryCalibrationProcess = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BATTERY_TOGGLE_CALIBRATION << 2)
        ''' <summary>
        ''' The Bluetooth name has a get/set pair.
        ''' </summary>
        getBTName = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BLUETOOTH_GET_NAME << 2)
        setBTName = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BLUETOOTH_SET_NAME << 2)
        ''' <summary>
        ''' Braille display mode: start, stop, status, device map, focus channel, and sending keys
        ''' to the connected host.
        ''' </summary>
        brailleDisplayStartup = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRLDISP_MODE_START << 2)
        brailleDisplayShutdown = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRLDISP_MODE_STOP << 2)
        brailleDisplayGetStatus = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRLDISP_MODE_GET_STATUS << 2)
        brailleDisplayGetDeviceMap = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRLDISP_MODE_GET_DEV_MAP << 2)
        brailleDisplaySetDeviceMap = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRLDISP_MODE_SET_DEV_MAP << 2)
        brailleDisplaySetFocusChannel = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_BRLDISP_MODE_SET_FOCUS_CHANNEL << 2)
        brailleDisplaySendKeys = (FILE_DEVICE_UNKNOWN << 16) Or (IOCTL_BPD_SEND_BDM_KEYS << 2)
    End Enum

    ''' <summary>
    ''' Access flags are combined with Or. GENERIC_READ is the sign bit, so as an Integer it is
    ''' negative, and READ Or WRITE gives &amp;HC0000000.
    ''' </summary>
    <Flags()> Public Enum GenericAccess As Integer
        GENERIC_READ = &H80000000
        GENERIC_WRITE = &H40000000
    End Enum

    ''' <summary>
    ''' These match CreateFile's dwCreationDisposition values 1 to 5.
    ''' </summary>
    Public Enum CreationDisposition As Integer
        CREATE_NEW = 1
        CREATE_ALWAYS = 2
        OPEN_EXISTING = 3
        OPEN_ALWAYS = 4
        TRUNCATE_EXISTING = 5
    End Enum

    ''' <summary>
    ''' Flags for SetSystemPowerState, combined with Or.
    ''' </summary>
    <Flags()> Public Enum SetSystemPowerState As Integer
        PmForce = &H1000
        PmNosoftreset = &H4000
    End Enum

End Class

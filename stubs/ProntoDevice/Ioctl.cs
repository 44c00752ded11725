// Stand-in for the PTO1: driver's header: its control codes, CTL_CODE(FILE_DEVICE_UNKNOWN, IOCTL_BPD_x,
// METHOD_BUFFERED, FILE_ANY_ACCESS) with the IOCTL_BPD_x function numbers that NativeConstants in ProntoLib lists.
namespace ProntoDevice
{
    public static class Ioctl
    {
        public const int registerIO = 0x00220008; // IOCTL_BPD_REGISTER_IO
        public const int unregisterIO = 0x0022000C; // IOCTL_BPD_UNREGISTER_IO
        public const int getDeviceInfo = 0x00220004; // IOCTL_BPD_GET_DEVICE_INFO
        public const int getDeviceSerialNumber = 0x00220C54; // IOCTL_BPD_GET_DEVICE_SERIAL_NUMBER
        public const int setDeviceSerialNumber = 0x00220C58; // IOCTL_BPD_SET_DEVICE_SERIAL_NUMBER
        public const int getPCBSerialNumber = 0x00220C5C; // IOCTL_BPD_GET_PCB_SERIAL_NUMBER
        public const int setPCBSerialNumber = 0x00220C60; // IOCTL_BPD_SET_PCB_SERIAL_NUMBER
        public const int getEEPROMData = 0x00220C7C; // IOCTL_BPD_READ_EEPROM
        public const int setBrailleDisplayPower = 0x00221008; // IOCTL_BPD_BRAILLE_SET_POWER
        public const int setAudioMute = 0x00221828; // IOCTL_BPD_AUDIO_TOGGLE_MUTE
        public const int getUSBhostPower = 0x00221830; // IOCTL_BPD_USB_HOST_GET_POWER
        public const int setUSBhostPower = 0x00221834; // IOCTL_BPD_USB_HOST_SET_POWER
        public const int getBluetoothPower = 0x00224020; // IOCTL_BPD_BLUETOOTH_GET_POWER
        public const int setBluetoothPower = 0x00224024; // IOCTL_BPD_BLUETOOTH_SET_POWER
        public const int getWLanpower = 0x00221884; // IOCTL_BPD_WLAN_GET_POWER
        public const int setWLanpower = 0x00221888; // IOCTL_BPD_WLAN_SET_POWER
        public const int ShutDown = 0x00224004; // IOCTL_BPD_SHUT_DOWN
        public const int ResetNormal = 0x00224008; // IOCTL_BPD_RESTART
        public const int ResetRecovery = 0x0022400C; // IOCTL_BPD_RESTART_IN_RECOVERY_MODE
        public const int Suspend = 0x00224010; // IOCTL_BPD_SUSPEND
        public const int getBrailleCalibrationData = 0x00220C64; // IOCTL_BPD_GET_BRAILLE_CALIBRATION_DATA
        public const int setBrailleCalibrationData = 0x00220C68; // IOCTL_BPD_SET_BRAILLE_CALIBRATION_DATA
        public const int getBrailleUserDotPressure = 0x00221028; // IOCTL_BPD_BRAILLE_GET_USER_DOT_PRESSURE
        public const int setBrailleUserDotPressure = 0x0022102C; // IOCTL_BPD_BRAILLE_SET_USER_DOT_PRESSURE
        public const int getBrailleProductionDotPressure = 0x00221030; // IOCTL_BPD_BRAILLE_GET_PRODUCTION_DOT_PRESSURE
        public const int setBrailleProductionDotPressure = 0x00221034; // IOCTL_BPD_BRAILLE_SET_PRODUCTION_DOT_PRESSURE
        public const int writeInputAsync = 0x00221080; // IOCTL_BPD_BRAILLE_OUTPUT_ASYNC
        public const int writeInputSync = 0x00221040; // IOCTL_BPD_BRAILLE_OUTPUT
        public const int getAmbientCalibrationParameters = 0x00221C04; // IOCTL_BPD_GET_AMBIENT_CAL_PARAMS
        public const int requestAmbientSensorData = 0x00221C40; // IOCTL_BPD_REQ_AMBIENT_DATA
        public const int requestCompass = 0x00221C80; // IOCTL_BPD_REQ_COMPASS_DATA
        public const int setVoltageReferenceValue = 0x00220C78; // IOCTL_BPD_SET_VOLTAGE_CALIBRATION_DATA
        public const int getNotificationMask = 0x00222380; // IOCTL_BPD_DEVICE_MASK_GET
        public const int setNotificationMask = 0x00222384; // IOCTL_BPD_DEVICE_MASK_SET
        public const int getKeys = 0x00220020; // IOCTL_BPD_GET_DEV_KEYS
        public const int getKbdMode = 0x00220010; // IOCTL_BPD_GET_KBD_MODE
        public const int setKbdMode = 0x00220014; // IOCTL_BPD_SET_KBD_MODE
        public const int getPot2VolTable = 0x00220800; // IOCTL_BPD_GET_POT_TO_VOL_TABLE
        public const int setPot2VolTable = 0x00220804; // IOCTL_BPD_SET_POT_TO_VOL_TABLE
        public const int SetVolFromPot = 0x00220810; // IOCTL_BPD_SET_VOL_FROM_POT
        public const int getBatteryParameters = 0x00222004; // IOCTL_BPD_GET_BATTERY_PARAMS
        public const int setBatteryDischarge = 0x0022183C; // IOCTL_BPD_BATTERY_SET_DISCHARGE
        public const int getBatteryCalibration = 0x00222018; // IOCTL_BPD_BATTERY_GET_CALIBRATION_PARAMS
        public const int getBatteryEmptyVoltage = 0x00222008; // IOCTL_BPD_BATTERY_GET_EMPTY_VOLTAGE
        public const int setBatteryEmptyVoltage = 0x0022200C; // IOCTL_BPD_BATTERY_SET_EMPTY_VOLTAGE
        public const int getBatterySuspendVoltage = 0x00222010; // IOCTL_BPD_BATTERY_GET_SUSPEND_VOLTAGE
        public const int setBatterySuspendVoltage = 0x00222014; // IOCTL_BPD_BATTERY_SET_SUSPEND_VOLTAGE
        public const int setBatteryLearningProcess = 0x00222020; // IOCTL_BPD_BATTERY_TOGGLE_LEARNING
        public const int setBatteryCalibrationProcess = 0x0022201C; // IOCTL_BPD_BATTERY_TOGGLE_CALIBRATION
        public const int getBTName = 0x00224018; // IOCTL_BPD_BLUETOOTH_GET_NAME
        public const int setBTName = 0x0022401C; // IOCTL_BPD_BLUETOOTH_SET_NAME
        public const int brailleDisplayStartup = 0x00222404; // IOCTL_BPD_BRLDISP_MODE_START
        public const int brailleDisplayShutdown = 0x00222408; // IOCTL_BPD_BRLDISP_MODE_STOP
        public const int brailleDisplayGetStatus = 0x0022240C; // IOCTL_BPD_BRLDISP_MODE_GET_STATUS
        public const int brailleDisplayGetDeviceMap = 0x00222414; // IOCTL_BPD_BRLDISP_MODE_GET_DEV_MAP
        public const int brailleDisplaySetDeviceMap = 0x00222418; // IOCTL_BPD_BRLDISP_MODE_SET_DEV_MAP
        public const int brailleDisplaySetFocusChannel = 0x00222400; // IOCTL_BPD_BRLDISP_MODE_SET_FOCUS_CHANNEL
        public const int brailleDisplaySendKeys = 0x00222800; // IOCTL_BPD_SEND_BDM_KEYS
    }
}

' Collects numeric codes for talking to native code. These are event identifiers and status bit
' masks for driver notifications, small I/O control codes for the device driver, register
' addresses and lock/read/write codes for an audio codec, and Windows CE constants for window
' messages, waits, file access, events and message queues. The class only holds constants and
' enums, with no state or methods. Several enums number their members implicitly, so their order
' fixes their values. Because the class is Partial, other declarations of NativeConstants can add
' members to it.
Partial Public Class NativeConstants
    ' EventId enums not yet present in PRONTO until an identical definition is added there.
    Public Enum DRV_EVENT_ID As Integer
        ''' <summary>
        ''' Members after this one take implicit values counting up by one, ending at
        ''' EVID_BDM_JOYSTICK = 27, so inserting or reordering a member shifts every later value.
        ''' </summary>
        EVID_UNDEFINED = 0
        EVID_ERROR
        EVID_KEYBOARD
        EVID_BRAILLE_KEYS
        EVID_SYSTEM_KEYS
        EVID_JOYSTICK
        EVID_AMBIENT_DATA
        EVID_COMPASS_DATA
        EVID_POTENTIOMETER
        ''' <summary>
        ''' Implicit numbering puts EVID_AUDIO at 9 and EVID_POWER at 10.
        ''' </summary>
        EVID_AUDIO
        EVID_POWER
        EVID_NDISUIO
        EVID_WZC ' Windows Zero Configuration
        EVID_BT        ' Bluetooth notification events; subsumed into driver space in 7.26
        EVID_BRL_EMU
        EVID_EXTERNAL_CARD
        EVID_BRLMON
        EVID_SYSTEM_NOTIFICATION
        EVID_INPUT_CHANGED
        EVID_BT_HID_SIM_KEY
        EVID_BT_CONSUMER_SIM_KEY
        EVID_BT_HID_SIM_CMD
        EVID_BT_HID_SIM_MSG
        EVID_USB_HID_SIM_KEY
        EVID_USB_CONSUMER_SIM_KEY
        EVID_BDM_BRAILLE_KEYS
        EVID_BDM_SYSTEM_KEYS
        EVID_BDM_JOYSTICK
    End Enum

    ''' <summary>
    ''' Only three states are named, so any other number received converts to an enum value with no
    ''' name.
    ''' </summary>
    Public Enum AVDTP_STATE As Integer
        AVDTP_STATE_DISCONNECTED = 0
        AVDTP_STATE_SUSPENDED = 1
        AVDTP_STATE_STRAMING = 2
    End Enum

    Public Enum BT_EVENT_ID As Integer
        ''' <summary>
        ''' Events are grouped in blocks of hundreds. Implicit members count on from each explicit
        ''' value, so BTE_DISCONNECTION = 101 and BTE_CONNECTION_AUTH_FAILURE = 105, and
        ''' BTE_KEY_REVOKED = 201.
        ''' </summary>
        BTE_CONNECTION = 100
        BTE_DISCONNECTION
        BTE_ROLE_SWITCH
        BTE_MODE_CHANGE
        BTE_PAGE_TIMEOUT
        BTE_CONNECTION_AUTH_FAILURE
        BTE_KEY_NOTIFY = 200
        BTE_KEY_REVOKED
        ''' <summary>
        ''' BTE_COD follows at 301, and BTE_STACK_DOWN at 401.
        ''' </summary>
        BTE_LOCAL_NAME = 300        'contains name of local module
        BTE_COD                    'contains Class Of Device
        BTE_STACK_UP = 400
        BTE_STACK_DOWN
        BTE_AVDTP_STATE = 500
        BTE_PAN_CONNECTIONS = 600
        ' Service Manager events
        BTE_SERVICE_CONNECTION_REQUEST = 900
        ''' <summary>
        ''' Implicit numbering runs 901 to 903 through BTE_SERVICE_DISCONNECTION_EVENT.
        ''' </summary>
        BTE_SERVICE_DISCONNECTION_REQUEST
        BTE_SERVICE_CONNECTION_EVENT
        BTE_SERVICE_DISCONNECTION_EVENT

        ' Mini Stack events
        BTE_AUTHENTICATION_REQUEST = 999
    End Enum

    ' Values there according to bt_services.h
    <Flags()> Public Enum AUDIO_DATA_FLAGS As Integer
        ''' <summary>
        ''' Each flag is its own bit, so a state is a combination: 5 means amplifier and headphone
        ''' on, and testing (value And HEADPHONE_INSERTED) &lt;&gt; 0 checks a single bit.
        ''' </summary>
        AMPLIFIER_ON = &H1
        SPEAKER_ON = &H2
        HEADPHONE_ON = &H4
        HEADPHONE_INSERTED = &H8
    End Enum

    Public Enum BRLDISP_MODE_EVID As Integer
        ''' <summary>
        ''' Implicit numbering runs from 0 to BRLDISP_MODE_CUSTOM_SHORTCUT = 5.
        ''' </summary>
        BRLDISP_MODE_STARTED = 0
        BRLDISP_MODE_STOPPED
        BRLDISP_MODE_CH_CONNECTED
        BRLDISP_MODE_CH_DISCONNECTED
        BRLDISP_MODE_CH_CHANGED
        BRLDISP_MODE_CUSTOM_SHORTCUT
    End Enum
    
    <Flags()> Public Enum SoundFlags As Integer
        ''' <summary>
        ''' Resource (&amp;H40004) contains the Memory bit (&amp;H4), so a bitwise test for Memory
        ''' is also true when Resource is set.
        ''' </summary>
        [Alias] = &H10000      '  uses the pszSound as an index 
        FileName = &H20000      '  uses the pszSound as a filename 
        Resource = &H40004      '  uses the pszSound as a resource name 
        ''' <summary>
        ''' Sync is zero, so it is the default when no Async bit is set, and a bitwise test for it
        ''' is always true.
        ''' </summary>
        Sync = &H0          '  play synchronously (default) 
        Async = &H1          '  play asynchronously 
        NoDefault = &H2          '  silence (!default) if sound not found 
        Memory = &H4          '  pszSound points to a memory file 
        [Loop] = &H8          '  loop the sound until next sndPlaySound 
        NoStop = &H10         '  don't stop any currently playing sound 
        NoWait = &H2000       '  don't wait if the driver is busy 
    End Enum
    ''' <summary>
    ''' Each state is a single distinct bit, but the enum has no Flags attribute, so a combined
    ''' value such as ON Or BACKLIGHTON (&amp;H2010000) prints as a number rather than as names.
    ''' </summary>
    Public Enum PM_POWER_STATE As Integer
        POWER_STATE_ON = &H10000         ' On.
        POWER_STATE_OFF = &H20000         ' No power. Full off
        POWER_STATE_CRITICAL = &H40000         ' Critical off
        POWER_STATE_BOOT = &H80000         ' Boot
        POWER_STATE_IDLE = &H100000        ' Idle
        POWER_STATE_SUSPEND = &H200000        ' Suspend
        POWER_STATE_UNATTENDED = &H400000        ' Unattended On
        POWER_STATE_RESET = &H800000        ' Reset
        POWER_STATE_USERIDLE = &H1000000       ' User Idle
        POWER_STATE_BACKLIGHTON = &H2000000       ' On with the backlight on
        POWER_STATE_PASSWORD = &H10000000        '  On but waiting for a password
    End Enum

    ''' <summary>
    ''' The flags are powers of two from 1 to 1024, so one notification mask can carry several
    ''' events.
    ''' </summary>
    <Flags()> Public Enum NDISUIO_NOTIFICATIONS As Integer
        NDISUIO_NOTIFICATION_RESET_START = 1
        NDISUIO_NOTIFICATION_RESET_END = 2
        NDISUIO_NOTIFICATION_MEDIA_CONNECT = 4
        NDISUIO_NOTIFICATION_MEDIA_DISCONNECT = 8
        NDISUIO_NOTIFICATION_BIND = 16
        NDISUIO_NOTIFICATION_UNBIND = 32
        NDISUIO_NOTIFICATION_MEDIA_SPECIFIC_NOTIFICATION = 64
        NDISUIO_NOTIFICATION_WW_ASYNC_RESPONSE = 128
        NDISUIO_NOTIFICATION_WW_INDICATION = 256
        NDISUIO_NOTIFICATION_DEVICE_POWER_UP = 512
        NDISUIO_NOTIFICATION_DEVICE_POWER_DOWN = 1024
    End Enum

    Public Enum NDIS_DEVICE As Integer
        UNKNOWN = 0
        SDIO86881 = 1
    End Enum

    ''' <summary>
    ''' The flags occupy bits &amp;H1–&amp;H10 and &amp;H100–&amp;H8000. For example, &amp;H5 means
    ''' an adapter is connected and the battery is charging.
    ''' </summary>
    <Flags()> Public Enum POWER_DATA_FLAGS As Integer
        POWER_ADAPTER_CONNECTED = &H1
        BATT_NOT_EMPTY = &H2
        BATT_CHARGING = &H4
        BATT_CHARGE_DONE = &H8
        BATT_CHARGER_FAULT = &H10
        BATT_FULL = &H100
        ADC_IS_CAL = &H200
        BQ_IS_CAL = &H400
        BQ_CALIBRATING = &H800
        LEARNING = &H1000
        LEARNING_COMPLETE = &H2000
        DISCHARGING = &H4000
        DISCHARGING_COMPLETE = &H8000
    End Enum 'POWER_DATA_FLAGS

    Public Enum SYSTEM_NOTIFICATION As Integer
        ''' <summary>
        ''' Implicit numbering goes up to NOTIFICATION_EVENT_INTERNET_PROXY_CHANGE = 15.
        ''' </summary>
        NOTIFICATION_EVENT_NONE = 0
        NOTIFICATION_EVENT_TIME_CHANGE
        NOTIFICATION_EVENT_SYNC_END
        NOTIFICATION_EVENT_ON_AC_POWER
        NOTIFICATION_EVENT_OFF_AC_POWER
        NOTIFICATION_EVENT_NET_CONNECT
        NOTIFICATION_EVENT_NET_DISCONNECT
        NOTIFICATION_EVENT_DEVICE_CHANGE
        NOTIFICATION_EVENT_IR_DISCOVERED
        NOTIFICATION_EVENT_RS232_DETECTED
        NOTIFICATION_EVENT_RESTORE_END
        NOTIFICATION_EVENT_WAKEUP
        NOTIFICATION_EVENT_TZ_CHANGE
        NOTIFICATION_EVENT_MACHINE_NAME_CHANGE
        NOTIFICATION_EVENT_RNDIS_FN_DETECTED
        NOTIFICATION_EVENT_INTERNET_PROXY_CHANGE
        ''' <summary>
        ''' This has the same value, 15, as INTERNET_PROXY_CHANGE, so converting 15 back to a name
        ''' may give either one.
        ''' </summary>
        NOTIFICATION_EVENT_LAST = 15
    End Enum

    Public Enum WZC_NOTIFICATION As Integer
        ''' <summary>
        ''' No member has the value 0. Numbering restarts at 1 with ASSOCIATING and counts up to
        ''' VISIBLE_NETWORK = 12.
        ''' </summary>
        WZC_STARTED = -1
        WZC_ASSOCIATING = 1
        WZC_FAILED_ASSOCIATION
        WZC_SUCCESSFUL_ASSOCIATION
        WZC_CLOSE_EAPOL_SESSION
        WZC_AUTHENTICATING
        WZC_AUTHENTICATED
        WZC_CANCEL_AUTH
        WZC_FAILED_AUTH_NO_RETRY
        WZC_FAILED_AUTH_WILL_RETRY
        WZC_PREFERED_LIST_EXHAUSTED
        WZC_REAUTHENTICATING
        WZC_VISIBLE_NETWORK
        ''' <summary>
        ''' This is an alias equal to 3. REQUIRES_8021X is then set explicitly to 13, so that
        ''' WZC_CONFIGURED becomes 14 rather than repeating 4.
        ''' </summary>
        WZC_ASSOCIATED_NO_8021X = WZC_SUCCESSFUL_ASSOCIATION
        WZC_ASSOCIATED_REQUIRES_8021X = 13
        WZC_CONFIGURED
    End Enum

    Public Enum CEDEVICE_POWER_STATE As Integer
        ''' <summary>
        ''' PwrDeviceMaximum (5) is one past the last real state, OFF (4).
        ''' </summary>
        UNSPECIFIED = -1
        FULL_ON = 0
        LOW_POWER = 1
        STANDBY = 2
        SLEEP = 3
        OFF = 4
        PwrDeviceMaximum = 5
    End Enum

    ''' <summary>
    ''' This is the standard Win32 error number returned when a service is not running.
    ''' </summary>
    Public Const ERROR_SERVICE_NOT_ACTIVE As Integer = 1062

    ''' <summary>
    ''' This value is 256.
    ''' </summary>
    Friend Const EVENT_MESSAGE_SIZE As Integer = &H100              ' Max size.  Used by dual-channel braille.

    ''' <summary>
    ''' These control codes are small plain integers, grouped by range: &amp;H1–&amp;HE, &amp;H200s,
    ''' &amp;H300s, &amp;H400s, &amp;H600s, &amp;H700s, &amp;H800s, &amp;H900s, &amp;HA00 and
    ''' &amp;H1000s. New codes need checking against the whole list, because neighbouring groups
    ''' share ranges.
    ''' </summary>
    Friend Const IOCTL_BPD_GET_DEVICE_INFO As Integer = &H1
    Friend Const IOCTL_BPD_REGISTER_IO As Integer = &H2
    Friend Const IOCTL_BPD_UNREGISTER_IO As Integer = &H3

    Friend Const IOCTL_BPD_GET_KBD_MODE As Integer = &H4
    Friend Const IOCTL_BPD_SET_KBD_MODE As Integer = &H5

    Friend Const IOCTL_BPD_GET_K2B_TABLE As Integer = &H6
    Friend Const IOCTL_BPD_SET_K2B_TABLE As Integer = &H7

    Friend Const IOCTL_BPD_GET_DEV_KEYS As Integer = &H8

    Friend Const IOCTL_BPD_GET_SCQ_MODE As Integer = &H9
    Friend Const IOCTL_BPD_SET_SCQ_MODE As Integer = &HA

    ''' <summary>
    ''' These are mode values, not a mask: 0 turns off all, 1 turns on all.
    ''' </summary>
    Friend Const SCQM_DISABLE_ALL As Integer = &H0
    Friend Const SCQM_ENABLE_ALL As Integer = &H1

    Friend Const IOCTL_BPD_GET_SC_NOTIFICATION As Integer = &HB
    Friend Const IOCTL_BPD_SET_SC_NOTIFICATION As Integer = &HC

    Friend Const IOCTL_BPD_GET_SC_ROUTING As Integer = &HD
    Friend Const IOCTL_BPD_SET_SC_ROUTING As Integer = &HE

    ''' <summary>
    ''' These are distinct bits, &amp;H1 and &amp;H2.
    ''' </summary>
    Friend Const SCR_KBD_DRV As Integer = &H1
    Friend Const SCR_HID As Integer = &H2

    ''' <summary>
    ''' Release is zero, so a release is recognised by the press bit being clear. The extended bit
    ''' can be combined with either: &amp;H81 is an extended key press and &amp;H80 is an extended
    ''' key release.
    ''' </summary>
    Friend Const KFL_KEY_RELEASE As Integer = &H0
    Friend Const KFL_KEY_PRESS As Integer = &H1
    Friend Const KFL_EXTENDED_KEY As Integer = &H80

    Friend Const IOCTL_BPD_GET_POT_TO_VOL_TABLE As Integer = &H200
    Friend Const IOCTL_BPD_SET_POT_TO_VOL_TABLE As Integer = &H201
    Friend Const IOCTL_BPD_GET_POT_TO_VOL_MASK As Integer = &H202
    Friend Const IOCTL_BPD_SET_POT_TO_VOL_MASK As Integer = &H203
    Friend Const IOCTL_BPD_SET_VOL_FROM_POT As Integer = &H204

    ' Volume(s) to be set in response to  the pot event
    Friend Const P2V_GLOBAL_VOLUME As Integer = &H1 ' Set master volume from pot event
    Friend Const P2V_RADIO_VOLUME As Integer = &H2 ' Set radio volume from pot event
    ''' <summary>
    ''' This combines both volume bits and equals 3.
    ''' </summary>
    Friend Const P2V_ALL_VOLUME As Integer = (P2V_GLOBAL_VOLUME Or P2V_RADIO_VOLUME) ' Set all volumes from pot event

    Friend Const IOCTL_BPD_I2C_READ_PC_REGISTER As Integer = &H301
    Friend Const IOCTL_BPD_I2C_WRITE_PC_REGISTER As Integer = &H302
    Friend Const IOCTL_BPD_I2C_READ_PC_BUFFER As Integer = &H303
    Friend Const IOCTL_BPD_I2C_WRITE_PC_BUFFER As Integer = &H304

    Friend Const IOCTL_BPD_I2C_READ_EEPROM As Integer = &H311
    Friend Const IOCTL_BPD_I2C_WRITE_EEPROM As Integer = &H312
    Friend Const IOCTL_BPD_EEPROM_GET_CURRENT_VERSION As Integer = &H314

    Friend Const IOCTL_BPD_GET_DEVICE_SERIAL_NUMBER As Integer = &H315

    Friend Const IOCTL_BPD_SET_DEVICE_SERIAL_NUMBER As Integer = &H316

    Friend Const IOCTL_BPD_GET_PCB_SERIAL_NUMBER As Integer = &H317

    Friend Const IOCTL_BPD_SET_PCB_SERIAL_NUMBER As Integer = &H318

    Friend Const IOCTL_BPD_GET_BRAILLE_CALIBRATION_DATA As Integer = &H319

    Friend Const IOCTL_BPD_SET_BRAILLE_CALIBRATION_DATA As Integer = &H31A

    Friend Const IOCTL_BPD_SET_VOLTAGE_CALIBRATION_DATA As Integer = &H31E

    ''' <summary>
    ''' By the note here, &amp;H31F stays above all other EEPROM codes. &amp;H31B–&amp;H31D are
    ''' unused in this list, so new EEPROM codes fit below it.
    ''' </summary>
    Friend Const IOCTL_BPD_READ_EEPROM As Integer = &H31F '  Must be the last i2c eeprom ioctl.

    Friend Const IOCTL_BPD_BRAILLE_GET_POWER As Integer = &H401

    Friend Const IOCTL_BPD_BRAILLE_SET_POWER As Integer = &H402

    Friend Const IOCTL_BPD_BRAILLE_GET_USER_DOT_PRESSURE As Integer = &H40A
    Friend Const IOCTL_BPD_BRAILLE_SET_USER_DOT_PRESSURE As Integer = &H40B

    Friend Const IOCTL_BPD_BRAILLE_GET_PRODUCTION_DOT_PRESSURE As Integer = &H40C
    Friend Const IOCTL_BPD_BRAILLE_SET_PRODUCTION_DOT_PRESSURE As Integer = &H40D

    Friend Const IOCTL_BPD_BRAILLE_OUTPUT As Integer = &H410

    Friend Const IOCTL_BPD_BRAILLE_OUTPUT_ASYNC As Integer = &H420

    Friend Const IOCTL_BPD_WLAN_GET_POWER As Integer = &H621

    Friend Const IOCTL_BPD_WLAN_SET_POWER As Integer = &H622

    ''' <summary>
    ''' This code sits among the &amp;H60x–&amp;H62x codes, between the USB host and WLAN codes.
    ''' </summary>
    Friend Const IOCTL_BPD_AUDIO_TOGGLE_MUTE As Integer = &H60A

    Friend Const IOCTL_BPD_USB_HOST_GET_POWER As Integer = &H60C
    Friend Const IOCTL_BPD_USB_HOST_SET_POWER As Integer = &H60D
    Friend Const IOCTL_BPD_BATTERY_SET_DISCHARGE As Integer = &H60F


    Friend Const IOCTL_BPD_GET_AMBIENT_CAL_PARAMS As Integer = &H701

    Friend Const IOCTL_BPD_REQ_AMBIENT_DATA As Integer = &H710

    Friend Const IOCTL_BPD_REQ_COMPASS_DATA As Integer = &H720

    Friend Const IOCTL_BPD_GET_BATTERY_PARAMS As Integer = &H801
    Friend Const IOCTL_BPD_BATTERY_GET_EMPTY_VOLTAGE As Integer = &H802
    Friend Const IOCTL_BPD_BATTERY_SET_EMPTY_VOLTAGE As Integer = &H803
    Friend Const IOCTL_BPD_BATTERY_GET_SUSPEND_VOLTAGE As Integer = &H804
    Friend Const IOCTL_BPD_BATTERY_SET_SUSPEND_VOLTAGE As Integer = &H805
    Friend Const IOCTL_BPD_BATTERY_GET_CALIBRATION_PARAMS As Integer = &H806
    Friend Const IOCTL_BPD_BATTERY_TOGGLE_CALIBRATION As Integer = &H807
    Friend Const IOCTL_BPD_BATTERY_TOGGLE_LEARNING As Integer = &H808

    Friend Const IOCTL_BPD_DEVICE_MASK_GET As Integer = &H8E0
    Friend Const IOCTL_BPD_DEVICE_MASK_SET As Integer = &H8E1

    ''' <summary>
    ''' This block shares the &amp;H900 range with the simulated HID key codes from &amp;H907 on,
    ''' and SET_FOCUS_CHANNEL takes &amp;H900, below START.
    ''' </summary>
    Friend Const IOCTL_BPD_BRLDISP_MODE_START As Integer = &H901
    Friend Const IOCTL_BPD_BRLDISP_MODE_STOP As Integer = &H902
    Friend Const IOCTL_BPD_BRLDISP_MODE_GET_STATUS As Integer = &H903
    Friend Const IOCTL_BPD_BRLDISP_MODE_CON_CHANGED As Integer = &H904
    Friend Const IOCTL_BPD_BRLDISP_MODE_GET_DEV_MAP As Integer = &H905
    Friend Const IOCTL_BPD_BRLDISP_MODE_SET_DEV_MAP As Integer = &H906
    Friend Const IOCTL_BPD_BRLDISP_MODE_SET_FOCUS_CHANNEL As Integer = &H900

    ''' <summary>
    ''' The system power codes run &amp;H1001–&amp;H1004, and the Bluetooth codes continue at
    ''' &amp;H1006. &amp;H1005 is not used here.
    ''' </summary>
    Friend Const IOCTL_BPD_SHUT_DOWN As Integer = &H1001
    Friend Const IOCTL_BPD_RESTART As Integer = &H1002
    Friend Const IOCTL_BPD_RESTART_IN_RECOVERY_MODE As Integer = &H1003
    Friend Const IOCTL_BPD_SUSPEND As Integer = &H1004


    Friend Const IOCTL_BPD_BT_HID_KEY_SIM As Integer = &H907

    Friend Const IOCTL_BPD_BT_CONSUMER_KEY_SIM As Integer = &H908

    Friend Const IOCTL_BPD_BT_HID_SIM_COMMAND As Integer = &H909

    Friend Const IOCTL_BPD_BT_HID_SIM_MESSAGE As Integer = &H90A


    Friend Const IOCTL_BPD_USB_HID_KEY_SIM As Integer = &H90F

    Friend Const IOCTL_BPD_USB_CONSUMER_HID_KEY_SIM As Integer = &H910

    Friend Const IOCTL_BPD_SEND_BDM_KEYS As Integer = &HA00

    Friend Const IOCTL_BPD_BLUETOOTH_GET_NAME As Integer = &H1006
    Friend Const IOCTL_BPD_BLUETOOTH_SET_NAME As Integer = &H1007


    Friend Const IOCTL_BPD_BLUETOOTH_GET_POWER As Integer = &H1008
    Friend Const IOCTL_BPD_BLUETOOTH_SET_POWER As Integer = &H1009

    ''' <summary>
    ''' A WM_DEVICECHANGE message carries DBT_DEVICEARRIVAL or DBT_DEVICEREMOVECOMPLETE in its
    ''' wParam.
    ''' </summary>
    Public Const WM_DEVICECHANGE As Integer = &H219 ' see winuser.h 

    Public Const DBT_DEVICEARRIVAL As Integer = &H8000 ' see winuser.h 
    Public Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004 ' see winuser.h 

    ''' <summary>
    ''' These are consecutive values 0–6, matched against the device type field of a device
    ''' broadcast header. Being consecutive rather than bits, they are compared for equality, not
    ''' masked.
    ''' </summary>
    Public Const DBT_DEVTYP_OEM As Integer = &H0
    Public Const DBT_DEVTYP_DEVNODE As Integer = &H1
    Public Const DBT_DEVTYP_VOLUME As Integer = &H2
    Public Const DBT_DEVTYP_PORT As Integer = &H3
    Public Const DBT_DEVTYP_NET As Integer = &H4
    Public Const DBT_DEVTYP_DEVICEINTERFACE As Integer = &H5
    Public Const DBT_DEVTYP_HANDLE As Integer = &H6

    ' Pseudo root path #define in WinFfile.h - set to same here as a default.  Better fixes welcomed.
    Public Const ROOT_DIR_ADDR As String = "\"

    'Definitions from winuser.h and queue.h

#If Not Windows_Mobile_5 Then

    ''' <summary>
    ''' Under the Windows_Mobile_5 symbol, WM_APP and WM_FILECHANGEINFO are not declared in this
    ''' class, so any use of them would not compile in that build. Otherwise WM_FILECHANGEINFO =
    ''' &amp;H8000 + &amp;H101 = &amp;H8101 (33025).
    ''' </summary>
    Friend Const WM_APP As Integer = &H8000

    'http://technet.microsoft.com/en-us/library/cc981558.aspx
    Friend Const WM_FILECHANGEINFO As Integer = WM_APP + &H101   ' wParam will contain the event id as a SHCNE_xxxx code, and lParam will contain a pointer to the item on which the event occurred.
#End If
    ''' <summary>
    ''' These are single bits, &amp;H4, &amp;H8, &amp;H1000 and &amp;H2000. The event code arrives
    ''' in wParam.
    ''' </summary>
    Friend Const SHCNE_DELETE As Integer = &H4 ' lParam will be a pointer to the absolute pidl for the object that was deleted.
    Friend Const SHCNE_MKDIR As Integer = &H8 ' lParam will be a pointer to the absolute pidl for the object that was created.
    Friend Const SHCNE_UPDATEDIR As Integer = &H1000 ' lParam will be a pointer to the absolute pidl for the object that was created.
    Friend Const SHCNE_UPDATEITEM As Integer = &H2000 ' Not actually defined, just filling out the list.

    ''' <summary>
    ''' This is the usual zero result for success in Win32 calls.
    ''' </summary>
    Public Const ERROR_SUCCESS As Integer = &H0

    ''' <summary>
    ''' These flags combine with Or. For example, POWER_NAME Or POWER_FORCE gives &amp;H1001.
    ''' </summary>
    Public Const POWER_NAME As Integer = &H1 ' lpszDeviceName is a device name and not a bus name
    Public Const POWER_FORCE As Integer = &H1000 ' P - ignore restrictions and reserved devices
    Public Const POWER_DUMPDW As Integer = &H2000 ' D - dump device list to debugger

    Public Const SYNCHRONIZE As UInt32 = &H100000
    Public Const STANDARD_RIGHTS_REQUIRED As UInt32 = &HF0000
    ''' <summary>
    ''' This evaluates to &amp;HF0000 Or &amp;H100000 Or &amp;H3, which is &amp;H1F0003.
    ''' </summary>
    Public Const EVENT_ALL_ACCESS As UInt32 = (STANDARD_RIGHTS_REQUIRED Or SYNCHRONIZE Or &H3)

    'Enums for the SKY-951 Neutral Audio Codec IIC access.
    Public Const IOCTL_PTO_CODEC_LOCK = &H1D0010
    ''' <summary>
    ''' Each codec control code adds one distinct low bit (&amp;H10, &amp;H20, &amp;H40, &amp;H80,
    ''' &amp;H100) to the shared &amp;H1D0000 base.
    ''' </summary>
    Public Const IOCTL_PTO_CODEC_UNLOCK = &H1D0020
    Public Const IOCTL_PTO_CODEC_READ_REG = &H1D0040
    Public Const IOCTL_PTO_CODEC_WRITE_REG = &H1D0080
    Public Const IOCTL_PTO_CODEC_MODIFY_REG = &H1D0100
    ''' <summary>
    ''' These are 16-bit codec register addresses, all even, mostly stepping by 2 within a block.
    ''' The second block starts at &amp;H100.
    ''' </summary>
    Public Const SGTL5000_CHIP_ID_ADDR As Short = &H0
    Public Const SGTL5000_CHIP_DIG_POWER_ADDR As Short = &H2
    Public Const SGTL5000_CHIP_CLK_CTRL_ADDR As Short = &H4
    Public Const SGTL5000_CHIP_I2S_CTRL_ADDR As Short = &H6
    Public Const SGTL5000_CHIP_SSS_CTRL_ADDR As Short = &HA
    Public Const SGTL5000_CHIP_ADCDAC_CTRL_ADDR As Short = &HE
    Public Const SGTL5000_CHIP_DAC_VOL_ADDR As Short = &H10
    Public Const SGTL5000_CHIP_PAD_STRENGTH_ADDR As Short = &H14
    Public Const SGTL5000_CHIP_ANA_ADC_CTRL_ADDR As Short = &H20
    Public Const SGTL5000_CHIP_ANA_HP_CTRL_ADDR As Short = &H22
    Public Const SGTL5000_CHIP_ANA_CTRL_ADDR As Short = &H24
    Public Const SGTL5000_CHIP_LINREG_CTRL_ADDR As Short = &H26
    Public Const SGTL5000_CHIP_REF_CTRL_ADDR As Short = &H28
    Public Const SGTL5000_CHIP_MIC_CTRL_ADDR As Short = &H2A
    Public Const SGTL5000_CHIP_LINE_OUT_CTRL_ADDR As Short = &H2C
    Public Const SGTL5000_CHIP_LINE_OUT_VOL_ADDR As Short = &H2E
    Public Const SGTL5000_CHIP_ANA_POWER_ADDR As Short = &H30
    Public Const SGTL5000_CHIP_PLL_CTRL_ADDR As Short = &H32
    Public Const SGTL5000_CHIP_CLK_TOP_CTRL_ADDR As Short = &H34
    Public Const SGTL5000_CHIP_ANA_STATUS_ADDR As Short = &H36
    Public Const SGTL5000_CHIP_SHORT_CTRL_ADDR As Short = &H3C
    Public Const SGTL5000_DAP_CONTROL_ADDR As Short = &H100
    Public Const SGTL5000_DAP_PEQ_ADDR As Short = &H102
    Public Const SGTL5000_DAP_BASS_ENHANCE_ADDR As Short = &H104
    Public Const SGTL5000_DAP_BASS_ENHANCE_CTRL_ADDR As Short = &H106
    Public Const SGTL5000_DAP_AUDIO_EQ_ADDR As Short = &H108
    Public Const SGTL5000_DAP_SGTL_SURROUND_ADDR As Short = &H10A
    Public Const SGTL5000_DAP_FILTER_COEF_ACCESS_ADDR As Short = &H10C
    Public Const SGTL5000_DAP_COEF_WR_B0_MSB_ADDR As Short = &H10E
    Public Const SGTL5000_DAP_COEF_WR_B0_LSB_ADDR As Short = &H110
    Public Const SGTL5000_DAP_AUDIO_EQ_BASS_BAND0_ADDR As Short = &H116
    Public Const SGTL5000_DAP_AUDIO_EQ_BAND1_ADDR As Short = &H118
    Public Const SGTL5000_DAP_AUDIO_EQ_BAND2_ADDR As Short = &H11A
    Public Const SGTL5000_DAP_AUDIO_EQ_BAND3_ADDR As Short = &H11C
    Public Const SGTL5000_DAP_AUDIO_EQ_TREBLE_BAND4_ADDR As Short = &H11E
    Public Const SGTL5000_DAP_MAIN_CHAN_ADDR As Short = &H120
    Public Const SGTL5000_DAP_MIX_CHAN_ADDR As Short = &H122
    Public Const SGTL5000_DAP_AVC_CTRL_ADDR As Short = &H124
    Public Const SGTL5000_DAP_AVC_THRESHOLD_ADDR As Short = &H126
    Public Const SGTL5000_DAP_AVC_ATTACK_ADDR As Short = &H128
    Public Const SGTL5000_DAP_AVC_DECAY_ADDR As Short = &H12A
    Public Const SGTL5000_DAP_COEF_WR_B1_MSB_ADDR As Short = &H12C
    Public Const SGTL5000_DAP_COEF_WR_B1_LSB_ADDR As Short = &H12E
    Public Const SGTL5000_DAP_COEF_WR_B2_MSB_ADDR As Short = &H130
    Public Const SGTL5000_DAP_COEF_WR_B2_LSB_ADDR As Short = &H132
    Public Const SGTL5000_DAP_COEF_WR_A1_MSB_ADDR As Short = &H134
    Public Const SGTL5000_DAP_COEF_WR_A1_LSB_ADDR As Short = &H136
    Public Const SGTL5000_DAP_COEF_WR_A2_MSB_ADDR As Short = &H138
    Public Const SGTL5000_DAP_COEF_WR_A2_LSB_ADDR As Short = &H13A

    ''' <summary>
    ''' As Integer, &amp;H80000000 is negative (Integer.MinValue), so GENERIC_READ Or GENERIC_WRITE
    ''' is &amp;HC0000000, also negative. Passing it where an unsigned access mask is expected needs
    ''' a bit-preserving conversion.
    ''' </summary>
    Public Const GENERIC_EXECUTE As Integer = &H20000000
    Public Const GENERIC_WRITE As Integer = &H40000000
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const GENERIC_ALL As Integer = &H10000000

    ''' <summary>
    ''' The share modes are bits and combine. FILE_SHARE_READ Or FILE_SHARE_WRITE = 3.
    ''' </summary>
    Public Const FILE_SHARE_DELETE As Integer = 4
    Public Const FILE_SHARE_WRITE As Integer = 2
    Public Const FILE_SHARE_READ As Integer = 1

    ''' <summary>
    ''' Creation dispositions are single choices, not bits: 3 opens only an existing object, and 4
    ''' opens or creates one.
    ''' </summary>
    Public Const OPEN_EXISTING As Integer = 3
    Public Const OPEN_ALWAYS As Integer = 4
    ''' <summary>
    ''' As Integer, &amp;HFFFFFFFF is -1, so INFINITE and WAIT_FAILED are equal. A wait result can
    ''' only be told apart from them by context.
    ''' </summary>
    Public Const INFINITE As Integer = &HFFFFFFFF
        ''' <summary>
        ''' A wait on several handles returns WAIT_OBJECT_0 + index for the handle that fired.
        ''' Abandoned results start at &amp;H80 in the same way, and &amp;H102 means the timeout
        ''' elapsed.
        ''' </summary>
        Public Const WAIT_OBJECT_0 As Integer = 0
        Public Const WAIT_ABANDONED As Integer = &H80
        Public Const WAIT_ABANDONED_0 As Integer = &H80
        Public Const WAIT_TIMEOUT As Integer = &H102
        Public Const WAIT_FAILED As Integer = &HFFFFFFFF


    ''' <summary>
    ''' This value 3 is the "set" action passed when modifying an event object.
    ''' </summary>
    Public Const EVENT_SET As Integer = 3


    ''' <summary>
    ''' NOPRECOMMIT and ALLOW_BROKEN are queue-creation option bits (1 and 2). MSGALERT shares the
    ''' value 1 with NOPRECOMMIT but is a per-message flag, so the two belong in different fields
    ''' and must not be tested against each other.
    ''' </summary>
    Public Const MSGQUEUE_NOPRECOMMIT As Integer = 1
    Public Const MSGQUEUE_ALLOW_BROKEN As Integer = 2
    Public Const MSGQUEUE_MSGALERT As Integer = 1

End Class

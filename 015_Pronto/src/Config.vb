' Holds the application's settings and device facts as shared members of one class. init picks an
' XML config file from Strings.Pathes.Local according to the S-key value read at startup, then
' loads every setting through clsXMLCfgFile, passing a default for each. It writes the file back
' only when EditLocalize is set, beeps when a numbered file was chosen, and stores the device ID
' and language in the registry. The device functions wrap ProntoLib.DeviceInfo and turn its byte
' arrays into text. DeviceProperties depends on both the configured property list and DeviceType.
Imports System.IO

Public Class Config


    '<!-- OS-config -->
    Friend Shared SoftwarePackageVersion As String

    '<!-- user interface -->
    Public Enum enUI_Style
        screenreader = 1
        conversational = 2
    End Enum
    ''' <summary>
    ''' Set by init with an unchecked CType from the stored integer, so a stored value other than 1
    ''' or 2 still becomes an enUI_Style.
    ''' </summary>
    Public Shared UI_Style As enUI_Style

    '<!-- Language -->
    Friend Shared DeviceLanguage As Integer    '<!-- locale -->
    Friend Shared SystemVoice As String        '<!-- for TTSs -->
    Friend Shared ReadingVoice As String       '<!-- for TTSs -->

    '<!-- User directory -->
    Friend Shared UserFolder As String = ""

    '<!-- Settings -->
    Private Shared _editlocalize As Boolean
    ''' <summary>
    ''' Read-only to callers; only init assigns the backing field. When True, init writes the config
    ''' file back after loading.
    ''' </summary>
    Public Shared ReadOnly Property EditLocalize() As Boolean    'deleteAtDistribution
        Get
            Return _editlocalize
        End Get
    End Property

    '<!-- Generic -->
    Friend Shared BrailleTableB2U As String    '<!-- *.b2u file -->
    ''' <summary>
    ''' Joins the Braille folder and the table name with a backslash, so the default "europa.b2u"
    ''' gives Braille &amp; "\europa.b2u"; before init runs the name is Nothing and the result ends
    ''' in "\".
    ''' </summary>
    Public Shared Function BrailleTableFileB2U() As String
        BrailleTableFileB2U = Strings.Pathes.Braille & "\" & BrailleTableB2U
    End Function
    Friend Shared BrailleTableU2B As String    '<!-- *.u2b file -->
    ''' <summary>
    ''' Same joining rule as BrailleTableFileB2U, using the .u2b table name.
    ''' </summary>
    Public Shared Function BrailleTableFileU2B() As String
        BrailleTableFileU2B = Strings.Pathes.Braille & "\" & BrailleTableU2B
    End Function
    Friend Shared KeyboardLayout As String     '<!-- *.akl / *.kl file -->
    Friend Shared MainMenuItemOrder As String  '<!-- artifact -->

    '<!-- Ambient temperature -->
    Public Shared Ambient_Fahrenheit As Boolean = False
    Public Shared Ambient_feet As Boolean = False
    Public Shared Ambient_psi As Boolean = False

    Friend Shared LocalizeFolder As String
    Friend Shared DefaultWPDevice As String = ""
    Friend Shared DeviceProperties As String
    ''' <summary>
    ''' Pipe-separated "DeviceType:properties" entries. init replaces this initializer with the
    ''' configured value, whose default is "Pronto18:|ProntoQS:".
    ''' </summary>
    Friend Shared Localization_AllDeviceProperties As String = "PRONTO_18:|PRONTO_QS:"

    '<!--Debug-->
    Friend Shared FetchIPSMMutex As Boolean
    ''' <summary>
    ''' Loaded from the key "WaittimeAfterSuspend", not a key named after this field; default 500.
    ''' </summary>
    Friend Shared WaittimeAfterWakeup As Integer
    Friend Shared ShowApplication_Timeout As Integer
    Friend Shared ExternalLCD As Boolean
    Friend Shared PreloadedNotetakerDLLs As String
    Friend Shared FileList_ShowAll As Boolean

    Friend Shared OneHandMode_Enable As Boolean
    Friend Shared CheckForegroundWindow As Boolean
    Friend Shared WindowsToBeClosed As String
    Friend Shared LogActiveWindows As Boolean

    ''' <summary>
    ''' All four thresholds load from the Debug section with a default of 0.
    ''' </summary>
    Friend Shared Battery_mV_Empty As Integer
    Friend Shared Battery_mV_Resume As Integer
    Friend Shared Battery_mV_SuspendWarning As Integer
    Friend Shared Battery_mV_Suspend As Integer
    ''' <summary>
    ''' init does not load this flag, so its value comes from the initializer.
    ''' </summary>
    Friend Shared BackupAppointmentsToXML As Boolean = True

    '<!-- ProntoDeviceInfo -->
    Public Shared Function SerialNumber() As String
        'serial number
        Dim baSerialNumber As Byte() = ProntoLib.DeviceInfo.DeviceSerialNumber()
        Dim stmp As String = ""
        Dim baitem As Byte

        ' Keeps bytes as characters while they are printable ASCII (32–126). At the first byte
        ' outside that range it discards the partial text and returns the whole array as dotted
        ' decimal, so bytes 65,66,0 give "65.66.0", not "AB". An empty array gives "".
        For Each baitem In baSerialNumber
            If baitem < 32 _
                Or baitem > 126 Then
                stmp = GetNumString(baSerialNumber)
                Exit For
            Else
                stmp &= ChrW(baitem)
            End If
        Next
        SerialNumber = stmp
    End Function
    Public Shared Function PCBSerialNumber() As String
        'serial number
        Dim baSerialNumber As Byte() = ProntoLib.DeviceInfo.PCBSerialNumber()
        Dim stmp As String = ""
        Dim baitem As Byte

        ' Same printable-or-dotted-decimal rule as SerialNumber, applied to the board serial
        ' bytes.
        For Each baitem In baSerialNumber
            If baitem < 32 _
                Or baitem > 126 Then
                stmp = GetNumString(baSerialNumber)
                Exit For
            Else
                stmp &= ChrW(baitem)
            End If
        Next
        PCBSerialNumber = stmp
    End Function
    ''' <summary>
    ''' Callers reach this only after finding a non-printable byte, so ba has at least one element
    ''' and Substring(1) always has a leading "." to drop.
    ''' </summary>
    Private Shared Function GetNumString(ByVal ba As Byte()) As String
        Dim str As String = ""
        For Each b As Byte In ba
            str &= "." & b.ToString
        Next
        ' Each byte is prefixed with ".", so {1,2} builds ".1.2", and dropping the first character
        ' gives "1.2".
        Return str.Substring(1)
    End Function

    ''' <summary>
    ''' Uses only the first eight CpuId bytes as dotted decimal (e.g. "1.2.3.4.5.6.7.8") and needs
    ''' the array to hold at least eight. init writes this value to the registry.
    ''' </summary>
    Public Shared Function DeviceID() As String
        Dim baDeviceID As Byte() = ProntoLib.DeviceInfo.CpuId()
        Dim stmp As String = ""
        Dim i As Integer
        For i = 0 To 7
            stmp &= "." & baDeviceID(i).ToString()
        Next
        stmp = stmp.Substring(1)
        DeviceID = stmp
    End Function
    ''' <summary>
    ''' Formats the first eight bytes as two-digit lowercase hex joined by "-", so 0 and 171 become
    ''' "00-ab". It returns "" when all eight are zero.
    ''' </summary>
    Public Shared Function WlanMac() As String
        Dim baWlanMac As Byte() = ProntoLib.DeviceInfo.WLANMac()
        Dim stmp As String = ""
        Dim bNull As Boolean = True
        Dim i As Integer
        For i = 0 To 7
            stmp &= "-" & baWlanMac(i).ToString("x2")
            If baWlanMac(i) <> 0 Then bNull = False
        Next
        If bNull = True Then Return ""
        stmp = stmp.Substring(1)
        WlanMac = stmp
    End Function
    Public Shared Function DeviceType() As ProntoLib.DeviceInfo.ProntoDeviceTypes
        DeviceType = ProntoLib.DeviceInfo.DeviceType
    End Function
    Public Shared Function HardwareRevisionMainboard() As Integer
        HardwareRevisionMainboard = ProntoLib.DeviceInfo.HardwareRevisionMainboard
    End Function
    Public Shared Function HardwareRevisionModule() As Integer
        HardwareRevisionModule = ProntoLib.DeviceInfo.HardwareRevisionModule
    End Function
    Public Shared Function DeviceHasVolumeControl() As Boolean
        DeviceHasVolumeControl = ProntoLib.DeviceInfo.HasVolumeControl
    End Function
    Public Shared Function DeviceHasBrailleKeyboard() As Boolean
        DeviceHasBrailleKeyboard = ProntoLib.DeviceInfo.HasBrailleKeyboard
    End Function
    Public Shared Function DeviceHasQwertKeyboard() As Boolean
        DeviceHasQwertKeyboard = ProntoLib.DeviceInfo.HasQWERTYKeyboard
    End Function
    ''' <summary>
    ''' Only ProntoBSS3 reports no Braille line; every other device type reports one.
    ''' </summary>
    Public Shared Function DeviceHasBrailleLine() As Boolean
        If DeviceType() = ProntoLib.DeviceInfo.ProntoDeviceTypes.ProntoBSS3 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the text after the first entry whose prefix is the DeviceType enum name plus ":".
    ''' With type name "ProntoQS" and entry "ProntoQS:abc" the result is "abc". With no match, or a
    ''' matching entry that has no properties, it returns "".
    ''' </summary>
    Private Shared Function GetDeviceProperties() As String
        Dim splits() As String = Localization_AllDeviceProperties.Split("|"c)
        Dim split As String
        For Each split In splits
            If split.StartsWith(DeviceType.ToString & ":") Then
                Return split.Substring(DeviceType.ToString.Length + 1)
            End If
        Next
        Return ""
    End Function

    Friend Shared Sub init()
        Dim cfg As New clsXMLCfgFile, blocaldefault As Boolean, sFile As String
        blocaldefault = False

        sFile = Strings.Pathes.Local & "\"
        ' Branches are tried in order, and each one reads the S-keys again. The first numbered
        ' file that exists and whose key value (1, 2, 4 or 8) matches wins. Otherwise Config.xml
        ' is used and blocaldefault marks that choice.
        If File.Exists(sFile & "Config_1.xml") _
            AndAlso SKeys() = 1 Then
            sFile &= "Config_1.xml"
        ElseIf File.Exists(sFile & "Config_2.xml") _
            AndAlso SKeys() = 2 Then
            sFile &= "Config_2.xml"
        ElseIf File.Exists(sFile & "Config_3.xml") _
            AndAlso SKeys() = 4 Then
            sFile &= "Config_3.xml"
        ElseIf File.Exists(sFile & "Config_4.xml") _
            AndAlso SKeys() = 8 Then
            sFile &= "Config_4.xml"
        Else
            sFile &= "Config.xml"
            blocaldefault = True
        End If
        ' In each GetOrInit call below, the third argument is the fallback for that section and
        ' key.
        cfg.OpenConfigInfo(sFile)
        With cfg
            SoftwarePackageVersion = .GetOrInitString("Pronto", "SoftwarePackageVersion", "unknown")
            UI_Style = CType(.GetOrInitInt32("Pronto", "UI_Style", enUI_Style.screenreader), enUI_Style)
            DeviceLanguage = .GetOrInitInt32("Pronto", "DeviceLanguage", 1033)
            SystemVoice = .GetOrInitString("Pronto", "SystemVoice", "Justin")
            ReadingVoice = .GetOrInitString("Pronto", "ReadingVoice", "Justin")

            _editlocalize = .GetOrInitBool("Pronto", "EditLocalize", False)

            BrailleTableB2U = .GetOrInitString("Pronto", "BrailleTableB2U", "europa.b2u")
            BrailleTableU2B = .GetOrInitString("Pronto", "BrailleTableU2B", "europa.u2b")
            KeyboardLayout = .GetOrInitString("Pronto", "KeyboardLayout", "German")
            MainMenuItemOrder = .GetOrInitString("Pronto", "MainMenuItemOrder", "Editor,Calendar,Voice,ProntoTimer,NewApplications,FileManager")
            Localization_AllDeviceProperties = _
                .GetOrInitString("Pronto", "Localization_DeviceProperties", "Pronto18:|ProntoQS:")
            ' Must run after Localization_AllDeviceProperties is loaded on the line above, because
            ' GetDeviceProperties reads that field.
            DeviceProperties = GetDeviceProperties()

            FetchIPSMMutex = .GetOrInitBool("Debug", "FetchIPSMMutex", True)
            WaittimeAfterWakeup = .GetOrInitInt32("Debug", "WaittimeAfterSuspend", 500)
            ShowApplication_Timeout = .GetOrInitInt32("Debug", "ShowApplication_Timeout", 4000)

            LocalizeFolder = .GetOrInitString("Pronto", "LocalizeFolderName", "Localize")
            UserFolder = .GetOrInitString("Pronto", "UserFolderName", "User")
            DefaultWPDevice = .GetOrInitString("Pronto", "DefaultWPDevice", "\Storage Card")
            ExternalLCD = .GetOrInitBool("Debug", "ExternalLCD", False)

            PreloadedNotetakerDLLs = .GetOrInitString("Pronto", "PreloadedNotetakerDLLs", _
                      "ProntoHelpers.DLL,RichEdCt.DLL,liblouis.DLL,sqlceme30.dll,sqlcese30.dll,sqlceqp30.dll,ziphelper.dll")


            FileList_ShowAll = .GetOrInitBool("Debug", "FileList_ShowAll", False)

            OneHandMode_Enable = .GetOrInitBool("Pronto", "OneHandMode", False)
            WindowsToBeClosed = .GetOrInitString("Pronto", "WindowsToBeClosed", "Windows CE Networking,USB-Status: User Authenticated")
            CheckForegroundWindow = .GetOrInitBool("Pronto", "CheckForegroundWindow", False)
            LogActiveWindows = .GetOrInitBool("Pronto", "LogActiveWindows", False)

            Battery_mV_Empty = .GetOrInitInt32("Debug", "Battery_mV_Empty", 0)
            Battery_mV_Resume = .GetOrInitInt32("Debug", "Battery_mV_Resume", 0)
            Battery_mV_SuspendWarning = .GetOrInitInt32("Debug", "Battery_mV_SuspendWarning", 0)
            Battery_mV_Suspend = .GetOrInitInt32("Debug", "Battery_mV_Suspend", 0)

            Ambient_Fahrenheit = .GetOrInitBool("Pronto", "Ambient_Fahrenheit", False)
            Ambient_feet = .GetOrInitBool("Pronto", "Ambient_feet", False)
            Ambient_psi = .GetOrInitBool("Pronto", "Ambient_psi", False)

            ' Without EditLocalize the file is not written back, so values loaded here are not
            ' persisted by this method.
            If EditLocalize Then
                .SaveConfigInfo()
            End If
        End With
        cfg = Nothing

        'dialtone
        If blocaldefault = False Then playNotify()

        ' Both values are stored as registry strings under one key path; the language is written
        ' as its decimal number, e.g. "1033".
        Pronto.Tools.Registry.SetValue( _
            "SOFTWARE\EVVELIO\Pronto", _
            "DeviceID", _
            DeviceID(), _
            Microsoft.Win32.RegistryValueKind.String)
        Pronto.Tools.Registry.SetValue( _
            "SOFTWARE\EVVELIO\Pronto", _
            "DeviceLangID", _
            DeviceLanguage.ToString(), _
            Microsoft.Win32.RegistryValueKind.String)
    End Sub
    ''' <summary>
    ''' Returns True, after a beep, only when the S-keys read exactly 6.
    ''' </summary>
    Friend Shared Function abort() As Boolean
        If SKeys() = 6 Then
            playNotify()
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Function SKeys() As Integer
        Return ProntoLib2.ProntoInputEx.ReadSKeys_sync()
    End Function
    Private Shared Sub playNotify()
        ' Does nothing when the file is missing. Otherwise it turns the speaker on, waits 100 ms,
        ' plays the sound, and waits a fixed 2000 ms because playback reports no result. Then it
        ' turns the speaker off and disposes the codec.
        Dim fn As String = "\Flashdisk\Pronto\Beep\notify.wav"
        If File.Exists(fn) = True Then
            Dim c As New Pronto.ProntoLib2.Codec
            c.Speaker = True
            System.Threading.Thread.Sleep(100)
            Dim sp As New Pronto.ProntoLib2.SoundPlayer
            sp.Play(fn)
            System.Threading.Thread.Sleep(2000) 'result gibts kein
            c.Speaker = False
            c.Dispose()
        End If
    End Sub
End Class

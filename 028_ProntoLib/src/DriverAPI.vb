' Wraps one device driver, opened as "PTO1:", behind shared members that turn each hardware
' feature into a DeviceIoControl call. Most getters and setters go through GetStructVal and
' SetStructVal. These marshal one structure into unmanaged memory, issue the ioctl, copy any
' result back, free the buffer and raise an exception naming the ioctl code on failure. The
' remaining members build their own buffers for special shapes, such as the EEPROM read, braille
' output and device-map queries, or send ioctls with no buffers at all. Every DeviceIoControl call
' here, including those from the nested BrailleDisplayModeLow class, goes through the one shared
' drvHnd handle.
Imports System.Runtime.InteropServices
Imports ProntoLib.NativeStructures

Partial Public Class DriverAPI

#Region "Members"
    ''' <summary>
    ''' Opened once, when the type is first touched, for read and write access with share mode 3
    ''' (FILE_SHARE_READ Or FILE_SHARE_WRITE), so other handles to the same device can coexist.
    ''' OPEN_EXISTING means the device must already exist. The result is not checked here; any
    ''' problem only shows up when a later DeviceIoControl on this handle fails.
    ''' </summary>
    Private Shared drvHnd As IntPtr = NativeMethods.CreateFile("PTO1:", NativeConstants.GenericAccess.GENERIC_READ Or NativeConstants.GenericAccess.GENERIC_WRITE, 3, IntPtr.Zero, NativeConstants.CreationDisposition.OPEN_EXISTING, 0, IntPtr.Zero)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Private so no instance can be made; every member is Shared and works through drvHnd.
    ''' </summary>
    Private Sub New()
    End Sub
#End Region

#Region "Event registration"
    ''' <summary>
    ''' Registers a message queue with the driver. Nothing is returned: a failed driver call raises
    ''' an exception carrying the ioctl code, and the buffer is freed on every path.
    ''' </summary>
    Friend Shared Sub RegisterIO(ByVal MsgQueue As IntPtr, ByVal Options As Integer)
        Dim regIoInputBuffer As IntPtr
        Dim regIoStruct As New NativeStructures.REGISTER_IO_PARAMS
        regIoStruct.msg_queue = MsgQueue
        regIoStruct.options = Options

        ' The buffer is sized from the marshaled layout of the structure, which is the same count
        ' passed to the driver as the input length.
        Dim regIoStructSize As Integer = Marshal.SizeOf(regIoStruct)
        regIoInputBuffer = Marshal.AllocHGlobal(regIoStructSize)
        Try
            ' False is correct for a freshly allocated buffer: there is no earlier structure in it
            ' whose fields would need freeing.
            Marshal.StructureToPtr(regIoStruct, regIoInputBuffer, False)
            Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.registerIO, regIoInputBuffer, regIoStructSize, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
            If Not success Then
                Throw New Exception(String.Format("DeviceIoControl failed for ioctl: {0}", NativeConstants.IOCTL.registerIO))
            End If
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace intact. The Catch only exists
            ' alongside the Finally.
            Throw
        Finally
            ' AllocHGlobal ran before the Try, so the pointer is always a live allocation by the
            ' time this frees it.
            Marshal.FreeHGlobal(regIoInputBuffer)
        End Try
    End Sub

    Friend Shared Sub UnregisterIO()
        ' Sent with no input or output buffer, and the returned flag is not acted on, so this Sub
        ' returns normally whatever the driver answered.
        Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.unregisterIO, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
    End Sub

#End Region

#Region "Device info"

    Friend Shared ReadOnly Property DeviceInfo() As NativeStructures.DEVICE_INFO_PARAMS
        Get
            ' A plain read through GetStructVal, so a failed ioctl surfaces as an exception rather
            ' than a zeroed structure.
            Dim devInfo As NativeStructures.DEVICE_INFO_PARAMS = GetStructVal(Of NativeStructures.DEVICE_INFO_PARAMS)(NativeConstants.IOCTL.getDeviceInfo)
            Return devInfo
        End Get
    End Property

    Friend Shared Property DeviceSerialNumber() As Byte()
        Get
            ' Returns the Value array of the structure the driver filled, so its length follows
            ' that structure's marshaled layout.
            Return GetStructVal(Of NativeStructures.DEVICE_SERIAL_NUMBER)(NativeConstants.IOCTL.getDeviceSerialNumber).Value
        End Get
        Set(ByVal Value() As Byte)
            Dim sn As New NativeStructures.DEVICE_SERIAL_NUMBER
            ' Starts from a fixed 8-byte zero array so the marshaled field always has the same
            ' length, whatever the caller passes.
            sn.Value = New Byte(0 To 7) {0, 0, 0, 0, 0, 0, 0, 0}
            ' Size is taken after Value is set, giving the driver the marshaled byte count of the
            ' whole structure.
            sn.Size = Marshal.SizeOf(sn)
            ' Copies exactly 8 bytes. A 10-byte input sends its first 8 bytes and drops the rest,
            ' while a 6-byte input makes Array.Copy throw before anything reaches the driver.
            Array.Copy(Value, 0, sn.Value, 0, sn.Value.Length)
            SetStructVal(Of NativeStructures.DEVICE_SERIAL_NUMBER)(NativeConstants.IOCTL.setDeviceSerialNumber, sn)

        End Set
    End Property

    Friend Shared Property PCBSerialNumber() As Byte()
        Get
            Return GetStructVal(Of NativeStructures.PCB_SERIAL_NUMBER)(NativeConstants.IOCTL.getPCBSerialNumber).Value
        End Get
        Set(ByVal Value() As Byte)
            Dim sn As New NativeStructures.PCB_SERIAL_NUMBER
            ' Same shape as the device serial setter: a fixed 8-byte array, so Value must hold at
            ' least 8 bytes and only the first 8 are sent.
            sn.Value = New Byte(0 To 7) {0, 0, 0, 0, 0, 0, 0, 0}
            sn.Size = Marshal.SizeOf(sn)
            Array.Copy(Value, 0, sn.Value, 0, sn.Value.Length)
            SetStructVal(Of NativeStructures.PCB_SERIAL_NUMBER)(NativeConstants.IOCTL.setPCBSerialNumber, sn)
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Reads the EEPROM image in a single output-only ioctl. The byte array is returned directly
    ''' rather than unmarshaled as a structure.
    ''' </summary>
    Friend Shared Function ReadEERPOM() As Byte()
        Dim eeprom As New NativeStructures.EEPROM_DATA
        ' The bounds 0 To 8192 give 8193 elements. Marshal.Copy below writes OutputBufferSize
        ' bytes into this array, so the array must be at least as long as the structure's
        ' marshaled size.
        eeprom.Value = New Byte(0 To 8192) {}

        Dim OutputBuffer As IntPtr = IntPtr.Zero
        Dim ioctlcode As Integer
        Try
            ' The buffer size comes from the structure's marshaled layout, not from the array just
            ' created. The driver is told this same size as its output length.
            Dim OutputBufferSize As Integer = Marshal.SizeOf(eeprom)
            OutputBuffer = Marshal.AllocHGlobal(OutputBufferSize)
            ioctlcode = NativeConstants.IOCTL.getEEPROMData
            Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, ioctlcode, IntPtr.Zero, 0, OutputBuffer, OutputBufferSize, IntPtr.Zero, IntPtr.Zero)
            If success Then
                ' Copies the raw bytes straight into the managed array, skipping PtrToStructure,
                ' because only the byte content is returned.
                Marshal.Copy(OutputBuffer, eeprom.Value, 0, OutputBufferSize)
                Return eeprom.Value
            Else
                Throw New Exception(String.Format("DeviceIoControl failed for ioctl: {0}", ioctlcode))
            End If
        Catch ex As Exception
            Throw
        Finally
            Marshal.FreeHGlobal(OutputBuffer)
        End Try
    End Function

#Region "Power Properties"

    ''' <summary>
    ''' Reads a boolean power line from the driver. If the call fails, an exception carrying the
    ''' ioctl code is raised, so a failed read is never reported as "off".
    ''' </summary>
    Private Shared Function GetSignalLevel(ByVal IOCTL As Int32) As Boolean
        ' Starts at its default value and is overwritten only on success. On failure the exception
        ' is thrown before the Return, so this default is never handed back.
        Dim pwr As New NativeStructures.POWER_PARAMS

        Dim OutputBufferSize As Integer = Marshal.SizeOf(pwr)
        Dim OutputBuffer As IntPtr = Marshal.AllocHGlobal(OutputBufferSize)
        Try
            Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, IOCTL, IntPtr.Zero, 0, OutputBuffer, OutputBufferSize, IntPtr.Zero, IntPtr.Zero)
            If success Then
                ' PtrToStructure copies the data into the managed value before the Finally frees
                ' the buffer, so reading pwr.Value after the Try is safe.
                pwr = CType(Marshal.PtrToStructure(OutputBuffer, pwr.GetType), NativeStructures.POWER_PARAMS)
            Else
                Throw New Exception(String.Format("DeviceIoControl failed for ioctl: {0}", IOCTL))
            End If
        Catch ex As Exception
            Throw
        Finally
            Marshal.FreeHGlobal(OutputBuffer)
        End Try
        ' Reached only when the ioctl succeeded, because every failure path throws.
        Return pwr.Value
    End Function

    ''' <summary>
    ''' Sends a boolean power line setting. A failed driver call raises an exception carrying the
    ''' ioctl code.
    ''' </summary>
    Private Shared Function SetSignalLevel(ByVal IOCTL As Int32, ByVal Value As Boolean) As Boolean
        Dim pwr As New NativeStructures.POWER_PARAMS
        pwr.Value = Value
        Dim InputBufferSize As Integer = Marshal.SizeOf(pwr)
        Dim InputBuffer As IntPtr = Marshal.AllocHGlobal(InputBufferSize)
        Try
            ' The input buffer is new, so there is no old content to free; the driver receives
            ' exactly the structure's marshaled size.
            Marshal.StructureToPtr(pwr, InputBuffer, False)
            Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, IOCTL, InputBuffer, InputBufferSize, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
            If Not success Then
                Throw New Exception(String.Format("DeviceIoControl failed for ioctl: {0}", IOCTL))
            End If
        Catch ex As Exception
            Throw
        Finally
            Marshal.FreeHGlobal(InputBuffer)
        End Try

    End Function

    Friend Shared Property BrailleDisplayPower() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Only the write side of this line goes to the driver, through SetSignalLevel with the
            ' set ioctl.
            SetSignalLevel(NativeConstants.IOCTL.setBrailleDisplayPower, Value)
        End Set
    End Property

    ''' <summary>
    ''' Write-only: there is no matching read ioctl for mute, so the current state cannot be queried
    ''' here.
    ''' </summary>
    Friend Shared WriteOnly Property AudioMute() As Boolean
        Set(ByVal Value As Boolean)
            SetSignalLevel(NativeConstants.IOCTL.setAudioMute, Value)
        End Set
    End Property

    Friend Shared Property USBHostPower() As Boolean
        Get
            ' Get and set use separate ioctl codes; both carry a POWER_PARAMS structure through
            ' the signal helpers.
            Return GetSignalLevel(NativeConstants.IOCTL.getUSBhostPower)
        End Get
        Set(ByVal Value As Boolean)
            SetSignalLevel(NativeConstants.IOCTL.setUSBhostPower, Value)
        End Set
    End Property

    Friend Shared Property BluetoothPower() As Boolean
        Get
            Return GetSignalLevel(NativeConstants.IOCTL.getBluetoothPower)
        End Get
        Set(ByVal Value As Boolean)
            SetSignalLevel(NativeConstants.IOCTL.setBluetoothPower, Value)
        End Set
    End Property

    Friend Shared Property WlanPower() As Boolean
        Get
            Return GetSignalLevel(NativeConstants.IOCTL.getWLanpower)
        End Get
        Set(ByVal Value As Boolean)
            SetSignalLevel(NativeConstants.IOCTL.setWLanpower, Value)
        End Set
    End Property

#End Region

#Region "Power Methods"
    Friend Shared Sub ShutDown()
        ' A bufferless ioctl. The success flag is captured but nothing reacts to it, so no
        ' exception is raised on failure.
        Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.ShutDown, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
    End Sub

    Friend Shared Sub Restart(ByVal Timeout As Integer, Optional ByVal RecoveryMode As Boolean = False)
        Dim success As Boolean
        ' Chooses the ioctl code. Restart(0) sends ResetNormal and Restart(0, True) sends
        ' ResetRecovery. Both calls have no buffers, and their result is not turned into an
        ' exception.
        If RecoveryMode = True Then
            success = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.ResetRecovery, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
        Else
            success = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.ResetNormal, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
        End If
    End Sub

    Friend Shared Sub Suspend()
        ' The driver is notified first, and only then is the system asked to enter
        ' POWER_STATE_SUSPEND with the PmNosoftreset flag. The ioctl's result is not checked
        ' before the system call.
        NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.Suspend, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
        NativeMethods.SetSystemPowerState(0, NativeConstants.PM_POWER_STATE.POWER_STATE_SUSPEND, NativeConstants.SetSystemPowerState.PmNosoftreset)
    End Sub

#End Region

#Region "Braille Display"
    Friend Shared Property BrailleCalibrationData() As Braille.BrailleDotPressureLimits
        Get
            Dim BrailleCalibrationStruct As NativeStructures.BRAILLE_CALIBRATION_DATA = GetStructVal(Of NativeStructures.BRAILLE_CALIBRATION_DATA)(NativeConstants.IOCTL.getBrailleCalibrationData)
            Dim BrailleDotPressureLimitsStruct As Braille.BrailleDotPressureLimits
            ' The driver's two calibration bytes map onto the public limits type: Calibration_160V
            ' becomes MinValue and Calibration_200V becomes MaxValue.
            BrailleDotPressureLimitsStruct.MinValue = CInt(BrailleCalibrationStruct.Calibration_160V)
            BrailleDotPressureLimitsStruct.MaxValue = CInt(BrailleCalibrationStruct.Calibration_200V)
            Return BrailleDotPressureLimitsStruct
        End Get
        Set(ByVal Value As Braille.BrailleDotPressureLimits)
            Dim BrailleCalibrationStruct As New NativeStructures.BRAILLE_CALIBRATION_DATA
            ' Size carries the marshaled size of the structure to the driver.
            BrailleCalibrationStruct.Size = Marshal.SizeOf(BrailleCalibrationStruct)
            ' CByte is checked, so any limit outside 0 to 255 throws OverflowException before the
            ' driver is called. For example, MinValue 300 never reaches the device.
            BrailleCalibrationStruct.Calibration_160V = CByte(Value.MinValue)
            BrailleCalibrationStruct.Calibration_200V = CByte(Value.MaxValue)
            SetStructVal(Of NativeStructures.BRAILLE_CALIBRATION_DATA)(NativeConstants.IOCTL.setBrailleCalibrationData, BrailleCalibrationStruct)
        End Set
    End Property

    Friend Shared Property BrailleUserDotPressure() As Integer
        Get
            ' User pressure is passed through unchanged in both directions; only the production
            ' setter below clamps its input.
            Return GetStructVal(Of BRAILLE_DOT_STRENGTH)(NativeConstants.IOCTL.getBrailleUserDotPressure).Value
        End Get
        Set(ByVal Value As Integer)
            Dim BrailleDotStruct As New NativeStructures.BRAILLE_DOT_STRENGTH
            BrailleDotStruct.Value = Value
            SetStructVal(Of NativeStructures.BRAILLE_DOT_STRENGTH)(NativeConstants.IOCTL.setBrailleUserDotPressure, BrailleDotStruct)
        End Set
    End Property

    Friend Shared Property BrailleProductionDotPressure() As Integer
        Get
            Return GetStructVal(Of NativeStructures.BRAILLE_DOT_STRENGTH)(NativeConstants.IOCTL.getBrailleProductionDotPressure).Value
        End Get
        Set(ByVal Value As Integer)
            ' Clamps into 1 to 254 before sending. Value 0 becomes 1, 300 becomes 254, and 100 is
            ' sent as is.
            If Value < 1 Then
                Value = 1
            End If
            If Value > 254 Then
                Value = 254
            End If
            Dim BrailleDotStruct As New NativeStructures.BRAILLE_DOT_STRENGTH
            BrailleDotStruct.Value = Value
            SetStructVal(Of NativeStructures.BRAILLE_DOT_STRENGTH)(NativeConstants.IOCTL.setBrailleProductionDotPressure, BrailleDotStruct)
        End Set
    End Property

    Friend Shared Sub BrailleOutput(ByVal Dots() As Byte, ByVal text As String, Optional ByVal Async As Boolean = True)
        Dim brailleData As New NativeStructures.BRAILLE_DATA
        ' The braille cell buffer is always 40 bytes, whatever the caller supplies.
        brailleData.dots = New Byte(0 To 39) {}
        ' Copies at most 40 bytes. A 12-byte Dots fills cells 0 to 11 and leaves 12 to 39 zero,
        ' while a 50-byte Dots sends only its first 40. This line sits outside the Try, so a
        ' Nothing Dots throws straight to the caller.
        Array.Copy(Dots, 0, brailleData.dots, 0, Math.Min(Dots.Length, 40))
        ' The text is marshaled according to the BRAILLE_DATA layout along with the dots.
        brailleData.text = text
        Dim OutputBuffer As IntPtr = IntPtr.Zero
        Try
            Dim OutputBufferSize As Integer = Marshal.SizeOf(brailleData)
            ' Allocation is inside the Try, which is why the Finally tests for IntPtr.Zero before
            ' freeing.
            OutputBuffer = Marshal.AllocHGlobal(OutputBufferSize)
            Marshal.StructureToPtr(brailleData, OutputBuffer, True)
            Dim success As Boolean
            ' The structure is sent as input only; Async selects between the writeInputAsync and
            ' writeInputSync ioctl codes.
            If Async Then
                success = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.writeInputAsync, OutputBuffer, OutputBufferSize, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
            Else
                success = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.writeInputSync, OutputBuffer, OutputBufferSize, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
            End If

        Catch ex As Exception
        Finally
            ' Frees the buffer only when AllocHGlobal actually returned one.
            If OutputBuffer <> IntPtr.Zero Then
                Marshal.FreeHGlobal(OutputBuffer)
            End If
        End Try

    End Sub

#End Region

#Region "Voltage"

    Friend Shared WriteOnly Property VoltageReferenceValue() As Integer
        Set(ByVal Value As Integer)
            Dim VoltageReferenceValueStruct As New NativeStructures.VOLTAGE_REFERENCE_VALUE
            VoltageReferenceValueStruct.Value = Value
            ' Size is set after Value, but both are plain fields, so the order does not affect the
            ' marshaled bytes.
            VoltageReferenceValueStruct.Size = Marshal.SizeOf(VoltageReferenceValueStruct)
            SetStructVal(Of NativeStructures.VOLTAGE_REFERENCE_VALUE)(NativeConstants.IOCTL.setVoltageReferenceValue, VoltageReferenceValueStruct)
        End Set
    End Property

#End Region

#Region "Ambient Light Sensor"
    Friend Shared ReadOnly Property AmbientCalibrationParameters() As NativeStructures.AMBIENT_CAL_PARAMS
        Get
            Dim aCalStruct As NativeStructures.AMBIENT_CAL_PARAMS = GetStructVal(Of NativeStructures.AMBIENT_CAL_PARAMS)(NativeConstants.IOCTL.getAmbientCalibrationParameters)
            Return aCalStruct
        End Get
    End Property

    Friend Shared Sub AmbientRequest()
        ' A bufferless request ioctl. The result is not checked, and no data comes back through
        ' this call.
        Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.requestAmbientSensorData, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
    End Sub

#End Region

#Region "Compass"

    Friend Shared Sub CompassRequest()
        ' Same pattern as the ambient request: no buffers, and the result is not turned into an
        ' exception.
        Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.requestCompass, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
    End Sub

#End Region

#Region "Notifications"

    Friend Shared Property NotificationMask() As NativeStructures.DEVICE_MASK
        Get
            ' The DEVICE_MASK structure is passed through whole in both directions with no
            ' translation.
            Return GetStructVal(Of NativeStructures.DEVICE_MASK)(NativeConstants.IOCTL.getNotificationMask)
        End Get
        Set(ByVal Value As NativeStructures.DEVICE_MASK)
            SetStructVal(Of NativeStructures.DEVICE_MASK)(NativeConstants.IOCTL.setNotificationMask, Value)
        End Set
    End Property

#End Region

#Region "Keyboard"

    Friend Shared ReadOnly Property Keys() As Byte()
        Get
            ' Returns the Keys array from the DEV_KEYS structure the driver filled.
            Return GetStructVal(Of NativeStructures.DEV_KEYS)(NativeConstants.IOCTL.getKeys).Keys
        End Get
    End Property

    Friend Shared Property KbdMode() As Keyboard.KeyboardMode
        Get
            ' The mode field is returned as Keyboard.KeyboardMode with no range check, so an
            ' unexpected driver value comes back as an undefined enum member.
            Return GetStructVal(Of NativeStructures.KBD_MODE_DATA)(NativeConstants.IOCTL.getKbdMode).mode
        End Get
        Set(ByVal Value As Keyboard.KeyboardMode)
            Dim data As New NativeStructures.KBD_MODE_DATA
            data.mode = Value
            SetStructVal(Of NativeStructures.KBD_MODE_DATA)(NativeConstants.IOCTL.setKbdMode, data)
        End Set
    End Property

#End Region

#Region "Audio Mixer Volume"

    Friend Shared Property Pot2VolTable() As UInt16()
        Get
            Return GetStructVal(Of NativeStructures.POT2VOLTABLE_DATA)(NativeConstants.IOCTL.getPot2VolTable).value
        End Get
        Set(ByVal value() As UInt16)
            Dim data As New NativeStructures.POT2VOLTABLE_DATA
            ' The caller's array goes into the structure without resizing, unlike the
            ' serial-number setters that copy into a fixed 8-byte array. Its length therefore has
            ' to fit the structure's marshaled layout.
            data.value = value
            SetStructVal(Of NativeStructures.POT2VOLTABLE_DATA)(NativeConstants.IOCTL.setPot2VolTable, data)
        End Set
    End Property

    Friend Shared ReadOnly Property SetVolFromPot() As Boolean
        Get
            ' Reads a bare Boolean. Marshal.SizeOf(Boolean) is 4, so the driver fills a 4-byte
            ' buffer and any nonzero value reads as True.
            Return GetStructVal(Of Boolean)(NativeConstants.IOCTL.SetVolFromPot)
        End Get
    End Property

#End Region

#Region "Battery"
    Friend Shared ReadOnly Property BatteryParameters() As NativeStructures.BATTERY_PARAMS
        Get
            Dim battParams As NativeStructures.BATTERY_PARAMS = GetStructVal(Of NativeStructures.BATTERY_PARAMS)(NativeConstants.IOCTL.getBatteryParameters)
            Return battParams
        End Get
    End Property

    Friend Shared Sub BatteryStartDischarge()
        ' Start and stop share the setBatteryDischarge ioctl and differ only in the Value flag,
        ' True here and False in BatteryStopDischarge.
        Dim pwr As New NativeStructures.POWER_PARAMS
        pwr.Value = True
        SetStructVal(Of NativeStructures.POWER_PARAMS)(NativeConstants.IOCTL.setBatteryDischarge, pwr)
    End Sub

    Friend Shared Sub BatteryStopDischarge()
        Dim pwr As New NativeStructures.POWER_PARAMS
        pwr.Value = False
        SetStructVal(Of NativeStructures.POWER_PARAMS)(NativeConstants.IOCTL.setBatteryDischarge, pwr)
    End Sub

    Friend Shared ReadOnly Property BatteryCalibration() As NativeStructures.BATTERY_CALIBRATION_PARAMS
        Get
            Dim battCal As NativeStructures.BATTERY_CALIBRATION_PARAMS = GetStructVal(Of NativeStructures.BATTERY_CALIBRATION_PARAMS)(NativeConstants.IOCTL.getBatteryCalibration)
            Return battCal
        End Get
    End Property

    Friend Shared Property BatteryEmptyVoltage() As Integer
        Get
            ' Both battery voltage thresholds use BATTERY_VOLTAGE_PARAMS, each with its own get
            ' and set ioctl pair.
            Return GetStructVal(Of NativeStructures.BATTERY_VOLTAGE_PARAMS)(NativeConstants.IOCTL.getBatteryEmptyVoltage).Voltage
        End Get
        Set(ByVal val As Integer)
            Dim VoltageRef As New NativeStructures.BATTERY_VOLTAGE_PARAMS
            VoltageRef.Voltage = val
            SetStructVal(Of NativeStructures.BATTERY_VOLTAGE_PARAMS)(NativeConstants.IOCTL.setBatteryEmptyVoltage, VoltageRef)
        End Set
    End Property

    Friend Shared Property BatterySuspendVoltage() As Integer
        Get
            Return GetStructVal(Of NativeStructures.BATTERY_VOLTAGE_PARAMS)(NativeConstants.IOCTL.getBatterySuspendVoltage).Voltage
        End Get
        Set(ByVal val As Integer)
            Dim VoltageRef As New NativeStructures.BATTERY_VOLTAGE_PARAMS
            VoltageRef.Voltage = val
            SetStructVal(Of NativeStructures.BATTERY_VOLTAGE_PARAMS)(NativeConstants.IOCTL.setBatterySuspendVoltage, VoltageRef)
        End Set
    End Property

    Friend Shared Sub ToggleBatteryLearningProcess(ByVal start As Boolean)
        Dim process As New NativeStructures.BATTERY_CALIBRATION_PROCESS
        ' The same BATTERY_CALIBRATION_PROCESS structure drives both the learning and the
        ' calibration process; only the ioctl code differs.
        process.Start = start
        SetStructVal(Of NativeStructures.BATTERY_CALIBRATION_PROCESS)(NativeConstants.IOCTL.setBatteryLearningProcess, process)
    End Sub

    Friend Shared Sub ToggleBatteryCalibrationProcess(ByVal start As Boolean)
        Dim process As New NativeStructures.BATTERY_CALIBRATION_PROCESS
        process.Start = start
        SetStructVal(Of NativeStructures.BATTERY_CALIBRATION_PROCESS)(NativeConstants.IOCTL.setBatteryCalibrationProcess, process)
    End Sub

#End Region

#Region "BlueTooth"

    Friend Shared Property BTName() As String
        Get
            ' The name string is marshaled per the BT_NAME layout in both directions.
            Return GetStructVal(Of NativeStructures.BT_NAME)(NativeConstants.IOCTL.getBTName).Name
        End Get
        Set(ByVal value As String)
            Dim data As New NativeStructures.BT_NAME
            data.Name = value
            SetStructVal(Of NativeStructures.BT_NAME)(NativeConstants.IOCTL.setBTName, data)
        End Set
    End Property

#End Region

#Region "Low level methods"

    ''' <summary>
    ''' Shared read helper. It allocates a buffer the marshaled size of T, passes it as output only,
    ''' and converts the filled bytes back into T. A failed call throws an exception whose message
    ''' includes the ioctl code.
    ''' </summary>
    Private Shared Function GetStructVal(Of T As Structure)(ByVal ioctl As Integer) As T
        Dim OutputBuffer As IntPtr = IntPtr.Zero
        Try
            Dim OutputBufferSize As Integer = Marshal.SizeOf(GetType(T))
            OutputBuffer = Marshal.AllocHGlobal(OutputBufferSize)
            Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, ioctl, IntPtr.Zero, 0, OutputBuffer, OutputBufferSize, IntPtr.Zero, IntPtr.Zero)
            If success Then
                ' Returning from inside the Try still runs the Finally. PtrToStructure has already
                ' copied the data into a managed value, so freeing the buffer afterwards does not
                ' affect the result.
                Return CType(Marshal.PtrToStructure(OutputBuffer, GetType(T)), T)
            Else
                Throw New Exception(String.Format("DeviceIoControl failed for ioctl: {0}", ioctl))
            End If
        Catch ex As Exception
            Throw
        Finally
            Marshal.FreeHGlobal(OutputBuffer)
        End Try
    End Function

    ''' <summary>
    ''' Shared write helper and the counterpart of GetStructVal. It marshals val into a buffer sized
    ''' for T, sends it as input only, and throws with the ioctl code if the driver rejects it.
    ''' </summary>
    Public Shared Sub SetStructVal(Of T As Structure)(ByVal ioctl As Integer, ByVal val As T)
        Dim InputBuffer As IntPtr = IntPtr.Zero
        Try
            Dim InputBufferSize As Integer = Marshal.SizeOf(GetType(T))
            InputBuffer = Marshal.AllocHGlobal(InputBufferSize)
            Marshal.StructureToPtr(val, InputBuffer, True)
            Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, ioctl, InputBuffer, InputBufferSize, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
            If Not success Then
                Throw New Exception(String.Format("DeviceIoControl failed for ioctl: {0}", ioctl))
            End If
        Catch ex As Exception
            Throw
        Finally
            Marshal.FreeHGlobal(InputBuffer)
        End Try


    End Sub
#End Region

#Region "Braille Display mode"

    ''' <summary>
    ''' Nested so it can use drvHnd and the private GetStructVal directly; all of its driver traffic
    ''' goes through the same handle as the outer class.
    ''' </summary>
    Friend Class BrailleDisplayModeLow

#Region "Methods"


        Public Shared Sub Start(ByVal value As NativeStructures.BRLDISP_MODE_SETUP)
            ' The caller-built setup structure is sent unchanged through SetStructVal, so a driver
            ' failure raises an exception.
            SetStructVal(Of NativeStructures.BRLDISP_MODE_SETUP)(NativeConstants.IOCTL.brailleDisplayStartup, value)
        End Sub

        Public Shared Sub [Stop]()
            ' Unlike Start, the result of this bufferless ioctl is ignored, so Stop returns
            ' normally even if the driver refuses.
            NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.brailleDisplayShutdown, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
        End Sub

#End Region

#Region "Properties"

        Public Shared ReadOnly Property Status() As NativeStructures.BRLDISP_MODE_STATUS
            Get
                Dim displayModeStatus As NativeStructures.BRLDISP_MODE_STATUS = GetStructVal(Of NativeStructures.BRLDISP_MODE_STATUS)(NativeConstants.IOCTL.brailleDisplayGetStatus)
                Return displayModeStatus
            End Get
        End Property

#End Region

#Region "Device map"

        ''' <summary>
        ''' Looks up the Bluetooth address mapped to a channel. The request fields are written into
        ''' the same buffer that receives the driver's answer, and the BTAddress field is read back
        ''' from it.
        ''' </summary>
        Public Shared Function GetDeviceMap(ByVal channel As BrailleDisplayMode.Channels) As Long
            Dim outputBuffer As IntPtr = IntPtr.Zero
            Try
                Dim devMap As New NativeStructures.BRLDISP_MODE_DEV_MAP
                ' Only UserChannel is set; SwapChannels and BTAddress keep their zero defaults in
                ' the buffer.
                devMap.UserChannel = channel
                Dim outputBufferSize As Integer = Marshal.SizeOf(devMap)
                outputBuffer = Marshal.AllocHGlobal(outputBufferSize)
                Marshal.StructureToPtr(devMap, outputBuffer, True)
                ' The buffer goes out as the output parameter, with no separate input buffer.
                Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.brailleDisplayGetDeviceMap, IntPtr.Zero, 0, outputBuffer, outputBufferSize, IntPtr.Zero, IntPtr.Zero)
                If Not success Then
                    ' This message, unlike the helper's, does not include the ioctl code.
                    Throw New Exception("Could not get device map")
                End If
                devMap = CType(Marshal.PtrToStructure(outputBuffer, GetType(NativeStructures.BRLDISP_MODE_DEV_MAP)), NativeStructures.BRLDISP_MODE_DEV_MAP)
                Return devMap.BTAddress
            Catch ex As Exception
                Throw
            Finally
                If outputBuffer <> IntPtr.Zero Then
                    Marshal.FreeHGlobal(outputBuffer)
                End If
            End Try
        End Function

        ''' <summary>
        ''' The reverse lookup. It writes the address, with channel None and no swap, into the
        ''' buffer and returns the UserChannel the driver leaves there. The two overloads differ
        ''' only in parameter type, so a Long picks this one.
        ''' </summary>
        Public Shared Function GetDeviceMap(ByVal address As Long) As BrailleDisplayMode.Channels
            Dim outputBuffer As IntPtr = IntPtr.Zero
            Try
                Dim devMap As New NativeStructures.BRLDISP_MODE_DEV_MAP
                devMap.UserChannel = BrailleDisplayMode.Channels.None
                devMap.SwapChannels = 0
                devMap.BTAddress = address
                Dim outputBufferSize As Integer = Marshal.SizeOf(devMap)
                outputBuffer = Marshal.AllocHGlobal(outputBufferSize)
                Marshal.StructureToPtr(devMap, outputBuffer, True)
                Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.brailleDisplayGetDeviceMap, IntPtr.Zero, 0, outputBuffer, outputBufferSize, IntPtr.Zero, IntPtr.Zero)
                If Not success Then
                    Throw New Exception("Could not get device map")
                End If

                devMap = CType(Marshal.PtrToStructure(outputBuffer, GetType(NativeStructures.BRLDISP_MODE_DEV_MAP)), NativeStructures.BRLDISP_MODE_DEV_MAP)
                Return devMap.UserChannel
            Catch ex As Exception
                Throw
            Finally
                If outputBuffer <> IntPtr.Zero Then
                    Marshal.FreeHGlobal(outputBuffer)
                End If
            End Try
        End Function

        Public Shared Sub SetDeviceMap(ByVal chan As BrailleDisplayMode.Channels, ByVal address As Long, ByVal swapChannels As Boolean)
            Dim inputBuffer As IntPtr = IntPtr.Zero
            Try
                Dim devMap As New NativeStructures.BRLDISP_MODE_DEV_MAP
                devMap.UserChannel = chan
                ' SwapChannels is a numeric field: the Boolean parameter maps False to 0 and True
                ' to 1.
                devMap.SwapChannels = 0
                devMap.BTAddress = address
                If swapChannels Then
                    devMap.SwapChannels = 1
                End If
                Dim inputBufferSize As Integer = Marshal.SizeOf(devMap)
                inputBuffer = Marshal.AllocHGlobal(inputBufferSize)
                Marshal.StructureToPtr(devMap, inputBuffer, True)
                ' The mapping is sent as input only, and a rejected call throws "Could not set
                ' device map".
                Dim success As Boolean = NativeMethods.DeviceIoControl(drvHnd, NativeConstants.IOCTL.brailleDisplaySetDeviceMap, inputBuffer, inputBufferSize, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
                If Not success Then
                    Throw New Exception("Could not set device map")
                End If
            Catch ex As Exception
                Throw
            Finally
                If inputBuffer <> IntPtr.Zero Then
                    Marshal.FreeHGlobal(inputBuffer)
                End If
            End Try
        End Sub

#End Region

#Region "Focus channel"

        Public Shared Sub SetFocusChannel(ByVal chan As BrailleDisplayMode.Channels)
            ' The channel's value is marshaled as an Integer, the enum's underlying type, since
            ' Marshal rejects an enum as the input structure.
            SetStructVal(Of Integer)(NativeConstants.IOCTL.brailleDisplaySetFocusChannel, CInt(chan))
        End Sub

#End Region

#Region "Braille display events"

        ''' <summary>
        ''' Sends any structure as key data through SetStructVal. Every exception, including
        ''' marshaling errors, becomes a False result, and True means the driver accepted the data.
        ''' </summary>
        Public Shared Function SendKeys(Of T As Structure)(ByVal data As T) As Boolean
            Dim success As Boolean = True
            Try
                SetStructVal(Of T)(NativeConstants.IOCTL.brailleDisplaySendKeys, data)
            Catch ex As Exception
                success = False
            End Try
            Return success
        End Function

#End Region

    End Class
#End Region


End Class

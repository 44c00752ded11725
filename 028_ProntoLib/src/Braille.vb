''' <summary>
''' Abstract base class for braille display integration classes.
''' </summary>
''' <remarks>
''' This class can not be used directly. Instead, use the derived ProntoLib.Braille class or
''' write your own driver class derived from this one.
''' </remarks>
Public MustInherit Class BrailleDisplayBase

    Protected brl_cells() As Byte = New Byte() {}       ' The display 'buffer' that stores the data to be dispolayed or that stores the last displayed data. Initialized with an empty length so that every display commit will result in the need to change the dots.
    Protected brl_text As New System.Text.StringBuilder(40) ' Stores last string data sent to the display so that changes can be detected.

    ''' <summary>
    ''' The number of cells that the display is covering. Value may be zero before the display is considered to be initialized.
    ''' </summary>
    ''' <value>The number of cells that this display device can present. </value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property CellCount() As Integer
        Get
            ' The cell count follows the buffer length, so it changes only where a constructor
            ' redimensions brl_cells.
            Return brl_cells.Length
        End Get
    End Property

    ''' <summary>
    ''' Show a given character string on the braille display.
    ''' </summary>
    ''' <param name="Dots">A byte array containing the data that should be shown. Each element in the array consists of 8 Bits indicating the dots that should be raised in this cell.</param>
    ''' <param name="StartPosition">The starting position at which the data is copied into the display buffer. This will usually be zero.</param>
    ''' <param name="SetNow">If set to false, this call only moves the data into the display buffer but will not commit the change to the display.</param>
    ''' <param name="Async">If set to true, the data is written asynchronously and the function returns as soon as possible. Depending on the device, this may improve performance.</param>
    ''' <param name="text">Optional string containing text to be displayed on built-in braille displays instead of generating the text from the dot data. Depending on the display device, this may improve performance.</param>
    ''' <returns>The number of cells that were updated.</returns>
    Public Function SetDots(ByRef Dots() As Byte, Optional ByVal StartPosition As Integer = 0, Optional ByVal SetNow As Boolean = True, Optional ByVal Async As Boolean = False, Optional ByVal text As String = "") As Integer

        Dim charcount As Integer = 0

        ' A start outside the buffer copies nothing and returns 0, but the text is still replaced
        ' and the update still runs.
        If StartPosition >= 0 AndAlso StartPosition < brl_cells.Length Then      ' If the startposition is within the range of the array.
            ' The copy is cut to the room left after StartPosition. For example, 40 cells, start
            ' 30 and 20 bytes of Dots gives 10 copied cells.
            charcount = brl_cells.Length - StartPosition
            If charcount > Dots.Length Then charcount = Dots.Length
            Array.Copy(Dots, 0, brl_cells, StartPosition, charcount) ' Copy the cell data into the display buffer.
        End If

        ' The text is replaced on every call, so an empty text argument drops any text from an
        ' earlier call.
        brl_text.Remove(0, brl_text.Length)                      ' Discard the text display data.
        If text <> String.Empty Then brl_text.Append(text)

        If SetNow Then UpdateDots(Async)                        ' Update the dots now?
        Return charcount

    End Function

    ''' <summary>
    ''' Clear the Braille Display. This function will clear the content of the virtual display buffer and it will also
    ''' remove all dots from the display by calling UpdateDots(Async=False).
    ''' </summary>
    ''' <param name="SetNow">If set to false, the attached display is not cleared immediately.</param>
    Public Sub ClearDots(Optional ByVal SetNow As Boolean = True)

        Array.Clear(brl_cells, 0, brl_cells.Length)     ' Erase the display buffer.
        brl_text.Remove(0, brl_text.Length)                      ' Discard the text display data.
        ' Clearing always commits synchronously, whatever mode earlier SetDots calls used.
        If SetNow Then UpdateDots(False)                            ' Update the dots now?

    End Sub

    ''' <summary>
    ''' Update braille dots.
    ''' </summary>
    ''' <param name="Async">If set to true, the data is transferred asynchronously and the function returns as soon as possible.</param>
    ''' <remarks>
    ''' This function will update changed braille dots on the screen. It does not delete the display buffer so that a call to UpdateDots() will rewrite the dot configuration that was last saved in the display buffer by a call to SetDots(). Use the ClearDots() method to delete the contents of the display buffer.
    ''' </remarks>
    Public MustOverride Sub UpdateDots(Optional ByVal Async As Boolean = False)

    ''' <summary>
    ''' Remove all dots from the display without VDB changes.
    ''' </summary>
    ''' <remarks>
    ''' This method should remove all active dots from the display. It should never change the content of the
    ''' virtual display buffer.
    ''' </remarks>
    Public MustOverride Sub ClearDisplay()

End Class

''' <summary>
''' Summary description for Braille.
''' </summary>
Public Class Braille
    Inherits BrailleDisplayBase

    'Multicast events can de declared directly:
    Public Event OnBrailleKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
    Public Event OnDisplayKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
    Public Event OnSensor(ByVal Sensor As Short, ByVal TimeStamp As Long)
    Public Event OnJoystick(ByVal Direction As Integer, ByVal TimeStamp As Long)
    Public Event OnKey(ByVal Keys As Integer, ByVal TimeStamp As Long)

    Private Sub FireBrailleKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
        ' Each Fire method re-raises the input event unchanged, so subscribers receive the
        ' original key or sensor value and timestamp.
        RaiseEvent OnBrailleKeys(Keys, TimeStamp)
    End Sub

    Private Sub FireDisplayKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
        RaiseEvent OnDisplayKeys(Keys, TimeStamp)
    End Sub

    Private Sub FireSensor(ByVal Sensor As Short, ByVal TimeStamp As Long)
        RaiseEvent OnSensor(Sensor, TimeStamp)
    End Sub

    Private Sub FireJoystick(ByVal Direction As Integer, ByVal TimeStamp As Long)
        RaiseEvent OnJoystick(Direction, TimeStamp)
    End Sub

    Private Sub FireKey(ByVal Keys As Integer, ByVal TimeStamp As Long)
        RaiseEvent OnKey(Keys, TimeStamp)
    End Sub

    ''' <summary>
    ''' The type of display that is represented.
    ''' </summary>
    Private Enum enBrailleDisplayType As Byte
        None = 0
        BuiltinDisplay = 1
        VarioAuto = 2
        Vario25 = 3
        Vario40 = 4
        Vario80 = 5
        DM80 = 6
    End Enum

    ''' <summary>
    ''' The type of communication channels used for this device.
    ''' </summary>
    ''' <remarks>
    ''' Note that not all devices allow all types of communication interfaces.
    ''' </remarks>
    Private Enum enDeviceCommChannel As Byte
        None = 0
        InternalPort = 1
        Serial = 2
        IrDA = 3
        USB = 4
        Bluetooth = 5
        HID = 6
    End Enum

    Private disposed As Boolean = False
    Private brl_display_type As enBrailleDisplayType = enBrailleDisplayType.None    ' Type of display device currently being managed.
    Private brl_comm_port As enDeviceCommChannel = enDeviceCommChannel.None
    Private brl_limits As BrailleDotPressureLimits

    ''' <summary>
    ''' Create a Braille display wrapper object.
    ''' </summary>
    ''' <remarks>
    ''' This will create a wrapper object that is not linked to any display.
    ''' </remarks>
    Public Sub New()
        MyBase.New()
        brl_display_type = enBrailleDisplayType.None
        brl_comm_port = enDeviceCommChannel.None
        brl_limits = DriverAPI.BrailleCalibrationData
        ' An upper bound of 0 allocates one element, so CellCount reports 1 for this object, not
        ' 0.
        ReDim brl_cells(0)                  ' VDB is zero length.
    End Sub

    Public Sub New(ByVal Device As String, ByVal Port As String)
        ' The device name is matched without regard to case. Any name other than INTERNAL leaves
        ' the type as None with no handlers and an empty buffer, so UpdateDots and DisplayPower do
        ' nothing. A Nothing device throws here.
        Dim devicename As String = Device.ToUpper
        Select Case devicename
            Case "INTERNAL"
                brl_display_type = enBrailleDisplayType.BuiltinDisplay
                brl_comm_port = enDeviceCommChannel.InternalPort
                Select Case DeviceInfo.DeviceType
                    Case DeviceInfo.ProntoDeviceTypes.PRONTO_18NT
                        ' ReDim takes the upper bound, so 17 gives 18 cells and 39 below gives 40.
                        ' For any other device type the buffer stays empty, CellCount is 0 and
                        ' SetDots copies nothing.
                        ReDim brl_cells(17)
                    Case DeviceInfo.ProntoDeviceTypes.PRONTO_40
                        ReDim brl_cells(39)
                End Select

                ' Limits are read only on the INTERNAL path, so other device names keep a zero
                ' MinValue and MaxValue.
                brl_limits = DriverAPI.BrailleCalibrationData
                ' These delegates keep a reference to this object from ProntoInputEx until Dispose
                ' removes them.
                AddHandler ProntoInputEx.OnBrailleKeys, AddressOf FireBrailleKeys
                AddHandler ProntoInputEx.OnDisplayKeys, AddressOf FireDisplayKeys
                AddHandler ProntoInputEx.OnSensor, AddressOf FireSensor
                AddHandler ProntoInputEx.OnJoystick, AddressOf FireJoystick
                AddHandler ProntoInputEx.OnKey, AddressOf FireKey
        End Select
    End Sub    ' end New

    Public Sub Dispose()
        If disposed Then Return
        ' Removing a handler that was never added does nothing, so Dispose is harmless for objects
        ' built without INTERNAL. The flag stops the removal from running twice.
        RemoveHandler ProntoInputEx.OnBrailleKeys, AddressOf FireBrailleKeys
        RemoveHandler ProntoInputEx.OnDisplayKeys, AddressOf FireDisplayKeys
        RemoveHandler ProntoInputEx.OnSensor, AddressOf FireSensor
        RemoveHandler ProntoInputEx.OnJoystick, AddressOf FireJoystick
        RemoveHandler ProntoInputEx.OnKey, AddressOf FireKey
        disposed = True
    End Sub ' end Dispose()

    ''' <summary>
    ''' Update braille dots.
    ''' </summary>
    ''' <param name="Async">If set to true, the data is transferred asynchronously and the function returns as soon as possible.</param>
    ''' <remarks>
    ''' This function will update changed braille dots on the screen. It does not delete the display buffer so that a call to UpdateDots() will rewrite the dot configuration that was last saved in the display buffer by a call to SetDots(). Use the ClearDots() method to delete the contents of the display buffer.
    ''' </remarks>
    Public Overrides Sub UpdateDots(Optional ByVal Async As Boolean = False)
        Select Case brl_display_type
            Case enBrailleDisplayType.BuiltinDisplay
                ' The whole buffer and the current text go to the driver together, so both must
                ' describe the same content.
                DriverAPI.BrailleOutput(brl_cells, brl_text.ToString, Async)
            Case Else
                ' Other displays here.
        End Select
    End Sub

    ''' <summary>
    ''' Remove all dots from the display without VDB changes.
    ''' </summary>
    ''' <remarks>
    ''' This method should remove all active dots from the display. It should never change the content of the
    ''' virtual display buffer.
    ''' </remarks>
    Public Overrides Sub ClearDisplay()
    End Sub

    Public WriteOnly Property DisplayPower() As Boolean
        Set(ByVal Value As Boolean)
            Select Case brl_display_type
                Case enBrailleDisplayType.BuiltinDisplay
                    DriverAPI.BrailleDisplayPower = Value
                Case Else
                    ' Other displays here.
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Get or set the user defined dot pressure relative to the factory default.
    ''' </summary>
    ''' <value>The percentage value used to adjust the dot pressure function.</value>
    ''' <remarks>
    ''' This function should be used to adjust the dot pressure for built-in brailleinterfaces. Dot pressure values are always given as percentage
    ''' values (0..100). This function adjusts the value to the valid range of the parameter.
    ''' Note that the change only affects the currently active user profile, i.e. the set value is constant
    ''' until it is manually changed again.
    ''' </remarks>
    Public Property DotPressurePercent() As Integer
        Get
            Dim kp As Integer, cp As Integer
            kp = DriverAPI.BrailleUserDotPressure
            ' Driver values above 200 read as 100 and values below 160 read as 0, so the result
            ' always stays within 0..100.
            If kp > 200 Then cp = 100
            If kp < 160 Then cp = 0
            ' Maps the driver range 160..200 onto 0..100, e.g. 180 gives 100*20/40 = 50. CInt
            ' rounds halves to even, so 161 gives 2.5 and reads back as 2.
            If kp >= 160 AndAlso kp <= 200 Then cp = CInt((100 * (kp - 160)) / 40)
            Return cp
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then Value = 0
            If Value > 100 Then Value = 100
            ' Inverse mapping, e.g. 50 gives 160 + 20 = 180. Small steps can be lost: 1 gives 0.4,
            ' which rounds to 0 and stores 160, so it reads back as 0.
            DriverAPI.BrailleUserDotPressure = 160 + CInt((40 * Value) / 100)
        End Set
    End Property

    'Not included in the public API.
    Friend Property DotPressure() As Integer
        Get
            Dim kp As Integer
            kp = DriverAPI.BrailleProductionDotPressure
            Return kp
        End Get
        Set(ByVal Value As Integer)
            ' The production value is clamped to 1..254 before it reaches the driver. Unlike
            ' DotPressurePercent, it is not scaled.
            If Value > 254 Then Value = 254
            If Value < 1 Then Value = 1
            DriverAPI.BrailleProductionDotPressure = Value
        End Set
    End Property

    ''' <summary>
    ''' The minimum and maximum values for the Dot Pressure feature.
    ''' </summary>
    ''' <remarks>
    ''' Note that the actual values have to be calibrated precisely for each device.
    ''' </remarks>
    Public Structure BrailleDotPressureLimits
        Public MinValue As Integer
        Public MaxValue As Integer
    End Structure

    ''' <summary>
    ''' The minimum and maximum valid value of the Dot Pressure parameter.
    ''' </summary>
    Public Property DotPressureLimits() As BrailleDotPressureLimits
        Get
            ' Returns the copy cached at construction. As a structure it is copied, so changing
            ' the returned value does not change the stored limits.
            DotPressureLimits = brl_limits
        End Get
        Friend Set(ByVal Value As BrailleDotPressureLimits)
            ' The setter is Friend, so only this assembly can change calibration. It updates the
            ' cached copy and the driver together so the getter matches the driver.
            brl_limits = Value
            DriverAPI.BrailleCalibrationData = Value
        End Set
    End Property

End Class    ' end class

''' <summary>
''' Provides methods for switching the system in Braille Display mode.
''' </summary>
''' <threadsafety static="True" instance="True"/>
Public Class BrailleDisplayMode

#Region "PUBLIC CLASS DECLARATIONS"

    ''' <summary>
    ''' USB plus four Bluetooth channels; used as the capacity of deviceNameDic.
    ''' </summary>
    Public Const ChannelCount As Integer = 5


    ''' <summary>
    ''' One bit per channel, so ConnectedChannels can report several channels at once. CurrentFocus
    ''' (&amp;HFF) covers all these bits and is used by SendKeys to mean "keep the current focus",
    ''' not as a real channel.
    ''' </summary>
    <Flags()> _
    Public Enum Channels
        None = 0
        USB = 1
        Bluetooth1 = 2
        Bluetooth2 = 4
        Bluetooth3 = 8
        Bluetooth4 = 16
        CurrentFocus = &HFF
    End Enum

    Public Enum Protocol
        EVVELIO = 1
        OPEN_BRAILLE = 2
    End Enum

    ''' <summary>
    ''' Layout sent to the driver: B1–B8 in bits 0–7, D1–D6 in bits 8–13, B9 and B0 in bits 14 and
    ''' 15.
    ''' </summary>
    <Flags()> _
    Public Enum BrailleKeys
        None = 0
        B1 = &H1
        B2 = &H2
        B3 = &H4
        B4 = &H8
        B5 = &H10
        B6 = &H20
        B7 = &H40
        B8 = &H80

        D1 = &H100
        D2 = &H200
        D3 = &H400
        D4 = &H800
        D5 = &H1000
        D6 = &H2000

        B9 = &H4000
        B0 = &H8000
    End Enum

    ''' <summary>
    ''' Layout callers pass to SendKeys for braille and display key types, before RemapKeys. D1–D6
    ''' reuse the values of B1–B6 because the key type tells them apart.
    ''' </summary>
    <Flags()> _
    Public Enum BrailleKeysMapped
        None = 0
        B1 = &H1
        B2 = &H2
        B3 = &H4
        B4 = &H8
        B5 = &H10
        B6 = &H20
        B7 = &H40
        B8 = &H80

        D1 = &H1
        D2 = &H2
        D3 = &H4
        D4 = &H8
        D5 = &H10
        D6 = &H20

        B9 = &H100
        B0 = &H200
    End Enum

    <Flags()> _
    Public Enum SystemKeys
        None = 0
        S1 = &H1
        S2 = &H2
        S3 = &H4
        S4 = &H8
    End Enum

    <Flags()> _
    Public Enum KeyTypes
        SystemKeys = 0
        DisplayKeys = 1
        BrailleKeys = 2
        Joystick = 3
        Sensor = 4
    End Enum

#End Region

#Region "PUBLIC CLASS ATTRIBUTES"
    ''' <summary>
    ''' Called when a Braille Display has been started (current channel changed from None).
    ''' </summary>
    ''' <param name="channel">The channel on which the device has been started.</param>
    ''' <param name="deviceName">The name of the device.</param>
    Public Shared Event Started(ByVal channel As Channels, ByVal deviceName As String)
    ''' <summary>
    ''' Called when a Braille Display has been stopped (current channel changed to None), either by call to <see cref="BrailleDisplayMode.Stop">BrailleDisplayMode.Stop</see> or due to a channel being unassigned.
    ''' </summary>
    Public Shared Event Stopped()
    ''' <summary>
    ''' Called when the Braille Display channel has changed (STOP+USB / STOP+BT).
    ''' </summary>
    ''' <param name="channel">The new channel.</param>
    ''' <param name="deviceName">The name of the device.</param>
    Public Shared Event CurrentChannelChanged(ByVal channel As Channels, ByVal deviceName As String)
    ''' <summary>
    ''' Called when the connection status of a channel changes (connecting, disconnecting).
    ''' </summary>
    ''' <param name="channel">The channel which changes its connection status.</param>
    ''' <param name="connected">The connection status.</param>
    ''' <param name="deviceName">The name of the device.</param>
    Public Shared Event ConnectionChanged(ByVal channel As Channels, ByVal connected As Boolean, ByVal deviceName As String)
    ''' <summary>
    ''' The Braille Display mode custom shortcut event, raised when one of the custom shortcuts STOP+Brl1-Brl8 is pressed.
    ''' </summary>
    ''' <param name="brlKeys">The braille keys.</param>
    Public Shared Event CustomShortcut(ByVal brlKeys As BrailleKeys)
    ''' <summary>
    ''' Called in response to a user request for displaying currently available devices.
    ''' </summary>
    ''' <param name="channel">The currently connected devices</param>
    Public Shared Event ListDevices(ByVal channel As Channels)
    ''' <summary>
    ''' Raised when the module password entry has completed.
    ''' </summary>
    Public Shared Event HidSimulationDone()
    ''' <summary>
    ''' Notifies about the password entry progress.
    ''' </summary>
    ''' <param name="percent">The percent value.</param>
    Public Shared Event HidSimulationProgress(percent As Integer)
    ''' <summary>
    ''' Provides status about the ongoing password entry process.
    ''' </summary>
    ''' <param name="msgID">The status.</param>
    Public Shared Event HidSimulationStatus(msgID As HID_MSG_ID)
#End Region

#Region "PRIVATE MODULE ATTRIBUTES AND METHODS"

    Private Shared crtStatus As NativeStructures.BRLDISP_MODE_STATUS = DriverAPI.BrailleDisplayModeLow.Status   ' the current status of the entire module.

    ''' <summary>
    ''' Contains the association between a Braille device and its address (used only for BT devices).
    ''' </summary>
    Private Class DeviceID
        Public Channel As Channels
        Public DeviceName As String
        Public DeviceData As Long

        Public Sub New(ByVal chan As Channels, ByVal name As String, ByVal addr As Long)
            Channel = chan
            DeviceName = name
            DeviceData = addr
        End Sub
    End Class
    ''' <summary>
    ''' Keeps the association between Channels and physical devices.
    ''' </summary>
    Private Shared deviceNameDic As New Dictionary(Of Channels, DeviceID)(ChannelCount)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Initializes the module (loads the previous map).
    ''' </summary>
    Shared Sub New()
        ' hidSimInstance is WithEvents, so the Handles methods below are attached by this
        ' assignment.
        hidSimInstance = HidSimulation.Instance
        ' All five channels are seeded before LoadMap because UpdateBTDeviceName indexes
        ' deviceNameDic directly and would throw for a missing key, silently ending the load.
        deviceNameDic.Add(Channels.USB, New DeviceID(Channels.USB, String.Empty, 0))
        deviceNameDic.Add(Channels.Bluetooth1, New DeviceID(Channels.Bluetooth1, String.Empty, 0))
        deviceNameDic.Add(Channels.Bluetooth2, New DeviceID(Channels.Bluetooth2, String.Empty, 0))
        deviceNameDic.Add(Channels.Bluetooth3, New DeviceID(Channels.Bluetooth3, String.Empty, 0))
        deviceNameDic.Add(Channels.Bluetooth4, New DeviceID(Channels.Bluetooth4, String.Empty, 0))
        LoadMap()
        ' Subscribed last, so this handler does not run before the stored map has been applied.
        AddHandler ProntoInputEx.OnBrlDispModeEvent, AddressOf OnBrlDispModeEvent
    End Sub

    ''' <summary>
    ''' Updates <see cref="crtStatus">crtStatus</see> upon receiving any event.
    ''' </summary>
    ''' <param name="ev">The event.</param>
    Private Shared Sub OnBrlDispModeEvent(ev As NativeStructures.BRLDISP_MODE_EV_DATA)
        ' Refresh the cached status before raising anything, so handlers reading Running,
        ' Connected or ConnectedChannels see the state after this event.
        crtStatus = DriverAPI.BrailleDisplayModeLow.Status
        Dim dID As New DeviceID(ev.internalData.channelData.Channel, ev.internalData.channelData.Channel.ToString(), ev.internalData.channelData.extraData)

        Select Case ev.eventID
            Case NativeConstants.BRLDISP_MODE_EVID.BRLDISP_MODE_STARTED
                deviceNameDic.TryGetValue(ev.internalData.channelData.Channel, dID)
                RaiseEvent Started(ev.internalData.channelData.Channel, dID.DeviceName)
            Case NativeConstants.BRLDISP_MODE_EVID.BRLDISP_MODE_STOPPED
                RaiseEvent Stopped()
            Case NativeConstants.BRLDISP_MODE_EVID.BRLDISP_MODE_CH_CHANGED
                deviceNameDic.TryGetValue(ev.internalData.channelData.Channel, dID)
                RaiseEvent CurrentChannelChanged(ev.internalData.channelData.Channel, dID.DeviceName)
            Case NativeConstants.BRLDISP_MODE_EVID.BRLDISP_MODE_CH_CONNECTED
                ' Names are updated before raising, so handlers receive the name of the newly
                ' connected device.
                UpdateDeviceNames(ev)
                deviceNameDic.TryGetValue(ev.internalData.channelData.Channel, dID)
                RaiseEvent ConnectionChanged(ev.internalData.channelData.Channel, True, dID.DeviceName)
            Case NativeConstants.BRLDISP_MODE_EVID.BRLDISP_MODE_CH_DISCONNECTED
                deviceNameDic.TryGetValue(ev.internalData.channelData.Channel, dID)
                ' Raised with the name still stored; UpdateDeviceNames acts only on connect
                ' events, so the call below leaves the entry unchanged.
                RaiseEvent ConnectionChanged(ev.internalData.channelData.Channel, False, dID.DeviceName)
                UpdateDeviceNames(ev)
            Case NativeConstants.BRLDISP_MODE_EVID.BRLDISP_MODE_CUSTOM_SHORTCUT
                Dim brlKeys As BrailleKeys = CType(ev.internalData.customShortcut, BrailleKeys)
                ' The Brl3 chord alone is taken as the list-devices request and never reaches
                ' CustomShortcut.
                If brlKeys = BrailleKeys.B3 Then
                    RaiseEvent ListDevices(crtStatus.ConnectedChannels)
                Else
                    RaiseEvent CustomShortcut(brlKeys)
                End If
        End Select
    End Sub

#End Region

#Region "PUBLIC CLASS INTERFACE"

    Public Shared Function Start(Optional ByVal keys As BrailleKeys = BrailleKeys.None) As Boolean
        Return Start(Channels.USB, keys)
    End Function

    Public Shared Sub UpdateStatus()
        crtStatus = DriverAPI.BrailleDisplayModeLow.Status
    End Sub

    ''' <summary>
    ''' Starts the Braille Display Mode, the device connected on the specified channel.
    ''' </summary>
    ''' <param name="channel">The channel for which the module is started.</param>
    ''' <param name="keys">Optional BrailleKeys to start, STOP to stop</param>
    ''' <returns>True on success, False on failure.</returns>
    Public Shared Function Start(ByVal channel As Channels, Optional ByVal keys As BrailleKeys = BrailleKeys.None) As Boolean
        ' Running reads the cached status, which changes only on Start, UpdateStatus or a driver
        ' event.
        If Not Running Then
            crtStatus = DriverAPI.BrailleDisplayModeLow.Status
            Dim setup As NativeStructures.BRLDISP_MODE_SETUP

            ' All three transports are always set to EVVELIO; OPEN_BRAILLE is never selected here.
            setup.BtHidProtocol = Protocol.EVVELIO
            setup.SerialProtocol = Protocol.EVVELIO
            setup.UsbHidProtocol = Protocol.EVVELIO
            setup.Channel = channel
            setup.keys = CInt(keys)

            DriverAPI.BrailleDisplayModeLow.Start(setup)
            ' True means only that the request was passed to the driver; Started is raised from
            ' the driver event.
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Stops the Braille Display Mode.
    ''' </summary>
    ''' <returns>True on success, False on failure.</returns>
    Public Shared Function [Stop]() As Boolean
        If Running Then
            DriverAPI.BrailleDisplayModeLow.Stop()
            Return True
        End If
        Return False
    End Function

    ' Gets the status of the Braille Display Mode.
    Public Shared ReadOnly Property Running() As Boolean
        Get
            ' Based on the cached crtStatus; call UpdateStatus first when a fresh value is needed
            ' outside event handlers.
            Return crtStatus.CurrentChannel <> Channels.None
        End Get
    End Property

    ''' <summary>
    ''' Gets whether any Braille device is connected.
    ''' </summary>
    ''' <value>True if a Braille device is connected on at least one channel.</value>
    Public Shared ReadOnly Property Connected() As Boolean
        Get
            Return crtStatus.ConnectedChannels <> Channels.None
        End Get
    End Property

    Public Shared ReadOnly Property ConnectedChannels() As Channels
        Get
            Return crtStatus.ConnectedChannels
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the current focus channel, used for key injection.
    ''' </summary>
    ''' <value>The channel which receives the input.</value>
    Public Shared Property FocusChannel() As Channels
        Get
            ' The setter does not refresh crtStatus, so this can still return the previous channel
            ' until the next event or UpdateStatus.
            Return crtStatus.CurrentChannel
        End Get
        Set(ByVal value As Channels)
            ' Changing focus cancels any password entry in progress, since HidSimulationBegin
            ' handed the simulation the focus channel of that moment.
            If value <> crtStatus.CurrentChannel Then
                HidSimulationCancel()
            End If
            DriverAPI.BrailleDisplayModeLow.SetFocusChannel(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets the name of a connected device.
    ''' </summary>
    ''' <param name="channel">The channel of the device.</param>
    ''' <value>The name of the device or Nothing if a device is not connected on that channel.</value>
    Public Shared ReadOnly Property GetDeviceName(ByVal channel As Channels) As String
        Get
            Dim devID As New DeviceID(channel, "", 0)
            ' Nothing for channels without an entry (None, CurrentFocus, combined flags) and for
            ' channels with no stored address; an empty string means an address is known but its
            ' Bluetooth name could not be read.
            If Not deviceNameDic.TryGetValue(channel, devID) Then
                Return Nothing
            End If
            If (devID.DeviceData = 0) Then
                Return Nothing
            End If
            If String.IsNullOrEmpty(devID.DeviceName) Then
                Return String.Empty
            End If
            Return devID.DeviceName
        End Get
    End Property

    ''' <summary>
    ''' Removes the device map for a channel.
    ''' </summary>
    Public Shared Function UnassignChannel(ByVal channel As Channels) As Boolean
        ' None and USB cannot be unassigned. The map is cleared by writing address 0, and SaveMap
        ' then rewrites the file from the driver's map.
        If (channel = Channels.None) Or (channel = Channels.USB) Then Return False

        DriverAPI.BrailleDisplayModeLow.SetDeviceMap(channel, 0, False)
        SaveMap()
        Return True
    End Function

    ''' <summary>
    ''' Removes the device map for the channel of the device with the specified address.
    ''' </summary>
    Public Shared Function UnassignChannel(ByVal address As Long) As Boolean
        DriverAPI.BrailleDisplayModeLow.SetDeviceMap(DriverAPI.BrailleDisplayModeLow.GetDeviceMap(address), 0, False)
        SaveMap()
        Return True
    End Function

    ''' <summary>
    ''' Swaps two devices (moves the device from source to destination and vice versa). Aborts if the source device is not known.
    ''' </summary>
    ''' <param name="source">The first channel.</param>
    ''' <param name="destination">The second channel.</param>
    Public Shared Function SwapChannels(ByVal source As Channels, ByVal destination As Channels) As Boolean
        If source = Channels.None Then Return False
        ' Bluetooth4 may be a source but not a destination; None as source returns False before
        ' this check.
        If ((source = Channels.USB) OrElse (destination = Channels.USB) OrElse (destination = Channels.Bluetooth4)) Then
            Throw New ArgumentOutOfRangeException("USB and BT channel 4 is not mappable.")
        End If

        Dim sourceDevice As DeviceID = Nothing
        If deviceNameDic.TryGetValue(source, sourceDevice) AndAlso (Not IsNothing(sourceDevice)) Then
            If sourceDevice.DeviceData <> 0 Then
                ' The only difference from ChangeChannel in the driver call is True as the last
                ' argument.
                DriverAPI.BrailleDisplayModeLow.SetDeviceMap(destination, sourceDevice.DeviceData, True)
            End If
            ' The file is rewritten even when the source has no address, unlike ChangeChannel.
            SaveMap()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Changes the focus in the source channel of a device to destination and aborts any previous destination device.
    ''' </summary>
    ''' <param name="source">The channel on which the device is connected.</param>
    ''' <param name="destination">The channel on which the device must be moved.</param>
    Public Shared Function ChangeChannel(ByVal source As Channels, ByVal destination As Channels) As Boolean
        If source = Channels.None Then Return False

        If ((source = Channels.USB) OrElse (destination = Channels.USB) OrElse (destination = Channels.Bluetooth4)) Then
            Throw New ArgumentOutOfRangeException("USB and BT channel 4 is not mappable.")
        End If

        Dim sourceDevice As DeviceID = Nothing
        If deviceNameDic.TryGetValue(source, sourceDevice) AndAlso (Not IsNothing(sourceDevice)) Then
            If sourceDevice.DeviceData <> 0 Then
                DriverAPI.BrailleDisplayModeLow.SetDeviceMap(destination, sourceDevice.DeviceData, False)
                SaveMap()
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends key/s to the Braille Module using the focus channel (<see cref="FocusChannel" />).
    ''' </summary>
    ''' <param name="keyType">The type of the key: System, Display-style braille or braille keys.</param>
    ''' <param name="keyData">Each byte in the integer represents a key type: [0] = system, [1] = display-style braille, [2] = braille keys.</param>
    ''' <param name="channel">The channel where key/s should be sent.</param>
    Public Shared Function SendKeys(ByVal keyType As KeyTypes, ByVal keyData As Integer, Optional ByVal channel As Channels = Channels.CurrentFocus) As Boolean
        Dim result As Boolean = True
        Dim oldChannel As Channels = Channels.None

        ' Focus is switched only for an explicit channel and restored afterwards. If the previous
        ' focus was None, oldChannel stays None and the focus is left on the given channel.
        If channel <> Channels.CurrentFocus Then
            oldChannel = FocusChannel
            ' Goes through the FocusChannel setter, so this also cancels a running password entry
            ' when the channel differs.
            FocusChannel = channel
        End If

        Select Case keyType
            Case KeyTypes.SystemKeys
                result = SendSystemKeys(keyData)
            Case KeyTypes.Joystick
                result = SendJoystick(keyData)
            Case Else
                ' Display, braille and sensor keys all go through the chord logic of
                ' SendBrailleKeys.
                result = SendBrailleKeys(keyData, keyType)
        End Select

        If (oldChannel <> Channels.None) Then
            FocusChannel = oldChannel
        End If

        Return result
    End Function

    ''' <summary>
    ''' Initiates the password entry on the current focus channel device.
    ''' </summary>
    ''' <param name="keys">The list of key sequences.</param>
    ''' <param name="simDelay">The delay between the keys.</param>
    Public Shared Sub HidSimulationBegin(ByRef keys As List(Of Byte()), Optional simDelay As Integer = 40)
        ' No-op without a focus channel; the channel that receives the keys is fixed at this
        ' point.
        If FocusChannel = Channels.None Then Exit Sub

        hidSimInstance.SimulationBegin(keys, FocusChannel, simDelay)
    End Sub
    ''' <summary>
    ''' Stops the HID simulation process.
    ''' </summary>
    Public Shared Sub HidSimulationCancel()
        hidSimInstance.SimulationCancel()
    End Sub

#End Region

#Region "CLASS HELPER METHODS"

#Region "BT DEVICE NAMES HELPER METHODS"

    ''' <summary>
    ''' Updates the device name in the <see cref="deviceNameDic">deviceNameDic</see> based on the current map retrieved by driver.
    ''' </summary>
    ''' <param name="btAddress">The address of the device.</param>
    ''' <param name="btChannel">The channel for which we want to update the name.</param>
    Private Shared Function UpdateBTDeviceName(ByVal btAddress As Long, ByVal btChannel As Channels) As Boolean
        ' A failed lookup or an exception leaves an empty name, not the previous one.
        Dim btName As String = String.Empty

        Try
            Dim btDevice As Bluetooth.BluetoothDevice = Nothing
            If Bluetooth.Devices.TryGetValue(btAddress, btDevice) AndAlso (Not IsNothing(btDevice)) Then
                btName = btDevice.Name
            Else
                btName = String.Empty
            End If
        Catch ex As Exception
            btName = String.Empty
        End Try
        ' The channel must be a key of deviceNameDic, seeded in Shared Sub New, otherwise this
        ' throws.
        deviceNameDic(btChannel).DeviceName = btName
        ' Returns True only when the stored address changes, so callers write the file only when
        ' the map changed. It never saves by itself, which lets SaveMap call it without recursion.
        If (deviceNameDic(btChannel).DeviceData <> btAddress) Then
            deviceNameDic(btChannel).DeviceData = btAddress
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks the event and calls the update only if neccessary.
    ''' </summary>
    ''' <param name="evChannel">The current event.</param>
    Private Shared Sub UpdateDeviceNames(ByVal evChannel As NativeStructures.BRLDISP_MODE_EV_DATA)
        ' Update device map only if BT is connected (the event is a BT connect and the channel is BT)
        If ((evChannel.eventID = NativeConstants.BRLDISP_MODE_EVID.BRLDISP_MODE_CH_CONNECTED) AndAlso (evChannel.internalData.channelData.Channel >= Channels.Bluetooth1) AndAlso (evChannel.internalData.channelData.Channel <= Channels.Bluetooth4)) Then
            ' Only a connect event on a single Bluetooth channel (values 2 through 16) updates the
            ' map; USB and disconnects are ignored.
            If UpdateBTDeviceName(evChannel.internalData.channelData.extraData, evChannel.internalData.channelData.Channel) Then
                SaveMap()
            End If
        End If
    End Sub

#End Region

#Region "MAP LOADER/SAVER"

    Private Shared Sub LoadMap()
        Dim xDoc As New System.Xml.XmlDocument
        Dim path As String = System.IO.Path.Combine(Utilities.UserDirectory, "BDM_MAP.XML")

        ' Without a file the dictionary keeps the empty entries from Shared Sub New.
        If Not System.IO.File.Exists(path) Then
            Exit Sub
        End If

        ' Any bad entry ends the load silently; entries before it have already been applied to the
        ' driver.
        Try
            xDoc.Load(path)
            Dim node As System.Xml.XmlNode
            For Each node In xDoc.DocumentElement.ChildNodes
                If node.Name.StartsWith("BT") Then
                    ' Read as hex, the format SaveMap writes with "X12", e.g. "000000A1B2C3" gives
                    ' &HA1B2C3.
                    Dim btAddr As Long = Convert.ToInt64(node.InnerText, 16)
                    ' Zero is what SaveMap writes for an unassigned channel, so it is skipped
                    ' rather than mapped.
                    If btAddr <> 0 Then
                        ' Elements other than BT1–BT4 are ignored.
                        Select Case node.Name
                            Case "BT1"
                                DriverAPI.BrailleDisplayModeLow.SetDeviceMap(Channels.Bluetooth1, btAddr, False)
                                UpdateBTDeviceName(btAddr, Channels.Bluetooth1)
                            Case "BT2"
                                DriverAPI.BrailleDisplayModeLow.SetDeviceMap(Channels.Bluetooth2, btAddr, False)
                                UpdateBTDeviceName(btAddr, Channels.Bluetooth2)
                            Case "BT3"
                                DriverAPI.BrailleDisplayModeLow.SetDeviceMap(Channels.Bluetooth3, btAddr, False)
                                UpdateBTDeviceName(btAddr, Channels.Bluetooth3)
                            Case "BT4"
                                DriverAPI.BrailleDisplayModeLow.SetDeviceMap(Channels.Bluetooth4, btAddr, False)
                                UpdateBTDeviceName(btAddr, Channels.Bluetooth4)
                        End Select
                    End If
                End If
            Next
        Catch
        End Try
    End Sub

    Private Shared Sub SaveMap()
        Dim xDoc As New System.Xml.XmlDocument
        Dim devMap As System.Xml.XmlNode = xDoc.CreateElement("BDM_DEVICE_MAP")
        xDoc.AppendChild(devMap)

        Try
            ' Add BT names
            Dim btAddr As Long

            ' Each channel is read back from the driver, so the file mirrors the driver's map
            ' rather than the dictionary; names and addresses are refreshed along the way.
            btAddr = DriverAPI.BrailleDisplayModeLow.GetDeviceMap(Channels.Bluetooth1)
            UpdateBTDeviceName(btAddr, Channels.Bluetooth1)
            ' X12 pads to 12 hex digits (48 bits); an unassigned channel is written as
            ' "000000000000".
            devMap.AppendChild(xDoc.CreateElement("BT1")).InnerText = btAddr.ToString("X12")

            btAddr = DriverAPI.BrailleDisplayModeLow.GetDeviceMap(Channels.Bluetooth2)
            UpdateBTDeviceName(btAddr, Channels.Bluetooth2)
            devMap.AppendChild(xDoc.CreateElement("BT2")).InnerText = btAddr.ToString("X12")

            btAddr = DriverAPI.BrailleDisplayModeLow.GetDeviceMap(Channels.Bluetooth3)
            UpdateBTDeviceName(btAddr, Channels.Bluetooth3)
            devMap.AppendChild(xDoc.CreateElement("BT3")).InnerText = btAddr.ToString("X12")

            btAddr = DriverAPI.BrailleDisplayModeLow.GetDeviceMap(Channels.Bluetooth4)
            UpdateBTDeviceName(btAddr, Channels.Bluetooth4)
            devMap.AppendChild(xDoc.CreateElement("BT4")).InnerText = btAddr.ToString("X12")

            ' An exception before this line leaves the previous file untouched.
            xDoc.Save(System.IO.Path.Combine(Utilities.UserDirectory, "BDM_MAP.XML"))
        Catch
        End Try
    End Sub


#End Region

#Region "SEND KEYS HELPERS"

    Private Shared Sub OnHidSimulationDone() Handles hidSimInstance.OnSimulationDone
        RaiseEvent HidSimulationDone()
    End Sub
    Private Shared Sub OnHidProgress(percent As Integer) Handles hidSimInstance.OnProgress
        RaiseEvent HidSimulationProgress(percent)
    End Sub
    Private Shared Sub OnHidSimulationStatus(msgID As HID_MSG_ID) Handles hidSimInstance.OnSimulationStatus
        RaiseEvent HidSimulationStatus(msgID)
    End Sub

    Public Enum HID_MSG_ID
        CONNECTING = 0
        CONNECTION_ERROR = 1
        CONNECTION_RETRY = 2
    End Enum

    ' Describes the password entry raised events.
    Private Shared WithEvents _
        hidSimInstance As HidSimulation

    Private Shared sys_keys As New NativeStructures.BDM_SYSTEM_KEYS
    Private Shared joy_keys As New NativeStructures.BDM_JOYSTICK_KEYS
    Private Shared brl_keys As New NativeStructures.BDM_BRAILLE_KEYS

    ''' <summary>
    ''' The shared structure is reused for every send; only id, time stamp and key data are set.
    ''' </summary>
    Private Shared Function SendSystemKeys(ByVal keys As Integer) As Boolean
        sys_keys.hdr.id = NativeConstants.DRV_EVENT_ID.EVID_BDM_SYSTEM_KEYS
        sys_keys.hdr.time_stamp = Environment.TickCount
        sys_keys.keyData.keys = CUInt(keys)
        Return DriverAPI.BrailleDisplayModeLow.SendKeys(sys_keys)
    End Function

    Private Shared Function SendJoystick(ByVal direction As Integer) As Boolean
        joy_keys.hdr.id = NativeConstants.DRV_EVENT_ID.EVID_BDM_JOYSTICK
        joy_keys.hdr.time_stamp = Environment.TickCount
        joy_keys.keyData.direction = CUInt(direction)
        Return DriverAPI.BrailleDisplayModeLow.SendKeys(joy_keys)
    End Function

    ' Contains the braille keys and the display keys.
    Private Shared brlKeysData As Integer = 0

    ''' <summary>
    ''' Builds a chord. Non-zero calls only OR their keys into brlKeysData and send nothing; a later
    ''' call with zero sends the accumulated chord and then an all-released (0) report. Returns True
    ''' while only accumulating.
    ''' </summary>
    Private Shared Function SendBrailleKeys(keys As Integer, keyType As KeyTypes) As Boolean
        Dim result As Boolean = True

        ' A value equal to the pending chord is ignored, so a zero with nothing pending sends
        ' nothing and a repeated press is not added twice.
        keys = RemapKeys(keys, keyType)
        ' Skip if repeated
        If (keys <> brlKeysData) Then
            ' on 0, we should handle the key release event.
            If (keys = 0) Then
                ' Press report first, then clear the state and send the release; brlKeysData is 0
                ' afterwards, so the OR below leaves it at 0.
                result = DispatchBrailleKeys(brlKeysData)
                brlKeysData = keys
                result = DispatchBrailleKeys(brlKeysData)
            End If
            brlKeysData = brlKeysData Or keys
        End If

        Return (result)
    End Function

    Private Shared Function DispatchBrailleKeys(keys As Integer) As Boolean
        brl_keys.hdr.id = NativeConstants.DRV_EVENT_ID.EVID_BDM_BRAILLE_KEYS
        brl_keys.hdr.time_stamp = Environment.TickCount
        brl_keys.keyData.keyBytes = CUInt(keys)
        Return DriverAPI.BrailleDisplayModeLow.SendKeys(brl_keys)
    End Function

    ''' <summary>
    ''' Converts caller key data of the given type into the single bit layout sent to the driver.
    ''' SystemKeys and Joystick values are returned unchanged.
    ''' </summary>
    Private Shared Function RemapKeys(keys As Integer, keyType As KeyTypes) As Integer
        Dim result As Integer = keys
        ' Zero passes through unchanged for every key type; SendBrailleKeys treats it as the
        ' release of all keys.
        If (keys = 0) Then
            Return result
        End If

        If (keyType = KeyTypes.BrailleKeys) Then
            Dim keyArray() As Byte = System.BitConverter.GetBytes(keys)
            ' Braille layout: the low byte keeps B1–B8 and the second byte moves up 14 bits, so
            ' BrailleKeysMapped.B9 (&H100) becomes BrailleKeys.B9 (&H4000) and B0 (&H200) becomes
            ' &H8000. Example: &H0105 gives (1 << 14) Or 5 = &H4005, i.e. B1+B3+B9. Bytes 2 and 3
            ' of the input are dropped.
            result = (CInt(keyArray(1)) << 14) Or keyArray(0)
        ElseIf (keyType = KeyTypes.DisplayKeys) Then
            ' Display-style keys use the same low six bits as B1–B6 in BrailleKeysMapped; shifting
            ' by 8 moves them to D1–D6, e.g. &H21 becomes &H2100 = D1+D6.
            result = (keys << 8)
        ElseIf (keyType = KeyTypes.Sensor) Then
            ' Sensor bits are placed above the 16 bits used by BrailleKeys, so they cannot collide
            ' with braille or display keys.
            result = (keys << 16)
        End If
        Return result
    End Function

#End Region

#End Region

End Class

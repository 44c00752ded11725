' Wraps the native Bluetooth stack in one shared, static API for powering the radio, tracking its
' state, discovering nearby devices, pairing and unpairing, and controlling discoverability. A
' single shared dictionary of known devices is filled from BT.XML in the user directory when the
' type is first used, updated from stack events and inquiry results, and written back whenever
' trust or settings change. Every access to that dictionary is serialized with Monitor locks on
' the dictionary object itself. Blocking work such as inquiry, outgoing pairing and answering an
' authentication request runs on thread-pool threads, which report back by marshaling events onto
' the UI thread through a hidden Control's Invoke. Stack notifications arrive through
' ProntoInputEx.OnBTEvent and drive the state and trust changes.
#If Not XDK Then
Public Class Bluetooth

    ''' <summary>
    ''' TURNING_ON and TURNING_OFF are set by On and Off before the stack confirms. STACK_UP and
    ''' STACK_DOWN come from stack events, from GetLocalAddress or from ResyncronizeBTState. UNKNOWN
    ''' holds until one of these runs.
    ''' </summary>
    Public Enum BT_STATE
        UNKNOWN = -1
        TURNING_ON = 0
        STACK_UP = 1
        TURNING_OFF = 2
        STACK_DOWN = 3
    End Enum

    ''' <summary>
    ''' Short 16-bit service class identifiers as assigned for Bluetooth service discovery; the
    ''' member names keep their spellings as they stand.
    ''' </summary>
    Public Enum ServiceTypes
        SerialPort = &H1101
        LANAccessUsingPPP = &H1102
        DialupNetworking = &H1103
        IrMCSSync = &H1104
        OBEXObjectPush = &H1105
        OBEXFileTransfer = &H1106
        IrMCSSyncCommand = &H1107
        Headset = &H1108
        CordlessTelephony = &H1109
        AudioSource = &H110A
        AudioSink = &H110B
        AV_RemoteControlTarget = &H110C
        AdvancedAudioDistribution = &H110D
        AV_RemoteControl = &H110E
        VideoConferencing = &H110F
        Intercom = &H1110
        Fax = &H1111
        HeadsetAudioGateway = &H1112
        WAP = &H1113
        WAP_CLIENT = &H1114
        PANU = &H1115
        NAP = &H1116
        GN = &H1117
        DirectPrinting = &H1118
        ReferencePrinting = &H1119
        Imaging = &H111A
        ImagingResponder = &H111B
        ImagingAutomaticArchive = &H111C
        ImagingReferenceObjects = &H111D
        Handsfree = &H111E
        HandsfreeAudioGateway = &H111F
        DirectPrintingReferenceObjecService = &H1120
        ReflectedUI = &H1121
        BasicPrinting = &H1122
        PrintingStatus = &H1123
        HumanInterfaceDevice = &H1124
        HardcopyCableReplacement = &H1125
        HCR_Print = &H1126
        HCR_Scan = &H1127
        Common_ISDN_Access = &H1128
        VideoConferenceingGW = &H1129
        UDI_MT = &H112A
        UDI_TA = &H112B
        AudioVideo = &H112C
        SIM_Access = &H112D
        PnPInformation = &H1200
        GenericNetworking = &H1201
        GenericFileTransfer = &H1202
        GenericAudio = &H1203
        GenericTelephony = &H1204
        UPNP_Service = &H1206
        ESDP_UPNP_IP_PAN = &H1300
        ESDP_UPNP_IP_LAP = &H1301
        ESDP_UPNP_L2CAP = &H1302
    End Enum

    ''' <summary>
    ''' Members after the first are numbered in sequence from 0, so HANDSFREE is 9.
    ''' </summary>
    Public Enum BTENUM_DEVICE_CLASS
        BTENUM_DEVICE_MODEM = 0
        BTENUM_DEVICE_PRINTER
        BTENUM_DEVICE_LAP
        BTENUM_DEVICE_OBEX_FTP
        BTENUM_DEVICE_OBEX_OPP
        BTENUM_DEVICE_HEADSET
        BTENUM_DEVICE_ASYNC
        BTENUM_DEVICE_HID
        BTENUM_DEVICE_PAN
        BTENUM_DEVICE_HANDSFREE
    End Enum

    ''' <summary>
    ''' -1 is also the value visibleTime uses to mean that no discoverable countdown is started.
    ''' </summary>
    Private Const DISCOVERY_INFINITE_TIMEOUT As Int32 = -1

    ''' <summary>
    ''' OnStateChanged and the successful OnPairingComplete are raised directly on whichever thread
    ''' calls On or Off or delivers the stack event. The other events reach handlers through
    ''' uit_translator on the UI thread.
    ''' </summary>
    Public Shared Event OnStateChanged()
    Public Shared Event OnDiscoverDevicesComplete(ByVal DevicesInRangeCnt As Int32, ByVal TrustedDevicesInRangeCnt As Int32)
    Public Shared Event OnPairingRequest(ByVal Device As BluetoothDevice)
    Public Shared Event OnPairingComplete(ByVal device As BluetoothDevice, ByVal Result As Boolean)
    Public Shared Event OnDeviceListChanged()

    ''' <summary>
    ''' Typed signatures let Control.Invoke pass an Object array of arguments on to the matching
    ''' Fire method.
    ''' </summary>
    Private Delegate Sub FireOnDeviceListChangedType(ByVal save As Boolean)
    Private Delegate Sub FireOnDiscoverDevicesCompleteType(ByVal DevicesInRangeCnt As Int32, ByVal TrustedDevicesInRangeCnt As Int32)
    Private Delegate Sub FireOnPairingCompleteType(ByVal Device As BluetoothDevice, ByVal Result As Boolean)
    Private Delegate Sub FireOnPairingRequestType(ByVal Device As BluetoothDevice)

    Private Shared DeviceName As String
    ''' <summary>
    ''' Seconds the device stays discoverable after Visible is set True; -1 means it stays visible
    ''' with no countdown. Persisted as DiscoverableTimeout.
    ''' </summary>
    Private Shared visibleTime As Int32 = -1
    ''' <summary>
    ''' Seconds remaining in the current discoverable period, decremented by visibleTimer_Tick.
    ''' </summary>
    Private Shared crtVisibleTime As Int32 = 0
    ''' <summary>
    ''' A Windows Forms timer, so its Tick runs on the message loop of the thread that owns it, once
    ''' per second after the static constructor sets the interval.
    ''' </summary>
    Private Shared WithEvents visibleTimer As New System.Windows.Forms.Timer()
    ''' <summary>
    ''' Keyed by the 64-bit address from BluetoothAddress.ToLong. This object is also the lock for
    ''' every Monitor section in the class, including the BT.XML reads and writes.
    ''' </summary>
    Private Shared bt_devices As New BluetoothDevices()
    ''' <summary>
    ''' A hidden control used only for Invoke. Its handle is created in the static constructor, so
    ''' calls marshal onto the thread that first touched this class.
    ''' </summary>
    Private Shared uit_translator As New System.Windows.Forms.Control()
    Private Shared _local_bta As BluetoothAddress
    Private Shared _state As BT_STATE = BT_STATE.UNKNOWN
    ''' <summary>
    ''' Set by DiscoverDevices and cleared at the end of DiscoverDevicesProc, which allows only one
    ''' inquiry at a time. It is read and written without a lock.
    ''' </summary>
    Private Shared discover_in_progress As Boolean = False
    Private Shared dlgOnDiscoverDevicesComplete As FireOnDiscoverDevicesCompleteType = AddressOf FireOnDiscoverDevicesComplete
    Private Shared dlgOnPairingComplete As FireOnPairingCompleteType = AddressOf FireOnPairingComplete
    Private Shared dlgOnPairingRequest As FireOnPairingRequestType = AddressOf FireOnPairingRequest
    Private Shared dlgOnDeviceListChanged As FireOnDeviceListChangedType = AddressOf FireOnDeviceListChanged

    ''' <summary>
    ''' The order matters. The window handle must exist before any Invoke. GetLocalAddress can
    ''' already report STACK_UP if the stack is running. The device list and name are loaded before
    ''' the event handler is attached, so no stack event sees an empty list.
    ''' </summary>
    Shared Sub New()

        ' Reading Handle forces creation of the control's window on this thread. Control.Invoke
        ' throws while no handle exists.
        Dim handle As IntPtr = uit_translator.Handle
        visibleTimer.Enabled = False
        visibleTimer.Interval = 1000
        GetLocalAddress()
        LoadDevices()
        ReadLocalNameFromXML()
        AddHandler ProntoInputEx.OnBTEvent, AddressOf OnBTEvent
    End Sub

    ''' <summary>
    ''' Runs on a pool thread, with state holding the boxed BT_AUTH_REQUEST_EVENT. Any stored key
    ''' and PIN are revoked first, so the remote device must authenticate afresh. An unknown address
    ''' is added, and the device is then marked in range and untrusted. Handlers of OnPairingRequest
    ''' are expected to answer with AcceptPairing or RefusePairing.
    ''' </summary>
    Private Shared Sub AuthenticateIncomingDevice(ByVal state As Object)

        Dim authEvent As NativeStructures.BT_AUTH_REQUEST_EVENT
        Dim device As BluetoothDevice
        Dim isNew As Boolean

        authEvent = CType(state, NativeStructures.BT_AUTH_REQUEST_EVENT)
        NativeMethods.BthRevokeLinkKey(authEvent.bta)
        NativeMethods.BthRevokePIN(authEvent.bta)
        isNew = False
        ' The lock is released before the Invoke calls. Invoke waits for the UI thread, and a UI
        ' handler that reads Devices needs this same lock.
        System.Threading.Monitor.Enter(bt_devices)
        If bt_devices.ContainsKey(authEvent.bta) Then
            device = bt_devices(authEvent.bta)
        Else
            isNew = True
            device = New BluetoothDevice(authEvent.bta)
            bt_devices.Add(authEvent.bta, device)
        End If
        device.in_range = True
        device._trusted = False
        System.Threading.Monitor.Exit(bt_devices)
        If isNew Then
            ' Passes False, so nothing is written: an untrusted device is not persisted anyway.
            uit_translator.Invoke(dlgOnDeviceListChanged, New Object() {False})
        End If
        uit_translator.Invoke(dlgOnPairingRequest, New Object() {device})
    End Sub

    ''' <summary>
    ''' Called on BTE_KEY_NOTIFY with the key just read from the stack. An address not in the list
    ''' is not added; its PIN and key are revoked instead. The list is saved only when trust flips
    ''' from false to true, and an already trusted device keeps its old LinkKey.
    ''' </summary>
    Private Shared Sub MakeTrusted(ByVal btal As Int64, ByVal linkKey As Byte())

        Dim changed As Boolean = False

        System.Threading.Monitor.Enter(bt_devices)
        If bt_devices.ContainsKey(btal) Then
            If Not bt_devices(btal)._trusted Then
                bt_devices(btal)._trusted = True
                bt_devices(btal).LinkKey = linkKey
                changed = True
            End If
        Else
            RevokeDevice(btal)
        End If
        System.Threading.Monitor.Exit(bt_devices)
        If changed Then
            ' Called after the lock is released. SaveDevices takes the lock again to write the
            ' file.
            FireOnDeviceListChanged(True)
        End If
    End Sub

    ''' <summary>
    ''' Used for authentication failures and revoked keys. The device stays in the dictionary, but
    ''' SaveDevices no longer writes it, and the next discovery removes it.
    ''' </summary>
    Private Shared Sub MakeUntrusted(ByVal btal As Int64)

        Dim changed As Boolean = False

        System.Threading.Monitor.Enter(bt_devices)
        If bt_devices.ContainsKey(btal) Then
            If bt_devices(btal)._trusted Then
                bt_devices(btal)._trusted = False
                changed = True
            End If
        Else
            RevokeDevice(btal)
        End If
        System.Threading.Monitor.Exit(bt_devices)
        If changed Then
            FireOnDeviceListChanged(True)
        End If
    End Sub

    ''' <summary>
    ''' Drops both the PIN and the link key the stack holds for this address.
    ''' </summary>
    Private Shared Sub RevokeDevice(ByVal btal As Int64)

        NativeMethods.BthRevokePIN(btal)
        NativeMethods.BthRevokeLinkKey(btal)
    End Sub

    ''' <summary>
    ''' Queries the remote name synchronously into a 256-character buffer. On success the code
    ''' treats nameLen as counting a terminating null and trims it, so a reported length of 4 leaves
    ''' 3 characters. Otherwise the builder's contents are returned as they are.
    ''' </summary>
    Private Shared Function GetRemoteDeviceName(ByVal btal As Int64) As String

        Dim nameLen, res As Int32
        Dim sb As New System.Text.StringBuilder(256)

        nameLen = 0
        res = NativeMethods.BthRemoteNameQuery(btal, sb.Capacity, nameLen, sb)
        If res = 0 AndAlso nameLen > 1 Then
            sb.Length = nameLen - 1
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Dispatches stack notifications. Only the authentication request is moved off the calling
    ''' thread, because its handling waits on the UI thread through Invoke.
    ''' </summary>
    Private Shared Sub OnBTEvent(ByVal eventId As NativeConstants.BT_EVENT_ID, ByVal btEvent As NativeStructures.BT_EVENT_UNION)

        Dim btal As Int64
        Dim changed As Boolean
        Dim device As BluetoothDevice
        Dim linkKey As Byte()

        Select Case eventId
            Case NativeConstants.BT_EVENT_ID.BTE_AUTHENTICATION_REQUEST
                btal = btEvent.authRequestEvent.bta
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf AuthenticateIncomingDevice, btEvent.authRequestEvent)
            Case NativeConstants.BT_EVENT_ID.BTE_STACK_UP
                ' GetLocalAddress sets STACK_UP only when the address read succeeds. The
                ' assignment below makes the state go up even if that read fails.
                GetLocalAddress()
                _state = BT_STATE.STACK_UP
                RaiseEvent OnStateChanged()
            Case NativeConstants.BT_EVENT_ID.BTE_STACK_DOWN
                _state = BT_STATE.STACK_DOWN
                RaiseEvent OnStateChanged()
            ' Only devices already in the list are marked in range; an unknown connecting address
            ' has its credentials revoked. The list is not saved because in_range is not
            ' persisted.
            Case NativeConstants.BT_EVENT_ID.BTE_CONNECTION
                btal = btEvent.connectEvent.bta
                System.Threading.Monitor.Enter(bt_devices)
                changed = False
                If Not bt_devices.ContainsKey(btal) Then
                    RevokeDevice(btal)
                Else
                    device = Nothing
                    If bt_devices.TryGetValue(btal, device) AndAlso device IsNot Nothing Then
                        device.in_range = True
                        changed = True
                    End If
                End If
                System.Threading.Monitor.Exit(bt_devices)
                If changed Then
                    FireOnDeviceListChanged(False)
                End If
            ' This branch is empty. VB Case blocks do not fall through, so a disconnection is
            ' ignored and not treated as an authentication failure.
            Case NativeConstants.BT_EVENT_ID.BTE_DISCONNECTION
            Case NativeConstants.BT_EVENT_ID.BTE_CONNECTION_AUTH_FAILURE
                btal = btEvent.connectEvent.bta
                MakeUntrusted(btal)
            Case NativeConstants.BT_EVENT_ID.BTE_KEY_NOTIFY
                btal = btEvent.linkKeyEvent.bta
                ' Link keys are 16 bytes, the same size as BluetoothDevice._linkKey.
                linkKey = New Byte(15) {}
                If NativeMethods.BthGetLinkKey(btal, linkKey) = 0 Then
                    MakeTrusted(btal, linkKey)
                    device = Nothing
                    System.Threading.Monitor.Enter(bt_devices)
                    ' The lookup follows MakeTrusted. For an address that was not in the list,
                    ' MakeTrusted revoked the key instead of adding it, so no pairing event is
                    ' raised.
                    bt_devices.TryGetValue(btal, device)
                    System.Threading.Monitor.Exit(bt_devices)
                    If device IsNot Nothing Then
                        RaiseEvent OnPairingComplete(device, True)
                    End If
                End If
            Case NativeConstants.BT_EVENT_ID.BTE_KEY_REVOKED
                btal = btEvent.linkKeyEvent.bta
                MakeUntrusted(btal)
            ' These events are recognised and deliberately ignored, like the empty branch that
            ' follows.
            Case NativeConstants.BT_EVENT_ID.BTE_COD, _
                 NativeConstants.BT_EVENT_ID.BTE_LOCAL_NAME, _
                 NativeConstants.BT_EVENT_ID.BTE_MODE_CHANGE, _
                 NativeConstants.BT_EVENT_ID.BTE_PAGE_TIMEOUT, _
                 NativeConstants.BT_EVENT_ID.BTE_ROLE_SWITCH, _
                 NativeConstants.BT_EVENT_ID.BTE_AVDTP_STATE, _
                 NativeConstants.BT_EVENT_ID.BTE_PAN_CONNECTIONS, _
                 NativeConstants.BT_EVENT_ID.BTE_SERVICE_CONNECTION_EVENT, _
                 NativeConstants.BT_EVENT_ID.BTE_SERVICE_CONNECTION_REQUEST, _
                 NativeConstants.BT_EVENT_ID.BTE_SERVICE_DISCONNECTION_EVENT
            Case NativeConstants.BT_EVENT_ID.BTE_SERVICE_DISCONNECTION_REQUEST
        End Select
    End Sub

    ''' <summary>
    ''' A successful read of the local address is taken as proof that the stack is up. On failure
    ''' both the address and the state are left as they were.
    ''' </summary>
    Private Shared Sub GetLocalAddress()

        Dim btal As Int64
        Dim res As Int32 = NativeMethods.BthReadLocalAddr(btal)

        If res = 0 Then
            _local_bta = New BluetoothAddress(btal)
            _state = BT_STATE.STACK_UP
        End If
    End Sub

    ''' <summary>
    ''' Does nothing to the radio if it is already up or turning on, but raises OnDeviceListChanged
    ''' in every case. STACK_UP is reached later through BTE_STACK_UP. Before powering, the name
    ''' saved in BT.XML is copied into the registry; if BT.XML holds no name, the registry value is
    ''' copied into BT.XML instead.
    ''' </summary>
    Public Shared Sub [On]()

        If _state <> BT_STATE.STACK_UP AndAlso _state <> BT_STATE.TURNING_ON Then
            SetLocalNameFromXMLToRegistry()
            ' SetLocalNameFromXMLToRegistry clears DeviceName before reading, so an empty value
            ' here means BT.XML supplied no name.
            If DeviceName = "" Then
                SetLocalNameFromRegistryToXML()
            End If
            _state = BT_STATE.TURNING_ON
            DriverAPI.BluetoothPower = True
            RaiseEvent OnStateChanged()
        End If
        RaiseEvent OnDeviceListChanged()
    End Sub

    ''' <summary>
    ''' Sets only TURNING_OFF; STACK_DOWN comes from the stack event. OnStateChanged is raised even
    ''' when the radio was already off.
    ''' </summary>
    Public Shared Sub Off()

        If _state <> BT_STATE.STACK_DOWN AndAlso _state <> BT_STATE.TURNING_OFF Then
            _state = BT_STATE.TURNING_OFF
            DriverAPI.BluetoothPower = False
        End If
        RaiseEvent OnStateChanged()
    End Sub

    ''' <summary>
    ''' Maps the driver's power flag straight to STACK_UP or STACK_DOWN, discarding any transitional
    ''' state. No event is raised.
    ''' </summary>
    Public Shared Sub ResyncronizeBTState()

        If DriverAPI.BluetoothPower Then
            _state = BT_STATE.STACK_UP
        Else
            _state = BT_STATE.STACK_DOWN
        End If
    End Sub

    Private Shared Sub FireOnDiscoverDevicesComplete(ByVal DevicesInRangeCnt As Int32, ByVal TrustedDevicesInRangeCnt As Int32)

        RaiseEvent OnDiscoverDevicesComplete(DevicesInRangeCnt, TrustedDevicesInRangeCnt)
    End Sub

    Private Shared Sub FireOnPairingComplete(ByVal Device As BluetoothDevice, ByVal Result As Boolean)

        RaiseEvent OnPairingComplete(Device, Result)
    End Sub

    Private Shared Sub FireOnPairingRequest(ByVal Device As BluetoothDevice)

        RaiseEvent OnPairingRequest(Device)
    End Sub

    ''' <summary>
    ''' Callers that change only in_range pass False, because nothing persisted has changed.
    ''' </summary>
    Private Shared Sub FireOnDeviceListChanged(Optional ByVal save As Boolean = True)

        If save Then
            SaveDevices()
        End If
        RaiseEvent OnDeviceListChanged()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole file from memory: local name, discoverable timeout, and trusted devices
    ''' only. Untrusted entries therefore do not survive a restart. The lock is held throughout, so
    ''' the list cannot change while it is being written.
    ''' </summary>
    Private Shared Sub SaveDevices()

        System.Threading.Monitor.Enter(bt_devices)

        Dim xnTimeout, xnRoot, xnName, xnTrusted As System.Xml.XmlNode
        Dim sw As System.IO.StreamWriter
        Dim xd As New System.Xml.XmlDocument()

        xnRoot = xd.CreateElement("BT_CONFIG")
        xd.AppendChild(xnRoot)
        xnName = xd.CreateElement("LocalDeviceName")
        xnName.InnerText = DeviceName
        xnRoot.AppendChild(xnName)
        xnTimeout = xd.CreateElement("DiscoverableTimeout")
        xnTimeout.InnerText = CStr(visibleTime)
        xnRoot.AppendChild(xnTimeout)
        xnTrusted = xd.CreateElement("TRUSTED_DEVICES")
        xnRoot.AppendChild(xnTrusted)

        Dim device As BluetoothDevice

        For Each device In bt_devices.Values
            If device.Trusted Then
                device.Save(xd, xnTrusted)
            End If
        Next

        ' The StreamWriter replaces any existing BT.XML rather than appending to it.
        sw = New System.IO.StreamWriter(Utilities.UserDirectory & "\BT.XML")
        xd.Save(sw)
        sw.Close()
        System.Threading.Monitor.Exit(bt_devices)
    End Sub

    ''' <summary>
    ''' Accepts a root named TRUSTED_DEVICES, read as the device list itself, or a BT_CONFIG root
    ''' with child sections. Any exception, such as a missing file, malformed XML or a duplicate
    ''' address on Add, ends loading silently. Devices added before the error stay in the list.
    ''' </summary>
    Private Shared Sub LoadDevices()

        System.Threading.Monitor.Enter(bt_devices)

        Dim xd As New System.Xml.XmlDocument()
        Dim xnList As System.Xml.XmlNode
        Dim sr As System.IO.StreamReader = Nothing
        Dim xn As System.Xml.XmlNode
        Dim xnDevice As System.Xml.XmlNode
        Dim device As BluetoothDevice

        Try
            sr = New System.IO.StreamReader(Utilities.UserDirectory & "\BT.XML")
            xd.Load(sr)
            xnList = Nothing
            If xd.DocumentElement.Name = "TRUSTED_DEVICES" Then
                xnList = xd.DocumentElement
            ElseIf xd.DocumentElement.Name = "BT_CONFIG" Then
                For Each xn In xd.DocumentElement
                    If xn.Name = "DiscoverableTimeout" Then
                        Try
                            ' A non-numeric value leaves visibleTime at its previous value, -1
                            ' unless already changed.
                            visibleTime = Convert.ToInt32(xn.InnerText)
                        Catch ex As Exception
                            'keep the default timeout
                        End Try
                    ElseIf xn.Name = "TRUSTED_DEVICES" Then
                        xnList = xn
                    End If
                Next
            End If
            If xnList IsNot Nothing Then
                For Each xnDevice In xnList
                    If xnDevice.Name = "BTD" Then
                        ' The XML constructor also pushes each stored PIN and link key back into
                        ' the stack.
                        device = New BluetoothDevice(xnDevice)
                        bt_devices.Add(device.Address.ToLong(), device)
                    End If
                Next
            End If
        Catch ex As Exception
            'no configuration file yet
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
        End Try
        System.Threading.Monitor.Exit(bt_devices)
    End Sub

    ''' <summary>
    ''' Runs on a pool thread. It reads the inquiry results into BluetoothDevice objects, then
    ''' merges them into the shared list under the lock. Example: with trusted A and B and untrusted
    ''' C known, an inquiry finding A, C and D removes C, marks A in range with trustedCnt 1, adds C
    ''' and D as new, leaves B out of range, and reports devicesCnt 3.
    ''' </summary>
    Private Shared Sub DiscoverDevicesProc(ByVal state As Object)

        Dim lRes As Int32 = 1062
        Dim devicesCnt As Int32 = 0
        Dim trustedCnt As Int32 = 0
        Dim buffer As IntPtr = IntPtr.Zero
        Dim resultSize As Int32
        Dim found As BluetoothDevice()
        Dim ptr As Int64
        Dim untrusted As Int64()
        Dim inquiryResult As NativeStructures.BTHINQUIRYRESULT
        Dim device As BluetoothDevice
        Dim known As BluetoothDevice

        Try
            resultSize = System.Runtime.InteropServices.Marshal.SizeOf(GetType(NativeStructures.BTHINQUIRYRESULT))
            ' The buffer holds 64 BTHINQUIRYRESULT records. BthPerformInquiry reports how many it
            ' filled in devicesCnt, and only that many are read back.
            buffer = System.Runtime.InteropServices.Marshal.AllocHGlobal(resultSize * 64)
            lRes = NativeMethods.BthPerformInquiry(10390323, 10, 0, 64, devicesCnt, buffer)
            If lRes = 0 Then
                ' Pointer arithmetic is done in Int64, so 64-bit addresses fit.
                ptr = buffer.ToInt64()
                found = New BluetoothDevice(devicesCnt - 1) {}
                For i As Int32 = 0 To devicesCnt - 1
                    ' Record i is read at offset i * resultSize from the start of the buffer.
                    inquiryResult = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(New IntPtr(ptr), GetType(NativeStructures.BTHINQUIRYRESULT)), NativeStructures.BTHINQUIRYRESULT)
                    ' This constructor queries each remote name synchronously, so each found
                    ' device adds a name request to this thread's work.
                    found(i) = New BluetoothDevice(inquiryResult)
                    ptr = ptr + resultSize
                Next
                System.Threading.Monitor.Enter(bt_devices)
                For Each device In bt_devices.Values
                    device.in_range = False
                Next
                ' The keys are copied to an array first, because removing entries while
                ' enumerating the dictionary would throw.
                untrusted = bt_devices.Where(Function(pair) Not pair.Value.Trusted).Select(Function(pair) pair.Key).ToArray()
                For Each btal As Int64 In untrusted
                    bt_devices.Remove(btal)
                Next
                For Each device In found
                    If bt_devices.ContainsKey(device.Address.ToLong()) Then
                        known = bt_devices(device.Address.ToLong())
                        known.in_range = True
                        ' An empty result from the name query does not overwrite a name already
                        ' stored.
                        If Not String.IsNullOrEmpty(device._name) Then
                            known._name = device._name
                        End If
                        ' Untrusted entries were removed above, so every match here is a trusted
                        ' device.
                        trustedCnt = trustedCnt + 1
                    Else
                        bt_devices.Add(device.Address.ToLong(), device)
                    End If
                Next
                System.Threading.Monitor.Exit(bt_devices)
            End If
        Catch ex As Exception
            Throw
        Finally
            If buffer <> IntPtr.Zero Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(buffer)
            End If
        End Try

        ' Also reached when the inquiry fails. Then trustedCnt is 0 and devicesCnt is whatever the
        ' native call left.
        uit_translator.Invoke(dlgOnDiscoverDevicesComplete, New Object() {devicesCnt, trustedCnt})
        uit_translator.Invoke(dlgOnDeviceListChanged, New Object() {False})
        ' Cleared only after both Invoke calls return, so a DiscoverDevices call made from these
        ' event handlers is ignored.
        discover_in_progress = False
    End Sub

    ''' <summary>
    ''' Ignored unless the stack is up or an inquiry is already running. Results arrive only through
    ''' OnDiscoverDevicesComplete and OnDeviceListChanged.
    ''' </summary>
    Public Shared Sub DiscoverDevices()

        If _state = BT_STATE.STACK_UP Then
            If discover_in_progress Then
                Exit Sub
            End If
            discover_in_progress = True
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf DiscoverDevicesProc, Nothing)
        End If
    End Sub

    Public Shared Sub CancelDiscoverDevices()

        If _state = BT_STATE.STACK_UP Then
            NativeMethods.BthCancelInquiry()
        End If
    End Sub

    ''' <summary>
    ''' Ignored unless the stack is up. Success is reported by OnPairingComplete from
    ''' BTE_KEY_NOTIFY; failure is reported from AsyncPairDevice.
    ''' </summary>
    Public Shared Sub PairDevice(ByVal Device As BluetoothDevice, ByVal PIN As String)

        If _state = BT_STATE.STACK_UP Then
            Device.Pair(PIN)
        End If
    End Sub

    ''' <summary>
    ''' The Trusted flag is not changed here. MakeUntrusted clears it when a BTE_KEY_REVOKED event
    ''' arrives.
    ''' </summary>
    Public Shared Sub UnpairDevice(ByVal Device As BluetoothDevice)

        If _state = BT_STATE.STACK_UP Then
            Device.Unpair()
        End If
    End Sub

    Public Shared ReadOnly Property State() As BT_STATE
        Get
            Return _state
        End Get
    End Property

    ''' <summary>
    ''' Returns a snapshot copied under the lock. Adding or removing entries in it does not touch
    ''' the internal list, but the BluetoothDevice objects are shared.
    ''' </summary>
    Public Shared ReadOnly Property Devices() As System.Collections.Generic.IDictionary(Of Int64, BluetoothDevice)
        Get
            Dim res As New BluetoothDevices()

            System.Threading.Monitor.Enter(bt_devices)

            Dim kvp As System.Collections.Generic.KeyValuePair(Of Int64, BluetoothDevice)

            For Each kvp In bt_devices
                res.Add(kvp.Key, kvp.Value)
            Next
            System.Threading.Monitor.Exit(bt_devices)
            Return res
        End Get
    End Property

    ''' <summary>
    ''' With a timeout of -1, this stays at -1 after Visible is set, because no countdown runs.
    ''' </summary>
    Public Shared ReadOnly Property VisibleTimeLeft() As Int32
        Get
            Return crtVisibleTime
        End Get
    End Property

    ''' <summary>
    ''' The setter saves at once. The new value applies from the next time Visible is set True and
    ''' does not change a countdown already running.
    ''' </summary>
    Public Shared Property VisibleTimeout() As Int32
        Get
            Return visibleTime
        End Get
        Set(ByVal value As Int32)
            visibleTime = value
            SaveDevices()
        End Set
    End Property

    ''' <summary>
    ''' Uses the HCI scan enable mask, where 1 is inquiry scan, 2 is page scan and 3 is both. The
    ''' getter reports visible when inquiry scan is on. The setter writes 3 to show the device, or 2
    ''' to hide it while keeping it connectable.
    ''' </summary>
    Public Shared Property Visible() As Boolean
        Get
            If State <> BT_STATE.STACK_UP Then
                Throw New Exception("Bluetooth not started")
            End If

            Dim res As Boolean = False
            Dim mask As Byte = 0

            NativeMethods.BthReadScanEnableMask(mask)
            res = (mask = 3 OrElse mask = 1)
            Return res
        End Get
        Set(ByVal value As Boolean)
            If State <> BT_STATE.STACK_UP Then
                Throw New Exception("Bluetooth not started")
            End If

            Dim mask As Byte = 3

            If value Then
                mask = 3
                ' Each time Visible is set True, the countdown restarts from the full timeout.
                crtVisibleTime = visibleTime
                If visibleTime <> -1 Then
                    visibleTimer.Enabled = True
                End If
            Else
                mask = 2
                If visibleTimer.Enabled Then
                    visibleTimer.Enabled = False
                End If
            End If
            NativeMethods.BthWriteScanEnableMask(mask)
        End Set
    End Property

    ''' <summary>
    ''' Ticks once a second while enabled. With visibleTime 120, the mask drops to page scan only
    ''' after about 120 ticks, about two minutes. No event is raised.
    ''' </summary>
    Private Shared Sub visibleTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles visibleTimer.Tick

        crtVisibleTime = crtVisibleTime - 1
        If crtVisibleTime <= 0 Then
            visibleTimer.Enabled = False
            NativeMethods.BthWriteScanEnableMask(2)
        End If
    End Sub

    Public Shared ReadOnly Property LocalAddress() As BluetoothAddress
        Get
            Return _local_bta
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the cached DeviceName rather than querying the stack. The setter updates
    ''' the driver, the cache and BT.XML, in that order.
    ''' </summary>
    Public Shared Property LocalName() As String
        Get
            If State <> BT_STATE.STACK_UP Then
                Throw New Exception("BT stack is down")
            End If
            Return DeviceName
        End Get
        Set(ByVal value As String)
            If State <> BT_STATE.STACK_UP Then
                Throw New Exception("BT stack is down")
            End If
            DriverAPI.BTName = value
            DeviceName = value
            SaveLocalNameToXML()
        End Set
    End Property

    ''' <summary>
    ''' Neither accessor checks the stack state, and native results are ignored. res starts at 0 and
    ''' is returned as the native call leaves it.
    ''' </summary>
    Public Shared Property LocalCoD() As Int32
        Get
            Dim res As Int32 = 0

            NativeMethods.BthReadCOD(res)
            Return res
        End Get
        Set(ByVal value As Int32)
            NativeMethods.BthWriteCOD(value)
        End Set
    End Property

    ''' <summary>
    ''' Only the BT_CONFIG layout carries a name, and the last LocalDeviceName element wins. The
    ''' device lock is taken so that this read of BT.XML does not overlap a SaveDevices write.
    ''' </summary>
    Private Shared Sub ReadLocalNameFromXML()

        DeviceName = ""
        System.Threading.Monitor.Enter(bt_devices)

        Dim xd As New System.Xml.XmlDocument()
        Dim sr As System.IO.StreamReader = Nothing
        Dim xn As System.Xml.XmlNode

        Try
            sr = New System.IO.StreamReader(Utilities.UserDirectory & "\BT.XML")
            xd.Load(sr)
            If xd.DocumentElement.Name = "BT_CONFIG" Then
                For Each xn In xd.DocumentElement
                    If xn.Name = "LocalDeviceName" Then
                        DeviceName = xn.InnerText
                    End If
                Next
            End If
        Catch ex As Exception
            'no configuration file yet
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
        End Try
        System.Threading.Monitor.Exit(bt_devices)
    End Sub

    ''' <summary>
    ''' The name lives in the same file as the devices, so saving it rewrites the whole file.
    ''' </summary>
    Private Shared Sub SaveLocalNameToXML()

        SaveDevices()
    End Sub

    ''' <summary>
    ''' The registry key is opened writable, and nothing is written when BT.XML has no name.
    ''' </summary>
    Private Shared Sub SetLocalNameFromXMLToRegistry()

        DeviceName = ""
        ReadLocalNameFromXML()
        If DeviceName <> "" Then
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\EVVELIO\Pronto", True)
            key.SetValue("BluetoothName", DeviceName, Microsoft.Win32.RegistryValueKind.String)
            key.Close()
        End If
    End Sub

    ''' <summary>
    ''' A missing registry value yields "" through the default argument, and then BT.XML is left
    ''' untouched.
    ''' </summary>
    Private Shared Sub SetLocalNameFromRegistryToXML()

        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\EVVELIO\Pronto", False)

        DeviceName = CStr(key.GetValue("BluetoothName", ""))
        key.Close()
        If DeviceName <> "" Then
            SaveLocalNameToXML()
        End If
    End Sub

    ''' <summary>
    ''' Holds the address as a 64-bit value. ToString gives 12 uppercase hex digits, zero-padded, so
    ''' &amp;H1A2B becomes "000000001A2B". Save writes the same format, and the XML constructor
    ''' parses it back with base 16.
    ''' </summary>
    Public Class BluetoothAddress

        Private bal As Int64

#If Not XDK Then

        Sub New(ByVal Address As Int64)

            bal = Address
        End Sub

        ''' <summary>
        ''' Each call returns a new instance, so compare it with = rather than Is.
        ''' </summary>
        Public Shared ReadOnly Property Empty() As BluetoothAddress
            Get
                Return New BluetoothAddress(0)
            End Get
        End Property

#End If

        Public Overrides Function ToString() As String
            Return bal.ToString("X12")
        End Function

        Public Function ToLong() As Int64
            Return bal
        End Function

#If Not XDK Then

        ''' <summary>
        ''' Compares by value, and two Nothing references are equal. Equals and GetHashCode are not
        ''' overridden, so only these operators compare by value.
        ''' </summary>
        Public Shared Operator =(ByVal ba1 As BluetoothAddress, ByVal ba2 As BluetoothAddress) As Boolean

            If ba1 Is Nothing AndAlso ba2 Is Nothing Then
                Return True
            Else
                If ba1 Is Nothing OrElse ba2 Is Nothing Then
                    Return False
                Else
                    Return ba1.bal = ba2.bal
                End If
            End If
        End Operator

        Public Shared Operator <>(ByVal ba1 As BluetoothAddress, ByVal ba2 As BluetoothAddress) As Boolean

            If ba1 Is Nothing AndAlso ba2 Is Nothing Then
                Return False
            Else
                If ba1 Is Nothing OrElse ba2 Is Nothing Then
                    Return True
                Else
                    Return ba1.bal <> ba2.bal
                End If
            End If
        End Operator

#End If

    End Class

#If Not XDK Then

    Public Class BluetoothService

    End Class

    Public Class BluetoothServices

    End Class

#End If

    ''' <summary>
    ''' Holds the state of one remote device. The Friend fields are written directly by the outer
    ''' class, mostly while it holds the device lock.
    ''' </summary>
    Public Class BluetoothDevice

        Private ba As BluetoothAddress
        Private cod As Int32
        Friend in_range As Boolean
        Friend _trusted As Boolean
        Friend _name As String
        Friend _pin As Byte()
        ''' <summary>
        ''' Fixed at 16 bytes. The LinkKey setter copies into this array; loading from XML replaces
        ''' it.
        ''' </summary>
        Private _linkKey(15) As Byte

#If Not XDK Then

        Friend Sub New()
            'Do nothing
        End Sub

        ''' <summary>
        ''' Each attribute is read in its own Try block. A missing attribute makes GetNamedItem
        ''' return Nothing, .Value then throws, and the field keeps its default. Save always writes
        ''' a pin attribute, even an empty one, so a device read back is marked trusted whenever its
        ''' address parsed and BthSetPIN does not throw.
        ''' </summary>
        Friend Sub New(ByVal xn As XML.XmlNode)

            Dim xa As XML.XmlNode

            xa = xn.Attributes.GetNamedItem("addr")
            Try
                ba = New BluetoothAddress(Convert.ToInt64(xa.Value, 16))
            Catch ex As Exception
                'Some thing wrong with the address
            End Try
            xa = xn.Attributes.GetNamedItem("name")
            Try
                _name = xa.Value
            Catch ex As Exception
                'Some thing wrong with the name
            End Try
            xa = xn.Attributes.GetNamedItem("pin")
            Try
                _pin = System.Text.Encoding.ASCII.GetBytes(xa.Value)
                NativeMethods.BthSetPIN(ba.ToLong(), _pin.Length, _pin)
                _trusted = True
            Catch ex As Exception
                'no pin don't do anytihg
            End Try
            Try
                xa = xn.Attributes.GetNamedItem("linkkey")
                _linkKey = Convert.FromBase64String(xa.Value)
                NativeMethods.BthSetLinkKey(ba.ToLong(), _linkKey)
            Catch ex As Exception
                'no linkKey
            End Try
            xa = xn.Attributes.GetNamedItem("cod")
            Try
                cod = Convert.ToInt32(xa.Value)
            Catch ex As Exception
                'no cod
            End Try
            in_range = False
        End Sub

        ''' <summary>
        ''' Built from an inquiry record. The device counts as in range, and its name is queried
        ''' from the remote device at once.
        ''' </summary>
        Friend Sub New(ByVal InquiryResult As NativeStructures.BTHINQUIRYRESULT)

            ba = New BluetoothAddress(InquiryResult.ba)
            cod = InquiryResult.cod
            _name = Bluetooth.GetRemoteDeviceName(ba.ToLong())
            in_range = True
        End Sub

        Friend Sub New(ByVal Device As BluetoothDevice)
        End Sub

        ''' <summary>
        ''' Used for incoming authentication requests. in_range and _trusted stay False until the
        ''' caller sets them.
        ''' </summary>
        Friend Sub New(ByVal bt_add As Int64)

            ba = New BluetoothAddress(bt_add)
            _name = Bluetooth.GetRemoteDeviceName(ba.ToLong())
        End Sub

#End If

        Public ReadOnly Property Address() As BluetoothAddress
            Get
                Return ba
            End Get
        End Property

        Public ReadOnly Property ClassOfDevice() As Int32
            Get
                Return cod
            End Get
        End Property

        Public ReadOnly Property InRange() As Boolean
            Get
                Return in_range
            End Get
        End Property

        Public ReadOnly Property Trusted() As Boolean
            Get
                Return _trusted
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' Decodes the stored PIN bytes as ASCII, giving "" when no PIN is held.
        ''' </summary>
        Public ReadOnly Property PIN() As String
            Get
                Dim res As String = ""

                If _pin IsNot Nothing AndAlso _pin.Length > 0 Then
                    res = System.Text.Encoding.ASCII.GetString(_pin, 0, _pin.Length)
                End If

                Return res
            End Get
        End Property
        ''' <summary>
        ''' The getter returns the internal array itself. The setter copies exactly 16 bytes, so
        ''' value must hold at least that many.
        ''' </summary>
        Public Property LinkKey() As Byte()
            Get
                Return _linkKey
            End Get
            Set(ByVal value As Byte())
                Array.Copy(value, 0, _linkKey, 0, _linkKey.Length)
            End Set
        End Property


#If Not XDK Then

        ''' <summary>
        ''' Opens an ACL connection, authenticates using the PIN registered by Pair, then closes the
        ''' connection. Only failure is reported here; success arrives as BTE_KEY_NOTIFY in
        ''' OnBTEvent.
        ''' </summary>
        Private Shared Sub AsyncPairDevice(ByVal state As Object)

            Dim Device As BluetoothDevice
            Dim btal As Int64
            Dim lRes As Int32
            Dim conn_handle As Int16

            Device = CType(state, BluetoothDevice)
            btal = Device.ba.ToLong
            lRes = NativeMethods.BthCreateACLConnection(btal, conn_handle)

            If lRes = 0 Then
                btal = Device.ba.ToLong
                lRes = NativeMethods.BthAuthenticate(btal)
                NativeMethods.BthCloseConnection(conn_handle)
            End If

            ' lRes holds the authentication result if the connection opened, otherwise the
            ' connection result.
            If Not lRes = 0 Then
                uit_translator.Invoke(dlgOnPairingComplete, New Object() {Device, False})
            End If
        End Sub

        ''' <summary>
        ''' The PIN is registered with the stack before the work is queued, so it is already in
        ''' place when authentication runs on the pool thread.
        ''' </summary>
        Public Sub Pair(ByVal Pin As String)

            Dim btal As Int64

            _pin = System.Text.Encoding.ASCII.GetBytes(Pin)
            btal = ba.ToLong()
            NativeMethods.BthSetPIN(btal, _pin.Length, _pin)
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf AsyncPairDevice, Me)
        End Sub

        ''' <summary>
        ''' Revokes the stack's PIN and link key, then calls BrailleDisplayMode.UnassignChannel for
        ''' the same address.
        ''' </summary>
        Public Sub Unpair()

            RevokeDevice(ba.ToLong())
            BrailleDisplayMode.UnassignChannel(ba.ToLong())
        End Sub

        ''' <summary>
        ''' state carries the PIN string. On success the device is marked trusted and keeps the PIN.
        ''' On failure its credentials are revoked and a failed OnPairingComplete is marshaled to
        ''' the UI thread.
        ''' </summary>
        Private Sub AsyncAcceptPairing(ByVal state As Object)

            Dim pin As Byte()
            Dim lRes As Int32
            Dim btal As Int64

            pin = System.Text.Encoding.ASCII.GetBytes(CStr(state))
            lRes = NativeMethods.BthAnswerPairRequest(ba.ToLong(), pin.Length, pin)

            If lRes = 0 Then
                _trusted = True
                _pin = pin
            Else
                btal = ba.ToLong()
                NativeMethods.BthRevokePIN(btal)
                btal = ba.ToLong()
                NativeMethods.BthRevokeLinkKey(btal)
                uit_translator.Invoke(dlgOnPairingComplete, New Object() {Me, False})
            End If
        End Sub

        ''' <summary>
        ''' Returns at once; the outcome arrives later through events.
        ''' </summary>
        Public Function AcceptPairing(ByVal PIN As String) As Boolean

            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf AsyncAcceptPairing, PIN)
        End Function

        ''' <summary>
        ''' Declines the pending PIN request and marks the device untrusted, without saving.
        ''' </summary>
        Public Sub RefusePairing()

            NativeMethods.BthRefusePINRequest(ba.ToLong())
            _trusted = False
        End Sub

        ''' <summary>
        ''' Trusted and in-range flags, address, then name, for example "[T|R] 000000001A2B Phone".
        ''' </summary>
        Public Overrides Function ToString() As String

            Return String.Format("[{0}|{1}] {2} {3}", _
                                IIf(_trusted, "T", " "), _
                                IIf(in_range, "R", " "), _
                                ba, _name)
        End Function

        ''' <summary>
        ''' Appends one BTD element with pin, name, addr, linkkey and cod attributes, the same names
        ''' the XML constructor reads back.
        ''' </summary>
        Public Sub Save(ByVal xd As XML.XmlDocument, ByVal rootNode As XML.XmlNode)

            Dim xn As XML.XmlNode
            Dim av As XML.XmlAttribute

            xn = xd.CreateElement("BTD")
            av = xd.CreateAttribute("pin")
            av.Value = Me.PIN
            xn.Attributes.Append(av)
            av = xd.CreateAttribute("name")
            av.Value = _name
            xn.Attributes.Append(av)
            av = xd.CreateAttribute("addr")
            av.Value = ba.ToLong.ToString("X12")
            xn.Attributes.Append(av)
            av = xd.CreateAttribute("linkkey")
            ' The linkkey attribute is the 16 key bytes in Base64. The loading constructor decodes
            ' it the same way, so both sides must change together.
            av.Value = Convert.ToBase64String(_linkKey, 0, _linkKey.Length)
            xn.Attributes.Append(av)
            av = xd.CreateAttribute("cod")
            av.Value = cod.ToString()
            xn.Attributes.Append(av)
            rootNode.AppendChild(xn)
        End Sub

#End If

    End Class


    ''' <summary>
    ''' Keyed by BluetoothAddress.ToLong, both for the shared list and for the copies returned by
    ''' Devices.
    ''' </summary>
    Public Class BluetoothDevices
        Inherits System.Collections.Generic.Dictionary(Of Int64, BluetoothDevice)

    End Class

End Class
#End If

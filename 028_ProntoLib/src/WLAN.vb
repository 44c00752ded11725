Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms

Partial Public Class WLAN

#Region "Nested Types"
    ''' <summary>
    ''' States as reported by the native GetState call and the state-change callback. The values
    ''' rise in step with the connection sequence, from powered off up to connected.
    ''' </summary>
    Public Enum WlanState As Integer
        PoweredOff                 '0
        PoweredOn      'Initialized '1
        Disconnecting              '2
        Disconnected               '3
        Connecting                 '4
        Authenticating             '5
        Authenticated              '6
        ObtainingIp                '7
        Connected                  '8
    End Enum

    ''' <summary>
    ''' Error codes that arrive with a state change from the native callback. NoError is 0.
    ''' </summary>
    Public Enum WlanError As Integer
        NoError
        InfrastructureModeFailed
        AuthModeFailed
        EncryptionFailed
        BadEncryptionKey
        CouldNotSetSSID
        AuthenticationFailed
        AssociationFailed
    End Enum

    ''' <summary>
    ''' When a scanned network record is converted to a Network, only Infrastructure becomes True.
    ''' Both AdHoc and Auto become False.
    ''' </summary>
    Public Enum InfrastructureMode As Integer
        AdHoc
        Infrastructure
        Auto
    End Enum

    ''' <summary>
    ''' Unknown is pinned to -1, so Open starts at 0 and the rest follow in order. Save writes these
    ''' integers to the XML file and NetworkFromXml casts them back. Reordering or inserting members
    ''' would change the meaning of files already saved.
    ''' </summary>
    Public Enum AuthenticationMode As Integer
        Unknown = -1
        Open
        [Shared]
        Auto
        WPA
        WPAPSK
        WPANone
        WPA2
        WPA2PSK
    End Enum

    ''' <summary>
    ''' As with AuthenticationMode, Unknown is -1 and WEPEnabled is 0. The integer values go to the
    ''' XML file unchanged, so member order is part of the stored format.
    ''' </summary>
    Public Enum EncryptionMode As Integer
        Unknown = -1
        WEPEnabled
        WEPDisabled
        WEPKeyAbsent
        WEPNotSupported
        TKIPEnabled
        TKIPKeyAbsent
        AESEnabled
        AESKeyAbsent
    End Enum

    ''' <summary>
    ''' Ordered from weakest to strongest. DBToStrength picks a member from a dBm reading.
    ''' </summary>
    Public Enum StrengthType
        NoSignal
        VeryLow
        Low
        Good
        VeryGood
        Excellent
    End Enum

#End Region

    ''' <summary>
    ''' Doubles as the cut-off in ScanAsync, which keeps only readings strictly above it. A reading
    ''' of exactly -77 is dropped from scan results, even though DBToStrength would rate it VeryLow.
    ''' </summary>
    Public Const SIGNAL_STRENGTH_LOWER_LIMIT As Integer = -77

    ''' <summary>
    ''' Maps a dBm reading to a band by testing the upper limits in ascending order. The first band
    ''' whose limit exceeds the reading wins. For example, -80 gives NoSignal, -75 gives VeryLow
    ''' (-77 &lt;= -75 &lt; -74), -70 gives Good, -60 gives VeryGood, and -57 or higher gives
    ''' Excellent.
    ''' </summary>
    Friend Shared Function DBToStrength(db As Integer) As StrengthType
        Dim st As StrengthType = StrengthType.NoSignal

        If db < SIGNAL_STRENGTH_LOWER_LIMIT Then
            st = StrengthType.NoSignal
        ElseIf db < -74 Then
            st = StrengthType.VeryLow
        ElseIf db < -71 Then
            st = StrengthType.Low
        ElseIf db < -67 Then
            st = StrengthType.Good
        ElseIf db < -57 Then
            st = StrengthType.VeryGood
        Else
            st = StrengthType.Excellent
        End If

        Return st
    End Function

    Public Shared Event InitializedChanged(ByVal initialized As Boolean)
    Public Shared Event NetworkListChanged(ByVal networks As IEnumerable(Of Network))
    Public Shared Event ConnectionChanged(ByVal network As Network, ByVal state As WlanState, ByVal [error] As WlanError)

    ''' <summary>
    ''' Signature the native library calls on each state change. The network record arrives by
    ''' reference and is only valid during the call.
    ''' </summary>
    Friend Delegate Sub NetworkStateCallback(ByRef netID As WLC_NETWORK, ByVal state As WlanState, ByVal err As WlanError)

#Region "Nested Types"
    ''' <summary>
    ''' Wraps the native WlanConfig library. Construction registers the callback with Init, and
    ''' Dispose calls Terminate. Scan results and state changes are marshalled onto the thread that
    ''' created the instance before the events are raised.
    ''' </summary>
    Friend Class Card : Implements IDisposable

        <DllImport("WlanConfig", EntryPoint:="Init", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
        Private Shared Sub Init(ByVal callback As NetworkStateCallback)
        End Sub
        <DllImport("WlanConfig", EntryPoint:="Terminate", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
        Private Shared Sub Terminate()
        End Sub
        <DllImport("WlanConfig", EntryPoint:="GetState", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
        Private Shared Function GetState() As WlanState
        End Function
        <DllImport("WlanConfig", EntryPoint:="Scan", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
        Private Shared Function NetworkScan(<[In](), Out()> ByVal networks() As WLC_NETWORK, ByRef count As Int32) As Int32
        End Function
        <DllImport("WlanConfig", EntryPoint:="Connect", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
        Private Shared Sub Connect(ByRef network As WLC_NETWORK)
        End Sub
        <DllImport("WlanConfig", EntryPoint:="Disconnect", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
        Private Shared Sub Disassociate()
        End Sub

        Public Delegate Sub StateChangeEventHandler(ByVal netId As Network, ByVal state As WlanState, ByVal [error] As WlanError)
        Public Delegate Sub ScanCompleteEventHandler(ByVal nets As IEnumerable(Of Network))

        ''' <summary>
        ''' Raised on the thread that constructed the Card, through BeginInvoke from OnStateChanged.
        ''' </summary>
        Public Event StateChange As StateChangeEventHandler
        ''' <summary>
        ''' Raised on the thread that constructed the Card, through a blocking Invoke from the pool
        ''' thread running ScanAsync.
        ''' </summary>
        Public Event ScanComplete As ScanCompleteEventHandler

        'Used to ensure callbacks run on primary GUI thread
        Private syncCtrl As Control = New Control
        ''' <summary>
        ''' Set before work is queued and cleared in ScanAsync's Finally block. At most one scan is
        ''' queued at a time.
        ''' </summary>
        Private scanInProgress As Boolean = False

        Private disposed As Boolean

        ''' <summary>
        ''' Holds the delegate passed to native code for the life of the object. Without this field
        ''' the garbage collector could reclaim a delegate the native side still calls.
        ''' </summary>
        Private nativeCallback As NetworkStateCallback

        Public Sub New()
            nativeCallback = AddressOf OnStateChanged
            ' Reading Handle forces the control's window handle to be created on this thread.
            ' Invoke and BeginInvoke on syncCtrl then run on this thread. This must happen before
            ' Init, because callbacks may arrive right away.
            Dim handle As IntPtr = syncCtrl.Handle
            Card.Init(nativeCallback)
        End Sub
        Public Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(False)
        End Sub
        ''' <summary>
        ''' The disposed flag makes repeated calls harmless. Terminate and the control's disposal
        ''' run only once.
        ''' </summary>
        Private Sub Dispose(ByVal surpressFinalize As Boolean)
            If Not disposed Then
                Card.Terminate()
                syncCtrl.Dispose()
                disposed = True
            End If
            If surpressFinalize Then
                System.GC.SuppressFinalize(Me)
            End If
        End Sub

        Public ReadOnly Property State() As WlanState
            Get 'Forward call to implementing function
                ' Queries the native library on every read; no state is cached here.
                Return Card.GetState()
            End Get
        End Property

        ''' <summary>
        ''' Returns immediately. False means a scan is already running and nothing new was queued.
        ''' Results arrive later through the ScanComplete event.
        ''' </summary>
        Public Function Scan() As Boolean
            If Not scanInProgress Then
                Me.scanInProgress = True
                ThreadPool.QueueUserWorkItem(AddressOf ScanAsync, Nothing)
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Packs the arguments into a WLC_NETWORK and hands it to the native Connect. The outcome
        ''' is reported asynchronously through StateChange, not by this method.
        ''' </summary>
        Public Sub Connect( _
            ByVal ssid As String,
            ByVal mac As Int64,
            ByVal password As String,
            ByVal ifMode As InfrastructureMode,
            ByVal auth As AuthenticationMode,
            ByVal privacy As EncryptionMode,
            Optional ByVal wepKeyIndex As Integer = 0)

            Dim nNet As New WLC_NETWORK
            nNet.SSID = ssid
            nNet.Mac = mac
            nNet.Password = password
            nNet.Infrastructure = ifMode
            nNet.Authentication = auth
            nNet.Encryption = privacy
            nNet.WepKeyIndex = wepKeyIndex
            Card.Connect(nNet)
        End Sub
        Public Sub Disconnect()
            Card.Disassociate()
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread. There are up to four attempts (i = 0 to 3), and each
        ''' attempt resets count to the full buffer size. A failed call returns immediately with no
        ''' event raised. An empty result is retried, except on the last attempt, where an empty
        ''' list is delivered. Any exception is swallowed, and the Finally block always clears
        ''' scanInProgress.
        ''' </summary>
        Private Sub ScanAsync(ByVal state As Object)
            Try
                Dim maxScanTry As Integer = 3
                Dim networks(20) As WLC_NETWORK '20 networks + null
                Dim count As Integer = networks.Length

                For i As Integer = 0 To maxScanTry

                    ' The previous native call overwrote count, so it must be restored to the
                    ' buffer size on each retry.
                    count = networks.Length

                    'Executes a network scan and checks for errors
                    If Card.NetworkScan(networks, count) = 0 Then
                        count = 0
                        Return
                    ElseIf count = 0 And i < maxScanTry Then
                        Continue For
                    End If
                    ' Trims the buffer to the entries actually filled. Stale slots beyond count
                    ' are then not turned into networks. A resized array is not reused after this,
                    ' because the loop exits below.
                    Array.Resize(networks, count)

                    Dim nets As New List(Of Network)(count)
                    For Each tmp As WLC_NETWORK In networks
                        ' Entries at or below the cut-off are discarded here, so listeners never
                        ' see networks that would rate as NoSignal.
                        If tmp.SignalStrength > SIGNAL_STRENGTH_LOWER_LIMIT Then
                            nets.Add(New Network(tmp))
                        End If
                    Next
                    ' Invoke blocks this pool thread until the handlers finish on the owning
                    ' thread. scanInProgress therefore stays True until ScanComplete handlers have
                    ' run.
                    syncCtrl.Invoke(New Action(Of List(Of Network))(AddressOf FireScanComplete), New Object() {nets})
                    Exit For
                Next

            Catch ex As Exception
            Finally
                Me.scanInProgress = False
            End Try
        End Sub
        Private Sub FireStateChanged(ByVal net As Network, ByVal state As WlanState, ByVal err As WlanError)
            RaiseEvent StateChange(net, state, err)
        End Sub
        Private Sub OnStateChanged(ByRef net As WLC_NETWORK, ByVal state As WlanState, ByVal err As WlanError)
            ' The by-reference struct is copied into a managed Network while the native call is
            ' still active. BeginInvoke then queues the event without blocking the native callback
            ' thread.
            Dim n As New Network(net)
            syncCtrl.BeginInvoke(New Action(Of Network, WlanState, WlanError)(AddressOf FireStateChanged), New Object() {n, state, err})
        End Sub
        Private Sub FireScanComplete(ByVal nets As List(Of Network))
            RaiseEvent ScanComplete(nets)
        End Sub

    End Class
#End Region

#Region "Network"
    ''' <summary>
    ''' Describes one access point, either from a scan, from the saved XML file, or built from
    ''' explicit settings. Connected and IsDefault are derived from the owning NetworkManager rather
    ''' than stored. Equality is by MAC address only.
    ''' </summary>
    Public Class Network
        Private _ssid As String = ""
        Private _mac As Int64 = 0
        Private _authMode As AuthenticationMode = AuthenticationMode.Unknown
        Private _authKey As String = ""
        Private _privacyMode As EncryptionMode = EncryptionMode.Unknown
        Private _keyIndex As Integer = 0
        Private _infrastructure As Boolean = True
        Private _preferred As Boolean = False
        Private _inRange As Boolean = False
        Private _channel As Integer = 0
        Private _signalStrength As Integer = 0
        Private _signalQuality As StrengthType = StrengthType.NoSignal
        Private _manager As NetworkManager = Nothing

        ''' <summary>
        ''' Builds a network from a native record with no manager. Preferred and InRange stay False,
        ''' and SignalQuality is derived from the dBm value.
        ''' </summary>
        Friend Sub New(ByVal net As WLC_NETWORK)
            _manager = Nothing
            _ssid = net.SSID
            _mac = net.Mac
            _authMode = net.Authentication
            _authKey = net.Password
            _privacyMode = net.Encryption
            _keyIndex = net.WepKeyIndex
            _infrastructure = (net.Infrastructure = InfrastructureMode.Infrastructure)
            _channel = net.Channel
            _signalStrength = net.SignalStrength
            _signalQuality = DBToStrength(net.SignalStrength)
        End Sub

        ''' <summary>
        ''' Builds a network from explicit settings. MAC, channel and signal stay at zero, and
        ''' SignalQuality stays NoSignal.
        ''' </summary>
        Friend Sub New(ByVal ssid As String, ByVal authMode As AuthenticationMode, ByVal authKey As String, ByVal keyIndex As Integer, ByVal privacyMode As EncryptionMode, ByVal infrastructure As Boolean)
            _manager = Nothing
            _preferred = False
            _ssid = ssid
            _authMode = authMode
            _authKey = authKey
            _keyIndex = keyIndex
            _privacyMode = privacyMode
            _infrastructure = infrastructure
        End Sub

        ''' <summary>
        ''' Creates an empty entry owned by a manager. NetworkFromXml uses it for saved networks
        ''' (preferred) and Update uses it for newly scanned ones (not preferred).
        ''' </summary>
        Friend Sub New(ByVal manager As NetworkManager, ByVal preferred As Boolean)
            _manager = manager
            _preferred = preferred
        End Sub

        ''' <summary>
        ''' Copies scan data from ap. AuthKey, Preferred and Manager are left untouched, so a stored
        ''' key and preferred flag survive each rescan. SignalQuality must be set before InRange,
        ''' because the InRange setter checks it. A network whose reading maps to NoSignal ends up
        ''' out of range.
        ''' </summary>
        Friend Sub UpdateValues(ByVal ap As Network)
            SSID = ap.SSID
            Mac = ap.Mac
            AuthMode = ap.AuthMode
            KeyIndex = ap.KeyIndex
            Infrastructure = ap.Infrastructure
            PrivacyMode = ap.PrivacyMode
            Channel = ap.Channel
            SignalStrength = ap.SignalStrength
            SignalQuality = DBToStrength(ap.SignalStrength)
            InRange = True
        End Sub

        Friend Property Manager() As NetworkManager
            Get
                Return _manager
            End Get
            Set(ByVal value As NetworkManager)
                _manager = value
            End Set
        End Property

        Public ReadOnly Property Connected() As Boolean
            Get
                ' True when the owning manager's connected MAC equals this network's MAC. A
                ' network with no manager is never connected.
                Return _manager IsNot Nothing AndAlso _manager.ConnectedMac = Mac
            End Get
        End Property

        Public ReadOnly Property IsDefault() As Boolean
            Get
                Return _manager IsNot Nothing AndAlso _manager.DefaultMac = Mac
            End Get
        End Property

        Public Property SSID() As String
            Get
                Return _ssid
            End Get
            Friend Set(ByVal value As String)
                _ssid = value
            End Set
        End Property

        Public Property Mac() As Int64
            Get
                Return _mac
            End Get
            Set(ByVal value As Int64)
                _mac = value
            End Set
        End Property

        Public Property InRange() As Boolean
            Get
                Return _inRange
            End Get
            Friend Set(ByVal value As Boolean)
                _inRange = value
                If _signalQuality = StrengthType.NoSignal Then
                    _inRange = False
                End If
            End Set
        End Property

        Public Property Preferred() As Boolean
            Get
                Return _preferred
            End Get
            Friend Set(ByVal value As Boolean)
                _preferred = value
            End Set
        End Property

        Public Property AuthMode() As AuthenticationMode
            Get
                Return _authMode
            End Get
            Friend Set(ByVal value As AuthenticationMode)
                _authMode = value
            End Set
        End Property

        Public Property AuthKey() As String
            Get
                Return _authKey
            End Get
            Set(ByVal value As String)
                _authKey = value
            End Set
        End Property

        Public Property KeyIndex() As Integer
            Get
                Return _keyIndex
            End Get
            Friend Set(ByVal value As Integer)
                _keyIndex = value
            End Set
        End Property

        Public Property PrivacyMode() As EncryptionMode
            Get
                Return _privacyMode
            End Get
            Friend Set(ByVal value As EncryptionMode)
                _privacyMode = value
            End Set
        End Property

        Public Property Infrastructure() As Boolean
            Get
                Return _infrastructure
            End Get
            Friend Set(ByVal value As Boolean)
                _infrastructure = value
            End Set
        End Property

        Public Property Channel() As Integer
            Get
                Return _channel
            End Get
            Friend Set(ByVal value As Integer)
                _channel = value
            End Set
        End Property

        Public Property SignalStrength() As Integer
            Get
                Return _signalStrength
            End Get
            Friend Set(ByVal value As Integer)
                _signalStrength = value
            End Set
        End Property

        Public Property SignalQuality() As StrengthType
            Get
                Return _signalQuality
            End Get
            Friend Set(ByVal value As StrengthType)
                _signalQuality = value
            End Set
        End Property

        Public Function ToStringEx() As String
            Dim fmt As String = "[{0}] [{1}] Chan[{2}] Auth[{3}] Encr[{4}] If[{5}]"
            Return String.Format(fmt, SSID, Mac, Channel, AuthMode, PrivacyMode, Infrastructure)
        End Function

        ''' <summary>
        ''' Produces flags followed by the SSID. For example, a connected, preferred, in-range
        ''' network named Home prints "[*|P|N] Home"; a blank takes the place of each false flag.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim fmt As String = "[{0}|{1}|{2}] {3}"
            Return String.Format(fmt, IIf(Connected, "*", " "), IIf(Preferred, "P", " "), IIf(InRange, "N", " "), SSID)
        End Function

        ''' <summary>
        ''' Two Nothing values are equal and a single Nothing is unequal. Otherwise only the MAC
        ''' addresses are compared, so two entries with different SSIDs but the same MAC are equal.
        ''' </summary>
        Public Shared Operator =(ByVal net1 As Network, ByVal net2 As Network) As Boolean
            If net1 Is Nothing And net2 Is Nothing Then
                Return True
            End If
            If net1 Is Nothing OrElse net2 Is Nothing Then
                Return False
            End If
            Return net1.Mac = net2.Mac
        End Operator

        ''' <summary>
        ''' Mirrors the = operator case by case.
        ''' </summary>
        Public Shared Operator <>(ByVal net1 As Network, ByVal net2 As Network) As Boolean
            If net1 Is Nothing And net2 Is Nothing Then
                Return False
            End If
            If net1 Is Nothing OrElse net2 Is Nothing Then
                Return True
            End If
            Return Not (net1.Mac = net2.Mac)
        End Operator
    End Class
#End Region

#Region "NetworkManager"
    ''' <summary>
    ''' Keeps the cache of known networks keyed by MAC, along with the connected and default MACs.
    ''' It persists preferred networks to an XML file in the user directory. Load fills the cache
    ''' from the file, Update merges each scan result, and OnConnectionChanged and Forget change
    ''' preferences and then call Save. A single shared lock guards the dictionary across all
    ''' instances.
    ''' </summary>
    Friend Class NetworkManager

        Friend Const xI_MAC As String = "mac"
        Friend Const xI_EL_NAME As String = "AP"
        Friend Const xI_DEFAULT_EL_NAME As String = "DEFAULT_AP"

        Private Const xI_SSID As String = "ssid"
        Private Const xI_AuthKey As String = "key"
        Private Const xI_KeyIndex As String = "keyIndex"
        Private Const xI_AuthMode As String = "authMode"
        Private Const xI_PrivMode As String = "privMode"
        Private Const xI_Infrastructure As String = "infrastructure"
        Private Shared sync As New Object
        ''' <summary>
        ''' The file name is fixed once, at class initialisation, under Utilities.UserDirectory.
        ''' </summary>
        Private Shared XML_FILE As String = Path.Combine(Utilities.UserDirectory, "WLAN.XML")


        ''' <summary>
        ''' Keyed by MAC, so at most one entry exists per access point.
        ''' </summary>
        Private _networks As Dictionary(Of Int64, Network)
        Private _connectedMac As Int64 = 0
        Private _defaultMac As Int64 = 0

        ''' <summary>
        ''' Reads one AP element. Every attribute must be present and parseable, or the exception is
        ''' swallowed and Nothing is returned. MACs are stored as hexadecimal text, so "1a2b3c"
        ''' reads back as &amp;H1A2B3C. Networks read here are marked preferred and owned by this
        ''' manager.
        ''' </summary>
        Private Function NetworkFromXml(ByVal xn As XmlNode) As Network
            Dim nw As Network = Nothing

            Try
                Dim ssid As String = xn.Attributes(xI_SSID).Value
                Dim mac As Int64 = Convert.ToInt64(xn.Attributes(xI_MAC).Value, 16)
                Dim key As String = xn.Attributes(xI_AuthKey).Value
                Dim auth As AuthenticationMode = CType(Convert.ToInt32(xn.Attributes(xI_AuthMode).Value), AuthenticationMode)
                Dim privacy As EncryptionMode = CType(Convert.ToInt32(xn.Attributes(xI_PrivMode).Value), EncryptionMode)
                Dim keyI As Integer = Convert.ToInt32(xn.Attributes(xI_KeyIndex).Value)
                Dim infra As Boolean = Convert.ToBoolean(xn.Attributes(xI_Infrastructure).Value)


                nw = New Network(Me, True)
                nw.SSID = ssid
                nw.Mac = mac
                nw.AuthKey = key
                nw.AuthMode = auth
                nw.PrivacyMode = privacy
                nw.KeyIndex = keyI
                nw.Infrastructure = infra

            Catch ex As Exception
            End Try
            Return nw
        End Function

        ''' <summary>
        ''' Reads the XML file and adds each valid AP element to the cache. Element names are
        ''' compared without regard to case. Any failure, such as a missing file or a second AP with
        ''' a MAC already cached, is swallowed, and the elements after it are not read. Networks
        ''' added before the failure stay in the cache.
        ''' </summary>
        Public Sub Load()
            Dim doc As New XmlDocument()
            ' With no resolver, external entities and DTDs referenced by the file are not fetched
            ' while loading.
            doc.XmlResolver = Nothing
            Try
                Dim tickStart As Integer = Environment.TickCount
                doc.Load(XML_FILE)

                For Each xn As XmlNode In doc.DocumentElement
                    If String.Compare(xn.Name, xI_DEFAULT_EL_NAME, True) = 0 Then
                        Try
                            SyncLock sync
                                _defaultMac = Convert.ToInt64(xn.Attributes(xI_MAC).Value, 16)
                            End SyncLock
                        Catch ex As Exception
                        End Try
                    ElseIf String.Compare(xn.Name, xI_EL_NAME, True) = 0 Then
                        Dim nw As Network = NetworkFromXml(xn)

                        If nw IsNot Nothing Then
                            SyncLock sync
                                _networks.Add(nw.Mac, nw)
                            End SyncLock

                        End If
                    End If
                Next

                SyncLock sync
                    ' A default MAC that names no loaded network is cleared to 0. DefaultMac then
                    ' never refers to an absent entry after loading.
                    If Not _networks.ContainsKey(_defaultMac) Then
                        _defaultMac = 0
                    End If
                End SyncLock
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Appends one AP element, holding the same attributes that NetworkFromXml expects, to the
        ''' document root. The MAC is written in lowercase hexadecimal with no padding. Enums are
        ''' written as integers and Infrastructure as True/False text.
        ''' </summary>
        Private Sub ToXml(ByVal winet As Network, ByVal xmlDoc As XmlDocument)
            Dim apEntry As XmlElement = xmlDoc.CreateElement(xI_EL_NAME)

            Dim attr As XmlAttribute = xmlDoc.CreateAttribute(xI_SSID)
            attr.Value = winet.SSID
            apEntry.Attributes.Append(attr)

            attr = xmlDoc.CreateAttribute(xI_MAC)
            attr.Value = Convert.ToString(winet.Mac, 16)
            apEntry.Attributes.Append(attr)

            attr = xmlDoc.CreateAttribute(xI_AuthKey)
            attr.Value = winet.AuthKey
            apEntry.Attributes.Append(attr)

            attr = xmlDoc.CreateAttribute(xI_KeyIndex)
            attr.Value = winet.KeyIndex.ToString
            apEntry.Attributes.Append(attr)

            attr = xmlDoc.CreateAttribute(xI_AuthMode)
            attr.Value = CInt(winet.AuthMode).ToString
            apEntry.Attributes.Append(attr)

            attr = xmlDoc.CreateAttribute(xI_PrivMode)
            attr.Value = CInt(winet.PrivacyMode).ToString
            apEntry.Attributes.Append(attr)

            attr = xmlDoc.CreateAttribute(xI_Infrastructure)
            attr.Value = winet.Infrastructure.ToString
            apEntry.Attributes.Append(attr)

            xmlDoc.DocumentElement.AppendChild(apEntry)
        End Sub
        ''' <summary>
        ''' Rewrites the whole file under the lock. The DEFAULT_AP element is written first, and
        ''' only if the default MAC is still cached. Only networks marked preferred are written.
        ''' Errors, including write failures, are swallowed.
        ''' </summary>
        Public Sub Save()
            Try
                SyncLock sync
                    Dim xmlDoc As New XmlDocument
                    xmlDoc.AppendChild(xmlDoc.CreateElement("config"))


                    If _networks.ContainsKey(_defaultMac) Then
                        Dim attr As XmlAttribute
                        Dim apEntry As XmlElement = xmlDoc.CreateElement(xI_DEFAULT_EL_NAME)

                        attr = xmlDoc.CreateAttribute(xI_MAC)
                        attr.Value = Convert.ToString(_defaultMac, 16)
                        apEntry.Attributes.Append(attr)
                        xmlDoc.DocumentElement.AppendChild(apEntry)
                    End If

                    'Iterates through the values of _networks
                    For Each netId As Network In _networks.Values
                        If netId.Preferred Then
                            ToXml(netId, xmlDoc)
                        End If
                    Next

                    'Save XML
                    xmlDoc.Save(XML_FILE)
                End SyncLock
            Catch ex As Exception
            End Try
        End Sub

        Public Sub New()
            _networks = New Dictionary(Of Int64, Network)
        End Sub

        ''' <summary>
        ''' Returns Nothing when the MAC is not cached.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal mac As Int64) As Network
            Get
                Dim nw As Network = Nothing
                SyncLock sync
                    _networks.TryGetValue(mac, nw)
                End SyncLock
                Return nw
            End Get
        End Property
        ''' <summary>
        ''' Returns Nothing when no connection is recorded (MAC 0) or the connected MAC is no longer
        ''' cached.
        ''' </summary>
        Public ReadOnly Property Connected() As Network
            Get
                Dim net As Network = Nothing
                If _connectedMac <> 0 Then
                    SyncLock sync
                        _networks.TryGetValue(_connectedMac, net)
                    End SyncLock
                End If
                Return net
            End Get
        End Property
        ''' <summary>
        ''' Returns a copy taken under the lock. Callers can enumerate it while Update or Forget
        ''' change the dictionary.
        ''' </summary>
        Public ReadOnly Property Networks() As IEnumerable(Of Network)
            Get
                Dim n As New List(Of Network)(_networks.Count)
                SyncLock sync
                    For Each nct As Network In _networks.Values
                        n.Add(nct)
                    Next
                End SyncLock
                Return n
            End Get
        End Property
        Public ReadOnly Property ConnectedMac() As Int64
            Get
                Dim mac As Int64 = 0
                SyncLock sync
                    mac = _connectedMac
                End SyncLock
                Return mac
            End Get
        End Property

        Public ReadOnly Property DefaultMac() As Int64
            Get
                Return _defaultMac
            End Get
        End Property

        ''' <summary>
        ''' Clears only the connected MAC. The cache and the default MAC are kept.
        ''' </summary>
        Public Sub Reset()
            SyncLock sync
                _connectedMac = 0
            End SyncLock
        End Sub

        ''' <summary>
        ''' On connect, net must not be Nothing. An already cached entry keeps its object but takes
        ''' the new AuthKey; otherwise net itself is cached. The network becomes connected, default
        ''' and preferred. InRange is still subject to its own signal check. On disconnect only the
        ''' connected MAC is cleared. Both paths end in Save, so preferences persist at once.
        ''' </summary>
        Public Sub OnConnectionChanged(ByVal connected As Boolean, ByVal net As Network)
            If connected Then
                'Add the connected network to the list if needed and
                'mark it as the connected, default and preferred network.
                Dim nw As Network
                SyncLock sync
                    nw = Nothing
                    If Not _networks.TryGetValue(net.Mac, nw) Then
                        nw = net
                        _networks.Add(net.Mac, net)
                    End If

                    nw.Manager = Me
                    nw.AuthKey = net.AuthKey
                    _connectedMac = net.Mac
                    _defaultMac = _connectedMac

                    nw.InRange = True
                    nw.Preferred = True
                End SyncLock
            Else
                'the network was disconnected
                SyncLock sync
                    _connectedMac = 0
                End SyncLock
            End If
            Save()
        End Sub

        ''' <summary>
        ''' Merges a scan result into the cache. Preferred entries are kept but marked out of range,
        ''' and all others are dropped. Each scanned AP then updates its cached entry, which is
        ''' created unpreferred if missing, and is marked in range when its signal allows.
        ''' </summary>
        Public Sub Update(ByVal aps As IEnumerable(Of Network))

            SyncLock sync

                'when a new scan occurs, networks that were preferred are
                'simply marked not in range.

                'networks that were not marked preferred are added to
                'the list of removals.  After all the cached networks
                'are processed, those that are not marked preferred
                'are removed from the network list
                Dim removals As New List(Of Int64)(_networks.Count)
                For Each en As KeyValuePair(Of Int64, Network) In _networks
                    If en.Value.Preferred Then
                        en.Value.InRange = False
                    Else
                        removals.Add(en.Key)
                    End If
                Next

                'Remove items
                For Each mac As Int64 In removals
                    ' Removal happens in a second loop because a Dictionary cannot be changed
                    ' while it is being enumerated.
                    _networks.Remove(mac)
                Next

                Dim nets As New List(Of Network)(aps.Count)

                For Each ap As Network In aps
                    Dim ni As Network = Nothing
                    _networks.TryGetValue(ap.Mac, ni)
                    If ni Is Nothing Then
                        ni = New Network(Me, False)
                        _networks.Add(ap.Mac, ni)
                    End If


                    ni.UpdateValues(ap)
                Next

            End SyncLock
        End Sub

        ''' <summary>
        ''' Clears the preferred flag. The entry is removed right away only if it is out of range.
        ''' An in-range entry remains until the next Update drops it as unpreferred. Save then
        ''' rewrites the file without it; an unknown MAC changes nothing but still triggers a save.
        ''' </summary>
        Public Sub Forget(ByVal mac As Int64)
            SyncLock sync
                Dim ni As Network = Nothing
                If _networks.TryGetValue(mac, ni) Then
                    If ni IsNot Nothing Then
                        ni.Preferred = False
                        If Not ni.InRange Then
                            _networks.Remove(ni.Mac)
                        End If
                    End If
                End If
            End SyncLock
            Save()
        End Sub
    End Class
#End Region


End Class

Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Partial Public Class WLAN

    ''' <summary>
    ''' _netmng keeps the known networks and the connected one, and _card drives the adapter. _state
    ''' is the last state reported by _card.StateChange.
    ''' </summary>
    Private Shared _netmng As NetworkManager = Nothing
    Private Shared _initialized As Boolean = False
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach as soon as the shared constructor assigns
    ''' _card.
    ''' </summary>
    Private Shared WithEvents _card As Card
    Private Shared _state As WlanState

    Private Sub New()
    End Sub

    Shared Sub New()

        ' The network manager is loaded before the card is created, so the card's events find a
        ' ready manager.
        _netmng = New NetworkManager
        _netmng.Load()

        ' The starting state is assumed, not read from the hardware. Initialized stays False until
        ' the card reports a state above zero.
        _state = WlanState.PoweredOff

        'Create the network card
        _card = New Card
    End Sub

    ''' <summary>
    ''' Each call clears the manager and raises InitializedChanged(True), even if the card was
    ''' already initialized.
    ''' </summary>
    Private Shared Sub Init()
        _netmng.Reset()
        _initialized = True
        RaiseEvent InitializedChanged(True)
    End Sub
    ''' <summary>
    ''' Deinit leaves _state unchanged; that is updated only through card_StateChange.
    ''' InitializedChanged(False) is raised on every call.
    ''' </summary>
    Private Shared Sub Deinit()
        _netmng.Reset()

        _card.Disconnect()

        RaiseEvent InitializedChanged(False)
    End Sub

#Region "Network Card Interface"
    ''' <summary>
    ''' Only changes of state act, so a repeated report of the same state is dropped. PoweredOn runs
    ''' Init, and PoweredOff only records the state without raising an event. The in-progress states
    ''' pass net through unchanged.
    ''' </summary>
    Private Shared Sub card_StateChange(ByVal net As Network, ByVal state As WlanState, ByVal [error] As WlanError) Handles _card.StateChange
        If _state <> state Then
            _state = state
            Select Case state
                Case WlanState.PoweredOn
                    Init()
                Case WlanState.PoweredOff
                Case WlanState.Connecting
                    RaiseEvent ConnectionChanged(net, WlanState.Connecting, [error])
                Case WlanState.Authenticating
                    RaiseEvent ConnectionChanged(net, WlanState.Authenticating, [error])
                Case WlanState.ObtainingIp
                    RaiseEvent ConnectionChanged(net, WlanState.ObtainingIp, [error])
                Case WlanState.Connected
                    ' The manager records the connection before the event is raised, so handlers
                    ' reading WLAN.Connected see the new network. The event carries the manager's
                    ' Connected, not net.
                    _netmng.OnConnectionChanged(True, net)
                    RaiseEvent ConnectionChanged(_netmng.Connected, state, [error])
                Case WlanState.Disconnected
                    ' The manager is updated before the event here too, and the event carries the
                    ' network that was reported.
                    _netmng.OnConnectionChanged(False, net)
                    RaiseEvent ConnectionChanged(net, state, [error])
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The list is updated before NetworkListChanged, and the event passes the manager's list
    ''' rather than the raw scan.
    ''' </summary>
    Private Shared Sub card_ScanComplete(ByVal nets As IEnumerable(Of Network)) Handles _card.ScanComplete
        _netmng.Update(nets)
        RaiseEvent NetworkListChanged(_netmng.Networks)
    End Sub
#End Region

#Region "Wifi Interface"

#Region "Exposed Interface"
#Region "Object Lifecycle"
    Public Shared Function [On]() As Boolean


        'Power on wlan card if it is off
        'Returns False only when the card was already on and initialized, so no InitializedChanged follows
        Dim initialized As Boolean = False

        'If the card is already on  return initialized status
        If Power Then
            ' The card is powered but not initialized, so Init runs directly. Init does not change
            ' _state.
            If Not WLAN.Initialized Then
                initialized = True
                Init()
            End If
        Else
            ' Only power is switched on here. Init follows only if the card then reports PoweredOn
            ' through StateChange.
            Power = True
            initialized = True
        End If

        Return initialized
    End Function

    ''' <summary>
    ''' Deinit runs before power is cut, so the disconnect reaches a still-powered card. It runs
    ''' even when the card is already off.
    ''' </summary>
    Public Shared Sub [Off]()
        'Power Off WLAN card if it is off
        'Turns off adapter and cleans up networks

        Deinit()

        ' Power is read from DriverAPI first, so an already-off card is not set off again.
        If Power Then
            Power = False
        End If
    End Sub
#End Region

#Region "WLAN State"
    ''' <summary>
    ''' The state of the WLAN card
    ''' </summary>
    Public Shared ReadOnly Property [State]() As WlanState
        Get
            Return _state
        End Get
    End Property
#Region "Native Hooks -> DriverAPI.WlanPower"
    Private Shared Property Power() As Boolean
        Get
            Return DriverAPI.WlanPower
        End Get
        Set(ByVal value As Boolean)
            DriverAPI.WlanPower = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' The value is derived from _state's numeric value, not from the _initialized field.
    ''' </summary>
    Public Shared ReadOnly Property Initialized() As Boolean
        Get
            Return _state > 0
        End Get
    End Property

    Public Shared ReadOnly Property Networks() As IEnumerable(Of Network)
        Get
            Return _netmng.Networks
        End Get
    End Property
    Public Shared ReadOnly Property Connected() As Network
        Get
            Return _netmng.Connected
        End Get
    End Property

#End Region
#End Region
#End Region
#Region "Connection Oriented functions"
    ''' <summary>
    ''' The Network's Boolean Infrastructure is mapped to InfrastructureMode, and the other fields
    ''' pass through unchanged.
    ''' </summary>
    Public Shared Sub Connect(ByVal winet As Network)
        If Not Initialized Then Throw New Exception("WLAN not initialized")
        With winet
            _card.Connect(.SSID, .Mac, .AuthKey, If(.Infrastructure, InfrastructureMode.Infrastructure, InfrastructureMode.AdHoc), .AuthMode, .PrivacyMode, .KeyIndex)
        End With
    End Sub
    ''' <summary>
    ''' Used when only the SSID is known; it passes 0 in place of a BSSID.
    ''' </summary>
    Public Shared Sub Connect(ByVal ssid As String, ByVal authMode As AuthenticationMode, ByVal authKey As String, ByVal keyIndex As Integer, ByVal privacyMode As EncryptionMode, ByVal infrastructure As Boolean)
        If Not Initialized Then Throw New Exception("WLAN not initialized")
        _card.Connect(ssid, 0, authKey, If(infrastructure, InfrastructureMode.Infrastructure, InfrastructureMode.AdHoc), authMode, privacyMode, keyIndex)
    End Sub

    ''' <summary>
    ''' Whether winet is the connected network is read before Forget removes it. The disconnect uses
    ''' that saved result. When not initialized, the Exception is thrown before the null check.
    ''' </summary>
    Public Shared Sub Forget(ByVal winet As Network)
        If Not Initialized Then Throw New Exception("WLAN not initialized")
        Dim errout As Boolean = False
        If winet Is Nothing Then Throw New NullReferenceException("winet is null")
        errout = (_netmng.Connected = winet)

        _netmng.Forget(winet.Mac)

        If errout Then _card.Disconnect()

    End Sub

    ''' <summary>
    ''' If winet is not the connected network, nothing happens.
    ''' </summary>
    Public Shared Sub Disconnect(ByVal winet As Network)
        If Not Initialized Then Throw New Exception("WLAN not initialized")
        If winet Is Nothing Then Throw New NullReferenceException("winet is null")
        Dim isConnected As Boolean = (_netmng.Connected = winet)
        If isConnected Then
            _card.Disconnect()
        End If
    End Sub

#Region "IP Address"

    ''' <summary>
    ''' Resolves this host's name and returns the first IPv4 address other than the two excluded
    ''' ones. IPv6 addresses are ignored. No match, or any exception, gives IPAddress.None.
    ''' </summary>
    Public Shared ReadOnly Property Ip() As System.Net.IPAddress
        Get
            Try

                Dim hostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
                Dim addresses() As System.Net.IPAddress = hostEntry.AddressList

                For Each address As System.Net.IPAddress In addresses
                    ' you are looking for only the IPv4 Address
                    If address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        If address.ToString() = "192.168.55.101" Then
                            Continue For
                        ElseIf address.ToString() = "127.0.0.1" Then
                            Continue For
                        End If
                        Return address
                    End If
                Next

                Return System.Net.IPAddress.None
            Catch ex As Exception
                Return System.Net.IPAddress.None
            End Try
        End Get
    End Property

#End Region
#End Region

    ''' <summary>
    ''' Returns the card's own result. The networks found arrive through ScanComplete and are stored
    ''' by card_ScanComplete.
    ''' </summary>
    Public Shared Function Scan() As Boolean
        If Not Initialized Then Throw New Exception("WLAN not initialized")
        Return _card.Scan()
    End Function

#Region "Native Interface"
    ''' <summary>
    ''' Marshalled in order: an 8-byte Mac, a 4-byte length, and a fixed 32-byte SSID buffer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure NetworkId
        Public Mac As Int64 'BSSID

        Friend _SSIDLength As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> _
        Friend _SSID() As Byte

        Public Property SSID() As String
            Get
                Try
                    ' Only the first _SSIDLength bytes are decoded. A Nothing buffer or an
                    ' out-of-range length throws, which yields an empty string.
                    Return System.Text.Encoding.UTF8.GetString(_SSID, 0, _SSIDLength)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Friend Set(ByVal value As String)
                ' A fresh 32-byte buffer is made on each set. A UTF-8 SSID longer than 32 bytes is
                ' cut, for example 40 bytes become 32, and the cut can split a multibyte
                ' character.
                _SSID = CType(Array.CreateInstance(GetType(Byte), 32), Byte())
                Dim byts() As Byte = System.Text.Encoding.UTF8.GetBytes(value)
                _SSIDLength = System.Math.Min(byts.Length, _SSID.Length)
                Array.Copy(byts, 0, _SSID, 0, _SSIDLength)
            End Set
        End Property

        Public Function Clone() As NetworkId
            ' The copy shares the same _SSID array, because arrays are references. Setting SSID on
            ' either one gives it a new array and separates them.
            Return New NetworkId With {._SSIDLength = Me._SSIDLength, ._SSID = Me._SSID, .Mac = Me.Mac}
        End Function
    End Structure

#End Region

#Region "Provider Native Interface"
    ''' <summary>
    ''' Marshalled sequentially: NetworkId, password length, a 64-byte password, then the modes and
    ''' integers.
    ''' </summary>
    Friend Structure WLC_NETWORK
        Private _networkId As NetworkId
        Private _passwordLen As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=64)> _
        Private _password() As Byte

        Public Infrastructure As InfrastructureMode
        Public Authentication As AuthenticationMode
        Public Encryption As EncryptionMode

        Public SignalStrength As Integer
        Public Channel As Integer
        Public WepKeyIndex As Integer

        ''' <summary>
        ''' Unique identifier
        ''' </summary>
        ''' <remarks>Alias for networkID.SSID</remarks>
        Public Property SSID() As String
            Get
                Return _networkId.SSID
            End Get
            Friend Set(ByVal value As String)
                _networkId.SSID = value
            End Set
        End Property
        ''' <summary>
        ''' Unique identifier
        ''' </summary>
        ''' <remarks>Alias for networkID.mac</remarks>
        Public Property Mac() As Int64 'BSSID
            Get
                Return _networkId.Mac
            End Get
            Friend Set(ByVal value As Int64)
                _networkId.Mac = value
            End Set
        End Property

        Public Property Password() As String
            Get
                ' The password uses Encoding.Default, unlike the UTF-8 SSID. Min keeps a stored
                ' length from reading past the buffer.
                Return System.Text.Encoding.Default.GetString(_password, 0, System.Math.Min(_password.Length, _passwordLen))
            End Get
            Friend Set(ByVal value As String)
                _password = CType(Array.CreateInstance(GetType(Byte), 64), Byte())

                Dim pwBytes() As Byte = System.Text.Encoding.Default.GetBytes(value)
                ' The length is capped at 63, so the last byte stays zero. For example, a 70-byte
                ' password is stored as its first 63 bytes.
                _passwordLen = System.Math.Min(pwBytes.Length, _password.Length - 1)
                Array.Copy(pwBytes, 0, _password, 0, _passwordLen)
            End Set
        End Property
    End Structure
#End Region


End Class

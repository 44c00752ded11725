' Runs a small TCP web server whose listener follows network availability. A background monitor
' thread checks for the device's own IP address every 3333 ms and, when an address appears or
' disappears, posts a window message to this message window. WndProc then starts or stops the
' listener on the window's thread and raises NetStatusChange. The listener thread accepts sockets,
' posts each remote endpoint as a BSTR for WndProc to report and free, and hands each socket to a
' ConnectionHandler on its own thread. Starting the listener also starts the UDP announcement with
' a comma-separated device string.
Imports System.Threading
Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Class WebServer
	Inherits MessageWindow

	Private sockListener As Socket
	Private ListenerRunning As Boolean = True
	Private NMRunning As Boolean = True
	Private updBrailleData As String = String.Empty		'added 4.0.1.0
	Private updDeviceData As String = String.Empty
	''' <summary>
	''' These three message numbers must stay distinct and must match between the threads that post
	''' them and the cases in WndProc.
	''' </summary>
	Private Const UM_NET_STAT_CHANGED As Integer = &H800 + 1
	Private Const UM_REQ_PAGE_UPDATE As Integer = &H800 + 2
	Private Const UM_WEB_CONNECTION As Integer = &H800 + 3

	Friend WebPageLock As New Object
	Friend DynamicWebRoot As String
	Friend StaticWebRoot As String
	Friend DefaultPage As String

	Friend Port As Integer
	Private Address As IPAddress
	Private EndPoint As IPEndPoint

	Private udpServer As New UdpServer

#Region "events"
	Public Event ServerStarted(ByVal ServerAddress As IPAddress, ByVal ServerPort As Integer)
	Public Event ServerStopped()
	Public Event RequestPageUpdate(ByVal Path As String, ByVal Page As String)
	Public Event WebConnection(ByVal HostIP As String, ByVal HostName As String)
	Public Event NetStatusChange(ByVal Status As Boolean)
#End Region

#Region "properties"
	Public ReadOnly Property MyIpAddress() As IPAddress
		Get
			Return Address
		End Get
	End Property

	Public Property UpdateBrailleData() As String
		Get
			Return updBrailleData
		End Get
		Set(ByVal Value As String)
			updBrailleData = Value
		End Set
	End Property

	Public Property UpdateDeviceData() As String
		Get
			Return updDeviceData
		End Get
		Set(ByVal Value As String)
			updDeviceData = Value
		End Set
	End Property
#End Region

	''' <summary>
	''' Runs on the thread that owns the window, so events raised here reach handlers on that thread
	''' rather than on the monitor or listener threads. For UM_NET_STAT_CHANGED, a WParam of 0 means
	''' the address was lost; any other value means it was gained.
	''' </summary>
	Protected Overrides Sub WndProc(ByRef msg As Microsoft.WindowsCE.Forms.Message)
		Dim hostname As String

		Select Case msg.Msg
			Case UM_NET_STAT_CHANGED
				Select Case msg.WParam.ToInt32
					Case 0
						StopListener()
						RaiseEvent NetStatusChange(False)
					Case Else
						RaiseEvent NetStatusChange(True)
						StartListener()
				End Select
			Case UM_REQ_PAGE_UPDATE
				RaiseEvent RequestPageUpdate("", "")			'fire update queue request
			Case UM_WEB_CONNECTION
				' The listener thread allocates this BSTR with StringToBSTR. It is read and freed
				' here once, so the posting side must not free it.
				hostname = Marshal.PtrToStringBSTR(msg.WParam)
				Marshal.FreeBSTR(msg.WParam)
				RaiseEvent WebConnection(hostname, "")
		End Select
	End Sub

	''' <summary>
	''' Holds the last network state the monitor saw, so a message is posted only on a change, for
	''' example from False to True when an address first appears. StopListener also resets it to
	''' False, so the next check that finds an address posts again and restarts the listener.
	''' </summary>
	Private net_up As Boolean = False

	'start new thread to monitor network status
	Private Sub NetworkMonitorThread()
		While NMRunning
			If GetOwnIPAddress.Length <> 0 Then
				If net_up = False Then
					PostMessage(Microsoft.WindowsCE.Forms.Message.Create(Me.Hwnd, UM_NET_STAT_CHANGED, New IntPtr(1), IntPtr.Zero))
					net_up = True
				End If
				net_up = True
			Else
				If net_up Then
					PostMessage(Microsoft.WindowsCE.Forms.Message.Create(Me.Hwnd, UM_NET_STAT_CHANGED, New IntPtr(0), IntPtr.Zero))
					net_up = False
				End If
				net_up = False
			End If
			' At this interval, a lost or regained address is noticed within about 3.3 seconds.
			Thread.Sleep(3333)
		End While
	End Sub

	Public Sub New(Optional ByVal Port As Integer = 80, Optional ByVal DynamicWebRoot As String = "\", Optional ByVal StaticWebRoot As String = "\Pronto\", Optional ByVal DefaultPage As String = "default.htm")
		Me.Port = Port
		Me.DynamicWebRoot = DynamicWebRoot
		Me.StaticWebRoot = StaticWebRoot
		Me.DefaultPage = DefaultPage
	End Sub

	''' <summary>
	''' Start only launches the monitor. The listener starts once the monitor reports an address.
	''' </summary>
	Public Sub Start()
		NMRunning = True
		With New Thread(AddressOf NetworkMonitorThread)
			.IsBackground = True				'thread is killed when app terminates
			.Priority = ThreadPriority.BelowNormal
			.Start()
		End With
	End Sub

	''' <summary>
	''' Clearing NMRunning ends the monitor loop after its current sleep.
	''' </summary>
	Public Sub [Stop]()
		NMRunning = False
		StopListener()
	End Sub

	'returns empty string if no ip address is found
	Private Function GetOwnIPAddress() As String
		GetOwnIPAddress = ""	'default is no ip

		Try
			Dim ips() As IPAddress = Dns.GetHostEntry(Dns.GetHostName).AddressList 'get ip addresses

			If ips Is Nothing Then Exit Function

			For Each ip As IPAddress In ips
				If ip.ToString <> "192.168.55.101" Then		'bluetooth
					If ip.ToString <> "127.0.0.1" Then		'loopback adapter
						GetOwnIPAddress = ip.ToString		'take the first one we get
						Exit Function
					End If
				End If
			Next
		Catch ex As Exception

		End Try
	End Function

	'listen for connection
	Private Sub ListenerThread()
		Try
			Try
				sockListener.Bind(EndPoint)
				' Allows up to 32 pending connections to queue.
				sockListener.Listen(32)

				While ListenerRunning
					Dim sock As Socket = sockListener.Accept
					' StopListener clears ListenerRunning and closes the socket. Any exception
					' this causes in Accept is swallowed below, and this check stops a socket
					' accepted just before the stop from getting a handler.
					If Not ListenerRunning Then Exit Sub
					Dim remote As String = sock.RemoteEndPoint.ToString
					PostMessage(Microsoft.WindowsCE.Forms.Message.Create(Me.Hwnd, UM_WEB_CONNECTION, Marshal.StringToBSTR(remote), IntPtr.Zero))
					Dim ch As New ConnectionHandler(sock, Me) 'create new thread to handle connection
					With New Thread(AddressOf ch.HandleConnection)	'starts processing thread for accepted connection
						.IsBackground = True			'thread is killed when app terminates
						.Priority = ThreadPriority.BelowNormal
						.Start()
					End With
				End While
			Catch ex As Exception

			End Try
		Finally
			' Closes the listener on every exit path, including the early Exit Sub and any
			' exception.
			sockListener.Close()
		End Try
	End Sub

	' 4.3.0.0: restart listener thread when ip address is lost and regained (otherwise the push path on the droid app breaks)
	' this eliminates the need to restart the app when network is lost and regained
	Private Sub StartListener()
		Dim ipa As String
		' Binding needs a concrete local address, so no listener is created when none is found.
		ipa = GetOwnIPAddress()		'must get own IP first
		If ipa <> "" Then
			Address = IPAddress.Parse(ipa)
			EndPoint = New IPEndPoint(Address, Port)

			sockListener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

			'start new thread to listen for connections
			With New Thread(AddressOf ListenerThread)
				.IsBackground = True				'thread is killed when app terminates
				.Priority = ThreadPriority.BelowNormal
				' The flag is set before the thread starts, so the new loop does not see a False
				' left over from an earlier StopListener.
				ListenerRunning = True
				.Start()
			End With

			RaiseEvent ServerStarted(Me.Address, Me.Port)
			StartUDPServer()
		End If
	End Sub

	Private Sub StopListener()
		ListenerRunning = False

		If sockListener IsNot Nothing Then
			sockListener.Close()
		End If

		udpServer.StopSendIPAndDeviceName()		'added ver 4.3

		RaiseEvent ServerStopped()

		net_up = False
	End Sub

	Private Sub StartUDPServer()
		udpServer.SetMessage(GetDeviceInfoForUDP)
		udpServer.StartSendIPAndDeviceName()
	End Sub

	''' <summary>
	''' Formats each byte as two uppercase hex digits joined by sep. For example, {10, 255} with "-"
	''' gives "0A-FF"; a null array gives an empty string.
	''' </summary>
	Private Function ByteArrayToString(ByVal ar() As Byte, Optional ByVal sep As String = " ") As String
		If ar Is Nothing Then Return String.Empty

		Dim sb As New StringBuilder

		For i As Integer = 0 To ar.Length - 1
			sb.Append(ar(i).ToString("X2"))
			If i < ar.Length - 1 Then sb.Append(sep)
		Next

		Return sb.ToString
	End Function

	Private Function GetDeviceInfoForUDP() As String
		Dim key As RegistryKey
		Dim nbytes As Integer = 0
		Dim bt_name As String

		' nbytes goes into the announcement as the number of information bytes: 40 for the classic
		' device type and 18 for all others.
		If DeviceInfo.DeviceType = DeviceInfo.ProntoDeviceTypes.ProntoClassic Then nbytes = 40 Else nbytes = 18

		key = Registry.LocalMachine.OpenSubKey("Software\EVVELIO\Pronto", True)
		bt_name = ""
		If key IsNot Nothing Then
			bt_name = CStr(key.GetValue("BluetoothName"))
			key.Close()
		End If

		' Builds the string as the IP, a comma, the WLAN MAC as hyphen-separated hex pairs, a
		' comma, the fixed tag, a space, nbytes, a space, and the registry Bluetooth name. The
		' name is empty when the key is missing.
		Dim sb As New StringBuilder

		sb.Append(GetOwnIPAddress())			'ip number
		sb.Append(",")
		sb.Append(ByteArrayToString(DeviceInfo.WLANMac, "-"))
		sb.Append(",")
		sb.Append("Pronto!")
		sb.Append(" ")
		sb.Append(nbytes)				'nof bytes of information terminated with [cr]
		sb.Append(" ")
		sb.Append(bt_name)

		Return sb.ToString
	End Function

End Class

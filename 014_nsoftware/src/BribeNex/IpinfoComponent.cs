using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;



using System.ComponentModel.Design.Serialization;

using nsoftware.core;
using nsoftware.core.j2cs;
using nsoftware.BribeNex;

namespace nsoftware.BribeNex {
	///<summary>
	///<p><b>Summary:
	///</b></p>
	///<p>The component gathers information about network adapters and their network interfaces.</p>
	///<p><b>Description:
	///</b></p>
	///<p>The Ipinfo component allows the user to obtain a list of network adapters and network interfaces. The AdapterIndex property provides information about the AdapterCount network adapters and includes DHCP settings. The adapter can be controlled using the DHCPRelease and DHCPRenew methods. The AdapterIndex property provides information about the network settings of the adapter, including ARP Proxy settings, network interfaces and DNS servers of each adapters.</p>
	///<p> The Ipinfo component can also be used to obtain the hostname and the local IP address of the host from the operating system. The ResolveAddress and ResolveName methods allow the user to resolve a given hostname and return its IP address.</p>
	///<p> The Ipinfo component gathers information about the services supported by the local machine and its network. The ServiceName and ServicePort properties control the service requested. Finally the GetMAC method allow the user to obtain the MAC Address of an IP address, if the IP address is on the local subnet.</p>
	///</summary>
	public class Ipinfo : Component, ipw61l {
		#region Event Handlers
		///<summary>
		/// The signature of the method that 
		/// will handle events raised by the Ipinfo class.
		///</summary>
		public delegate void OnErrorHandler(object sender, IpinfoErrorEventArgs e);
		
		///<summary>
		/// The signature of the method that 
		/// will handle events raised by the Ipinfo class.
		///</summary>
		public delegate void OnRequestCompleteHandler(object sender, IpinfoRequestCompleteEventArgs e);	
		#endregion
		
		/// <summary>
		/// Every property and method forwards to this instance, so it must be non-null for the
		/// component to be usable; the constructor swallows ipw61bn, which can leave it unset.
		/// </summary>
		internal ipw61e2 obj;
		private OnErrorHandler errorHandler;
		private OnRequestCompleteHandler requestCompleteHandler;
		
		#region Constructor/destructor
		/// <summary>
		/// All constructors chain to the two-argument form, so initialization happens in exactly
		/// one place.
		/// </summary>
		public Ipinfo() : this((IContainer)null,(string)null) {}
		public Ipinfo(IContainer container) : this(container, (string)null) {}
		public Ipinfo(string initstr) : this((IContainer)null, initstr) {}
		/// <summary>
		/// The container argument is accepted but never used here, so the component is not added to
		/// it.
		/// </summary>
		public Ipinfo(IContainer container, string initstr) {
			if (container != null) container.Add(this);
			// A null init string is passed on as an empty string, so the call below always
			// receives a non-null value.
			string unlicensedMessage = initstr;
			try {
				// The component passes itself twice; as ipw61l it receives the error and
				// request-complete callbacks through the interface methods below.
				obj = new ipw61e2(this, this);
				// These four calls push the initial values that the PendingRequests, ServiceName,
				// ServicePort and ServiceProtocol setters would otherwise send, before any caller
				// can touch them.
				obj.cu(0);
				obj.b0("");
				obj.cv(0);
				obj.b4("");
			}
			
			catch (ipw61bn ) {}
			
			
			// This runs after the try block, even when construction threw ipw61bn and obj may be
			// null.
			if(unlicensedMessage != null) ipw61c8.checkLicense(15, typeof(Ipinfo), unlicensedMessage);
			else ipw61c8.checkLicense(15, typeof(Ipinfo), "");
		}
		/// <summary>
		/// This assumes obj was created; if the constructor failed before assigning it, this call
		/// throws NullReferenceException.
		/// </summary>
		private void MyDispose() {
			obj.Dispose();
		}
		/// <summary>
		/// The finally block makes sure the base Component disposal still runs when releasing obj
		/// throws.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {
				MyDispose();
			} finally {
				base.Dispose(disposing);
			}
		}
		#endregion
		#region Events
		/// <summary>
		/// The add and remove accessors are synchronized on the instance, so subscribing from
		/// several threads cannot lose a handler during the delegate combine.
		/// </summary>
		public event OnErrorHandler OnError {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				errorHandler += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				errorHandler -= value;
			}
		}
		
		public event OnRequestCompleteHandler OnRequestComplete {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				requestCompleteHandler += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				requestCompleteHandler -= value;
			}
		}
		
		/// <summary>
		/// This is the callback from obj for errors; when no handler is attached, the event data is
		/// never built.
		/// </summary>
		void ipw61l.n(int errorCode, ipw61s description) {
			// The field is read here and again at the call, without the lock the accessors take,
			// so a concurrent removal between the two reads can null it.
			if (errorHandler != null) {
				IpinfoErrorEventArgs e = new IpinfoErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);
				try {
					errorHandler(this, e);
				} catch (Exception ex) {
					ipw61bn wrapped = new ipw61bn(ex);
					if (!obj.hh()) throw wrapped;
				}
			}
		}
		
		/// <summary>
		/// This overload is told apart from the error callback only by its extra int parameter; the
		/// request id ties the event to the value RequestId held when the request was made.
		/// </summary>
		void ipw61l.n(int requestId, int statusCode, ipw61s description) {
			if (requestCompleteHandler != null) {
				IpinfoRequestCompleteEventArgs e = new IpinfoRequestCompleteEventArgs();
				e._RequestId = requestId;
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					requestCompleteHandler(this, e);
				} catch (Exception ex) {
					ipw61bn wrapped = new ipw61bn(ex);
					// Same rule as the error callback: a handler exception reaches the caller only
					// when obj.hh() is false.
					if (!obj.hh()) throw wrapped;
				}
			}
		}
		#endregion
		#region Properties
		/// <summary>
		/// The getter always returns an empty string and the setter ignores its value.
		/// </summary>
		public string About {
			get {
				string retVal = "";
				
				
				return retVal;
			}
			set {
				
			}
		}
		
		
		
		
		///<summary>
		///<p>The number of network adapters configured on the local machine.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property allows the user to determine the number of network adapters configured on the local machine. Depending of the Windows version, a single network interface can be bound to more than one adapters.</p>
		///<p> Adapters are numbered from 1 to AdapterCount in the order that they are reported by the operating systemand may change depending on the system configuration. </p>
		///</summary>
		
		
		[DefaultValue(0)]
		
		
		public int AdapterCount {
			get {
				int retVal = obj.eq();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		
		///<summary>
		///<p>The description of the current network adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property gives information about the network adapter.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterDescription {
			get {
				string retVal = obj.e2();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The device index of the current network adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is set when the network adapter has the DHCP protocol enabled. The device index identifies the adapter and is required for DHCP requests. If the network adapter is not supported by the DHCP protocol, an exception will be returned.</p>
		///</summary>
		
		
		[DefaultValue(0)]
		
		
		public int AdapterDeviceIndex {
			get {
				int retVal = obj.d8();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>Flag indicating whether DHCP is enabled on the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is true if the current network adapter uses the DHCP protocol to obtain its network information. Otherwise it's false. </p>
		///</summary>
		
		
		[DefaultValue(false)]
		
		
		public bool AdapterDHCPEnabled {
			get {
				bool retVal = obj.e0();
				
				
				return retVal;
				
			}
		}

		
		
		
		

		
		
		
		///<summary>
		///<p>The IP address of the DHCP server for the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the IP address of the DHCP server used for the current adapter. If the AdapterDHCPEnabled property is false, this property will be empty.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterDHCPServer {
			get {
				string retVal = obj.d9();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The IP address of the network gateway on the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is used to determine the IP address of the default network gateway for the current adapter. This property should never be empty.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterGateway {
			get {
				string retVal = obj.ej();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The index of the network adapter currently being queried.</p>
		///<p><b>Description:
		///</b></p>
		///<p> The AdapterIndex property allows the user the set the active network adapter. Each of the other adapter properties provide information about the specified network adapter.</p>
		///</summary>
		
		
		[DefaultValue(1)]
		
		
		public int AdapterIndex {
			get {
				int retVal = obj.ee();
				
				
				return retVal;
				
			}
			// Every setter converts the internal ipw61bn into BribeNexIpinfoException, so callers
			// only see the public exception type.
			set {
				try {
					// All Adapter* getters read the adapter this index selects, so set it before
					// reading them.
					obj.ct(value);
				}
				
				catch (ipw61bn e) {
					throw new BribeNexIpinfoException(e);
				}
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The IP address of the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the IP address of the current network adapter.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterIPAddress {
			get {
				string retVal = obj.e4();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The time when the current DHCP lease for the adapter expires.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property contains the date and time when the DHCP lease for the current adapter expires. DHCP requires the DHCP server to periodically renew the lease in order to keep the network connection active. The DHCP server controls excatly how often the DHCP lease much be renewed which can be anywhere from a few hours to 10 or more years. In some cases the lease will expires after a fixed amount of time.</p>
		///<p> If the AdapterDHCPEnabled property is false the this property will be empty.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterLeaseExpires {
			get {
				string retVal = obj.er();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The time when the last DHCP lease for the current adapter was obtained.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property contains the date and time that the latest DHCP lease for the current adapter was obtained. This lease is used to configure the current adapter and is controlled by the DHCP server. While this property updates the date and time that the last lease was obtained, the duration of this is lease is controlled by the DHCP server and can be obtained from the LeaseExpires property.</p>
		///<p> If the AdapterDHCPEnabled property is false then this property will be empty. </p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterLeaseObtained {
			get {
				string retVal = obj.el();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The name of the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the name of the current network adapter.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterName {
			get {
				string retVal = obj.eu();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>All additional IP addresses associated with the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property contains all additional IP addresses assoicated with the current network adapter. </p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterOtherIPAddresses {
			get {
				string retVal = obj.ec();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The physical address (MAC address) of the current network adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property contains the physical address (MAC address) of the current network adapter.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterPhysicalAddress {
			get {
				string retVal = obj.e3();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The IP address of the primary WINS server for the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the IP address of the primary WINS server configured on the current adapter.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterPrimaryWINSServer {
			get {
				string retVal = obj.e8();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The IP address of the second WINS server for the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the IP address of the second WINS server configured on the current adapter. The second server is used if the first WINS server is not reachable.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterSecondaryWINSServer {
			get {
				string retVal = obj.e5();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The subnet mask used by the current network adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the subnet mask asigned to the current network adapter.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterSubnetMask {
			get {
				string retVal = obj.e7();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The type of network adapter interface.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property contains a human-readable string identifying the type of interface.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string AdapterType {
			get {
				string retVal = obj.ep();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>Flag indicating whether or not WINS is enabled on the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is true if WINS is enabled on the current adapter. Otherwise it is false.</p>
		///</summary>
		
		
		[DefaultValue(false)]
		
		
		public bool AdapterUsesWINS {
			get {
				bool retVal = obj.e1();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>Flag indicating whether or not the current network adapter is using ARP (Address Resolution Protocol) to resolve IP addresses.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is true if the current network adapter supports ARP and is enabled. Otherwise it is false.</p>
		///</summary>
		
		
		[DefaultValue(false)]
		
		
		public bool ARPProxy {
			get {
				bool retVal = obj.ea();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The name of the DHCP scope used by the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is provided for Windows NT/2000 computers. It contains the scope ID for the current network adapter. Otherwise it is empty.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string DHCPScope {
			get {
				string retVal = obj.fc();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>Flag indicates whether or not DNS is enabled on the network.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is true when at least one of the adapter on the network has DNS enabled.</p>
		///</summary>
		
		
		[DefaultValue(false)]
		
		
		public bool DNSEnabled {
			get {
				bool retVal = obj.ey();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The IP address of the server from which the host got its name.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is used only on Windows 9x computers. It identifies the IP address of the server that the current computer got its name from if DNS is used.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string DNSServer {
			get {
				string retVal = obj.fd();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The domain name of the host where the component is run.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the domain name of the current host.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string DomainName {
			get {
				string retVal = obj.fa();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The IP address of the host to resolve.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property determines the IP address to get the hostname and aliases of.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string HostAddress {
			get {
				string retVal = obj.ex();
				
				
				return retVal;
				
			}
			set {
				try {
					obj.b1(value);
				}
				
				catch (ipw61bn e) {
					throw new BribeNexIpinfoException(e);
				}
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The hostname (if exists) of the HostAddress.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is populated with the hostname defined by the HostAddress.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string HostAliases {
			get {
				string retVal = obj.et();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The name of the host on which the Ipinfo component is run.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is the name of the host where the component is currently running.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string HostName {
			get {
				string retVal = obj.eg();
				
				
				return retVal;
				
			}
			set {
				try {
					obj.b5(value);
				}
				
				catch (ipw61bn e) {
					throw new BribeNexIpinfoException(e);
				}
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The IP address of the local host.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the IP address of the current host. If the hostname of the local host has been defined and if the hostname exists it will return the IP address of the hostname. If not, the IP address defined for the local host along with LocalHost (127.0.0.1) are returned.</p>
		///<p> To resolve the local host name using DNS, it must be defined in the network adapter properties.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string LocalHost {
			get {
				string retVal = obj.ew();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The NetBIOS node type of the local host.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the NetBIOS node type of the current host.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string NodeType {
			get {
				string retVal = obj.ev();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>Other IP addresses associated with the local host.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies other IP addresses associated with the current host. It checks all network interfaces of all adapters and also makes a DNS lookup if possible</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string OtherAddresses {
			get {
				string retVal = obj.e9();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The other DNS servers available.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property lists all other DNS servers available on the network. If the current adapter only has one DNS server, this property will be empty.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string OtherDNSServers {
			get {
				string retVal = obj.eb();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The number of pending requests active at this point in time.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the number of requests that are being processed. It includes DHCP and ARP requests. This property can be set to limit the number of requests.</p>
		///</summary>
		
		
		[DefaultValue(0)]
		
		
		public int PendingRequests {
			get {
				int retVal = obj.fe();
				
				
				return retVal;
				
			}
			// This writes through the same call the constructor uses to start the value at zero.
			set {
				try {
					obj.cu(value);
				}
				
				catch (ipw61bn e) {
					throw new BribeNexIpinfoException(e);
				}
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The unique RequestId for a specific request.</p>
		///<p><b>Description:
		///</b></p>
		///<p> The RequestId property is assigned to the Ipinfo component after a request has been made at which point the request becomes pending. A unique RequestId is assigned to each pending request and this id is specified as a parameter in the RequestComplete event indicating the completion of that request.</p>
		///</summary>
		
		
		[DefaultValue(0)]
		
		
		public int RequestId {
			get {
				int retVal = obj.ed();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>Flag indicates whether or not routing is enabled on the network</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property is true if routing is enabled on the network. Otherwise it is false.</p>
		///</summary>
		
		
		[DefaultValue(false)]
		
		
		public bool RoutingEnabled {
			get {
				bool retVal = obj.ez();
				
				
				return retVal;
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>The other names by which the service defined by ServiceName and ServicePort is known.</p>
		///<p><b>Description:
		///</b></p>
		///<p> A service can be known by different names, as defined by the service database. This property will contain the list of these names, separated by a blank space (" "). If other names for the service exist, this property will be populated after the ServiceName and ServicePort properties have been initialized.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string ServiceAliases {
			get {
				string retVal = obj.fb();
				
				
				return retVal;
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The name of the service want to get informations about.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property identifies the primary name of the service that the Ipinfo works with. A service is identified by a name from the standardized list of services (/etc/services for UNIX) eg. ssh, ftp, mysql, smtp or a port number must be supplied in the ServicePort property. The supplied service information will be used to provide the other service names present on the computer.</p>
		///<p> A change in ServiceName will reset ServicePort.</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string ServiceName {
			get {
				string retVal = obj.ei();
				
				
				return retVal;
				
			}
			// According to the documentation, changing the name resets ServicePort, so set
			// ServicePort after ServiceName, not before.
			set {
				try {
					obj.b0(value);
				}
				
				catch (ipw61bn e) {
					throw new BribeNexIpinfoException(e);
				}
				
			}
		}

		
		



		
		
		
		///<summary>
		///<p>Returns the port of the service specified by ServiceName.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property returns the port number of the service specified by ServiceName. The ServiceName property must be containing a valid service name before ServicePort will return a valid number. Conversely, this property can also be set to a port number instead of setting ServiceName. If the port number exists, and there is a service name associated with the specified port, ServiceName will be set to the corresponding value.</p>
		///</summary>
		
		
		[DefaultValue(0)]
		
		
		public int ServicePort {
			get {
				int retVal = obj.ek();
				
				
				return retVal;
				
			}
			// According to the documentation, a known port also sets ServiceName, so the last one
			// assigned decides which service is described.
			set {
				try {
					obj.cv(value);
				}
				
				catch (ipw61bn e) {
					throw new BribeNexIpinfoException(e);
				}
				
			}
		}

		
		
		

		
		
		
		///<summary>
		///<p>The protocol (UDP or TCP) used by the service specified in ServiceName and ServicePort.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This property allows the user to specify the protocol listed in eg. /etc/services (UNIX) for the service specified in ServiceName and ServicePort. The valid values are tcp and udp (lower case only). By default, it is not set to a valid protocol (NONE)</p>
		///</summary>
		
		
		[DefaultValue("")]
		
		
		public string ServiceProtocol {
			get {
				string retVal = obj.eh();
				
				
				return retVal;
				
			}
			set {
				try {
					obj.b4(value);
				}
				
				catch (ipw61bn e) {
					throw new BribeNexIpinfoException(e);
				}
				
			}
		}

		#endregion
		#region Public Methods
		/// <summary>
		/// The string is converted to the internal string type and back, and an empty result comes
		/// back as a string, not null.
		/// </summary>
		public string Config(string configurationString) {
			try {
				return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
			}
			
			catch (ipw61bn e) {
				throw new BribeNexIpinfoException(e);
			}
			
		}
		///<summary>
		///<p>This method will attempt to release DHCP settings on the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This method will release the lease with the DHCP server. This method only works under following conditions:</p>
		///<p> If this method is called on a network that is using the IPRoute driver, the IPRoute driver will be reset.</p>
		///<p> If this method is called on a network that has the DCHP protocol enabled; the IP settings for the adapter will be released.</p>
		///</summary>		
		
		
		public void DHCPRelease() {
			try {
				obj.es();
			}
			
			catch (ipw61bn e) {
				throw new BribeNexIpinfoException(e);
			}
			
		}

		///<summary>
		///<p>This method will attempts to renew DHCP settings on the current adapter.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This method will attempt to renew the DHCP lease with the DHCP server. If the current adapter does not use the DHCP protocol, an exception will be thrown. </p>
		///</summary>		
		
		
		public void DHCPRenew() {
			try {
				obj.ef();
			}
			
			catch (ipw61bn e) {
				throw new BribeNexIpinfoException(e);
			}
			
		}

		///<summary>
		///<p>Allows the underlying stack to process events.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This method allows the supporting service to trigger all pending events.</p>
		///</summary>		
		
		
		public void DoEvents() {
			// Error and request-complete events are raised from inside this call, so handlers run
			// on the thread that calls it.
			try {
				obj.ha();
			}
			
			catch (ipw61bn e) {
				throw new BribeNexIpinfoException(e);
			}
			
		}

		///<summary>
		///<p>This method will resolve the MAC address of the supplied IP address.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This method will query the network stack for the MAC address an IP address. It will return an exception if the MAC address of the supplied IP address cannot be found. </p>
		///<p> Since this method relies on ARP requests to identify the network node, this method will only work for nodes on the same subnet as the network adapter.</p>
		///</summary>		
	    
		
		
		public string GetMAC(string IPAddress) {
			try {
				return obj.b3(IPAddress);
			}
			
			catch (ipw61bn e) {
				throw new BribeNexIpinfoException(e);
			}
			
		}

		///<summary>
		///<p>This method resets the Ipinfo instance back to its starting state and cancels all operations that are in progress.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This method returns the component back to its starting state, as it was immediately after it was initialized.</p>
		///</summary>		
		
		
		public void Reset() {
			try {
				obj.eo();
			}
			
			catch (ipw61bn e) {
				throw new BribeNexIpinfoException(e);
			}
			
		}

		///<summary>
		///<p>This method allows the user to lookup an IP address from the local DNS cache for the supplied hostname.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This method will resolve a hostname into an IP address through the local DNS cache.</p>
		///</summary>		
		
		
		public string ResolveAddress(string hostAddress) {
			try {
				return obj.b2(hostAddress);
			}
			
			catch (ipw61bn e) {
				throw new BribeNexIpinfoException(e);
			}
			
		}

		///<summary>
		///<p>This method allows the user to resolve the IP address of a host name.</p>
		///<p><b>Description:
		///</b></p>
		///<p> This method will resolve a hostname into an IP address through the local DNS cache.</p>
		///</summary>		
		
		
		public string ResolveName(string hostName) {
			try {
				return obj.b6(hostName);
			}
			
			catch (ipw61bn e) {
				throw new BribeNexIpinfoException(e);
			}
			
		}

		#endregion
	}
}

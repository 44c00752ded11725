namespace nsoftware.BribeNex {
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Security.Permissions;

/// <summary>Provides trace route information from the local host to a remote host.</summary>
///
/// <remarks>
/// Traceroute provides the user with information about the intermediate routers between
/// the local host and some remote host on the Internet.
/// 
/// Most routers will respond with an ICMP_TIMEOUT packet when the hop count expires.
/// This allows Traceroute to compute the route to the remote host. A hop is a connection
/// between two routers. In general the greater the number of hops between two network hosts, the
/// more time it will take for data to travel between the two. Any firewalls along the way
/// will drop ICMP packets.
/// </remarks>
public class Traceroute : System.ComponentModel.Component, nsoftware.core.ipw61dk {
	private static readonly Object licenseManagerLock = new Object();

//The component obj.
internal nsoftware.core.ipw61c6 obj = null;

	private static Object GetHttpContextBase() {
		Object m = null;
		return m;
	}
	private static Object GetHttpContext() {
		try {
			return GetHttpContextBase();
		} catch {
			return null;
		}
	}
	private static bool FromLocalHostBase() {
		bool m = false;
		return m;
	}
	private static bool FromLocalHost() {
		bool r;
		try {
			r = FromLocalHostBase();
		} catch {
			r = false;
		}
		return r;
	}

	public Traceroute() : this(null, null) {  }
	public Traceroute(System.ComponentModel.IContainer container) : this(container, null) {  }
	public Traceroute(String initstr) : this(null, initstr) {  }
	/// <summary>
	/// All public constructors end here; the container argument is not stored.
	/// </summary>
	public Traceroute(System.ComponentModel.IContainer container, String initstr) {
		if (container != null) container.Add(this);
		String j2cs_is = initstr;
		try {
			obj = new nsoftware.core.ipw61c6(this, this);
			// The indexers must be built after obj exists, because each one keeps the core object
			// passed in here.
			HopHostAddress = new HopHostAddressIndexer(obj);
			HopHostName = new HopHostNameIndexer(obj);
			HopTime = new HopTimeIndexer(obj);
			// Matches the DefaultValue attributes: HopLimit 64, HopTimeout 10 seconds,
			// ResolveNames false, Timeout 60 seconds.
			obj.cw(64);
			obj.cx(10);
			obj.cf(false);
			obj.a2(60);
		}
		catch (nsoftware.core.ipw61bn e) {
		}
		if (j2cs_is != null) {
			nsoftware.core.ipw61c8.checkLicense(48, typeof(Traceroute), j2cs_is);
		}
		else {
			nsoftware.core.ipw61c8.checkLicense(48, typeof(Traceroute), "");
		}
	}

	private void MyDispose() {
		obj.Dispose();
	}

	/// <summary>
	/// The finally keeps base disposal running even if the core Dispose throws.
	/// </summary>
	protected override void Dispose(bool disposing) {
		try {
			MyDispose();
		}
		finally {
			base.Dispose(disposing);
		}
	}

	public string About {
		get { 
			String r = "";
			return r;
		}
		set {}
	}


	/// <summary>Fired when information is available about trace route failures.</summary>
	///
	/// <remarks>
	/// The Error event is fired in case of exceptional conditions (errors) during
	/// processing.
	/// 
	/// ErrorCode contains an error code Description is a textual 
	/// description of the code.
	/// </remarks>
	public delegate void OnErrorHandler(object sender, TracerouteErrorEventArgs e);
	public event OnErrorHandler OnError;
	
	/// <summary>Fires when a remote host has been discovered.</summary>
	///
	/// <remarks>
	/// This event is fired when a response has been received from the current hop.
	/// </remarks>
	public delegate void OnHopHandler(object sender, TracerouteHopEventArgs e);
	public event OnHopHandler OnHop;
	
	/// <summary>Fired when a remote host is resolved to its fully-qualified domain name.</summary>
	///
	/// <remarks>
	/// When ResolveNames is set to true this event will fire for each each hop to resolve the remote host.
	/// If the host could not be resolved relative to the current host then the status code will be a non-zero
	/// value.
	/// </remarks>
	public delegate void OnHopResolvedHandler(object sender, TracerouteHopResolvedEventArgs e);
	public event OnHopResolvedHandler OnHopResolved;
	
	void nsoftware.core.ipw61dk.ah(int errorCode, nsoftware.core.j2cs.ipw61s description) {
		if (this.OnError != null) {
			TracerouteErrorEventArgs e = new TracerouteErrorEventArgs();
			e._ErrorCode = errorCode;
			e._Description = nsoftware.core.j2cs.ipw61s.c(description);
			try {
				OnError(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				// A handler's exception is rethrown only while obj.hh() is false; otherwise it is
				// dropped.
				if (!obj.hh()) {
					throw ex2;
				}
			}
		}
	}

	void nsoftware.core.ipw61dk.ah(int hopNumber, nsoftware.core.j2cs.ipw61s hostAddress, int duration) {
		if (this.OnHop != null) {
			TracerouteHopEventArgs e = new TracerouteHopEventArgs();
			e._HopNumber = hopNumber;
			e._HostAddress = nsoftware.core.j2cs.ipw61s.c(hostAddress);
			e._Duration = duration;
			try {
				OnHop(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
		}
	}

	void nsoftware.core.ipw61dk.ah(int hopNumber, int statusCode, nsoftware.core.j2cs.ipw61s hopHostName) {
		if (this.OnHopResolved != null) {
			TracerouteHopResolvedEventArgs e = new TracerouteHopResolvedEventArgs();
			e._HopNumber = hopNumber;
			e._StatusCode = statusCode;
			e._HopHostName = nsoftware.core.j2cs.ipw61s.c(hopHostName);
			try {
				OnHopResolved(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
		}
	}

	/// <summary>The number of hops to trace.</summary>
	///
	/// <remarks>
	/// HopCount represents the number of hops to the remote host.  HopCount is often used as the
	/// index into the array of classes. This value cannot be changed.
	/// 
	/// Example usage:
	/// <code>
	/// for (i = 0; i &lt; traceroute.HopCount; i++)
	/// {
	/// 	Console.WriteLine("{0,3} {1,-20} {2} ms", i, traceroute.HopHostAddress[i], traceroute.HopTime[i]);
	/// }
	/// </code>
	/// </remarks>
	[DefaultValue(0)]
	public int HopCount {
		// Read-only; there is no setter, so the count comes only from the core.
		get {
			int r = obj.ec();
			return r;
		}
	}
	
	/// <summary>
	/// Forwards reads to the core object; an index outside 0 to HopCount-1 surfaces as
	/// BribeNexTracerouteException when the core rejects it.
	/// </summary>
	public class HopHostAddressIndexer {
		private nsoftware.core.ipw61c6 obj = null;
		
		internal HopHostAddressIndexer(object obj) {
			this.obj = (nsoftware.core.ipw61c6)obj;
		}

	/// <summary>IP addresses along the path from the local host to remote host.</summary>
	///
	/// <remarks>
	/// HopHostAddress indicates the IP address of the machine(router) at a given distance from the local
	/// host.  Each active hop is expressed in standard address dot notation.  The distance is 
	/// identified by an index, which may range from (HopCount-1) to zero.
	/// 
	/// Example usage:
	/// <code>
	/// for (i = 0; i &lt; Traceroute1.HopCount; i++)
	/// {
	/// 	Console.WriteLine("{0,3} {1,-20} {2} ms", i, Traceroute1.HopHostAddress[i], Traceroute1.HopTime[i]);
	/// }
	/// </code>
	/// </remarks>
	public string this[int index] {
			get {
				try {
					return obj.cy(index);
				}
				catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexTracerouteException(e);
				}
			}
		}
	
	}
	public HopHostAddressIndexer HopHostAddress {
		get {
			HopHostAddressIndexer val = _HopHostAddress;
			return val;
		}
		// The setter can replace the indexer, including with null, which would break
		// HopHostAddress[i] reads.
		set {
			_HopHostAddress = value;
		}
	}
	/// <summary>An index which returns an indicator based on an input.</summary>
	private HopHostAddressIndexer _HopHostAddress;

	public class HopHostNameIndexer {
		private nsoftware.core.ipw61c6 obj = null;
		
		internal HopHostNameIndexer(object obj) {
			this.obj = (nsoftware.core.ipw61c6)obj;
		}

	/// <summary>Resolved host name of the current hop.</summary>
	///
	/// <remarks>
	/// HopHostName contains the name of the machine (router) reached during the trip to the
	/// remote host after resolution.
	/// </remarks>
	public string this[int index] {
			get {
				try {
					// Names exist only when resolution ran, so with ResolveNames false entries may
					// be empty.
					return obj.cu(index);
				}
				catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexTracerouteException(e);
				}
			}
		}
	
	}
	public HopHostNameIndexer HopHostName {
		get {
			HopHostNameIndexer val = _HopHostName;
			return val;
		}
		set {
			_HopHostName = value;
		}
	}
	/// <summary>An array containing resolved host names for each hop.</summary>
	private HopHostNameIndexer _HopHostName;

	/// <summary>The total number of hops allowable per trace.</summary>
	///
	/// <remarks>
	/// HopLimit represents the number of hops that the packet allows
	/// before it gives up and terminates the connection.
	/// 
	/// </remarks>
	[DefaultValue(64)]
	public int HopLimit {
		get {
			int r = obj.ee();
			return r;
		}
		set {
			try {
				obj.cw(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTracerouteException(e);
			}
		}
	}
	
	public class HopTimeIndexer {
		private nsoftware.core.ipw61c6 obj = null;
		
		internal HopTimeIndexer(object obj) {
			this.obj = (nsoftware.core.ipw61c6)obj;
		}

	/// <summary>The number of milliseconds it took to reach the current hop.</summary>
	///
	/// <remarks>
	/// HopTime indicates the amount of time taken for a specific hop to reply
	/// to a router.  It is expressed in milliseconds.
	/// </remarks>
	public int this[int index] {
			get {
				try {
					// The value is in milliseconds, taken from the core for the given hop index.
					return obj.cv(index);
				}
				catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexTracerouteException(e);
				}
			}
		}
	
	}
	public HopTimeIndexer HopTime {
		get {
			HopTimeIndexer val = _HopTime;
			return val;
		}
		set {
			_HopTime = value;
		}
	}
	/// <summary>Length of time the current hop takes to respond.</summary>
	private HopTimeIndexer _HopTime;

	/// <summary>Number of seconds to elapse before a hop is considered as timed out.</summary>
	///
	/// <remarks>
	/// HopTimeout indicates the amount of time in seconds to wait before a packet is considered timed out. 
	/// 
	/// </remarks>
	[DefaultValue(10)]
	public int HopTimeout {
		get {
			int r = obj.eb();
			return r;
		}
		set {
			try {
				obj.cx(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTracerouteException(e);
			}
		}
	}
	
	/// <summary>The local host name or IP address of the user.</summary>
	///
	/// <remarks>
	/// Set this property to the host name or IP address of a network interface (such as a NIC or modem) on
	/// the local machine to bind to. If left empty the component will attempt to bind to any (default) network
	/// interface.
	/// 
	/// This property must be in the format of a standard 32 bit IP address expressed in &quot;.&quot; notation, or a
	/// valid host name.
	/// 
	/// 
	/// </remarks>
	[DefaultValue("")]
	public string LocalHost {
		get {
			String r = obj.e7();
			return r;
		}
		set {
			try {
				obj.b2(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTracerouteException(e);
			}
		}
	}
	
	/// <summary>The destination for the Traceroute run.</summary>
	///
	/// <remarks>
	/// RemoteHost is the dotted IP address of the remote target host or
	/// a valid hostname.  This property is the same as the parameter to
	/// the TraceTo method.
	/// 
	/// This property allows the person using this class to specify to the class the remote host
	/// we are trying to reach.
	/// </remarks>
	[DefaultValue("")]
	public string RemoteHost {
		get {
			String r = obj.fi();
			return r;
		}
		set {
			try {
				obj.b1(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTracerouteException(e);
			}
		}
	}
	
	/// <summary>Specifies whether to perform a reverse DNS lookup (RDNS) on each hop.</summary>
	///
	/// <remarks>
	/// When ResolveNames parameter is set to True, Traceroute will
	/// perform a Reverse DNS Lookup on the hosts to get their respective fully qualified
	/// domain names. Setting the ResolveNames property can greatly increase the length of time
	/// required to complete a trace to a host. Turning off this parameter will result in faster responses.
	/// </remarks>
	[DefaultValue(false)]
	public bool ResolveNames {
		get {
			bool r = obj.ef();
			return r;
		}
		set {
			try {
				obj.cf(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTracerouteException(e);
			}
		}
	}
	
	/// <summary>A timeout for the component.</summary>
	///
	/// <remarks>
	/// This property includes a timeout (in seconds) for the component. By default, the timeout 
	/// is set to 60 seconds.
	/// 
	/// If the timeout expires prior to the completion of a particular
	/// action call, then the component performs one of two actions.
	/// By default, the component will return an error to let
	/// the calling application know that the call did not succeed.
	/// Alternatively, the component will simply return whatever
	/// results it has from the operation it was performing
	/// (leaving the client to decide what to do with the incomplete 
	/// results).
	/// 
	/// To specify which action the component should take, use
	/// the property. By default, the TimeoutIsError property is set to
	/// to True,
	/// meaning that the control will throw an exception upon timeout.
	/// However, if you prefer the alternative behavior, you can set 
	/// TimeoutIsError to
	/// False.
	/// A value of 0 for the Timeout indicates that no timeout will occur (i.e. the component will run until completion).
	/// 
	/// 
	/// 
	/// </remarks>
	[DefaultValue(60)]
	public int Timeout {
		get {
			int r = obj.ab();
			return r;
		}
		set {
			try {
				obj.a2(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTracerouteException(e);
			}
		}
	}
	
	/// <summary>Set or retrieve a configuration setting.</summary>
	///
	/// <remarks>
	/// Config is a generic mechanism for setting or retrieving various settings from within
	/// the control. Normally you will never have to use the Config method. 
	/// </remarks>
	public string Config(string configurationString) {
		try {
			return nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e(configurationString)));
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTracerouteException(e);
		}
	}
	
	/// <summary>Processes events from the internal message queue.</summary>
	///
	/// <remarks>
	/// DoEvents processes events from the internal message queue. This can be useful when waiting for a method to finish.
	/// Note that only certain events will be processed in this way.
	/// </remarks>
	public void DoEvents() {
		try {
			obj.ha();
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTracerouteException(e);
		}
	}
	
	/// <summary>Interrupts the current action.</summary>
	///
	/// <remarks>
	/// Interrupt will cease all tracerouting immediately.
	/// </remarks>
	public void Interrupt() {
		try {
			obj.ed();
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTracerouteException(e);
		}
	}
	
	/// <summary>Trace the physical network route to a host.</summary>
	///
	/// <remarks>
	/// TraceTo is called to initiate a network route trace to a remote host.
	/// The host parameter must either be a dotted IP address or a
	/// valid hostname.  This parameter has the same effect as the RemoteHost property.
	/// </remarks>
	public void TraceTo(string host) {
		try {
			// The host is passed to the core as is; by the docs it acts the same as setting
			// RemoteHost.
			obj.b0(host);
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTracerouteException(e);
		}
	}
	}
	}

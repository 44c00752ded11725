namespace nsoftware.BribeNex {

/// <summary>The event arguments for the connection status event.</summary>
public class SnppConnectionStatusEventArgs : System.EventArgs
{
	internal string _ConnectionEvent;
	/// <summary>
	/// This defines the return string, or event, that the SNPP server sends to the class.
	/// </summary>
	public string ConnectionEvent { get {
		string toReturn = _ConnectionEvent;
		return toReturn;
	} }
	internal int _StatusCode;
	/// <summary>
	/// The integer code that is reflected in the return string.
	/// </summary>
	public int StatusCode { get {
		int toReturn = _StatusCode;
		return toReturn;
	} }
	internal string _Description;
	/// <summary>
	/// Contains the full return string from the server.
	/// </summary>
	public string Description { get {
		string toReturn = _Description;
		return toReturn;
	} }
}

/// <summary>The event arguments for the error event.</summary>
public class SnppErrorEventArgs : System.EventArgs
{
	internal int _ErrorCode;
	/// <summary>
	/// A code indicating the type of error.
	/// </summary>
	public int ErrorCode { get {
		int toReturn = _ErrorCode;
		return toReturn;
	} }
	internal string _Description;
	/// <summary>
	/// An explanation of the error.
	/// </summary>
	public string Description { get {
		string toReturn = _Description;
		return toReturn;
	} }
}

/// <summary>The event arguments for the PI trail event.</summary>
public class SnppPITrailEventArgs : System.EventArgs
{
	internal int _Direction;
	/// <summary>
	/// This parameter shows which PI direction is being reported by the class.
	/// </summary>
	public int Direction { get {
		int toReturn = _Direction;
		return toReturn;
	} }
	internal string _Message;
	/// <summary>
	/// This parameter contains the actual bytes being sent or received by the class.
	/// </summary>
	public string Message { get {
		string toReturn = _Message;
		return toReturn;
	} }
}

/// <summary>The Internet pager class.
/// </summary>
/// <remarks>
///  Snpp is used to send pager messages through an SNPP server.<br><br>
///
///  <b>Client Use</b><br>
///  Snpp is a client implementation of the Simple Network Paging Protocol, RFC-1861.<br>
///  For more information about SNPP( Simple Network Paging Protocol), go to  http://www.faqs.org/rfcs/rfc1861.html.<br><Br>
///
///  <b>Sending Pager Messages</b><br>
///  Snpp is streamlined to easily send messages to a destination. All you need to do is set the CallerId , ServerName , PagerId , and Message properties. The CallerId and Message properties should be self-explanatory: the entity sending the message and the message itself, respectively.
///  The PagerId is where the message is going and expects an ID (e.g.,"4165551212"). For information on how to use the Command property, go to http://www.faqs.org/rfcs/rfc1861.html.<br><br>
///
///   <b>Firewall and Proxy Servers</b><br>
///  The FirewallType, FirewallHost, FirewallPort, FirewallUser and FirewallPassword properties control the handling of firewalls. FirewallType indicates the type of firewall or proxy server being used and FirewallHost indicates its name or IP address. FirewallPort indicates the port used for the named access device; if it is set to zero, the default port for the relevant FirewallType is used.
///  Use the FirewallUser and FirewallPassword to set a username and password to authenticate to the firewall before you attempt to connect to the remote host.<br><br>
///
///  <b>Error Handling</b>
///  Errors reported by Snpp are thrown as BribeNexSnppException.<br><br>
///
///  Snpp can also generate errors from within events.<br>
///</remarks>
public class Snpp : System.ComponentModel.Component, nsoftware.core.ipw61ab {
	internal nsoftware.core.ipw61e7 obj; //the core class

	static readonly object licenseManagerLock = new object();

	/// <summary>This event is fired when the status of the connection changes.</summary>
	public delegate void OnConnectionStatusHandler(object sender, SnppConnectionStatusEventArgs e);
	private OnConnectionStatusHandler onConnectionStatus;

	/// <summary>This event is fired when the class encounters an error.</summary>
	public delegate void OnErrorHandler(object sender, SnppErrorEventArgs e);
	private OnErrorHandler onError;

	/// <summary>This event is fired every time a line is read or written by the class.</summary>
	public delegate void OnPITrailHandler(object sender, SnppPITrailEventArgs e);
	private OnPITrailHandler onPITrail;


	#region HTTP Getters
	private static object GetHttpContextBase()
	{
		object h = null;
		return h;
	}

	private static object GetHttpContext()
	{
		try
		{
			return GetHttpContextBase();
		}
		catch {}
		return null;
	}
	#endregion

	#region Local Host Getters

	private static bool FromLocalHostBase()
	{
		bool FromLocalHost = false;
		return FromLocalHost;
	}

	private static bool FromLocalHost()
	{
		try
		{
			return FromLocalHostBase();
		}
		catch {}
		return false;
	}

	#endregion


	public Snpp() : this(null, null) {}

	public Snpp(System.ComponentModel.IContainer container) : this(container, null) {}

	public Snpp(string initstr) : this(null, initstr) {}

	/// <summary>
	/// All four constructors end here; a null container and a null initstr are both accepted.
	/// </summary>
	public Snpp(System.ComponentModel.IContainer container, string initstr) {
		if (container != null) container.Add(this);
		string runtimeLicense = initstr;

		try {

		// The core object must exist before any property setter or event callback runs, since
		// every member below forwards to it.
		obj = new nsoftware.core.ipw61e7(this, this);
		// These calls seed the core with the documented defaults: empty strings for the text
		// properties, port 0, no firewall and a 60 second timeout.
		obj.o(nsoftware.core.j2cs.ipw61s.e(""));
		obj.br(nsoftware.core.j2cs.ipw61s.e(""));
		obj.bn(nsoftware.core.j2cs.ipw61s.e(""));
		obj.dr(0);
		obj.dt(((int) SnppFirewallTypes.ftNone));
		obj.bm(nsoftware.core.j2cs.ipw61s.e(""));
		obj.t(nsoftware.core.j2cs.ipw61s.e(""));
		obj.p(nsoftware.core.j2cs.ipw61s.e(""));
		obj.r(nsoftware.core.j2cs.ipw61s.e(""));
		// Matches the DefaultValue(60) on Timeout; changing one without the other makes the
		// designer and runtime disagree.
		obj.a2(60);
		} catch(nsoftware.core.ipw61bn ex) {
		}
		// A null initstr is passed on as an empty string, so the license call never receives null.
		if (runtimeLicense != null) {
			nsoftware.core.ipw61c8.checkLicense(32, typeof(Snpp), runtimeLicense);
		} else {
			nsoftware.core.ipw61c8.checkLicense(32, typeof(Snpp), "");
		}
	}

	/// <summary>
	/// Dispose calls this on every path, so obj is released even when disposing is false.
	/// </summary>
	private void MyDispose() {
		obj.Dispose();
	}
	protected override void Dispose(bool disposing) {
		// The finally keeps base.Dispose running even if releasing the core object throws.
		try {
		MyDispose();
		} finally {
			base.Dispose(disposing);
		}
	}
	/// <summary>
	/// A component like this does not display an about box (on some platforms).
	/// </summary>
	public string About {
		get {
			// Always returns an empty string, and the setter discards its value.
			string toReturn = "";
			return toReturn;
		}
		set {}
	}


	/// <summary>Fired when the status of the connection changes.</summary>
	public event OnConnectionStatusHandler OnConnectionStatus
	{
		// Synchronized accessors lock the instance, so concurrent subscribers do not lose each
		// other's delegates.
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		add
		{
			onConnectionStatus += value;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		remove
		{
			onConnectionStatus -= value;
		}
	}

	/// <summary>Fired when the class encounters an error.</summary>
	public event OnErrorHandler OnError
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		add
		{
			onError += value;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		remove
		{
			onError -= value;
		}
	}

	/// <summary>Fired every time a line is read or written by the class.</summary>
	public event OnPITrailHandler OnPITrail
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		add
		{
			onPITrail += value;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		remove
		{
			onPITrail -= value;
		}
	}


	/// <summary>
	/// Callback from the core for connection status changes; nothing is built when no handler is
	/// attached.
	/// </summary>
	void nsoftware.core.ipw61ab.u(nsoftware.core.j2cs.ipw61s connectionEvent, int statusCode, nsoftware.core.j2cs.ipw61s description) {
		if (onConnectionStatus != null) {
			SnppConnectionStatusEventArgs e = new SnppConnectionStatusEventArgs();
			e._ConnectionEvent = nsoftware.core.j2cs.ipw61s.c(connectionEvent);
			e._StatusCode = statusCode;
			e._Description = nsoftware.core.j2cs.ipw61s.c(description);
			// A handler exception is wrapped in the core exception type and rethrown only when
			// obj.hh() is false; otherwise it is dropped and the core keeps going.
			try {
			onConnectionStatus(this, e);
			} catch(System.Exception handlerException) {
			nsoftware.core.ipw61bn ex = new nsoftware.core.ipw61bn(handlerException);
				if (!obj.hh())
					throw ex;
			}
		}
	}
	/// <summary>
	/// Error callback from the core, following the same rethrow rule as the connection status
	/// callback.
	/// </summary>
	void nsoftware.core.ipw61ab.u(int errorCode, nsoftware.core.j2cs.ipw61s description) {
		if (onError != null) {
			SnppErrorEventArgs e = new SnppErrorEventArgs();
			e._ErrorCode = errorCode;
			e._Description = nsoftware.core.j2cs.ipw61s.c(description);
			try {
			onError(this, e);
			} catch(System.Exception handlerException) {
			nsoftware.core.ipw61bn ex = new nsoftware.core.ipw61bn(handlerException);
				if (!obj.hh())
					throw ex;
			}
		}
	}
	/// <summary>
	/// Protocol trail callback raised for each line read or written; the same rethrow rule applies.
	/// </summary>
	void nsoftware.core.ipw61ab.v(int direction, nsoftware.core.j2cs.ipw61s message) {
		if (onPITrail != null) {
			SnppPITrailEventArgs e = new SnppPITrailEventArgs();
			e._Direction = direction;
			e._Message = nsoftware.core.j2cs.ipw61s.c(message);
			try {
			onPITrail(this, e);
			} catch(System.Exception handlerException) {
			nsoftware.core.ipw61bn ex = new nsoftware.core.ipw61bn(handlerException);
				if (!obj.hh())
					throw ex;
			}
		}
	}


	/// <summary>
	/// This parameter identifies the originator of a page.
	/// </summary>
	/// <remarks>
	/// The CallerId contains the source and contact information for the party initiating the page. This information is included in all pages sent by the user. CallerId is required on most servers.
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string CallerId {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.ei());
			return toReturn;
		}
		set {
			try {
			obj.o(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				// Core exceptions are always rewrapped, so callers only ever see
				// BribeNexSnppException from this class.
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// Send a command directly to the SNPP server.
	/// </summary>
	/// <remarks>
	/// Send the command in the Command string to the server. If an unsupported command is sent, an exception is thrown.
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string Command {
		// Write-only: there is no getter, and each assignment sends the command straight away.
		set {
			try {
			obj.q(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// Whether the component is connected.
	/// </summary>
	/// <remarks>
	/// This property shows whether the component is connected to the SNPP Server or not. Setting this property to TRUE will attempt to connect to the SNPP Server.
	/// Setting the property to false will cause the component to disconnect.
	/// </remarks>
	[System.ComponentModel.DefaultValue(false)]
	public bool Connected {
		get {
			bool toReturn = obj.f5();
			return toReturn;
		}
		// Setting true connects and setting false disconnects, the same as calling Connect or
		// Disconnect.
		set {
			try {
			obj.ch(value);
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// Name or IP address of firewall (optional).
	/// </summary>
	/// <remarks>
	/// If a firewall is being used, use the FirewallType, FirewallHost, FirewallPassword, FirewallUser, and FirewallPort properties to connect and authenticate to the firewall.
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string FirewallHost {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.gz());
			return toReturn;
		}
		set {
			try {
			obj.br(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// Password for firewall (optional).
	/// </summary>
	/// <remarks>
	/// If a firewall is being used, use the FirewallType, FirewallHost, FirewallPassword, FirewallUser, and FirewallPort properties to connect and authenticate to the firewall.
	///<para> A password is optional even if a username is provided.</para>
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string FirewallPassword {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.g6());
			return toReturn;
		}
		set {
			try {
			obj.bn(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// TCP port for firewall (optional).
	/// </summary>
	/// <remarks>
	/// If a firewall is being used, use the FirewallType, FirewallHost, FirewallPassword, FirewallUser, and FirewallPort properties to connect and authenticate to the firewall.
	///<para> FirewallPort is set to 0 by default. If a FirewallType is set, the port will default to the appropriate port for the firewall type. </para>
	/// </remarks>
	[System.ComponentModel.DefaultValue(0)]
	public int FirewallPort {
		get {
			int toReturn = obj.g3();
			return toReturn;
		}
		set {
			try {
			// Zero selects the default port for the current FirewallType.
			obj.dr(value);
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// FireWall Type: Tunnel, SOCKS4, SOCKS5 (optional).
	/// </summary>
	/// <remarks>
	/// If a firewall is being used, use the FirewallType, FirewallHost, FirewallPassword, FirewallUser, and FirewallPort properties to connect and authenticate to the firewall. 
	///<para> Change the FirewallType property if the firewall requires a different firewall type. </para>
	/// </remarks>
	[System.ComponentModel.DefaultValue(SnppFirewallTypes.ftNone)]
	public SnppFirewallTypes FirewallType {
		get {
			SnppFirewallTypes toReturn = (SnppFirewallTypes)obj.g9();
			return toReturn;
		}
		set {
			try {
			// The enum is stored as its integer value, and the getter casts it back without
			// checking the range.
			obj.dt(((int) value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// Username for firewall (optional).
	/// </summary>
	/// <remarks>
	/// If a firewall is being used, use the FirewallType, FirewallHost, FirewallPassword, FirewallUser, and FirewallPort properties to connect and authenticate to the firewall.
	///<para> A username is required and a password is optional if the FirewallType is set to ftSOCKS4, ftSOCKS4A and ftSOCKS5. </para>
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string FirewallUser {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.gp());
			return toReturn;
		}
		set {
			try {
			obj.bm(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// Whether the component is idle.
	/// </summary>
	/// <remarks>
	/// This read-only property is True when the component is not busy with an operation.
	/// </remarks>
	[System.ComponentModel.DefaultValue(true)]
	public bool Idle {
		get {
			bool toReturn = obj.ec();
			return toReturn;
		}
	}

	/// <summary>
	/// Contains the last reply received from the server.
	/// </summary>
	/// <remarks>
	/// This property contains the last reply from the SNPP server. Replies begin with a three digit code. The following are the types of responses you will see:
	/// <pre>
	/// 2xx	Success code (Information accepted)
	/// 3xx	Intermediate response (MORE INFORMATION NEEDED)
	/// 4xx	Error class, server not able to accept information now (TEMPORARY FAILURE)
	/// 5xx	Error class, server will not accept information (PERMANENT FAILURE)
	/// </pre>
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string LastReply {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.gi());
			return toReturn;
		}
	}

	/// <summary>
	/// LocalHost name or IP address of user's machine (optional).
	/// </summary>
	/// <remarks>
	/// The LocalHost property allows you to specify a specific interface to be used for the sending or receiving of data.
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string LocalHost {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.gq());
			return toReturn;
		}
		set {
			try {
			// LocalHost is the one settable text property that the constructor does not seed.
			obj.bo(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// The message that will be sent to a pager.
	/// </summary>
	/// <remarks>
	///  Set this property to the text of the message. Once set, the message is sent with a call to the Send method.<br>
	///  As per the protocol, the message string must be international 7-bit ASCII.
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string Message {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.eh());
			return toReturn;
		}
		set {
			try {
			obj.t(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// The identifier of the pager the message is sent to.
	/// </summary>
	/// <remarks>
	/// The PagerId contains the destination information for the paging. This information is required by the SNPP server to send the request.
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string PagerId {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.ej());
			return toReturn;
		}
		set {
			try {
			obj.p(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// SNPP server to connect to.
	/// </summary>
	/// <remarks>
	/// Specifies the Hostname or IP address of the SNPP server to use to send pager messages. SNPP servers are available public and private,
	/// with restrictions on usage. For more information about SNPP servers, go to http://www.faqs.org/rfcs/rfc1861.html.
	/// </remarks>
	[System.ComponentModel.DefaultValue("")]
	public string ServerName {
		get {
			string toReturn = nsoftware.core.j2cs.ipw61s.c(obj.ef());
			return toReturn;
		}
		set {
			try {
			obj.r(nsoftware.core.j2cs.ipw61s.e(value));
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// The port to connect to on the SNPP server.
	/// </summary>
	/// <remarks>
	///This property specifies the destination port that the SNPP server is running on, usually 444.
	/// </remarks>
	[System.ComponentModel.DefaultValue(444)]
	public int ServerPort {
		get {
			// The constructor never sets this, so the DefaultValue of 444 relies on the core's own
			// initial value.
			int toReturn = obj.ek();
			return toReturn;
		}
		set {
			try {
			obj.cu(value);
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>
	/// A timeout for the component.
	/// </summary>
	/// <remarks>
	/// This property should be changed to control how long the component waits for input with events, such as calls to the DoEvents method.<br /><br />
	/// A value of zero indicates that the component is in blocking mode. A positive value indicates the number of seconds that will pass before the component gives up on the operation and returns control.<br /><br />
	/// </remarks>
	[System.ComponentModel.DefaultValue(60)]
	public int Timeout {
		get {
			int toReturn = obj.ab();
			return toReturn;
		}
		set {
			try {
			// Zero means blocking mode; a positive value is the number of seconds to wait before
			// giving up.
			obj.a2(value);
			
			} catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexSnppException(e);
			}
		}
	}

	/// <summary>Sets or retrieves a configuration setting.
	/// </summary>
	/// <remarks>Sets or retrieves a configuration setting.
	/// </remarks>
	public string Config(string configurationString) {
		try {
			// The configuration string is passed through unchanged, and the core's reply is
			// returned.
			return nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e(configurationString)));
		} catch(nsoftware.core.ipw61bn e) {
			throw new BribeNexSnppException(e);
		}
	}


	/// <summary>Connect with an SNPP server using the values set by ServerName and ServerPort.
	/// </summary>
	/// <remarks>
	///<para> Connect can be called by setting the Connected property to 'true'.</para>
	/// </remarks>
	public void Connect() {
		try {
			obj.eg();
		} catch(nsoftware.core.ipw61bn e) {
			throw new BribeNexSnppException(e);
		}
	}


	/// <summary>Disconnect from the SNPP server.
	/// </summary>
	/// <remarks>
	///<para> Disconnect can also be called by setting the Connected property to 'false'.</para>
	/// </remarks>
	public void Disconnect() {
		try {
			obj.e2();
		} catch(nsoftware.core.ipw61bn e) {
			throw new BribeNexSnppException(e);
		}
	}


	/// <summary>Process events from the internal message queue.
	/// </summary>
	/// <remarks>
	/// DoEvents allows you to give processing time to the component. 
	///<para> If your code executes without any loops, messages may not be processed, so it is recommended that you call DoEvents periodically. </para>
	/// </remarks>
	public void DoEvents() {
		try {
			obj.ha();
		} catch(nsoftware.core.ipw61bn e) {
			throw new BribeNexSnppException(e);
		}
	}


	/// <summary>Interrupts the current processing.
	/// </summary>
	/// <remarks>
	/// Interrupts the current processing.
	/// </remarks>
	public void Interrupt() {
		try {
			obj.ee();
		} catch(nsoftware.core.ipw61bn e) {
			throw new BribeNexSnppException(e);
		}
	}


	/// <summary>Resets the properties of the component.
	/// </summary>
	/// <remarks>
	/// Reset will reset all properties to their default value. 
	///</remarks>
	public void Reset() {
		try {
			// Returns every property to its default value, including those seeded in the
			// constructor.
			obj.el();
		} catch(nsoftware.core.ipw61bn e) {
			throw new BribeNexSnppException(e);
		}
	}


	/// <summary>Sends a message to the pager device.
	/// </summary>
	/// <remarks>
	/// Send will send a message to the recipient whose PagerId and CallerId have been set. The ServerName must also be set to a valid server from which to send the pages.
	///</remarks>
	public void Send() {
		try {
			// CallerId, PagerId and ServerName must be set before this call.
			obj.ed();
		} catch(nsoftware.core.ipw61bn e) {
			throw new BribeNexSnppException(e);
		}
	}


}

}

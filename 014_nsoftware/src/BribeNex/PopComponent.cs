using System;
using System.ComponentModel;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
	/// <summary>
	/// The Pop component is used to retrieve mail from POP3 mailboxes.
	///
	/// </summary>
	/// <remarks>
	/// The Pop component is used to retrieve mail from POP3 mailboxes.
	/// <p>To sign in to the mail server, set the <code>User</code> and
	/// <code>Password</code> properties to the mailbox username and password.</p>
	/// <p>In addition, the Pop component implements the APOP extension, which uses the MD5 algorithm for authentication. Use of an MD5-based <code>AuthMechanism</code> (or the <b>auto</b> setting on this property) causes this extension to be employed, if available on the server.</p>
	/// <p>Once authenticated, the first message in the mailbox is made the <i>current</i> message, and the number of messages in the mailbox and their cumulative size in bytes are made available in the <code>MessageCount</code> and  <code>TotalSize</code> properties. All subsequent commands apply to the current message until changed.</p>
	/// <p>For example, to retrieve all of the messages in a mailbox, the following steps could be taken:</p>
	/// <p>
	/// <ol>
	///   <li> Assign the mailbox username and password to the <code>User</code>
	/// and <code>Password</code> properties.
	/// </li>
	/// <li> Invoke the <code>Connect</code> method to connect to the mail server.
	/// </li>
	/// <li> The number of messages in the mailbox and their cumulative size are
	/// exposed in the <code>MessageCount</code> and <code>TotalSize</code> properties.
	/// </li>
	/// <li> For each message in the mailbox (where X is the index of the current
	/// message
	///   <ol>
	///     <li> Assign X to <code>MessageNumber</code>
	///     </li>
	///     <li> Invoke the <code>RetrieveHeaders</code> method to retrieve the
	/// message headers.
	///     </li>
	///     <li> The message headers are exposed via the <code>MessageHeaders</code> property.
	///     Each individual message header is also available through properties such as <code>MessageTo</code> and <code>MessageFrom.</code>
	///     </li>
	///     <li> Invoke the <code>Retrieve</code> method to retrieve the message
	/// text.
	///     </li>
	///     <li> The message text is exposed via the <code>MessageText</code>
	/// property.  If <code>LocalFile</code> is set, the message is also saved
	/// there.
	///     </li>
	///   </ol>
	/// </li>
	/// <li>Close the connection to the mail server using the <code>Disconnect</code> method.
	/// </li>
	/// </ol>
	///</p>
	/// </remarks>
	public class Pop : System.ComponentModel.Component, ipw61ao { 
	/// <summary>
	/// One delegate type per public event; each handler receives this component as sender and a
	/// fresh argument object filled from the engine callback.
	/// </summary>
	public delegate void OnConnectionStatusHandler(object sender, PopConnectionStatusEventArgs e);
	public delegate void OnEndTransferHandler(object sender, PopEndTransferEventArgs e);
	public delegate void OnErrorHandler(object sender, PopErrorEventArgs e);
	public delegate void OnHeaderHandler(object sender, PopHeaderEventArgs e);
	public delegate void OnMessageListHandler(object sender, PopMessageListEventArgs e);
	public delegate void OnPITrailHandler(object sender, PopPITrailEventArgs e);
	public delegate void OnStartTransferHandler(object sender, PopStartTransferEventArgs e);
	public delegate void OnTransferHandler(object sender, PopTransferEventArgs e);
	
		/// <summary>
		/// Always returns null here; GetHttpContext wraps it so any exception is swallowed and null
		/// is returned instead.
		/// </summary>
		private static object GetHttpContextBase() {
			object ret = null;
            return ret;
		}
		
		/// <summary>
		/// Never throws: a failure in GetHttpContextBase yields null.
		/// </summary>
		private static object GetHttpContext() {

			try {
				return GetHttpContextBase();
			} catch { }
			return null;
		}
		/// <summary>
		/// Always returns false here; FromLocalHost wraps it so any exception becomes false.
		/// </summary>
		private static bool FromLocalHostBase() {
			bool fromLocal = false;
            return fromLocal;
		}
		
		/// <summary>
		/// Never throws: a failure in FromLocalHostBase yields false.
		/// </summary>
		private static bool FromLocalHost() {

			try {
				return FromLocalHostBase();
			} catch { }

			return false;
		}

		/// <summary>
		/// The internal engine that holds all state; every property and method forwards to it, and
		/// Dispose releases it.
		/// </summary>
		internal ipw61dt obj;
		private OnConnectionStatusHandler connectionStatusHandler;
		private OnEndTransferHandler endTransferHandler;
		private OnErrorHandler errorHandler;
		private OnHeaderHandler headerHandler;
		private OnMessageListHandler messageListHandler;
		private OnPITrailHandler piTrailHandler;
		private OnStartTransferHandler startTransferHandler;
		private OnTransferHandler transferHandler;

	/// <summary>
	/// Creates an instance of Pop
	/// with the default runtime license key.
	/// </summary>
		public Pop() : this(null, null) { }

	/// <summary>
	/// Creates an instance of Pop
	/// with a container for licensing.
	/// </summary>
		public Pop(IContainer container) : this(container, null) { }

	/// <summary>
	/// Creates an instance of Pop
	/// with the runtime license key specified.
	/// </summary>
		public Pop(String initstr) : this(null, initstr) { }

	/// <summary>
	/// Creates an instance of Pop
	/// with a container for licensing and the runtime license key specified.
	/// </summary>
		public Pop(IContainer container, String initstr) {
			if (container != null) container.Add(this);
	
			// A null key is replaced by an empty string before registration, so the registration
			// call never receives null.
			String mainLicense = initstr;
					
			// Initial values pushed into the engine; they match the DefaultValue attributes below,
			// such as 60 for Timeout and empty strings for the firewall settings.
			try {
				// The component is passed twice: once as owner and once as the ipw61ao callback
				// target that raises the events below.
				obj = new ipw61dt(this, this);
				obj.dq(0);
				obj.br(ipw61s.e(""));
				obj.bn(ipw61s.e(""));
				obj.dr(0);
				obj.dt(0);
				obj.bm(ipw61s.e(""));
				obj.m(ipw61s.e(""));
				obj.s(ipw61s.e(""));
				obj.cv(0);
				obj.cu(0);
				obj.r(ipw61s.e(""));
				// Timeout starts at 60 seconds, the documented default.
				obj.a2(60);
				obj.p(ipw61s.e(""));
			} catch(ipw61bn) {
			}

		// Registration runs even when initialization failed.
		if (mainLicense != null) {
			ipw61c8.checkLicense(24, typeof(Pop), mainLicense);
		}
		else {
			ipw61c8.checkLicense(24, typeof(Pop), "");
		}

		}
		
		/// <summary>
		/// Releases the engine; called from Dispose before the base class cleans up.
		/// </summary>
		private void MyDispose() {
			obj.Dispose();
		}
		/// <summary>
		/// The finally block makes sure base.Dispose runs even when releasing the engine throws.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try{
				MyDispose();
			} finally {
				base.Dispose(disposing);
			}
		}
	
		/// <summary>
		/// This is the Pop Component Version Number.
		///
		/// </summary>
		public string About { 
			get {
				// Always returns an empty string, and the setter ignores its value.
				String aboutValue = "";
				
				return aboutValue; 
			}
			set {}
		}

	/// <summary>
	/// Fires when the component's connection with the server is changed.
	///
	/// </summary>
	/// <remarks>
	/// The OnConnectionStatus event is fired whenever the component's connection to the
	/// server is changed.  This event may be caused by either an explicit call to
	/// <code>Connect</code>/<code>Disconnect</code>, or as a result of the component's internal handling.
	/// </remarks>
		public event OnConnectionStatusHandler OnConnectionStatus {
			// Adding and removing handlers is synchronized so concurrent subscribers do not lose
			// each other's delegates.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				connectionStatusHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				connectionStatusHandler -= value;
			}
		}

	/// <summary>
	/// Fires when the component completes a message download.
	///
	/// </summary>
	/// <remarks>
	/// The OnEndTransfer event is fired when the Component has completed
	/// retrieving a message.
	/// </remarks>
		public event OnEndTransferHandler OnEndTransfer {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				endTransferHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				endTransferHandler -= value;
			}
		}

	/// <summary>
	/// Information about errors during data delivery.
	///
	/// </summary>
	/// <remarks>
	/// The OnError event is fired in case of an error reported by the component.
	/// </remarks>
		public event OnErrorHandler OnError {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				errorHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				errorHandler -= value;
			}
		}

	/// <summary>
	/// Fires when a message header has been received.
	///
	/// </summary>
	/// <remarks>
	/// All message header fields will be passed to the application through the
	/// OnHeader event.
	/// </remarks>
		public event OnHeaderHandler OnHeader {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				headerHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				headerHandler -= value;
			}
		}

	/// <summary>
	/// Fires for each message returned during ListMessageUIDs and ListMessageSizes
	/// commands.
	///
	/// </summary>
	/// <remarks>
	/// When ListMessageUIDs is called, the server responds with a list of unique
	/// identification strings for each message in the mailbox.  Each unique
	/// identification string is delivered via the OnMessageList event as it is processed.
	/// <p/>When ListMessageSizes is called, the server responds with a list of messages
	/// including sizes.  Each message number (index) and its size is delivered via
	/// the OnMessageList event as it is processed.
	/// </remarks>
		public event OnMessageListHandler OnMessageList {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				messageListHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				messageListHandler -= value;
			}
		}

	/// <summary>
	/// This event is fired every time a line comes in or goes out.
	///
	/// </summary>
	/// <remarks>
	/// The Direction argument tells whether the line was sent or received.
	/// </remarks>
		public event OnPITrailHandler OnPITrail {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				piTrailHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				piTrailHandler -= value;
			}
		}

	/// <summary>
	/// Fires when a message download is initiated.
	///
	/// </summary>
	/// <remarks>
	/// The OnStartTransfer event is fired when the Component is about to
	/// retrieve a message.
	/// </remarks>
		public event OnStartTransferHandler OnStartTransfer {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				startTransferHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				startTransferHandler -= value;
			}
		}

	/// <summary>
	/// Fires during a message download, upon receipt of message data.
	///
	/// </summary>
	/// <remarks>
	/// The OnTransfer event is fired when the Component receives data
	/// during a transfer. Use this event to track the data stream.
	/// </remarks>
		public event OnTransferHandler OnTransfer {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				transferHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				transferHandler -= value;
			}
		}

		private static readonly Object licenseManagerLock = new Object();
		/// <summary>
		/// Engine callback for connection changes: engine strings are converted to .NET strings
		/// before the handler sees them.
		/// </summary>
		void ipw61ao.cf(ipw61s connectionEvent, int statusCode, ipw61s description) {
			if (connectionStatusHandler != null) {
				PopConnectionStatusEventArgs e = new PopConnectionStatusEventArgs();
				
				e._ConnectionEvent = ipw61s.c(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				// An exception from the handler is wrapped, and rethrown only when the engine flag
				// hh() is false; otherwise it is dropped so the engine keeps running.
				try {
					connectionStatusHandler(this, e);
				} catch(Exception ex) {
					ipw61bn ipwEx = new ipw61bn(ex);
					if (!this.obj.hh()) {
						throw ipwEx;
					}
				}
			} 
		} 
		/// <summary>
		/// Engine callback for the end of a message download; the argument object carries no data.
		/// </summary>
		void ipw61ao.cf() {
			if (endTransferHandler != null) {
				PopEndTransferEventArgs e = new PopEndTransferEventArgs();
				
				try {
					endTransferHandler(this, e);
				} catch(Exception ex) {
					ipw61bn ipwEx = new ipw61bn(ex);
					if (!this.obj.hh()) {
						throw ipwEx;
					}
				}
			} 
		} 
		/// <summary>
		/// Engine callback for errors; a handler exception follows the same hh() rule as the other
		/// callbacks.
		/// </summary>
		void ipw61ao.cf(int errorCode, ipw61s description) {
			if (errorHandler != null) {
				PopErrorEventArgs e = new PopErrorEventArgs();
				
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);
				try {
					errorHandler(this, e);
				} catch(Exception ex) {
					ipw61bn ipwEx = new ipw61bn(ex);
					if (!this.obj.hh()) {
						throw ipwEx;
					}
				}
			} 
		} 
		/// <summary>
		/// Engine callback raised once per header field, with name and value converted to .NET
		/// strings.
		/// </summary>
		void ipw61ao.cf(ipw61s field, ipw61s value) {
			if (headerHandler != null) {
				PopHeaderEventArgs e = new PopHeaderEventArgs();
				
				e._Field = ipw61s.c(field);
				e._Value = ipw61s.c(value);
				try {
					headerHandler(this, e);
				} catch(Exception ex) {
					ipw61bn ipwEx = new ipw61bn(ex);
					if (!this.obj.hh()) {
						throw ipwEx;
					}
				}
			} 
		} 
		/// <summary>
		/// Engine callback shared by both listing commands: the same arguments carry the message
		/// number, its unique ID and its size.
		/// </summary>
		void ipw61ao.cf(int messageNumber, ipw61s messageUID, int messageSize) {
			if (messageListHandler != null) {
				PopMessageListEventArgs e = new PopMessageListEventArgs();
				
				e._MessageNumber = messageNumber;
				e._MessageUID = ipw61s.c(messageUID);
				e._MessageSize = messageSize;
				try {
					messageListHandler(this, e);
				} catch(Exception ex) {
					ipw61bn ipwEx = new ipw61bn(ex);
					if (!this.obj.hh()) {
						throw ipwEx;
					}
				}
			} 
		} 
		/// <summary>
		/// Engine callback for each protocol line sent or received; direction tells which.
		/// </summary>
		void ipw61ao.cg(int direction, ipw61s message) {
			if (piTrailHandler != null) {
				PopPITrailEventArgs e = new PopPITrailEventArgs();
				
				e._Direction = direction;
				e._Message = ipw61s.c(message);
				try {
					piTrailHandler(this, e);
				} catch(Exception ex) {
					ipw61bn ipwEx = new ipw61bn(ex);
					if (!this.obj.hh()) {
						throw ipwEx;
					}
				}
			} 
		} 
		/// <summary>
		/// Engine callback fired before a message download starts.
		/// </summary>
		void ipw61ao.cg() {
			if (startTransferHandler != null) {
				PopStartTransferEventArgs e = new PopStartTransferEventArgs();
				
				try {
					startTransferHandler(this, e);
				} catch(Exception ex) {
					ipw61bn ipwEx = new ipw61bn(ex);
					if (!this.obj.hh()) {
						throw ipwEx;
					}
				}
			} 
		} 
		/// <summary>
		/// The byte array is handed to the event arguments as is, not converted to a string; EOL
		/// marks whether the chunk ends a line.
		/// </summary>
		void ipw61ao.cf(long bytesTransferred, byte[] text, bool EOL) {
			if (transferHandler != null) {
				PopTransferEventArgs e = new PopTransferEventArgs();
				
				e._BytesTransferred = bytesTransferred;
				e._TextB = text;
				e._EOL = EOL;
				try {
					transferHandler(this, e);
				} catch(Exception ex) {
					ipw61bn ipwEx = new ipw61bn(ex);
					if (!this.obj.hh()) {
						throw ipwEx;
					}
				}
			} 
		} 
	
	
		/// <summary>
		/// The authentication type used when connecting.
		///
		/// </summary>
		/// <remarks>
		/// By default, AuthMechanism is set to auto, which allows the component to choose
		/// the best mechanism based on what is available from your server.  The USER/PASS
		/// command choice provides the least secure authentication.  Use of an
		/// MD5-based authentication mechanism causes the component to use its implementation
		/// of the APOP extension.
		/// </remarks>
		[ DefaultValue(0) ]
		public PopAuthMechanisms AuthMechanism { 
			get {
				// The engine stores the mechanism as an int and it is cast back to the enum, so an
				// out-of-range value comes back unnamed.
				PopAuthMechanisms ret = (PopAuthMechanisms)this.obj.gh();
				return ret;
			}
			set {
				try {
					// Engine errors from any setter are rethrown as BribeNexPopException so callers
					// only see the public exception type.
					this.obj.dq((int)value);
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// Use this property to send a command to the server.
		///
		/// </summary>
		/// <remarks>
		/// This property can be used to send a custom command to the server. A custom
		/// command should appear as it would if sent manually.  Thus, a USER command would
		/// appear as, "USER username".
		/// </remarks>
		[ DefaultValue("") ]
		public string Command { 

			// Write-only: setting it sends the text to the server at once.
			set {
				try {
					this.obj.q(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// This property controls the connection to the POP server.
		///
		/// </summary>
		/// <remarks>
		/// If the component is not already connected to a POP server, an attempt can be
		/// made to connect by setting this property to True (i.e., connecting). This is
		/// functionally equivalent to calling <code>Connect</code>.
		/// <p/>Conversely, if the component is already connected, setting this property to
		/// False disconnects it.  This is equivalent to calling <code>Disconnect</code>.
		/// <p/>If the component is already connected, setting this property to True has no
		/// effect; likewise if the component is disconnected; setting this property to
		/// False has no effect.
		/// </remarks>
		[ DefaultValue(false) ]
		public bool Connected { 
			get {
				bool ret = this.obj.f5();
				return ret;
			}
			set {
				try {
					// Setting true connects and false disconnects, the same as Connect and
					// Disconnect.
					this.obj.ch(value);
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}

		
		/// <summary>
		/// The name or IP address of the firewall (optional).
		///
		/// </summary>
		/// <remarks>
		/// If a FirewallHost is specified, the component will try to connect through the
		/// firewall specified in FirewallHost and FirewallPort.
		/// </remarks>
		[ DefaultValue("") ]
		public string FirewallHost { 
			get {
				string ret = ipw61s.c(this.obj.gz());
				return ret;
			}
			set {
				try {
					// Empty by default; with an empty host no firewall is used.
					this.obj.br(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// A password if authentication is to be used when connecting through the
		/// firewall.
		///
		/// </summary>
		/// <remarks>
		/// If FirewallUser and FirewallPassword are set, the component will try to
		/// authenticate itself with the specified firewall.
		/// </remarks>
		[ DefaultValue("") ]
		public string FirewallPassword { 
			get {
				string ret = ipw61s.c(this.obj.g6());
				return ret;
			}
			set {
				try {
					this.obj.bn(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The TCP port for the FirewallHost.
		///
		/// </summary>
		/// <remarks>
		/// If a FirewallHost is specified, the component will try to connect through the
		/// firewall specified in FirewallHost and FirewallPort.
		/// </remarks>
		[ DefaultValue(0) ]
		public int FirewallPort { 
			get {
				int ret = this.obj.g3();
				return ret;
			}
			set {
				try {
					this.obj.dr(value);
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The type of firewall located in FirewallHost.
		///
		/// </summary>
		/// <remarks>
		/// If FirewallType is set to any of the firewall settings, the component will try
		/// to connect via the firewall specified in FirewallHost and FirewallPort.
		/// </remarks>
		[ DefaultValue(0) ]
		public PopFirewallTypes FirewallType { 
			get {
				PopFirewallTypes ret = (PopFirewallTypes)this.obj.g9();
				return ret;
			}
			set {
				try {
					this.obj.dt((int)value);
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// A user name if authentication is to be used connecting through a firewall.
		///
		/// </summary>
		/// <remarks>
		/// If FirewallUser and FirewallPassword are set, the component will try to
		/// authenticate itself with the specified firewall.
		/// </remarks>
		[ DefaultValue("") ]
		public string FirewallUser { 
			get {
				string ret = ipw61s.c(this.obj.gp());
				return ret;
			}
			set {
				try {
					this.obj.bm(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// Shows the current idle status of the control.
		///
		/// </summary>
		/// <remarks>
		/// If True, the control is idling.  If False, the control is busy
		/// performing a task.
		/// </remarks>
		[ DefaultValue(true) ]
		public bool Idle { 
			get {
				// True while no operation is running.
				bool ret = this.obj.ee();
				return ret;
			}
		}

		
		/// <summary>
		/// The last response from the server.
		///
		/// </summary>
		/// <remarks>
		/// This property can be accessed at any time, and consists of the most recent
		/// response received from the server.
		/// </remarks>
		[ DefaultValue("") ]
		public string LastReply { 
			get {
				string ret = ipw61s.c(this.obj.gi());
				return ret;
			}
		}
		
		/// <summary>
		/// The path of the local file when retrieving the message.
		///
		/// </summary>
		/// <remarks>
		/// If this property is set, the message retrieved will be saved to the specified
		/// file.
		/// </remarks>
		[ DefaultValue("") ]
		public string LocalFile { 
			get {
				string ret = ipw61s.c(this.obj.l());
				return ret;
			}
			set {
				try {
					this.obj.m(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The name of the host from which your application is using the component.
		///
		/// </summary>
		/// <remarks>
		/// LocalHost provides support for servers that have multiple interfaces, and lets
		/// you choose the interface from which you want your application to appear to be
		/// sending and receiving packets.  If you do not set this property, a default
		/// interface will be selected.  You may set the Localhost to either a name or an IP
		/// address.
		/// </remarks>
		[ DefaultValue("") ]
		public string LocalHost { 
			get {
				string ret = ipw61s.c(this.obj.gq());
				return ret;
			}
			set {
				try {
					// Unlike most settings, this one is not given a value in the constructor.
					this.obj.bo(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The TCP Port for the POP service (default value is 110).
		///
		/// </summary>
		/// <remarks>
		/// MailPort specifies the port on which the POP service is running on MailServer.  The
		/// default port for POP is 110.
		/// </remarks>
		[ DefaultValue(110) ]
		public int MailPort { 
			get {
				int ret = this.obj.ez();
				return ret;
			}
			set {
				try {
					// Not given a value in the constructor; the engine supplies the default 110.
					this.obj.cx(value);
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The name or IP address of the POP server.
		///
		/// </summary>
		/// <remarks>
		/// The address of the POP server is set in this property. The component will
		/// attempt to resolve the name of the server if possible and find its IP Address.  A
		/// failure to resolve the name will result in an exception.
		/// <p/>Note: It is generally faster for the component to connect if this property is
		/// set to the server's IP address.
		/// </remarks>
		[ DefaultValue("") ]
		public string MailServer { 
			get {
				string ret = ipw61s.c(this.obj.eu());
				return ret;
			}
			set {
				try {
					this.obj.s(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The maximum number of lines of a message stored in MessageText.
		///
		/// </summary>
		/// <remarks>
		/// When this property is set to a nonzero value, the message text retrieved by the
		/// component will be truncated to the number of lines specified.  Other parts of
		/// the message, such as the headers, will not be affected.
		/// </remarks>
		[ DefaultValue(0) ]
		public int MaxLines { 
			get {
				int ret = this.obj.er();
				return ret;
			}
			set {
				try {
					// Zero means no limit on the number of lines kept in MessageText.
					this.obj.cv(value);
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The Cc recipients of the current message.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the value of the Cc header field listed in the current
		/// message.  Note that you can also retrieve a list of
		/// all of the header fields with the MessageHeaders property.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageCc { 
			get {
				string ret = ipw61s.c(this.obj.e1());
				return ret;
			}
		}
		
		/// <summary>
		/// The total number of messages in the current mailbox.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the number of messages in the current mailbox.
		/// </remarks>
		[ DefaultValue(0) ]
		public int MessageCount { 
			get {
				int ret = this.obj.et();
				return ret;
			}
		}
		
		/// <summary>
		/// The date of the current message.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the value of the Date header field listed in the current
		/// message.  Note that you can also retrieve a list of
		/// all the header fields with the MessageHeaders property.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageDate { 
			get {
				string ret = ipw61s.c(this.obj.ex());
				return ret;
			}
		}
		
		/// <summary>
		/// The sender of the current message.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the value of the From header field listed in the current
		/// message.  Note that you can also retrieve a list of
		/// all of the header fields with the MessageHeaders property.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageFrom { 
			get {
				string ret = ipw61s.c(this.obj.es());
				return ret;
			}
		}
		
		/// <summary>
		/// The message headers from the current message.
		///
		/// </summary>
		/// <remarks>
		/// This property contains a complete list of the message headers contained in the
		/// current message.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageHeaders { 
			get {
				string ret = ipw61s.c(this.obj.ed());
				return ret;
			}
		}
		
		/// <summary>
		/// The index of the current message.
		///
		/// </summary>
		/// <remarks>
		/// When this property is set to an invalid value, an exception will be thrown.
		/// </remarks>
		[ DefaultValue(0) ]
		public int MessageNumber { 
			get {
				int ret = this.obj.ef();
				return ret;
			}
			set {
				try {
					// Selects the message that Retrieve, RetrieveHeaders and Delete act on; an
					// invalid index makes the engine throw.
					this.obj.cu(value);
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The address to which replies to the current message should be sent.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the value of the Reply-To header field listed in the
		/// current message.  Note that you can also retrieve a
		/// list of all of the header fields with the MessageHeaders property.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageReplyTo { 
			get {
				string ret = ipw61s.c(this.obj.em());
				return ret;
			}
		}
		
		/// <summary>
		/// The size of the current message in bytes.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the size of the current message in bytes.
		/// </remarks>
		[ DefaultValue(0) ]
		public int MessageSize { 
			get {
				int ret = this.obj.e4();
				return ret;
			}
		}
		
		/// <summary>
		/// The subject of the current message.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the value of the Subject header field listed in the current
		/// message.  Note that you can also retrieve a list of
		/// all of the header fields with the MessageHeaders property.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageSubject { 
			get {
				string ret = ipw61s.c(this.obj.e3());
				return ret;
			}
		}
		
		/// <summary>
		/// The contents of the current retrieved message.
		///
		/// </summary>
		/// <remarks>
		/// Use this property to retrieve or preview the message.  This is the text, and not
		/// the complete message with headers.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageText { 
			get {
				string ret = ipw61s.c(this.obj.ew());
				return ret;
			}
		}
		
		/// <summary>
		/// The recipient of the current message.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the value of the To header field listed in the current
		/// message.  Note that you can also retrieve a list of
		/// all of the header fields with the MessageHeaders property.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageTo { 
			get {
				string ret = ipw61s.c(this.obj.eh());
				return ret;
			}
		}
		
		/// <summary>
		/// The unique ID of the current message.
		///
		/// </summary>
		/// <remarks>
		/// When ListMessageUIDs is called unique IDs are passed to the OnMessageList event.
		/// </remarks>
		[ DefaultValue("") ]
		public string MessageUID { 
			get {
				string ret = ipw61s.c(this.obj.ey());
				return ret;
			}
		}
		
		/// <summary>
		/// The password used to authenticate the mailbox.
		///
		/// </summary>
		/// <remarks>
		/// When the <code>User</code> and Password properties are set before a call to <code>Connect</code>
		/// is made, the component will attempt to authenticate itself after it has
		/// successfully connected to the host specified.
		/// </remarks>
		[ DefaultValue("") ]
		public string Password { 
			get {
				string ret = ipw61s.c(this.obj.el());
				return ret;
			}
			set {
				try {
					this.obj.r(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The timeout for the component, in seconds.
		///
		/// </summary>
		/// <remarks>
		/// This property indicates the amount of time the component waits for an
		/// operation to complete.  The default value is 60.
		/// </remarks>
		[ DefaultValue(60) ]
		public int Timeout { 
			get {
				int ret = this.obj.ab();
				return ret;
			}
			set {
				try {
					this.obj.a2(value);
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
		
		/// <summary>
		/// The cumulative size of all messages in the current mailbox.
		///
		/// </summary>
		/// <remarks>
		/// This property contains the cumulative size of all messages in the current
		/// mailbox.
		/// </remarks>
		[ DefaultValue(0) ]
		public int TotalSize { 
			get {
				int ret = this.obj.ec();
				return ret;
			}
		}
		
		/// <summary>
		/// The username used to authenticate the mailbox.
		///
		/// </summary>
		/// <remarks>
		/// When the User and <code>Password</code> properties are set before a call to <code>Connect</code>
		/// is made, the component will attempt to authenticate itself after it has
		/// successfully connected to the host specified.
		/// </remarks>
		[ DefaultValue("") ]
		public string User { 
			get {
				string ret = ipw61s.c(this.obj.eg());
				return ret;
			}
			set {
				try {
					this.obj.p(ipw61s.e(value));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
			}
		}
        
		
	/// <summary>
	/// Sets or retrieves a configuration setting.
	///
	/// </summary>
	/// <remarks>
	/// Config allows you to set/retrieve internal configuration settings.
	/// </remarks>
		public string Config(string configurationString) {
			try {
					// The argument is passed through unchanged to the engine; its format is
					// defined by the engine.
					return ipw61s.c(this.obj.bt(ipw61s.e(configurationString)));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
		}
        

	/// <summary>
	/// Connects the component to the POP server.
	///
	/// </summary>
	/// <remarks>
	/// The component connects to the POP server through the port specified by the
	/// <code>MailPort</code> property.
	/// <p>Upon connecting, the component authenticates the username and password and
	/// loads statistics about the mailbox. These statistics can be viewed with the
	/// <code>MessageCount</code> and <code>TotalSize </code>properties.</p>
	///
	/// </remarks>
		public void Connect() {
			try {
				// Connects and authenticates with User and Password, then fills MessageCount and
				// TotalSize.
				this.obj.eq();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Deletes the current message.
	///
	/// </summary>
	/// <remarks>
	/// Marks the current message for deletion.  The delete is not final until
	/// <code>Disconnect</code> is called; calling <code>Reset</code> before that un-marks the messages.
	///
	/// </remarks>
		public void Delete() {
			try {
				// Only marks the message; it is removed on Disconnect, and Reset undoes the mark
				// before then.
				this.obj.ei();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Disconnects from a POP server.
	///
	/// </summary>
	/// <remarks>
	/// This method is used to properly disconnect from the server.  The connection to the POP
	/// server will be closed and any deleted messages will be purged.
	/// </remarks>
		public void Disconnect() {
			try {
				// Closing the session purges messages marked by Delete.
				this.obj.e2();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Processes events from the internal message queue.
	///
	/// </summary>
	/// <remarks>
	/// This method processes pending events from the internal message queue.
	/// </remarks>
		public void DoEvents() {
			try {
				this.obj.ha();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Interrupt the current method.
	///
	/// </summary>
	/// <remarks>
	/// This method halts the current request being processed by the component and allows
	/// the application to regain control.
	///
	/// </remarks>
		public void Interrupt() {
			try {
				this.obj.e0();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Retrieves a list of all messages and their sizes.
	///
	/// </summary>
	/// <remarks>
	/// The server will respond with a listing of each message on the server and its
	/// size. Each message number (index) and its size will be returned via the <code>OnMessageList</code> event
	/// as they are processed.
	/// </remarks>
		public void ListMessageSizes() {
			try {
				// Each entry is delivered through OnMessageList while the listing is processed.
				this.obj.ej();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Retrieves a list of unique identification strings for every message on the
	/// server.
	///
	/// </summary>
	/// <remarks>
	/// The server will respond with a list of the unique identification strings for each
	/// message on the server. Each unique identification string will be returned via
	/// the <code>OnMessageList</code> event as they are processed.
	/// </remarks>
		public void ListMessageUIDs() {
			try {
				this.obj.en();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Takes a GMT time and converts it to current time zone.
	///
	/// </summary>
	/// <remarks>
	/// This is a convenience function to allow you to localize a gmt time retrieved in
	/// one of the time properties.
	/// </remarks>
		public string LocalizeDate(string dateTime) {
			try {
					return ipw61s.c(this.obj.t(ipw61s.e(dateTime)));
				} catch(ipw61bn e) {
					throw new BribeNexPopException(e);
				}
		}
        

	/// <summary>
	/// Restores any messages marked for deletion since the connection was established.
	///
	/// </summary>
	/// <remarks>
	/// Messages marked with <code>Delete</code> are only purged when <code>Disconnect</code> is called.
	/// Calling Reset before <code>Disconnect</code> un-marks them.
	/// </remarks>
		public void Reset() {
			try {
				this.obj.e5();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Retrieves the current message.
	///
	/// </summary>
	/// <remarks>
	/// This method will send the appropriate request to the current mailbox server to
	/// retrieve the current message.  Upon receipt of the message, the message is
	/// parsed and available through the properties of the component.
	/// </remarks>
		public void Retrieve() {
			try {
				// Fills MessageText and the header properties, and writes to LocalFile when it is
				// set.
				this.obj.eo();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
        

	/// <summary>
	/// Retrieves the headers of the current message.
	///
	/// </summary>
	/// <remarks>
	/// This method will send the appropriate request to the current POP mailbox to
	/// retrieve the headers of the current message.  Upon receipt of the message headers,
	/// the message will be parsed and its headers will be available through the properties
	/// of the component.
	/// </remarks>
		public void RetrieveHeaders() {
			try {
					this.obj.ep();
			} catch(ipw61bn e) {
				throw new BribeNexPopException(e);
			}
		}
		
	}
}

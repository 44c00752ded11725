/*
 * Exposes the settings, per-connection state and send, disconnect and shutdown calls of one
 * internal ipw61av engine, with per-connection values read and written through small indexer
 * classes keyed by connection id. The constructor creates the engine with this instance, builds
 * each indexer over that same engine and then runs the license check. The engine reaches back
 * through the explicit ipw61b9 methods, which copy their arguments into EventArgs objects and
 * invoke the user's handlers. Members that catch ipw61bn rethrow it as BribeNexIpdaemonException,
 * and Dispose releases the engine before the base Component.
 */
namespace nsoftware.BribeNex {
    using System;
    using Microsoft.Win32;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using nsoftware.core;
    #pragma warning disable 1591
    public class BribeNexIpdaemonException : BribeNexException {
		public BribeNexIpdaemonException() { }
				
		public BribeNexIpdaemonException(string msg) : base(msg) { }
		public BribeNexIpdaemonException(string msg, Exception e) : base(msg, e) { }
		/// <summary>
		/// Internal so only this assembly can wrap an engine ipw61bn error; every rethrow in
		/// Ipdaemon and its indexers goes through this constructor.
		/// </summary>
		internal BribeNexIpdaemonException(ipw61bn e) : base(e) { }
	}

	/// <summary>
	/// Fields are internal so only Ipdaemon fills them, just before raising OnConnected;
	/// subscribers get read-only properties.
	/// </summary>
	public class IpdaemonConnectedEventArgs : EventArgs {
		
		internal int _ConnectionId;
		internal int _StatusCode;
		internal string _Description;

		public int ConnectionId { get { return _ConnectionId; } }
		public int StatusCode { get { return _StatusCode; } }
		public string Description { get { return _Description; } }
	}

	/// <summary>
	/// Accept is the only writable event argument; whatever value it holds after the handlers run
	/// is copied back to the engine through the one-element array in the connection-request
	/// callback.
	/// </summary>
	public class IpdaemonConnectionRequestEventArgs : EventArgs {
		
		internal bool _Accept;

		public bool Accept { get { return _Accept; } set { _Accept = value; } }
	}

	public class IpdaemonDataInEventArgs : EventArgs {
		
		internal int _ConnectionId;
		/// <summary>
		/// Assigned straight from the engine's callback argument with no copy here, so TextB
		/// returns that same array reference.
		/// </summary>
		internal byte[] _TextB;
		internal bool _EOL;

		public int ConnectionId { get { return _ConnectionId; } }
		public byte[] TextB { get { return _TextB; } }
		/// <summary>
		/// Recomputed through j2cs.ipw61p.b on every read, so each call to Text builds a new string
		/// from the current TextB bytes.
		/// </summary>
		public string Text { get { return j2cs.ipw61p.b(TextB); } }
		public bool EOL { get { return _EOL; } }
	}

	public class IpdaemonDisconnectedEventArgs : EventArgs {
		
		internal int _ConnectionId;
		internal int _StatusCode;
		internal string _Description;

		public int ConnectionId { get { return _ConnectionId; } }
		public int StatusCode { get { return _StatusCode; } }
		public string Description { get { return _Description; } }
	}

	public class IpdaemonErrorEventArgs : EventArgs {
		
		internal int _ErrorCode;
		internal string _Description;

		public int ErrorCode { get { return _ErrorCode; } }
		public string Description { get { return _Description; } }
	}

	public class IpdaemonReadyToSendEventArgs : EventArgs {
		
		internal int _ConnectionId;

		public int ConnectionId { get { return _ConnectionId; } }
	}

	/// <summary>
	/// Implements ipw61b9 so the engine it creates can reach the event callbacks below; user code
	/// only sees the public properties, methods and events.
	/// </summary>
	public class Ipdaemon : System.ComponentModel.Component, ipw61b9
	{
		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.AcceptData"]/*' />
		public class AcceptDataIndexer {
			/// <summary>
			/// Each indexer built by the Ipdaemon constructor receives the same engine, so all
			/// indexers read and write one shared per-connection state.
			/// </summary>
			private ipw61av obj;

			internal AcceptDataIndexer(object obj) {
				// The parameter is typed object, so any non-ipw61av argument fails here with
				// InvalidCastException; being internal, only Ipdaemon supplies it.
				this.obj = (ipw61av) obj;
			}

			/// <summary>
			/// The index is a connection id and is passed through unchecked. Any rejection comes
			/// back as ipw61bn and is rethrown as BribeNexIpdaemonException.
			/// </summary>
			public bool this[int index] {
				get {
					try {
						return obj.cu(index);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
				set {
					try {
						obj.hy(index, value);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.BytesSent"]/*' />
		public class BytesSentIndexer {
			private ipw61av obj;

			internal BytesSentIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			/// <summary>
			/// Read-only: BytesSent has no setter, and the value comes straight from the engine's
			/// c1 for the given connection id.
			/// </summary>
			public int this[int index] {
				get {
					try {
						return obj.c1(index);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.Connected"]/*' />
		public class ConnectedIndexer {
			private ipw61av obj;

			internal ConnectedIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			/// <summary>
			/// The setter forwards to hw on the engine, so assigning this flag asks the engine to
			/// change the connection rather than only storing a value.
			/// </summary>
			public bool this[int index] {
				get {
					try {
						return obj.c0(index);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
				set {
					try {
						obj.hw(index, value);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.DataToSend"]/*' />
		public class DataToSendBIndexer {
			private ipw61av obj;

			internal DataToSendBIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			
			/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.DataToSend2"]/*' />
			public byte[] this[int index] {
				set {
					try {
						obj.h5(index, value);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		public class DataToSendIndexer {
			private ipw61av obj;

			internal DataToSendIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			
			/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.DataToSend2"]/*' />
			public string this[int index] {
				set {
					try {
						// The string is turned into bytes by j2cs.ipw61p.a before h5, so
						// DataToSend[id] = s and DataToSendB[id] = j2cs.ipw61p.a(s) reach the
						// engine alike.
						obj.h5(index, j2cs.ipw61p.a(value));
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.EOL"]/*' />
		public class EOLBIndexer {
			private ipw61av obj;

			internal EOLBIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			/// <summary>
			/// Raw-byte view of the same cz and h6 engine calls that EOLIndexer wraps, so both
			/// views always show one shared value per connection.
			/// </summary>
			public byte[] this[int index] {
				get {
					try {
						return obj.cz(index);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
				set {
					try {
						obj.h6(index, value);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		public class EOLIndexer {
			private ipw61av obj;

			internal EOLIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			public string this[int index] {
				get {
					try {
						// Reads convert through j2cs.ipw61p.b and writes through j2cs.ipw61p.a,
						// mirroring the Text property of IpdaemonDataInEventArgs.
						return j2cs.ipw61p.b(obj.cz(index));
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
				set {
					try {
						obj.h6(index, j2cs.ipw61p.a(value));
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.LocalAddress"]/*' />
		public class LocalAddressIndexer {
			private ipw61av obj;

			internal LocalAddressIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			public string this[int index] {
				get {
					try {
						// Read-only; the engine value is an ipw61s and is turned into a string by
						// j2cs.ipw61s.c, as RemoteHost does below.
						return j2cs.ipw61s.c(obj.c7(index));
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.RemoteHost"]/*' />
		public class RemoteHostIndexer {
			private ipw61av obj;

			internal RemoteHostIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			public string this[int index] {
				get {
					try {
						return j2cs.ipw61s.c(obj.c3(index));
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.RemotePort"]/*' />
		public class RemotePortIndexer {
			private ipw61av obj;

			internal RemotePortIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			public int this[int index] {
				get {
					try {
						return obj.c5(index);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		public class SingleLineModeIndexer {
			private ipw61av obj;

			internal SingleLineModeIndexer(object obj) {
				this.obj = (ipw61av) obj;
			}

			public bool this[int index] {
				get {
					try {
						// Reads go to c6 and writes to hx, so each connection keeps its own flag
						// in the engine.
						return obj.c6(index);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
				set {
					try {
						obj.hx(index, value);
					}
					catch(ipw61bn e) {
						throw new BribeNexIpdaemonException(e);
					}
				}
			}
		}

		/// <summary>
		/// Assigned once in the constructor and handed to every indexer; Dispose releases it.
		/// </summary>
		internal ipw61av obj;
		/// <summary>
		/// Null while nothing is subscribed; each callback tests its field first and skips building
		/// EventArgs when it is null.
		/// </summary>
		private OnConnectedHandler _OnConnectedHandler; //for the OnConnect event
		private OnConnectionRequestHandler _OnConnectionRequestHandler; //for the OnConnectionRequest event
		private OnDataInHandler _OnDataInHandler; //for the OnDataIn event
		private OnDisconnectedHandler _OnDisconnectedHandler; //for the OnDisconnect event
		private OnErrorHandler _OnErrorHandler; //for the OnError event
		private OnReadyToSendHandler _OnReadyToSendHandler; //for the OnReadyToSend event

		//Indexer instance fields
		private AcceptDataIndexer _AcceptData;
		private BytesSentIndexer _BytesSent;
		private ConnectedIndexer _Connected;
		private DataToSendBIndexer _DataToSendB;
		private DataToSendIndexer _DataToSend;
		private EOLBIndexer _EOLB;
		private EOLIndexer _EOL;
		private LocalAddressIndexer _LocalAddress;
		private RemoteHostIndexer _RemoteHost;
		private RemotePortIndexer _RemotePort;
		private SingleLineModeIndexer _SingleLineMode;

		private static readonly Object licenseManagerLock = new Object();

		

		private static object GetHttpContextBase() {
			object HttpCtx = null;
			return HttpCtx;
		}


		private static object GetHttpContext () {
			try {
				return GetHttpContextBase();
			} catch {
				return null;
			}
		}

		private static bool FromLocalHostBase() {
			bool fromLocalHost = false;
			return fromLocalHost;
		}
		private static bool FromLocalHost() {
			try {
				return FromLocalHostBase();
			} catch {
				return false;
			}
		}
		#region Public Properties

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.AcceptData"]/*' />
		public AcceptDataIndexer AcceptData { get { return _AcceptData; } set { _AcceptData = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.BytesSent"]/*' />
		public BytesSentIndexer BytesSent { get { return _BytesSent; } set { _BytesSent = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.Connected"]/*' />
		public ConnectedIndexer Connected { get { return _Connected; } set { _Connected = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.ConnectionBacklog"]/*' />
		[DefaultValue(5)]
		public int ConnectionBacklog {
			// Only the setter translates ipw61bn into BribeNexIpdaemonException; the getter
			// returns the engine value directly.
			get {
				return this.obj.ec();
			}
			set {
				try {
					this.obj.cy(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexIpdaemonException(e);
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.ConnectionCount"]/*' />
		[DefaultValue(0)]
		public int ConnectionCount{
			get {
				// Read-only and taken live from the engine on each access.
				return this.obj.eg();
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.DataToSend"]/*' />
		public DataToSendBIndexer DataToSendB { get { return _DataToSendB; } set { _DataToSendB = value; } }
		public DataToSendIndexer DataToSend { get { return _DataToSend; } set { _DataToSend = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.EOL"]/*' />
		public EOLBIndexer EOLB { get { return _EOLB; } set { _EOLB = value; } }
		public EOLIndexer EOL { get { return _EOL; } set { _EOL = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.KeepAlive"]/*' />
		[DefaultValue(false)]
		public bool KeepAlive {
			get {
				return this.obj.eb();
			}
			set {
				try {
					// Same engine call the constructor makes with false, which is why the
					// DefaultValue attribute above reads false.
					this.obj.ch(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexIpdaemonException(e);
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.Linger"]/*' />
		[DefaultValue(true)]
		public bool Linger {
			get {
				return this.obj.ej();
			}
			set {
				try {
					// Same engine call the constructor makes with true, matching the DefaultValue
					// of true.
					this.obj.ce(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexIpdaemonException(e);
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.Listening"]/*' />
		[DefaultValue(false)]
		public bool Listening {
			get {
				return this.obj.ek();
			}
			set {
				try {
					// Setting this flag is an action on the engine through cg, not a stored field,
					// so it can fail and surface as BribeNexIpdaemonException.
					this.obj.cg(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexIpdaemonException(e);
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.LocalAddress"]/*' />
		public LocalAddressIndexer LocalAddress { get { return _LocalAddress; } set { _LocalAddress = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.LocalHost"]/*' />
		[DefaultValue("")]
		public string LocalHost {
			get {
				return j2cs.ipw61s.c(this.obj.d8());
			}
			set {
				try {
					// The string goes in through j2cs.ipw61s.e and comes back out through
					// j2cs.ipw61s.c on read.
					this.obj.o(j2cs.ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexIpdaemonException(e);
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.LocalPort"]/*' />
		[DefaultValue(0)]
		public int LocalPort {
			get {
				return this.obj.d9();
			}
			set {
				try {
					// Same engine call the constructor makes with 0, matching the DefaultValue of
					// 0.
					this.obj.cx(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexIpdaemonException(e);
				}
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.RemoteHost"]/*' />
		public RemoteHostIndexer RemoteHost { get { return _RemoteHost; } set { _RemoteHost = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.RemotePort"]/*' />
		public RemotePortIndexer RemotePort { get { return _RemotePort; } set { _RemotePort = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.SingleLineMode"]/*' />
		public SingleLineModeIndexer SingleLineMode { get { return _SingleLineMode; } set { _SingleLineMode = value; } }

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.About"]/*' />
		public string About
		{
			// Reads always return an empty string and the setter discards whatever is assigned.
			get {
				return "";
			}
			set { }
		}
		#endregion

		// Event handler methods

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnConnected"]/*' />
		public event OnConnectedHandler OnConnected {
			// Synchronized on an instance accessor locks this object, so concurrent subscribe and
			// unsubscribe calls on one Ipdaemon are serialized.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { _OnConnectedHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { _OnConnectedHandler -= value; }
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnConnectionRequest"]/*' />
		public event OnConnectionRequestHandler OnConnectionRequest {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { _OnConnectionRequestHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { _OnConnectionRequestHandler -= value; }
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnDataIn"]/*' />
		public event OnDataInHandler OnDataIn {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { _OnDataInHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { _OnDataInHandler -= value; }
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnDisconnected"]/*' />
		public event OnDisconnectedHandler OnDisconnected {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { _OnDisconnectedHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { _OnDisconnectedHandler -= value; }
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnError"]/*' />
		public event OnErrorHandler OnError {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { _OnErrorHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { _OnErrorHandler -= value; }
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnReadyToSend"]/*' />
		public event OnReadyToSendHandler OnReadyToSend {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { _OnReadyToSendHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { _OnReadyToSendHandler -= value; }
		}

		/// <summary>
		/// Each shorter constructor forwards to the two-argument one with null for what it omits.
		/// </summary>
		public Ipdaemon() : this((IContainer) null, (string) null) {}
		public Ipdaemon(IContainer container) : this(container, null) {}
		public Ipdaemon(string initstr) : this((IContainer) null, initstr) {}
		public Ipdaemon(IContainer container, string initstr) {
			// Registering with the container lets the container dispose this component along with
			// the engine it owns.
			if (container != null) container.Add(this);
			string initString;

			initString = initstr;

			try {
				// This instance is given to the engine twice; the explicit ipw61b9 methods below
				// are what the engine can reach through it.
				obj = new ipw61av(this, this);
				AcceptData = new AcceptDataIndexer(obj);
				BytesSent = new BytesSentIndexer(obj);
				Connected = new ConnectedIndexer(obj);
				DataToSend = new DataToSendIndexer(obj);
				DataToSendB = new DataToSendBIndexer(obj);
				EOL = new EOLIndexer(obj);
				EOLB = new EOLBIndexer(obj);
				LocalAddress = new LocalAddressIndexer(obj);
				RemoteHost = new RemoteHostIndexer(obj);
				RemotePort = new RemotePortIndexer(obj);
				SingleLineMode = new SingleLineModeIndexer(obj);
				// Applies the KeepAlive, Linger and LocalPort defaults through their engine calls,
				// so the values match the DefaultValue attributes above.
				obj.ch(false);
				obj.ce(true);
				obj.cx(0);
			}
			catch(ipw61bn) {}

			// A null init string is passed on as an empty string, so the license check always
			// receives a non-null value.
			if(initString != null) nsoftware.core.ipw61c8.checkLicense(12, typeof(Ipdaemon), initString);
			else nsoftware.core.ipw61c8.checkLicense(12, typeof(Ipdaemon), "");
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.Config"]/*' />
		public string Config(string configurationString) {
			try {
				// The configuration string is converted with j2cs.ipw61s.e on the way in and the
				// engine's reply back with j2cs.ipw61s.c.
				return j2cs.ipw61s.c(this.obj.bt(j2cs.ipw61s.e(configurationString)));
			}
			catch(ipw61bn e) {
				throw new BribeNexIpdaemonException(e);
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.Disconnect"]/*' />
		public void Disconnect(int connectionId) {
			try {
				this.obj.ct(connectionId);
			}
			catch(ipw61bn e) {
				throw new BribeNexIpdaemonException(e);
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.DoEvents"]/*' />
		public void DoEvents() {
			try {
				this.obj.ha();
			}
			catch(ipw61bn e) {
				throw new BribeNexIpdaemonException(e);
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.Send"]/*' />
		public void Send(int connectionId, byte[] text) {
			try {
				// Bytes go to h7 as given; SendLine instead converts a string through
				// j2cs.ipw61s.e and uses h8.
				obj.h7(connectionId, text);
			}
			catch(ipw61bn e) {
				throw new BribeNexIpdaemonException(e);
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.SendLine"]/*' />
		public void SendLine(int connectionId, string text) {
			try {
				this.obj.h8(connectionId, j2cs.ipw61s.e(text));
			}
			catch(ipw61bn e) {
				throw new BribeNexIpdaemonException(e);
			}
		}

		/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.Shutdown"]/*' />
		public void Shutdown() {
			try {
				// Acts on the engine as a whole through ed; per-connection closing is Disconnect.
				this.obj.ed();
			}
			catch(ipw61bn e) {
				throw new BribeNexIpdaemonException(e);
			}
		}

		/// <summary>
		/// Connected callback from the engine: builds the event arguments, converting the
		/// description through j2cs.ipw61s.c, then invokes all subscribers.
		/// </summary>
		void ipw61b9.cx(int connectionId, int statusCode, j2cs.ipw61s description)
		{
			if(_OnConnectedHandler != null) {
				IpdaemonConnectedEventArgs e = new IpdaemonConnectedEventArgs();
				e._ConnectionId = connectionId;
				e._StatusCode = statusCode;
				e._Description = j2cs.ipw61s.c(description);

				// A handler exception is wrapped in ipw61bn and rethrown into the engine only when
				// obj.hh() is false; when hh() is true it is dropped and the callback returns
				// normally.
				try { _OnConnectedHandler(this, e); } catch(Exception ex1) { ipw61bn exc = new ipw61bn(ex1);
					if(!obj.hh())
						throw exc; } //end checking if exception based or event_dependent
			} //end _OnConnect
		}

		/// <summary>
		/// The accept decision travels in a one-element array so the handler's choice can be
		/// written back into the caller's storage; with no subscriber, accept[0] is left unchanged.
		/// </summary>
		void ipw61b9.cx(bool[] accept)
		{
			if(_OnConnectionRequestHandler != null) {
				IpdaemonConnectionRequestEventArgs e = new IpdaemonConnectionRequestEventArgs();
				e._Accept = accept[0];

				try { _OnConnectionRequestHandler(this, e); } catch(Exception ex2) { ipw61bn exc = new ipw61bn(ex2);
					if(!obj.hh())
						throw exc; } //end checking if exception based or event_dependent
				// Runs only if no exception escaped above. With accept[0] true, a handler that
				// sets Accept false and then throws leaves false here when hh() is true, but when
				// hh() is false the rethrow skips this line and accept[0] stays true.
				accept[0] = e._Accept;
			} //end _OnConnectionRequest
		}

		/// <summary>
		/// Data callback: the engine's byte array and end-of-line flag are placed in the event
		/// arguments without conversion; Text decodes them only when read.
		/// </summary>
		void ipw61b9.cx(int connectionId, byte[] text, bool EOL)
		{
			if(_OnDataInHandler != null) {
				IpdaemonDataInEventArgs e = new IpdaemonDataInEventArgs();
				e._ConnectionId = connectionId;
				e._TextB = text;
				e._EOL = EOL;

				try { _OnDataInHandler(this, e); } catch(Exception ex3) { ipw61bn exc = new ipw61bn(ex3);
					if(!obj.hh())
						throw exc; } //end checking if exception based or event_dependent
			} //end _OnDataIn
		}

		/// <summary>
		/// Named cy rather than cx, unlike the other callbacks, though its signature matches the
		/// connected callback; it raises OnDisconnected.
		/// </summary>
		void ipw61b9.cy(int connectionId, int statusCode, j2cs.ipw61s description)
		{
			if(_OnDisconnectedHandler != null) {
				IpdaemonDisconnectedEventArgs e = new IpdaemonDisconnectedEventArgs();
				e._ConnectionId = connectionId;
				e._StatusCode = statusCode;
				e._Description = j2cs.ipw61s.c(description);

				try { _OnDisconnectedHandler(this, e); } catch(Exception ex4) { ipw61bn exc = new ipw61bn(ex4);
					if(!obj.hh())
						throw exc; } //end checking if exception based or event_dependent
			} //end _OnDisconnect
		}

		/// <summary>
		/// Error callback: only the code and converted description are passed; it follows the same
		/// hh() rule for handler exceptions.
		/// </summary>
		void ipw61b9.cx(int errorCode, j2cs.ipw61s description)
		{
			if(_OnErrorHandler != null) {
				IpdaemonErrorEventArgs e = new IpdaemonErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = j2cs.ipw61s.c(description);

				try { _OnErrorHandler(this, e); } catch(Exception ex5) { ipw61bn exc = new ipw61bn(ex5);
					if(!obj.hh())
						throw exc; } //end checking if exception based or event_dependent
			} //end _OnError
		}

		/// <summary>
		/// Ready-to-send callback carries only the connection id, and is the one callback whose
		/// arguments hold a single value.
		/// </summary>
		void ipw61b9.cx(int connectionId)
		{
			if(_OnReadyToSendHandler != null) {
				IpdaemonReadyToSendEventArgs e = new IpdaemonReadyToSendEventArgs();
				e._ConnectionId = connectionId;

				try { _OnReadyToSendHandler(this, e); } catch(Exception ex6) { ipw61bn exc = new ipw61bn(ex6);
					if(!obj.hh())
						throw exc; } //end checking if exception based or event_dependent
			} //end _OnReadyToSend
		}

		private void MyDispose()	
		{
			obj.Dispose();
		}

		/// <summary>
		/// The finally block makes base.Dispose run even when releasing the engine throws, so the
		/// component is still removed from its container.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {
				MyDispose();
			} 
			finally {
				base.Dispose(disposing);
			}
		}

	/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnConnected"]/*' />
	public delegate void OnConnectedHandler(object sender, IpdaemonConnectedEventArgs e);
	/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnConnectionRequest"]/*' />
	public delegate void OnConnectionRequestHandler(object sender, IpdaemonConnectionRequestEventArgs e);
	/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnDataIn"]/*' />
	public delegate void OnDataInHandler(object sender, IpdaemonDataInEventArgs e);
	/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnDisconnected"]/*' />
	public delegate void OnDisconnectedHandler(object sender, IpdaemonDisconnectedEventArgs e);
	/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnError"]/*' />
	public delegate void OnErrorHandler(object sender, IpdaemonErrorEventArgs e);
	/// <include file='EPLDocs.xml' path='docs/members[@name="Ipdaemon.OnReadyToSend"]/*' />
	public delegate void OnReadyToSendHandler(object sender, IpdaemonReadyToSendEventArgs e);
	}

	#pragma warning restore 1591
}

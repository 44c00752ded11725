using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
	/// <summary>
	///   The Ldap component is used to search and update entries in LDAP directories.
	/// </summary>
	/// <remarks>
	///   <para><b>Introduction</b></para>
	///   <para>LDAP (Lightweight Directory Access Protocol) is a protocol that allows users to access an X.500 directory with a subset of the X.500 directory access (DAP) commands and parameters.  It allows searching and retrieval of data such as email addresses and phone numbers from an X.500 directory over a TCP/IP connection.</para>
	///   <para>The Ldap component is an implementation of the LDAP v2/3 client protocol, and will connect to an LDAP server, authenticate, search and retrieve information.</para>
	///   <para><b>Adding / Deleting / Updating Entries to the directory</b></para>
	///   <para>To add, delete or modify entries in the directory, you must be logged into the directory with sufficient rights to add/modify/delete the entries.</para>
	///   <para>To modify attributes and their values, you will use the AttrCount, AttrType, AttrValue, AttrValueB, and AttrModOp properties.  Each call to Modify will attempt to modify the specified fields of the entry specified by the DN property.</para>
	///   <para><b>Canceling Server Operations</b></para>
	///   <para>Ldap allows you to stop an operation on the server (such as Add, Delete, Modify, ModifyRDN, or Search) by using the Abandon method.  You will need the MessageId of the operation, which can be obtained in the Result, ExtendedResponse, SearchComplete, SearchPage, and SearchResult events.</para>
	/// </remarks>
	public class Ldap : System.ComponentModel.Component, nsoftware.core.ipw61a5 {

		#region Member variables

		/// <summary>
		/// The core object owns all state and the network session; every public property and method
		/// forwards to it, and the indexers share this same instance.
		/// </summary>
		internal nsoftware.core.ipw61c9 obj;
		private static readonly object licenseManagerLock = new object();

		#endregion // Member variables

		#region Constructors & destructors

		/// <summary>
		/// Always returns null here; GetHttpContext depends only on the try/catch around it.
		/// </summary>
		private static object GetHttpContextBase() {
			object hc = null;
			
			return hc;
		}
		
		/// <summary>
		/// Any exception while reading the context yields null instead of failing construction.
		/// </summary>
		private static object GetHttpContext() {
			// Wrap HttpContext usage in a try-catch block because components
			// may be used in applications that do not support HttpContexts
			try {
				return GetHttpContextBase();
			} catch { return null; }
		}
		
		private static bool FromLocalHostBase() {
			bool fromHost = false;
			
			return fromHost;
		}
		
		/// <summary>
		/// Exceptions are swallowed and treated as false so non-hosted applications never fail
		/// here.
		/// </summary>
		private static bool FromLocalHost() {
			// wrap this.. we do not need to fail here for console or app usage.
			try {
				return FromLocalHostBase();
			} catch { }
			return false;
		}    
		
		/// <summary>
		///   Creates a new Ldap component.
		/// </summary>
		public Ldap() : this((System.ComponentModel.IContainer) null) { }
		public Ldap(System.ComponentModel.IContainer container) : this(container, null) { }
		public Ldap(string initstr) : this((System.ComponentModel.IContainer) null, initstr) { }
		/// <summary>
		/// All other constructors chain here; a null container and a null initstr are both
		/// accepted.
		/// </summary>
		public Ldap(System.ComponentModel.IContainer container, string initstr) {
			if (container != null) container.Add(this);
			System.String useInitstr = initstr;
			

			try {
				// The indexers must be built after obj exists, since each captures this reference
				// at construction.
				obj = new nsoftware.core.ipw61c9(this, this);
				AttrModOp = new AttrModOpIndexer(obj);
			AttrType = new AttrTypeIndexer(obj);
			AttrValue = new AttrValueIndexer(obj);
			AttrValueB = new AttrValueBIndexer(obj);
				// Writes the initial value of each core setting in one place; the DefaultValue
				// attributes on the matching properties should be kept in step with these values.
				obj.p(ipw61s.e(""));
				obj.br(ipw61s.e(""));
				obj.bn(ipw61s.e(""));
				obj.dr(0);
				obj.dt(0);
				obj.bm(ipw61s.e(""));
				obj.c0(0);
				obj.db(0);
				obj.cf(true);
				// Becomes the default SearchScope, matching its DefaultValue of 2.
				obj.cy(2);
				obj.c4(0);
				obj.da(0);
				obj.r(ipw61s.e(""));
				obj.o(ipw61s.e(""));
				// Becomes the default Timeout of 60, matching its DefaultValue attribute.
				obj.a2(60);
			} catch (nsoftware.core.ipw61bn) {	/* initialization should not fail */	}

			// A null initstr is passed on as an empty string, so the call below never receives
			// null.
			if (useInitstr != null) {
				nsoftware.core.ipw61c8.checkLicense(33, typeof(Ldap), useInitstr);
			} else {
				nsoftware.core.ipw61c8.checkLicense(33, typeof(Ldap), "");
			}
		}

		// must dispose of the internal object ref..
		private void MyDispose() { 
			// Assumes obj was created; if construction threw before the assignment, this
			// dereferences null.
			obj.Dispose();
		}

		/// <summary>
		/// The finally block ensures base disposal runs even when disposing the core object throws.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {
				MyDispose();
			} finally {
				base.Dispose(disposing);
			}
		}
		
		#endregion // Constructors & destructors

		#region Public properties

		/// <summary>
		/// The getter always returns an empty string and the setter discards its value.
		/// </summary>
		public string About {
			get {
				string val = "";
				return val;
			}
			set {
				
			}
		}
		
		#endregion // Public properties

		#region Events

		public delegate void OnConnectedHandler(object sender, LdapConnectedEventArgs e);
		public delegate void OnConnectionStatusHandler(object sender, LdapConnectionStatusEventArgs e);
		public delegate void OnDisconnectedHandler(object sender, LdapDisconnectedEventArgs e);
		public delegate void OnErrorHandler(object sender, LdapErrorEventArgs e);
		public delegate void OnExtendedResponseHandler(object sender, LdapExtendedResponseEventArgs e);
		public delegate void OnResultHandler(object sender, LdapResultEventArgs e);
		public delegate void OnSearchCompleteHandler(object sender, LdapSearchCompleteEventArgs e);
		public delegate void OnSearchPageHandler(object sender, LdapSearchPageEventArgs e);
		public delegate void OnSearchResultHandler(object sender, LdapSearchResultEventArgs e);
		public event OnConnectedHandler OnConnected; 
		public event OnConnectionStatusHandler OnConnectionStatus; 
		public event OnDisconnectedHandler OnDisconnected; 
		public event OnErrorHandler OnError; 
		public event OnExtendedResponseHandler OnExtendedResponse; 
		public event OnResultHandler OnResult; 
		public event OnSearchCompleteHandler OnSearchComplete; 
		public event OnSearchPageHandler OnSearchPage; 
		public event OnSearchResultHandler OnSearchResult; 
		
		/// <summary>
		/// Callback from the core object. Each event bridge below follows the same pattern: with no
		/// subscribers nothing is built, and a handler exception is wrapped and rethrown only when
		/// obj.hh() returns false, otherwise it is dropped.
		/// </summary>
		void nsoftware.core.ipw61a5.a0(int statusCode, ipw61s description) {
			if (OnConnected != null) {
				LdapConnectedEventArgs e = new LdapConnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);

				try {
					OnConnected(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
			}
		} 
		/// <summary>
		/// Overload of a0 distinguished by its leading connectionEvent argument; it raises
		/// OnConnectionStatus, not OnConnected.
		/// </summary>
		void nsoftware.core.ipw61a5.a0(ipw61s connectionEvent, int statusCode, ipw61s description) {
			if (OnConnectionStatus != null) {
				LdapConnectionStatusEventArgs e = new LdapConnectionStatusEventArgs();
				e._ConnectionEvent = ipw61s.c(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);

				try {
					OnConnectionStatus(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
			}
		} 
		void nsoftware.core.ipw61a5.a1(int statusCode, ipw61s description) {
			if (OnDisconnected != null) {
				LdapDisconnectedEventArgs e = new LdapDisconnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);

				try {
					OnDisconnected(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
			}
		} 
		void nsoftware.core.ipw61a5.a2(int errorCode, ipw61s description) {
			if (OnError != null) {
				LdapErrorEventArgs e = new LdapErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);

				try {
					OnError(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
			}
		} 
		/// <summary>
		/// The response value bytes are handed to the event args as the same array reference, not a
		/// copy.
		/// </summary>
		void nsoftware.core.ipw61a5.a0(int messageId, ipw61s DN, int resultCode, ipw61s description, ipw61s responseName, byte[] responseValue) {
			if (OnExtendedResponse != null) {
				LdapExtendedResponseEventArgs e = new LdapExtendedResponseEventArgs();
				e._MessageId = messageId;
				e._DN = ipw61s.c(DN);
				e._ResultCode = resultCode;
				e._Description = ipw61s.c(description);
				e._ResponseName = ipw61s.c(responseName);
				e._ResponseValueB = responseValue;

				try {
					OnExtendedResponse(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
			}
		} 
		void nsoftware.core.ipw61a5.a0(int messageId, ipw61s DN, int resultCode, ipw61s description) {
			if (OnResult != null) {
				LdapResultEventArgs e = new LdapResultEventArgs();
				e._MessageId = messageId;
				e._DN = ipw61s.c(DN);
				e._ResultCode = resultCode;
				e._Description = ipw61s.c(description);

				try {
					OnResult(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
			}
		} 
		void nsoftware.core.ipw61a5.a1(int messageId, ipw61s DN, int resultCode, ipw61s description) {
			if (OnSearchComplete != null) {
				LdapSearchCompleteEventArgs e = new LdapSearchCompleteEventArgs();
				e._MessageId = messageId;
				e._DN = ipw61s.c(DN);
				e._ResultCode = resultCode;
				e._Description = ipw61s.c(description);

				try {
					OnSearchComplete(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
			}
		} 
		/// <summary>
		/// cancelSearch is a one-element array used as an out parameter so the core object can see
		/// the handler's choice.
		/// </summary>
		void nsoftware.core.ipw61a5.a0(int messageId, ipw61s DN, int resultCode, ipw61s description, bool[] cancelSearch) {
			if (OnSearchPage != null) {
				LdapSearchPageEventArgs e = new LdapSearchPageEventArgs();
				e._MessageId = messageId;
				e._DN = ipw61s.c(DN);
				e._ResultCode = resultCode;
				e._Description = ipw61s.c(description);
				// Seeding from the incoming value means a handler that does nothing leaves the
				// current cancel state unchanged.
				e._CancelSearch = cancelSearch[0];

				try {
					OnSearchPage(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
				// Written back even when the handler threw and the exception was swallowed, so a
				// value set before the throw still takes effect.
				cancelSearch[0] = e._CancelSearch;
			}
		} 
		void nsoftware.core.ipw61a5.a3(int messageId, ipw61s DN) {
			if (OnSearchResult != null) {
				LdapSearchResultEventArgs e = new LdapSearchResultEventArgs();
				e._MessageId = messageId;
				e._DN = ipw61s.c(DN);

				try {
					OnSearchResult(this, e);
				} catch (System.Exception ex) {
					nsoftware.core.ipw61bn ee = new nsoftware.core.ipw61bn(ex);

					if (!obj.hh()) {
						throw ee;
					}
				}
			}
		} 
		#endregion // Events

		#region Indexed Properties

		#region AttrModOp

		/// <summary>
		/// Each indexer holds the shared core object; an index out of range surfaces as
		/// BribeNexLdapException from the core call.
		/// </summary>
		public class AttrModOpIndexer {
			private nsoftware.core.ipw61c9 obj;

			internal AttrModOpIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61c9) obj;
			}

			public LdapAttrModOps this[int index] {
				get {
					try {
						// The raw integer is cast to the enum without validation, so unknown
						// values pass through unchanged.
						return (LdapAttrModOps) obj.c9(index);
					} catch (nsoftware.core.ipw61bn e) {
						throw new BribeNexLdapException(e);
					}
				}
				set {
					try {
						obj.hk(index, (int) value);
					} catch (nsoftware.core.ipw61bn e) {
						throw new BribeNexLdapException(e);
					}
				}
			}
		}
		private AttrModOpIndexer _AttrModOp;

		/// <summary>
		///   Modify operation to apply to the indexed attribute.
		/// </summary>
		/// <remarks>
		///   <para>This property is used to determine the modification operation to be applied to the corresponding value when <b>Modify</b> is called.  The index of this property is the same as the other attribute properties: <b>AttrType</b>, <b>AttrValue</b>, and <b>AttrValueB</b>.</para>
		/// </remarks>
		
		public AttrModOpIndexer AttrModOp {
			get { return this._AttrModOp; }
			set { this._AttrModOp = value; }
		}
		#endregion
		
		#region AttrType

		public class AttrTypeIndexer {
			private nsoftware.core.ipw61c9 obj;

			internal AttrTypeIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61c9) obj;
			}

			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.c2(index));
					} catch (nsoftware.core.ipw61bn e) {
						throw new BribeNexLdapException(e);
					}
				}
				set {
					try {
						obj.h9(index, ipw61s.e(value));
					} catch (nsoftware.core.ipw61bn e) {
						throw new BribeNexLdapException(e);
					}
				}
			}
		}
		private AttrTypeIndexer _AttrType;

		/// <summary>
		///   The type of attribute to call Modify or Add on.
		/// </summary>
		/// <remarks>
		///   <para>Use this property to associate a named type of attribute with each value in the AttrValue property.</para>
		///   <para>The AttrType/AttrValue/AttrValueB is an associative array, much like a hash table or a map.</para>
		///   <para>Each item in AttrValue is applied to the named type of attribute, designated by AttrType.  The index of the items must correspond to the same in the other two arrays.  For example, if you wished to modify the email address of the specified entry, you might set AttrType(1) = "mail" and AttrValue(1) to the new address.</para>
		///   <para>One AttrType exists per AttrValue/AttrValueB.</para>
		/// </remarks>
		
		public AttrTypeIndexer AttrType {
			get { return this._AttrType; }
			set { this._AttrType = value; }
		}
		#endregion
		
		#region AttrValueB

		public class AttrValueBIndexer {
			private nsoftware.core.ipw61c9 obj;

			internal AttrValueBIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61c9) obj;
			}

			/// <summary>
			/// Shares storage with AttrValue: both read and write the same per-index bytes through
			/// c8 and h5.
			/// </summary>
			public byte[] this[int index] {
				get {
					try {
						return obj.c8(index);
					} catch (nsoftware.core.ipw61bn e) {
						throw new BribeNexLdapException(e);
					}
				}
				set {
					try {
						obj.h5(index, value);
					} catch (nsoftware.core.ipw61bn e) {
						throw new BribeNexLdapException(e);
					}
				}
			}
		}
		private AttrValueBIndexer _AttrValueB;

		/// <summary>
		///   The attribute value.
		/// </summary>
		/// <remarks>
		///   This property represents the attribute value.  The attribute property can be used when the attribute value is binary.  For string values, use the AttrValue property instead.
		/// </remarks>
		
		public AttrValueBIndexer AttrValueB {
			get { return this._AttrValueB; }
			set { this._AttrValueB = value; }
		}
		#endregion
		
		#region AttrValue

		public class AttrValueIndexer {
			private nsoftware.core.ipw61c9 obj;

			internal AttrValueIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61c9) obj;
			}

			public string this[int index] {
				get {
					try {
						// Returns the same stored bytes as AttrValueB, converted to a string.
						return ipw61p.b(obj.c8(index));
					} catch (nsoftware.core.ipw61bn e) {
						throw new BribeNexLdapException(e);
					}
				}
				set {
					try {
						// Setting a string overwrites any binary value at this index, because both
						// indexers use the same slot.
						obj.h5(index, ipw61p.a(value));
					} catch (nsoftware.core.ipw61bn e) {
						throw new BribeNexLdapException(e);
					}
				}
			}
		}
		private AttrValueIndexer _AttrValue;

		/// <summary>
		///   The attribute value.
		/// </summary>
		/// <remarks>
		///   The AttrValue property indicates the value for a given attribute.  The AttrType property determines the name of the attribute, and the AttrValue property indicates the value to assign this named attribute when calling Modify or Add.
		/// </remarks>
		
		public AttrValueIndexer AttrValue {
			get { return this._AttrValue; }
			set { this._AttrValue = value; }
		}
		#endregion
		
		#endregion
		
		#region Protected properties

		/// <summary>
		///   <para>Enables or disables data reception.</para>
		/// </summary>
		
		[System.ComponentModel.DefaultValue(true)]
		public bool AcceptData {
			get {
				// Reads straight from the core object without a try/catch, so a core failure here
				// is not wrapped in BribeNexLdapException.
				bool val = obj.go();
				return val;
			}
			set {
				try {
					obj.cj(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The total number of items in the Attr arrays.</para>
		/// </summary>
		/// <remarks>
		///   <para>This property governs the number of items in the AttrType, AttrValue, and AttrValueB (and AttrModOp) arrays.  To add attributes and their values, set this property to the desired number, then modify the array elements listed above.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(0)]
		public int AttrCount {
			get {
				int val = obj.ew();
				return val;
			}
			set {
				try {
					// Resizes all four Attr arrays together; set this before writing indexed
					// entries.
					obj.c1(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Whether the LDAP Client is connected to a server.</para>
		/// </summary>
		/// <remarks>
		///   <para>This property indicates whether the LDAP client is connected to a server.  If the client is connected, use the <b>Unbind</b> method to disconnect.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(false)]
		public bool Connected {
			get {
				bool val = obj.f5();
				return val;
			}
			set {
				try {
					obj.ch(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Indicates whether to delete the old Relative Distinguished Name (RDN)</para>
		/// </summary>
		/// <remarks>
		///   <para>This property, used along with the <b>newRDN</b> parameter of <b>ModifyRDN</b>, indicates whether the ModifyRDN operation should delete the old RDN value.  Setting this to true will remove the old RDN, while setting it to false will keep the old value.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(true)]
		public bool DeleteOldRDN {
			get {
				bool val = obj.es();
				return val;
			}
			set {
				try {
					obj.cg(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Distinguished Name (DN) used by the performed operations.</para>
		/// </summary>
		
		[System.ComponentModel.DefaultValue("")]
		public string DN {
			get {
				string val = ipw61s.c(obj.ea());
				return val;
			}
			set {
				try {
					obj.p(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The host name or IP address of a firewall (optional).</para>
		/// </summary>
		/// <remarks>
		///   <para>An optional host name or IP address of a firewall through which a connection is made to the LDAP server.  If FirewallHost is specified, the LDAP client will first connect and authenticate to the firewall specified in FirewallHost using FirewallUser and FirewallPassword.  It will then instruct the firewall to connect to the server specified in ServerName.  If the firewall refuses the connection, the LDAP component will report an error.</para>
		///   <para>The type of firewall is defined by the <b>FirewallType</b> property.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string FirewallHost {
			get {
				string val = ipw61s.c(obj.gz());
				return val;
			}
			set {
				try {
					obj.br(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>A password to provide when authenticating with the Firewall.</para>
		/// </summary>
		/// <remarks>
		///   This property contains a password to provide when authenticating with the firewall.  It is used in conjunction with the FirewallUser property to control access to the firewall.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string FirewallPassword {
			get {
				string val = ipw61s.c(obj.g6());
				return val;
			}
			set {
				try {
					obj.bn(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The TCP port for the FirewallHost; default is 0. Depending on the value of FirewallType, a default port will be chosen if FirewallPort is 0.</para>
		/// </summary>
		/// <remarks>
		///   This property contains the TCP Port for the FirewallHost as specified in the FirewallHost property.  Normally, this property is not set (therefore 0), which causes the class to choose the default port for the chosen FirewallType.  The Firewall port may also be explicitly set, even if the default ports are to be used.  Simply provide the correct firewall port here, and the class will use that port when connecting to the FirewallHost as set in the FirewallHost property.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(0)]
		public int FirewallPort {
			get {
				int val = obj.g3();
				return val;
			}
			set {
				try {
					obj.dr(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Determines the type of Firewall to use, if any.</para>
		/// </summary>
		
		[System.ComponentModel.DefaultValue(0)]
		public LdapFirewallTypes FirewallType {
			get {
				LdapFirewallTypes val = (LdapFirewallTypes) obj.g9();
				return val;
			}
			set {
				try {
					obj.dt((int) value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The UserID to use to authenticate to the Firewall.</para>
		/// </summary>
		/// <remarks>
		///   This property contains the User ID to use in authentication when connecting to a Firewall.  It is used in conjunction with the FirewallPassword property.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string FirewallUser {
			get {
				string val = ipw61s.c(obj.gp());
				return val;
			}
			set {
				try {
					obj.bm(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Whether there is any incoming traffic to process.</para>
		/// </summary>
		
		[System.ComponentModel.DefaultValue(true)]
		public bool Idle {
			// Read-only; it reports state and cannot be set.
			get {
				bool val = obj.eb();
				return val;
			}
		}
		
		/// <summary>
		///   <para>The LDAP version to use.</para>
		/// </summary>
		/// <remarks>
		///   <para>This property configures the version of the LDAP protocol that the client should use to communicate with the server.  By default, it is version 2.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(2)]
		public int LDAPVersion {
			get {
				int val = obj.ez();
				return val;
			}
			set {
				try {
					obj.c3(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The local host name or IP address of the user.</para>
		/// </summary>
		/// <remarks>
		///   The LocalHost property is used to specify the host name or IP address that other hosts will use when making a connection to this one.  The most common reason to set this is when the client has multiple network interfaces, and the server has to know which one to connect to.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string LocalHost {
			get {
				string val = ipw61s.c(obj.gq());
				return val;
			}
			set {
				try {
					obj.bo(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The message id most recently returned from a call to the server.</para>
		/// </summary>
		/// <remarks>
		///   This property contains the MessageId of the most recent request to return a response from the server.  This value can be used in conjunction with the <b>Abandon</b> method to abort an operation.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(1)]
		public int MessageId {
			get {
				// The value can be passed to Abandon to cancel the matching request.
				int val = obj.eg();
				return val;
			}
			set {
				try {
					obj.cz(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The number of records per page for paging searches.</para>
		/// </summary>
		/// <remarks>
		///   This property indicates how many records should be read from the server per page of search results.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(0)]
		public int PageSize {
			get {
				int val = obj.ed();
				return val;
			}
			set {
				try {
					obj.c0(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The user's password.</para>
		/// </summary>
		/// <remarks>
		///   <para>The LDAP server will provide access verification according to this value.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string Password {
			get {
				string val = ipw61s.c(obj.ev());
				return val;
			}
			set {
				try {
					obj.s(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The most recent response code returned by a server operation.</para>
		/// </summary>
		/// <remarks>
		///   <para>The response code returned by a call to a server operation.  The response code indicates the status of the last requested operation.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(0)]
		public int ResultCode {
			get {
				int val = obj.em();
				return val;
			}
		}
		
		/// <summary>
		///   <para>The text description returned from the server.</para>
		/// </summary>
		/// <remarks>
		///   This property indicates the description of the ResultCode returned from the server.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string ResultDescription {
			get {
				string val = ipw61s.c(obj.et());
				return val;
			}
		}
		
		/// <summary>
		///   <para>The DN of the Result event.</para>
		/// </summary>
		/// <remarks>
		///   <para>This property returns the DN of the most recently returned LDAP operation.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string ResultDN {
			get {
				string val = ipw61s.c(obj.ej());
				return val;
			}
		}
		
		/// <summary>
		///   <para>Determines whether aliases should be dereferenced during a search.</para>
		/// </summary>
		/// <remarks>
		///   <para>Dereferencing aliases is taking a DN found to be an 'alias' and retrieving the data from the referenced object instead.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(0)]
		public LdapSearchDerefAliases SearchDerefAliases {
			get {
				LdapSearchDerefAliases val = (LdapSearchDerefAliases) obj.ey();
				return val;
			}
			set {
				try {
					obj.db((int) value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Determines whether to return the values of the search or the DNs only.</para>
		/// </summary>
		/// <remarks>
		///   <para>If true, the LDAP client will return the results of the search, otherwise it will only return the DNs.  By default, this is true.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(true)]
		public bool SearchReturnValues {
			get {
				bool val = obj.ex();
				return val;
			}
			set {
				try {
					obj.cf(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Determines the search scope/depth.</para>
		/// </summary>
		/// <remarks>
		///   <para>Determines how 'deep' to perform the search for elements.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(2)]
		public LdapSearchScopes SearchScope {
			get {
				LdapSearchScopes val = (LdapSearchScopes) obj.eq();
				return val;
			}
			set {
				try {
					obj.cy((int) value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Maximum number of items to return in a search.</para>
		/// </summary>
		/// <remarks>
		///   <para>Maximum number of items returned in a <b>Search</b>.  If set to 0 (default), all results will be returned.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(0)]
		public int SearchSizeLimit {
			get {
				int val = obj.d9();
				return val;
			}
			set {
				try {
					obj.c4(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>Maximum time to search, in seconds (0 = no limit)</para>
		/// </summary>
		/// <remarks>
		///   Maximum time to search, in seconds.  There is no limit if this value is set to 0.  By default, it is 0.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(0)]
		public int SearchTimeLimit {
			get {
				int val = obj.ei();
				return val;
			}
			set {
				try {
					obj.da(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The name of the LDAP server to connect to.</para>
		/// </summary>
		/// <remarks>
		///   This property, along with the <b>ServerPort</b> and <b>DN</b> properties is used to connect to a LDAP server.  The client will connect and bind to the server as user DN with password Password.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string ServerName {
			get {
				string val = ipw61s.c(obj.eh());
				return val;
			}
			set {
				try {
					obj.r(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>The Host Port on the LDAP Server (typically 389).</para>
		/// </summary>
		/// <remarks>
		///   This property, along with the <b>ServerName</b> and <b>DN</b> properties is used to connect to a server.  The client will connect and bind to the specified server as user DN with password Password.  By default, this is 389.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(389)]
		public int ServerPort {
			get {
				int val = obj.eu();
				return val;
			}
			set {
				try {
					obj.c7(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   <para>A comma-delimited list of attributes to sort the results of the search on.</para>
		/// </summary>
		/// <remarks>
		///   This property is a comma-delimited list of attribute names to sort the results of the search on, from most significant to least significant.
		/// </remarks>
		
		[System.ComponentModel.DefaultValue("")]
		public string SortAttributes {
			get {
				string val = ipw61s.c(obj.er());
				return val;
			}
			set {
				try {
					obj.o(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		/// <summary>
		///   A timeout for the component.
		/// </summary>
		/// <remarks>
		///   <para>If the Timeout property is set to 0, all operations will run uninterrupted until successful completion or until an error condition is encountered.</para>
		///   <para>If Timeout is set to a positive value, the component will wait for the operation to complete before returning control.</para>
		///   <para>If Timeout expires, and the operation is not yet complete, the component will throw an exception.</para>
		/// </remarks>
		
		[System.ComponentModel.DefaultValue(60)]
		public int Timeout {
			get {
				int val = obj.ab();
				return val;
			}
			set {
				try {
					obj.a2(value);
				} catch (nsoftware.core.ipw61bn e) {
					throw new BribeNexLdapException(e);
				}
			}
		}
		
		#endregion
		
		#region Public Methods

		/// <summary>
		///   Sets or retrieves a configuration setting.
		/// </summary>
		/// <remarks>
		///   <para><b>Config </b> is a generic method available in every BribeNex component. This method is used to set or retrieve component configuration settings that are not exposed as properties.</para>
		///   <para>To set a configuration, specify the name and value in the ConfigurationString parameter, for example "UserAgent=MyAgent".</para>
		///   <para>To retrieve the value of a configuration setting, include only the setting name in the ConfigurationString parameter value. The return value of the method will be the value of that setting.</para>
		/// </remarks>
		
		public string Config(string configurationString) {
			try {
				// A bare name returns the current value; name=value sets it. The result comes back
				// as a string in both cases.
				return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   <para>Aborts the current operation on the LDAP server.</para>
		/// </summary>
		/// <remarks>
		///   <para>This method aborts the operation identified by messageId on the LDAP server.</para>
		/// </remarks>
		
		public void Abandon(int messageId) {
			try {
				// Sends the cancel for the given id; whatever the server had already returned for
				// it still arrives.
				obj.c6(messageId);
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Adds a record to an LDAP directory.
		/// </summary>
		/// <remarks>
		///   <para>To add a record to an LDAP directory, set the DN property to the distinguished name of the record to add.  Next, add the attributes and their values to the AttrType and AttrValue (or AttrValueB) properties.</para>
		/// </remarks>
		
		public void Add() {
			try {
				obj.eo();
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Binds to an LDAP server to allow queries, updates and changes.
		/// </summary>
		/// <remarks>
		///   Bind attempts to bind (connect) to an LDAP server with the DN property as the user, and Password as the password for the user.
		/// </remarks>
		
		public void Bind() {
			try {
				obj.en();
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Allows comparison of a DN with the Attr arrays.
		/// </summary>
		/// <remarks>
		///   Compare checks to see if the contents of the Attr arrays match the entry at DN.  If they match, the ResultCode will be 6.  Otherwise, it will be 5.
		/// </remarks>
		
		public void Compare() {
			try {
				// The outcome arrives in ResultCode as 6 for a match and 5 otherwise, not as an
				// exception.
				obj.ef();
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Deletes the directory entry at the given DN.
		/// </summary>
		/// <remarks>
		///   Delete will delete the entry specified in the DN property.  You must have sufficient privileges to delete entries on the given server in order to call this method.
		/// </remarks>
		
		public void Delete() {
			try {
				obj.ee();
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Processes events from the networking stack.
		/// </summary>
		/// <remarks>
		///   <para>This method checks for incoming data and processes it.  Any events related to the incoming data are fired during the method.</para>
		/// </remarks>
		
		public void DoEvents() {
			try {
				// Events for incoming data are raised on the calling thread while this call runs.
				obj.ha();
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Sends an extended request to the LDAP server.
		/// </summary>
		/// <remarks>
		///   <para>Extended operations are specified with object id and can be specified in the requestName parameter. The request value should be passed according to the requestName being passed.</para>
		/// </remarks>
		
		public void ExtendedRequest(string requestName, byte[] requestValue) {
			try {
				obj.kb(ipw61s.e(requestName), requestValue);
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Interrupts the current operation.
		/// </summary>
		
		public void Interrupt() {
			try {
				obj.ep();
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   <para>Modifies the list of attributes and their values at a given DN.</para>
		/// </summary>
		/// <remarks>
		///   <para>To modify a record in an LDAP directory, first set the DN property to the record's DN.  Then, set the AttrType, AttrValue (or AttrValueB), and AttrModOp properties to the proper values.  Modify will attempt to modify the LDAP entry at DN, applying the attribute value pairs given by AttrType and (AttrValue or AttrValueB) as directed by AttrModOp.</para>
		/// </remarks>
		
		public void Modify() {
			try {
				obj.ec();
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Modifies the relative name of the current directory entry.
		/// </summary>
		/// <remarks>
		///   <para>To modify the relative distinguished name (RDN) of the current directory entry, set the DN property to the DN of the entry, and then call ModifyRDN with the new RDN to be applied to the entry.  You must have sufficient privileges to modify the RDN.</para>
		/// </remarks>
		
		public void ModifyRDN(string newRDN) {
			try {
				// DeleteOldRDN decides whether the old RDN value is kept, and DN selects the
				// entry.
				obj.t(ipw61s.e(newRDN));
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   Perform a directory search.
		/// </summary>
		/// <remarks>
		///   <para>SearchFilter is an LDAP formatted filter, conforming to RFC 2254.  This means it is an expression, with name/value pairs.  An example of a search filter could be "(commonName=fred smith)".  More complex searches are possible, such as "(&amp;(objectClass=inetOrgPerson)(!(commonName=fred smith)))" would search for all people other than those named fred smith.  The boolean operators &amp;, |, and ! (and, or, and not) can be used in combination with other expressions and name value pairs as above for filtering results.</para>
		///   <para>SearchSizeLimit is used to limit the size of the results returned from the Search method.  The default is 0 -- there is no limit.</para>
		///   <para>SearchReturnValues indicates whether the actual results of the Search are to be returned, or simply the names of entries that contain matching attributes.</para>
		///   <para>ResultCode, ResultDN, and ResultDescription all represent the result of the most recent search.</para>
		///   <para>SortAttributes configures the names of attributes to be sorted based on, in comma-delimited format.  The first element is the top sort.</para>
		/// </remarks>
		
		public void Search(string searchFilter) {
			try {
				// Results come back through OnSearchResult, then OnSearchPage when paging, then
				// OnSearchComplete.
				obj.q(ipw61s.e(searchFilter));
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}
		
		/// <summary>
		///   <para>Unbinds from the base DN and closes the connection to the LDAP server.</para>
		/// </summary>
		
		public void Unbind() {
			try {
				obj.el();
			} catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexLdapException(e);
			}
		}

#endregion

	}

}

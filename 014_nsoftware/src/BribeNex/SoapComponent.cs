using System;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using System.ComponentModel;

#region Component

namespace nsoftware.BribeNex {
	/// <summary>
	///   The Soap component is used to access SOAP Web Services.
	/// </summary>
	/// <remarks>
	///   The Soap component allows the building and sending of a SOAP packet over HTTP.
	/// </remarks>
	public class Soap : System.ComponentModel.Component
	   , ipw61cd {
		public delegate void OnConnectedHandler(object sender, SoapConnectedEventArgs e);
		public delegate void OnConnectionStatusHandler(object sender, SoapConnectionStatusEventArgs e);
		public delegate void OnDisconnectedHandler(object sender, SoapDisconnectedEventArgs e);
		public delegate void OnEndTransferHandler(object sender, SoapEndTransferEventArgs e);
		public delegate void OnErrorHandler(object sender, SoapErrorEventArgs e);
		public delegate void OnHeaderHandler(object sender, SoapHeaderEventArgs e);
		public delegate void OnRedirectHandler(object sender, SoapRedirectEventArgs e);
		public delegate void OnSetCookieHandler(object sender, SoapSetCookieEventArgs e);
		public delegate void OnStartTransferHandler(object sender, SoapStartTransferEventArgs e);
		public delegate void OnStatusHandler(object sender, SoapStatusEventArgs e);
		public delegate void OnTransferHandler(object sender, SoapTransferEventArgs e);

		/// <summary>
		/// This always returns null.
		/// </summary>
		static private object GetHttpContextBase() {
			object r = null;
			return r;
		}
		/// <summary>
		/// Any exception is turned into null, so callers only ever see null and never an exception.
		/// </summary>
		static private object GetHttpContext() {
			  try {
					 return GetHttpContextBase();
			  }
			  catch (Exception ex) {
					return null;
			  }
		}
		/// <summary>
		/// This always returns false.
		/// </summary>
		static private bool FromLocalHostBase() {
			  bool r = false;
			  return r;
		}
		/// <summary>
		/// Any exception counts as false, so this never throws.
		/// </summary>
		static private bool FromLocalHost() {
			  bool r;
			  try {
					 r = FromLocalHostBase();
			  } catch (Exception ex) { 
					r = false;
			  }
			  return r;
		}

		private static readonly object licenseManagerLock = new object();

		internal ipw61aw obj;
		private OnConnectedHandler connectedHandler;
		private OnConnectionStatusHandler connectionStatusHandler;
		private OnDisconnectedHandler disconnectedHandler;
		private OnEndTransferHandler endTransferHandler;
		private OnErrorHandler errorHandler;
		private OnHeaderHandler headerHandler;
		private OnRedirectHandler redirectHandler;
		private OnSetCookieHandler setCookieHandler;
		private OnStartTransferHandler startTransferHandler;
		private OnStatusHandler statusHandler;
		private OnTransferHandler transferHandler;
		
		/// <summary>Initializes a new instance of the Soap control.</summary>
		public Soap()
			: this(null, null) {}


		/// <summary>Initializes a new instance of the Soap control with the specified container.</summary>
		/// <param name="container">An IContainer that represents the container for the Soap.</param>
		public Soap(IContainer container)
			: this(container, null) {}

		/// <summary>Initializes a new instance of the Soap control with initialization string.</summary>
		public Soap(String initstr)
			: this(null, initstr) {}

		/// <summary>Initializes a new instance of the Soap control with the specified container.</summary>
		/// <param name="container">An IContainer that represents the container for the Soap.</param>
		public Soap(IContainer container, String initstr) {
			if (container != null) container.Add(this);
			String LicInfo = initstr;

			try {
				// Everything from here to the end of the try block depends on obj, so the indexers
				// are built only after obj exists and all share that one instance.
				obj = new ipw61aw(this, this);
				CookieName = new CookieNameIndexer(obj);
				CookieValue = new CookieValueIndexer(obj);
				Namespaces = new NamespacesIndexer(obj);
				ParamAttr = new ParamAttrIndexer(obj);
				ParamName = new ParamNameIndexer(obj);
				ParamValue = new ParamValueIndexer(obj);
				Prefixes = new PrefixesIndexer(obj);
				XAttrName = new XAttrNameIndexer(obj);
				XAttrNamespace = new XAttrNamespaceIndexer(obj);
				XAttrPrefix = new XAttrPrefixIndexer(obj);
				XAttrValue = new XAttrValueIndexer(obj);

				// These calls match the property setters one for one: Accept, ActionURI,
				// AuthScheme (Basic), FirewallHost, FirewallPassword, FirewallPort (0),
				// FirewallType (none), FirewallUser, FollowRedirects (never), Method, MethodURI,
				// Password, ProxyPort (80), ProxyServer, SOAPEncoding, Timeout (60), URL, User and
				// XPath. They should stay in step with the DefaultValue attributes on those
				// properties.
				obj.az(ipw61s.e(""));
				obj.u(ipw61s.e(""));
				obj.dn((int) nsoftware.BribeNex.SoapAuthSchemes.asBasic);
				obj.br(ipw61s.e(""));
				obj.bn(ipw61s.e(""));
				obj.dr(0);
				obj.dt((int) nsoftware.BribeNex.SoapFirewallTypes.fwNone);
				obj.bm(ipw61s.e(""));
				obj.de((int) nsoftware.BribeNex.SoapFollowRedirects.frNever);
				obj.t(ipw61s.e(""));
				obj.p(ipw61s.e(""));
				obj.ba(ipw61s.e(""));
				obj.@do(80);
				obj.a2(ipw61s.e(""));
				obj.q(ipw61s.e("http://schemas.xmlsoap.org/soap/encoding/"));
				((ipw61b6) obj).a2(60);
				obj.ax(ipw61s.e(""));
				obj.a8(ipw61s.e(""));
				obj.s(ipw61s.e(""));
			} catch (ipw61bn e) { }

			// This runs even when a default above failed, because the catch swallows ipw61bn and
			// construction carries on. A null initialization string is passed as an empty string,
			// so ipw61c8.y never receives null.
			if (LicInfo != null) {
				ipw61c8.checkLicense(55, typeof(Soap), LicInfo);
			} else {
				ipw61c8.checkLicense(55, typeof(Soap), "");
			}
		}


		void MyDispose() {
			obj.Dispose();
		}
		/// <summary>
		/// base.Dispose runs even if releasing obj throws, so the Component's own cleanup is never
		/// skipped.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {
				MyDispose();
			} finally {
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// The getter always returns an empty string and the setter ignores its value.
		/// </summary>
		public String About {
			get {
				String r = "";
				return r;
			}
			set {
			}
		}

		/// <summary>This setting determines if one or more MIME types are acceptable for the server response when using SendRequest.  </summary>
		[DefaultValue("")]
		public String Accept {
			// Getters call obj directly without the exception translation the setters use. Any
			// ipw61bn raised here reaches the caller unwrapped.
			get {
				String r = ipw61s.c(this.obj.fy());
				
				return r;
			}
			set {
				// Every setter translates the internal ipw61bn into BribeNexSoapException, so
				// callers only need to catch the public exception type.
				try {
					obj.az(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>URI of the SOAP service action to be performed.  </summary>
		[DefaultValue("")]
		public String ActionURI {
			get {
				String r = ipw61s.c(this.obj.eo());

				return r;
			}
			set {
				try {
					obj.u(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The authorization (credentials) the component will send to the server (based on the authentication scheme).  </summary>
		[DefaultValue("")]
		public String Authorization {
			get {
				String r = ipw61s.c(this.obj.e7());
				
				return r;
			}
			set {
				try {
					obj.be(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>This setting determines the authentication scheme the component will attempt when using SendRequest.  </summary>
		[DefaultValue(nsoftware.BribeNex.SoapAuthSchemes.asBasic)]
		public SoapAuthSchemes AuthScheme {
			get {
				SoapAuthSchemes r = (SoapAuthSchemes) obj.fo();
				
				return r;
			}
			set {
				try {
					obj.dn((int) value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>This property is set when a connection to a server is open and the component is idle.  </summary>
		[DefaultValue(false)]
		public Boolean Connected {
			get {
				// The getter reads state with f5 while the setter writes it with ch, so a set
				// value is not guaranteed to read back the same.
				Boolean r = this.obj.f5();

				return r;
			}
			set {
				try {
					obj.ch(value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>This setting determines the MIME content type.  </summary>
		[DefaultValue("text/xml")]
		public String ContentType {
			get {
				String r = ipw61s.c(this.obj.fz());
				
				return r;
			}
			set {
				try {
					obj.a1(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The number of records in the Cookie arrays.  </summary>
		[DefaultValue(0)]
		public int CookieCount {
			get {
				int r = this.obj.e9();

				return r;
			}
			set {
				try {
					// Setting the count changes how many entries CookieName and CookieValue
					// accept, as indexes run from 0 to CookieCount - 1.
					obj.dl(value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		public CookieNameIndexer CookieName { get; set; }
		/// <summary>
		/// This indexer holds the same obj as the component and keeps no state of its own. The
		/// object parameter is cast to ipw61aw, so passing anything else throws
		/// InvalidCastException at construction.
		/// </summary>
		public class CookieNameIndexer {
			private ipw61aw obj;
			internal CookieNameIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The name of the cookie header.  </summary>
			/// <param name="index">Ranges from 0 to CookieCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						// Out-of-range indexes are reported through ipw61bn and reach the caller
						// as BribeNexSoapException.
						return ipw61s.c(obj.dk(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
				set {
					try {
						obj.im(index, ipw61s.e(value));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		public CookieValueIndexer CookieValue { get; set; }
		public class CookieValueIndexer {
			private ipw61aw obj;
			internal CookieValueIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The value of the cookie header.  </summary>
			/// <param name="index">Ranges from 0 to CookieCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.dj(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
				set {
					try {
						obj.il(index, ipw61s.e(value));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		/// <summary>The faultActor string.  </summary>
		[DefaultValue("")]
		public String FaultActor {
			get {
				String r = ipw61s.c(this.obj.ey());
				
				return r;
			}
		}

		/// <summary>The faultCode string.  </summary>
		[DefaultValue("")]
		public String FaultCode {
			get {
				String r = ipw61s.c(this.obj.et());
				
				return r;
			}
		}

		/// <summary>The faultString string.  </summary>
		[DefaultValue("")]
		public String FaultString {
			get {
				String r = ipw61s.c(this.obj.ez());
				
				return r;
			}
		}

		/// <summary>Name of the firewall host.  </summary>
		[DefaultValue("")]
		public String FirewallHost {
			get {
				String r = ipw61s.c(this.obj.gz());
				
				return r;
			}
			set {
				try {
					obj.br(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>A password if authentication is to be used for the firewall.  </summary>
		[DefaultValue("")]
		public String FirewallPassword {
			get {
				String r = ipw61s.c(this.obj.g6());
				
				return r;
			}
			set {
				try {
					obj.bn(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>TCP port for the FirewallHost; see FirewallHost for details.  </summary>
		[DefaultValue(0)]
		public int FirewallPort {
			get {
				int r = this.obj.g3();

				return r;
			}
			set {
				try {
					obj.dr(value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>Determines the type of firewall to connect through.  </summary>
		[DefaultValue(nsoftware.BribeNex.SoapFirewallTypes.fwNone)]
		public SoapFirewallTypes FirewallType {
			get {
				SoapFirewallTypes r = (SoapFirewallTypes) obj.g9();
				
				return r;
			}
			set {
				try {
					obj.dt((int) value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>A user name if authentication is to be used for the firewall.  </summary>
		[DefaultValue("")]
		public String FirewallUser {
			get {
				String r = ipw61s.c(this.obj.gp());
				
				return r;
			}
			set {
				try {
					obj.bm(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>This setting enables/disables the automatic following of server redirects.  </summary>
		[DefaultValue(nsoftware.BribeNex.SoapFollowRedirects.frNever)]
		public SoapFollowRedirects FollowRedirects {
			get {
				SoapFollowRedirects r = (SoapFollowRedirects) obj.fl();
				
				return r;
			}
			set {
				try {
					obj.de((int) value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>This setting contains the other headers.  </summary>
		[DefaultValue("")]
		public String OtherHeaders {
			get {
				String r = ipw61s.c(this.obj.e1());
				
				return r;
			}
			set {
				try {
					obj.af(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>Whether the component has finished its current processing.  </summary>
		[DefaultValue(true)]
		public Boolean Idle {
			get {
				Boolean r = this.obj.e3();

				return r;
			}
		}

		/// <summary>The local host name or IP address.  </summary>
		[DefaultValue("")]
		public String LocalHost {
			get {
				String r = ipw61s.c(this.obj.gq());
				
				return r;
			}
			set {
				try {
					obj.bo(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>Name of the method that is invoked at the service.  </summary>
		[DefaultValue("")]
		public String Method {
			get {
				String r = ipw61s.c(this.obj.ea());
				
				return r;
			}
			set {
				try {
					obj.t(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>URI of the method that is invoked at the service.  </summary>
		[DefaultValue("")]
		public String MethodURI {
			get {
				String r = ipw61s.c(this.obj.ef());
				
				return r;
			}
			set {
				try {
					obj.p(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The number of records in the Namespace arrays.  </summary>
		[DefaultValue(1)]
		public int NamespaceCount {
			get {
				int r = this.obj.ec();

				return r;
			}
			set {
				try {
					// The default is 1, not 0, so one Namespaces entry exists before any
					// AddNamespace call.
					obj.c1(value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		public NamespacesIndexer Namespaces { get; set; }
		public class NamespacesIndexer {
			private ipw61aw obj;
			internal NamespacesIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>Custom namespace to be used to place parameters into.  </summary>
			/// <param name="index">Ranges from 0 to NamespaceCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.cy(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
				set {
					try {
						obj.h9(index, ipw61s.e(value));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		public ParamAttrIndexer ParamAttr { get; set; }
		public class ParamAttrIndexer {
			private ipw61aw obj;
			internal ParamAttrIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The attribute of the parameter to be passed to the method.  </summary>
			/// <param name="index">Ranges from 0 to ParamCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.c7(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
				set {
					try {
						obj.ic(index, ipw61s.e(value));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		/// <summary>The number of records in the ParamAttr, ParamName, ParamValue, Prefixes arrays.  </summary>
		[DefaultValue(0)]
		public int ParamCount {
			get {
				int r = this.obj.eb();

				return r;
			}
			set {
				try {
					// This one count governs the ParamAttr, ParamName, ParamValue and Prefixes
					// indexers together.
					obj.c5(value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		public ParamNameIndexer ParamName { get; set; }
		public class ParamNameIndexer {
			private ipw61aw obj;
			internal ParamNameIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The name of the parameter to be passed to the method.  </summary>
			/// <param name="index">Ranges from 0 to ParamCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.cw(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
				set {
					try {
						obj.h8(index, ipw61s.e(value));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		public ParamValueIndexer ParamValue { get; set; }
		public class ParamValueIndexer {
			private ipw61aw obj;
			internal ParamValueIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The value of the parameter to be passed to the method.  </summary>
			/// <param name="index">Ranges from 0 to ParamCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.cz(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
				set {
					try {
						obj.ib(index, ipw61s.e(value));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		/// <summary>The password, if basic or digest authorization is required.  </summary>
		[DefaultValue("")]
		public String Password {
			get {
				String r = ipw61s.c(this.obj.fh());
				
				return r;
			}
			set {
				try {
					obj.ba(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The Pragma header value sent with the request.  </summary>
		[DefaultValue("")]
		public String Pragma {
			get {
				String r = ipw61s.c(this.obj.f2());
				
				return r;
			}
			set {
				try {
					obj.a9(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		public PrefixesIndexer Prefixes { get; set; }
		public class PrefixesIndexer {
			private ipw61aw obj;
			internal PrefixesIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The prefix of the parameter to be passed to the method.  </summary>
			/// <param name="index">Ranges from 0 to ParamCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.c3(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
				set {
					try {
						obj.ia(index, ipw61s.e(value));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		/// <summary>The proxy-authorization header.  </summary>
		[DefaultValue("")]
		public String ProxyAuthorization {
			get {
				String r = ipw61s.c(this.obj.fb());
				
				return r;
			}
			set {
				try {
					obj.a4(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The port of the proxy server.  </summary>
		[DefaultValue(80)]
		public int ProxyPort {
			get {
				int r = this.obj.fk();

				return r;
			}
			set {
				try {
					obj.@do(value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The address of the proxy server.  </summary>
		[DefaultValue("")]
		public String ProxyServer {
			get {
				String r = ipw61s.c(this.obj.fw());
				
				return r;
			}
			set {
				try {
					obj.a2(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The source (referring) URL the client agent reached the current working URL from.  </summary>
		[DefaultValue("")]
		public String Referer {
			get {
				String r = ipw61s.c(this.obj.fj());
				
				return r;
			}
			set {
				try {
					obj.bc(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The value returned by the service.  </summary>
		[DefaultValue("")]
		public String ReturnValue {
			get {
				String r = ipw61s.c(this.obj.en());
				
				return r;
			}
		}

		/// <summary>This setting specifies the encoding used when the parameters are passed to the method.  </summary>
		[DefaultValue("http://schemas.xmlsoap.org/soap/encoding/")]
		public String SOAPEncoding {
			get {
				String r = ipw61s.c(this.obj.ee());
				
				return r;
			}
			set {
				try {
					obj.q(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>XML representation of the SOAPHeader.  </summary>
		[DefaultValue("")]
		public String SOAPHeader {
			get {
				String r = ipw61s.c(this.obj.ej());
				
				return r;
			}
			set {
				try {
					obj.o(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The SOAP packet to be transmitted to the server.  </summary>
		[DefaultValue("")]
		public String SOAPPacket {
			get {
				String r = ipw61s.c(this.obj.ed());
				
				return r;
			}
			set {
				try {
					obj.v(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The HTTP status line from the last response from the server.  </summary>
		[DefaultValue("")]
		public String StatusLine {
			get {
				String r = ipw61s.c(this.obj.fa());
				
				return r;
			}
		}

		/// <summary>A timeout for the component.  </summary>
		[DefaultValue(60)]
		public int Timeout {
			get {
				int r = this.obj.ab();

				return r;
			}
			set {
				try {
					((ipw61b6) this.obj).a2(value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The URL of the resource on the web.  </summary>
		[DefaultValue("")]
		public String URL {
			get {
				String r = ipw61s.c(this.obj.fe());
				
				return r;
			}
			set {
				try {
					obj.ax(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The user name, if basic or digest authorization is required.  </summary>
		[DefaultValue("")]
		public String User {
			get {
				String r = ipw61s.c(this.obj.f0());
				
				return r;
			}
			set {
				try {
					obj.a8(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The SOAP value format (XML) to use when SendRequest is called.  </summary>
		[DefaultValue(nsoftware.BribeNex.SoapValueFormats.vfString)]
		public SoapValueFormats ValueFormat {
			get {
				SoapValueFormats r = (SoapValueFormats) obj.eq();
				
				return r;
			}
			set {
				try {
					obj.c6((int) value);
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The count of xml attributes pointed to by the XPath.  </summary>
		[DefaultValue(0)]
		public int XAttrCount {
			get {
				int r = this.obj.ep();

				return r;
			}
		}

		public XAttrNameIndexer XAttrName { get; set; }
		/// <summary>
		/// The XAttr indexers are read-only. Their range follows XAttrCount, which depends on the
		/// current XPath.
		/// </summary>
		public class XAttrNameIndexer {
			private ipw61aw obj;
			internal XAttrNameIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The name of the xml attribute.  </summary>
			/// <param name="index">Ranges from 0 to XAttrCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.c8(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		public XAttrNamespaceIndexer XAttrNamespace { get; set; }
		public class XAttrNamespaceIndexer {
			private ipw61aw obj;
			internal XAttrNamespaceIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The namespace of the xml attribute.  </summary>
			/// <param name="index">Ranges from 0 to XAttrCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.cx(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		public XAttrPrefixIndexer XAttrPrefix { get; set; }
		public class XAttrPrefixIndexer {
			private ipw61aw obj;
			internal XAttrPrefixIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The prefix associated with the xml attribute.  </summary>
			/// <param name="index">Ranges from 0 to XAttrCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.c4(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		public XAttrValueIndexer XAttrValue { get; set; }
		public class XAttrValueIndexer {
			private ipw61aw obj;
			internal XAttrValueIndexer(object obj) {
				this.obj = (ipw61aw) obj;
			}
			/// <summary>The value of the xml attribute.  </summary>
			/// <param name="index">Ranges from 0 to XAttrCount - 1.</param>
			public String this[ int index] {
				get {
					try {
						return ipw61s.c(obj.c0(index));
					} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e); }
				}
			}
		}

		/// <summary>Count of the child xml elements of the current XNode.  </summary>
		[DefaultValue(0)]
		public int XChildren {
			get {
				int r = this.obj.el();

				return r;
			}
		}

		/// <summary>The name of the current xml element.  </summary>
		[DefaultValue("")]
		public String XElement {
			get {
				String r = ipw61s.c(this.obj.d8());
				
				return r;
			}
		}

		/// <summary>The universal namespace associated with the current element.  </summary>
		[DefaultValue("")]
		public String XNamespace {
			get {
				String r = ipw61s.c(this.obj.ew());
				
				return r;
			}
		}

		/// <summary>XPath of the parent of the processed Xml document.  </summary>
		[DefaultValue("")]
		public String XParent {
			get {
				String r = ipw61s.c(this.obj.d9());
				
				return r;
			}
		}

		/// <summary>The XPath used to access a sub-node of SOAPPacket or SOAPHeader.  </summary>
		[DefaultValue("")]
		public String XPath {
			get {
				String r = ipw61s.c(this.obj.ek());
				
				return r;
			}
			set {
				// Changing XPath moves the current node that XElement, XText, XChildren, XParent
				// and the XAttr arrays report on.
				try {
					obj.s(ipw61s.e(value));
				} catch (nsoftware.core.ipw61bn e) { throw new BribeNexSoapException(e);
				} finally {
				}
			}
		}

		/// <summary>The xml prefix associated with the current xml element.  </summary>
		[DefaultValue("")]
		public String XPrefix {
			get {
				String r = ipw61s.c(this.obj.eh());
				
				return r;
			}
		}

		/// <summary>The text value of the current xml element.  </summary>
		[DefaultValue("")]
		public String XText {
			get {
				String r = ipw61s.c(this.obj.eu());
				
				return r;
			}
		}

		/// <summary>Sets or retrieves a configuration setting.  </summary>
		public String Config(String configurationString) {
			try {
				// The same call both reads and writes a setting, depending on the string passed.
				// The result is returned as a string.
				return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Adds a cookie to the current CookieName and CookieValue arrays.</summary>
		public void AddCookie(String cookieName, String cookieValue) {
			try {
				// This appends to the cookie arrays, so CookieCount grows by one on success.
				obj.hs(ipw61s.e(cookieName), ipw61s.e(cookieValue));
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Adds a namespace to the current Prefixes and Namespaces arrays.</summary>
		public void AddNamespace(String prefix, String namespaceURI) {
			try {
				obj.hn(ipw61s.e(prefix), ipw61s.e(namespaceURI));
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Adds a parameter to the current ParamName and ParamValue arrays.</summary>
		public void AddParam(String paramName, String paramValue) {
			try {
				// This appends to the parameter arrays, so ParamCount grows by one on success.
				obj.ho(ipw61s.e(paramName), ipw61s.e(paramValue));
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Builds the SOAP packet from the property values.</summary>
		public void BuildPacket() {
			try {
				obj.em();
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Processes events from the internal message queue.</summary>
		public void DoEvents() {
			try {
				obj.ha();
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Evaluates a returned SOAP packet.</summary>
		public void EvalPacket() {
			try {
				obj.e0();
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Interrupt the current method.</summary>
		public void Interrupt() {
			try {
				obj.ei();
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Reset the component's properties to their default values.</summary>
		public void Reset() {
			try {
				// This restores the defaults the constructor set, through the internal component.
				obj.ex();
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Sends a SOAP packet to the endpoint via a SOAP call.</summary>
		public void SendPacket() {
			try {
				obj.er();
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Builds and sends a SOAP packet to the server.</summary>
		public void SendRequest() {
			try {
				obj.eg();
			} catch (ipw61bn e) {
			throw new BribeNexSoapException(e);
			}
		}

		/// <summary>Returns the value of the named parameter.</summary>
		public String Value(String paramName) {
			try {
				// The result is looked up by parameter name, and failure is raised as
				// BribeNexSoapException.
				return ipw61s.c(obj.r(ipw61s.e(paramName)));
			} catch (ipw61bn e) {
				throw new BribeNexSoapException(e);
			}
		}


		#region Event Handlers
		/// <summary>
		///  Fired when the connection is established.
		/// </summary>
		public event OnConnectedHandler OnConnected {
			// The Synchronized attribute locks on this instance, so concurrent subscribe and
			// unsubscribe calls cannot lose a delegate from the combined chain. The same holds for
			// every event below.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { connectedHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { connectedHandler -= value; }
		}
		/// <summary>
		/// The component calls this through the ipw61cd interface when a connection is made. Event
		/// args are built only when there is a subscriber.
		/// </summary>
		void ipw61cd.aw(int statusCode, ipw61s description) {
			if (connectedHandler != null) {

				SoapConnectedEventArgs e = new SoapConnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);

				try {
					connectedHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					// This is the same rule as in every event dispatcher below. An exception from
					// a user handler is wrapped in ipw61bn and rethrown only when obj.hh() returns
					// false. Otherwise it is dropped and the operation that raised the event
					// continues.
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Fires when the status of the connection changes.
		/// </summary>
		public event OnConnectionStatusHandler OnConnectionStatus {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { connectionStatusHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { connectionStatusHandler -= value; }
		}
		void ipw61cd.aw(ipw61s connectionEvent, int statusCode, ipw61s description) {
			if (connectionStatusHandler != null) {

				SoapConnectionStatusEventArgs e = new SoapConnectionStatusEventArgs();
				e._ConnectionEvent = ipw61s.c(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);

				try {
					connectionStatusHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Fired when a connection is closed.
		/// </summary>
		public event OnDisconnectedHandler OnDisconnected {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { disconnectedHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { disconnectedHandler -= value; }
		}
		void ipw61cd.ax(int statusCode, ipw61s description) {
			if (disconnectedHandler != null) {

				SoapDisconnectedEventArgs e = new SoapDisconnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);

				try {
					disconnectedHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Fired when the component enters the "end data" state.
		/// </summary>
		public event OnEndTransferHandler OnEndTransfer {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { endTransferHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { endTransferHandler -= value; }
		}
		void ipw61cd.aw() {
			if (endTransferHandler != null) {

				SoapEndTransferEventArgs e = new SoapEndTransferEventArgs();
				
				try {
					endTransferHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Information about errors during data delivery.
		/// </summary>
		public event OnErrorHandler OnError {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { errorHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { errorHandler -= value; }
		}
		void ipw61cd.ay(int errorCode, ipw61s description) {
			if (errorHandler != null) {

				SoapErrorEventArgs e = new SoapErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);

				try {
					errorHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Fires when a header is read from the server.
		/// </summary>
		public event OnHeaderHandler OnHeader {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { headerHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { headerHandler -= value; }
		}
		void ipw61cd.aw(ipw61s field, ipw61s value) {
			if (headerHandler != null) {

				SoapHeaderEventArgs e = new SoapHeaderEventArgs();
				e._Field = ipw61s.c(field);
				e._Value = ipw61s.c(value);

				try {
					headerHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Fired every time a redirect is encountered if appropriate.
		/// </summary>
		public event OnRedirectHandler OnRedirect {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { redirectHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { redirectHandler -= value; }
		}
		void ipw61cd.aw(ipw61s location, bool[] accept) {
			if (redirectHandler != null) {

				SoapRedirectEventArgs e = new SoapRedirectEventArgs();
				e._Location = ipw61s.c(location);
				// The server side reads the redirect decision back through the one-element array.
				// The handler's choice in e.Accept is copied into accept[0] after the call.
				e._Accept = accept[0];
				
				try {
					redirectHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
				// This also runs when a handler exception was swallowed, so any Accept change made
				// before the throw is kept. When the exception is rethrown, accept[0] keeps its
				// incoming value.
				accept[0] = e._Accept;
			}
		}
		

		/// <summary>
		///  Fired when the component receives a cookie from the server.
		/// </summary>
		public event OnSetCookieHandler OnSetCookie {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { setCookieHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { setCookieHandler -= value; }
		}
		void ipw61cd.aw(ipw61s name, ipw61s value, ipw61s expires, ipw61s domain, ipw61s path, bool secure) {
			if (setCookieHandler != null) {

				SoapSetCookieEventArgs e = new SoapSetCookieEventArgs();
				e._Name = ipw61s.c(name);
				e._Value = ipw61s.c(value);
				e._Expires = ipw61s.c(expires);
				e._Domain = ipw61s.c(domain);
				e._Path = ipw61s.c(path);
				e._Secure = secure;

				try {
					setCookieHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Fired when the component enters the "start data" state.
		/// </summary>
		public event OnStartTransferHandler OnStartTransfer {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { startTransferHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { startTransferHandler -= value; }
		}
		void ipw61cd.ax() {
			if (startTransferHandler != null) {

				SoapStartTransferEventArgs e = new SoapStartTransferEventArgs();
				
				try {
					startTransferHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Fires when the status line is read from the server.
		/// </summary>
		public event OnStatusHandler OnStatus {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { statusHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { statusHandler -= value; }
		}
		/// <summary>
		/// This dispatches OnStatus with the HTTP version, status code and description of the
		/// status line. It follows the same exception rule as the other dispatchers.
		/// </summary>
		void ipw61cd.ax(ipw61s HTTPVersion, int statusCode, ipw61s description) {
			if (statusHandler != null) {

				SoapStatusEventArgs e = new SoapStatusEventArgs();
				e._HTTPVersion = ipw61s.c(HTTPVersion);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);

				try {
					statusHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		

		/// <summary>
		///  Fires as SOAP packet data is sent and received.
		/// </summary>
		public event OnTransferHandler OnTransfer {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]add { transferHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]remove { transferHandler -= value; }
		}
		/// <summary>
		/// bytesTransferred is passed through unchanged as a long, so counts beyond the int range
		/// are reported intact.
		/// </summary>
		void ipw61cd.aw(long bytesTransferred) {
			if (transferHandler != null) {

				SoapTransferEventArgs e = new SoapTransferEventArgs();
				e._BytesTransferred = bytesTransferred;

				try {
					transferHandler(this, e);
				} catch (Exception e_) {
					ipw61bn ex = new ipw61bn(e_);
					if (!(obj.hh())) throw ex;
				}
			}
		}
		
		#endregion
	}
}

#endregion

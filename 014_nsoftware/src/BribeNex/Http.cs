/*
 * Wraps an ipw61am instance in a .NET component with plain properties, methods and events. Each
 * property and method forwards to obj, sending strings in through ipw61s.e and reading them back
 * through ipw61s.c. Every public method, and every setter that reaches obj, turns an ipw61bn into
 * a BribeNexHttpException; the class's own property getters call obj without that wrapping. Calls
 * in the other direction arrive through the explicit ipw61t members. obj can make them because the
 * constructor hands it this instance, and each one fills an event-args object and invokes the
 * matching event. Construction seeds obj's starting values and then runs the license check, and
 * disposal releases obj before the base component.
 */
using System;
using System.ComponentModel;
using System.Runtime;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
	/// <summary>
	/// The ipw61t members are implemented explicitly, so they stay off the public surface and are
	/// reachable only through an ipw61t reference such as the one obj receives.
	/// </summary>
	public class Http : System.ComponentModel.Component, nsoftware.core.ipw61t {
		/// <summary>
		/// Created once in the constructor and handed to both cookie indexers, so writes through
		/// the indexers and through this class land on the same object.
		/// </summary>
		internal nsoftware.core.ipw61am obj;
		/// <summary>
		/// Gives an int-indexed string view over obj: reads go through obj.dk and writes through
		/// obj.im, and an ipw61bn is rethrown as BribeNexHttpException in both directions.
		/// </summary>
		public class CookieNameIndexer {
			private nsoftware.core.ipw61am obj;
			/// <summary>
			/// The parameter is typed Object and cast, so a non-ipw61am argument fails here with
			/// InvalidCastException; a null passes the cast and fails only when the indexer is
			/// first used.
			/// </summary>
			internal CookieNameIndexer(Object obj) {
				this.obj = (nsoftware.core.ipw61am) obj;
			}
			/// <summary>
			/// No bounds check happens here; whatever obj does with the index, an ipw61bn it throws
			/// reaches the caller as BribeNexHttpException.
			/// </summary>
			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.dk(index));
					} catch (ipw61bn e) {
						throw new BribeNexHttpException(e);
					}
				}
				set {
					try {
						obj.im(index, ipw61s.e(value));
					} catch (ipw61bn e) {
						throw new BribeNexHttpException(e);
					}
				}
			}
		}

		/// <summary>
		/// Same shape as CookieNameIndexer but over obj.dj and obj.il, so an index used with
		/// CookieName addresses the same obj that CookieValue reads and writes.
		/// </summary>
		public class CookieValueIndexer {
			private nsoftware.core.ipw61am obj;
			internal CookieValueIndexer(Object obj) {
				this.obj = (nsoftware.core.ipw61am) obj;
			}
			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.dj(index));
					} catch (ipw61bn e) {
						throw new BribeNexHttpException(e);
					}
				}
				set {
					try {
						obj.il(index, ipw61s.e(value));
					} catch (ipw61bn e) {
						throw new BribeNexHttpException(e);
					}
				}
			}
		}

		/// <summary>
		/// Each event pairs a public delegate type with a private backing field; the firers read
		/// these fields directly, so a null field means no subscriber and no event args are built.
		/// </summary>
		public delegate void OnConnectedHandler(object sender, HttpConnectedEventArgs e);
		private OnConnectedHandler onConnected;
		public delegate void OnConnectionStatusHandler(object sender, HttpConnectionStatusEventArgs e);
		private OnConnectionStatusHandler onConnectionStatus;
		public delegate void OnDisconnectedHandler(object sender, HttpDisconnectedEventArgs e);
		private OnDisconnectedHandler onDisconnected;
		public delegate void OnEndTransferHandler(object sender, HttpEndTransferEventArgs e);
		private OnEndTransferHandler onEndTransfer;
		public delegate void OnErrorHandler(object sender, HttpErrorEventArgs e);
		private OnErrorHandler onError;
		public delegate void OnHeaderHandler(object sender, HttpHeaderEventArgs e);
		private OnHeaderHandler onHeader;
		public delegate void OnRedirectHandler(object sender, HttpRedirectEventArgs e);
		private OnRedirectHandler onRedirect;
		public delegate void OnSetCookieHandler(object sender, HttpSetCookieEventArgs e);
		private OnSetCookieHandler onSetCookie;
		public delegate void OnStartTransferHandler(object sender, HttpStartTransferEventArgs e);
		private OnStartTransferHandler onStartTransfer;
		public delegate void OnStatusHandler(object sender, HttpStatusEventArgs e);
		private OnStatusHandler onStatus;
		public delegate void OnTransferHandler(object sender, HttpTransferEventArgs e);
		private OnTransferHandler onTransfer;
		/// <summary>
		/// Filled by the constructor through the CookieName and CookieValue setters; because those
		/// setters are public, a caller can replace an indexer, and setting null makes the property
		/// return null.
		/// </summary>
		private CookieNameIndexer _CookieName;
		private CookieValueIndexer _CookieValue;

		private static Object GetHttpContextBase() {
			Object ctx = null;
			return ctx;
		}

		private static Object GetHttpContext() {
			try {
				return GetHttpContextBase();
			}
			catch (Exception e) {
				return null;
			}
		}

		private static bool FromLocalHostBase() {
			bool retval = false;
			return retval;
		}

		private static bool FromLocalHost() {
			bool retval;
			try {
				retval = FromLocalHostBase();
			}
			catch (Exception e) {
				retval = false;
			}
			return retval;
		}

		/// <summary>
		/// The shorter constructors pass null for whatever the caller left out, so all setup lives
		/// in the two-argument form.
		/// </summary>
		public Http() : this((IContainer) null, (String) null){}

		public Http(IContainer container) : this(container, (String) null){}

		public Http(String initstr) : this((IContainer) null, initstr){}

		public Http(IContainer container, String initstr) {
			// The component joins the container before any other setup, so the container holds it
			// even if the license check later throws.
			if (container != null) container.Add(this);
			String arg = initstr;
			try {
				// this is passed twice, the second time typed as ipw61t, the interface whose
				// members below raise the public events.
				obj = new ipw61am(this, (ipw61t) this);
				// The indexers must be built after obj exists, since each stores the object it is
				// given.
				this.CookieName = new CookieNameIndexer(obj);
				this.CookieValue = new CookieValueIndexer(obj);
				// Seeds obj with the values the DefaultValue attributes advertise: empty strings
				// for Accept, FirewallHost, FirewallPassword, FirewallUser, LocalFile, Password,
				// ProxyPassword, ProxyServer, ProxyUser, Range, URL and User; 0 for AuthScheme,
				// FirewallPort, FirewallType and FollowRedirects; 80 for ProxyPort and 60 for
				// Timeout. Properties not set here, such as From or ContentType, start with
				// whatever obj holds, so a new default belongs both here and in the attribute.
				obj.az(ipw61s.e(""));
				obj.dn((int) 0);
				obj.br(ipw61s.e(""));
				obj.bn(ipw61s.e(""));
				obj.dr((int) 0);
				obj.dt((int) 0);
				obj.bm(ipw61s.e(""));
				obj.de((int) 0);
				obj.m(ipw61s.e(""));
				obj.ba(ipw61s.e(""));
				obj.aw(ipw61s.e(""));
				// @do escapes the C# keyword do; this call is the one the ProxyPort setter uses.
				obj.@do((int) 80);
				obj.a2(ipw61s.e(""));
				obj.a3(ipw61s.e(""));
				// The cast line after Range sets Timeout to 60 through ipw61b6's a2, the call the
				// Timeout setter makes; the uncast obj.a2 taking a string sets ProxyServer
				// instead.
				obj.bi(ipw61s.e(""));
				((ipw61b6) obj).a2((int) 60);
				obj.ax(ipw61s.e(""));
				obj.a8(ipw61s.e(""));
			} catch(ipw61bn e) {
			}
			// An ipw61bn from the seeding above is caught and dropped, so this check always runs.
			// A null init string becomes an empty one, so checkLicense never receives null. This
			// call is outside the try, so anything it throws leaves the constructor.
			if (arg != null)
				ipw61c8.checkLicense((int) 18, typeof(Http), arg);
			else
				ipw61c8.checkLicense((int) 18, typeof(Http), "");
		}

		/// <summary>
		/// Disposes obj only; event fields and indexers are left in place, and the indexers keep
		/// their own reference to the same obj.
		/// </summary>
		private void MyDispose() {
			obj.Dispose();
		}

		/// <summary>
		/// The finally makes base.Dispose run even when obj.Dispose throws, and obj is disposed for
		/// either value of disposing.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {
				MyDispose();
			} finally {
				base.Dispose(disposing);
			}
		}
		private static readonly Object licenseManagerLock = new object();

		public String About {
			get {
				String retval = "";
				return retval;
			}
			set {
			}
		}

		// Event stubs.
		public event OnConnectedHandler OnConnected {
			// MethodImplOptions.Synchronized on an instance accessor locks the instance, so add
			// and remove calls on all events of one object run one at a time.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onConnected += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onConnected -= value;
			}
		}

		public event OnConnectionStatusHandler OnConnectionStatus {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onConnectionStatus += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onConnectionStatus -= value;
			}
		}

		public event OnDisconnectedHandler OnDisconnected {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onDisconnected += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onDisconnected -= value;
			}
		}

		public event OnEndTransferHandler OnEndTransfer {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onEndTransfer += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onEndTransfer -= value;
			}
		}

		public event OnErrorHandler OnError {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onError += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onError -= value;
			}
		}

		public event OnHeaderHandler OnHeader {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onHeader += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onHeader -= value;
			}
		}

		public event OnRedirectHandler OnRedirect {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onRedirect += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onRedirect -= value;
			}
		}

		public event OnSetCookieHandler OnSetCookie {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onSetCookie += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onSetCookie -= value;
			}
		}

		public event OnStartTransferHandler OnStartTransfer {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onStartTransfer += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onStartTransfer -= value;
			}
		}

		public event OnStatusHandler OnStatus {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onStatus += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onStatus -= value;
			}
		}

		public event OnTransferHandler OnTransfer {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				this.onTransfer += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				this.onTransfer -= value;
			}
		}

		// Event firers.
		void nsoftware.core.ipw61t.cr(int statusCode, ipw61s description) {
			// Every firer follows this shape: return at once when no handler is attached, copy the
			// arguments into a new args object, invoke, and if the handler throws, wrap the
			// exception in ipw61bn and rethrow it unless obj.hh() returns true, in which case it
			// is dropped and the firer returns normally. Several firers share the name cr or cs
			// and differ only by parameter list, so changing a signature changes which event a
			// call from obj reaches.
			if (this.onConnected != null) {
				HttpConnectedEventArgs e = new HttpConnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					this.onConnected(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		/// <summary>
		/// Told apart from the Connected firer only by the leading ipw61s argument.
		/// </summary>
		void nsoftware.core.ipw61t.cr(ipw61s connectionEvent, int statusCode, ipw61s description) {
			if (this.onConnectionStatus != null) {
				HttpConnectionStatusEventArgs e = new HttpConnectionStatusEventArgs();
				e._ConnectionEvent = ipw61s.c(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					this.onConnectionStatus(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		/// <summary>
		/// Same parameters as the Connected firer; only the name cs rather than cr routes the call
		/// here.
		/// </summary>
		void nsoftware.core.ipw61t.cs(int statusCode, ipw61s description) {
			if (this.onDisconnected != null) {
				HttpDisconnectedEventArgs e = new HttpDisconnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					this.onDisconnected(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		/// <summary>
		/// Takes the same single int as the StartTransfer firer; only the name cr rather than cs
		/// separates end from start.
		/// </summary>
		void nsoftware.core.ipw61t.cr(int direction) {
			if (this.onEndTransfer != null) {
				HttpEndTransferEventArgs e = new HttpEndTransferEventArgs();
				e._Direction = direction;
				try {
					this.onEndTransfer(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		/// <summary>
		/// errorCode is copied unchanged; only description goes through ipw61s.c.
		/// </summary>
		void nsoftware.core.ipw61t.ct(int errorCode, ipw61s description) {
			if (this.onError != null) {
				HttpErrorEventArgs e = new HttpErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);
				try {
					this.onError(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		void nsoftware.core.ipw61t.cr(ipw61s field, ipw61s value) {
			// Each call carries one field and value pair, so a response with several headers
			// raises OnHeader once per call obj makes.
			if (this.onHeader != null) {
				HttpHeaderEventArgs e = new HttpHeaderEventArgs();
				e._Field = ipw61s.c(field);
				e._Value = ipw61s.c(value);
				try {
					this.onHeader(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		/// <summary>
		/// accept is a one-element array used as an in-out flag: its element seeds e._Accept and
		/// the handler's choice is written back. Example: obj passes {true}, the handler sets
		/// Accept to false, and the array holds {false} afterwards. With no handler the array is
		/// untouched; an empty array makes the read throw IndexOutOfRangeException.
		/// </summary>
		void nsoftware.core.ipw61t.cr(ipw61s location, bool[] accept) {
			if (this.onRedirect != null) {
				HttpRedirectEventArgs e = new HttpRedirectEventArgs();
				e._Location = ipw61s.c(location);
				e._Accept = accept[0];
				try {
					this.onRedirect(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
				// Reached only if the handler returned or its exception was dropped; when the
				// exception is rethrown, accept keeps its incoming value.
				accept[0] = e._Accept;
			}
		}

		void nsoftware.core.ipw61t.cr(ipw61s name, ipw61s value, ipw61s expires, ipw61s domain, ipw61s path, bool secure) {
			// The five string arguments each go through ipw61s.c, while secure is copied as a
			// bool.
			if (this.onSetCookie != null) {
				HttpSetCookieEventArgs e = new HttpSetCookieEventArgs();
				e._Name = ipw61s.c(name);
				e._Value = ipw61s.c(value);
				e._Expires = ipw61s.c(expires);
				e._Domain = ipw61s.c(domain);
				e._Path = ipw61s.c(path);
				e._Secure = secure;
				try {
					this.onSetCookie(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		void nsoftware.core.ipw61t.cs(int direction) {
			if (this.onStartTransfer != null) {
				HttpStartTransferEventArgs e = new HttpStartTransferEventArgs();
				e._Direction = direction;
				try {
					this.onStartTransfer(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		/// <summary>
		/// Carries the HTTP version string alongside the numeric status code and its description.
		/// </summary>
		void nsoftware.core.ipw61t.cs(ipw61s HTTPVersion, int statusCode, ipw61s description) {
			if (this.onStatus != null) {
				HttpStatusEventArgs e = new HttpStatusEventArgs();
				e._HTTPVersion = ipw61s.c(HTTPVersion);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					this.onStatus(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		void nsoftware.core.ipw61t.cr(int direction, long bytesTransferred, byte[] text) {
			// bytesTransferred is a long end to end, so counts beyond int range pass through
			// intact.
			if (this.onTransfer != null) {
				HttpTransferEventArgs e = new HttpTransferEventArgs();
				e._Direction = direction;
				e._BytesTransferred = bytesTransferred;
				e._TextB = text;
				try {
					this.onTransfer(this, e);
				}
		    	catch(Exception exc) {
		    		ipw61bn cbe = new ipw61bn(exc);
		    		if (!obj.hh()) 
		    			throw cbe; 
		    	}
			}
		}

		// Public properties.
		[DefaultValue("")]
		public String Accept {
			// Getters call obj outside any try, so an ipw61bn from a read reaches the caller
			// unwrapped, while the setter turns it into BribeNexHttpException.
			get {
				String retval = ipw61s.c(obj.fy());
				return retval;
			}
			set {
				try {
					obj.az(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String AttachedFile {
			get {
				String retval = ipw61s.c(obj.gj());
				return retval;
			}
			set {
				try {
					obj.bl(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String Authorization {
			get {
				String retval = ipw61s.c(obj.e7());
				return retval;
			}
			set {
				try {
					obj.be(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue(0)]
		public HttpAuthSchemes AuthScheme {
			get {
				// The int from obj is cast to the enum without checking, so a value with no named
				// HttpAuthSchemes member still comes back as that number.
				HttpAuthSchemes retval = (HttpAuthSchemes) obj.fo();
				return retval;
			}
			set {
				try {
					obj.dn((int) value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue(false)]
		public bool Connected {
			get {
				// Unlike Idle, this is settable; the bool goes to obj.ch as given.
				bool retval = obj.f5();
				return retval;
			}
			set {
				try {
					obj.ch(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String ContentType {
			get {
				String retval = ipw61s.c(obj.fz());
				return retval;
			}
			set {
				try {
					obj.a1(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue(0)]
		public int CookieCount {
			get {
				// Read and written on the same obj the cookie indexers use, so it shares state
				// with CookieName, CookieValue and AddCookie.
				int retval = obj.e9();
				return retval;
			}
			set {
				try {
					obj.dl(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		public CookieNameIndexer CookieName {
			get {
				CookieNameIndexer retval = this._CookieName;
				return retval;
			}
			set {
				this._CookieName = value;
			}
		}

		public CookieValueIndexer CookieValue {
			get {
				CookieValueIndexer retval = this._CookieValue;
				return retval;
			}
			set {
				this._CookieValue = value;
			}
		}

		[DefaultValue("")]
		public String FirewallHost {
			get {
				String retval = ipw61s.c(obj.gz());
				return retval;
			}
			set {
				try {
					obj.br(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String FirewallPassword {
			get {
				String retval = ipw61s.c(obj.g6());
				return retval;
			}
			set {
				try {
					obj.bn(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Seeded to 0 by the constructor, unlike ProxyPort, which starts at 80.
		/// </summary>
		[DefaultValue(0)]
		public int FirewallPort {
			get {
				int retval = obj.g3();
				return retval;
			}
			set {
				try {
					obj.dr(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue(0)]
		public HttpFirewallTypes FirewallType {
			get {
				// Cast from int like AuthScheme, so an unnamed number passes through as is.
				HttpFirewallTypes retval = (HttpFirewallTypes) obj.g9();
				return retval;
			}
			set {
				try {
					obj.dt((int) value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String FirewallUser {
			get {
				String retval = ipw61s.c(obj.gp());
				return retval;
			}
			set {
				try {
					obj.bm(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue(0)]
		public HttpFollowRedirects FollowRedirects {
			get {
				// Seeded to 0 by the constructor and cast from int without range checking.
				HttpFollowRedirects retval = (HttpFollowRedirects) obj.fl();
				return retval;
			}
			set {
				try {
					obj.de((int) value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String From {
			get {
				String retval = ipw61s.c(obj.ft());
				return retval;
			}
			set {
				try {
					obj.av(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String HTTPMethod {
			get {
				String retval = ipw61s.c(obj.fx());
				return retval;
			}
			set {
				try {
					obj.au(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Read-only; the DefaultValue of true is designer metadata only and is not written to obj
		/// by the constructor.
		/// </summary>
		[DefaultValue(true)]
		public bool Idle {
			get {
				bool retval = obj.e3();
				return retval;
			}
		}

		[DefaultValue("")]
		public String IfModifiedSince {
			get {
				String retval = ipw61s.c(obj.e8());
				return retval;
			}
			set {
				try {
					obj.ay(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String LocalFile {
			get {
				String retval = ipw61s.c(obj.l());
				return retval;
			}
			set {
				try {
					obj.m(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Not seeded by the constructor, so it starts with whatever obj holds.
		/// </summary>
		[DefaultValue("")]
		public String LocalHost {
			get {
				String retval = ipw61s.c(obj.gq());
				return retval;
			}
			set {
				try {
					obj.bo(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String OtherHeaders {
			get {
				String retval = ipw61s.c(obj.e1());
				return retval;
			}
			set {
				try {
					obj.af(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String Password {
			get {
				String retval = ipw61s.c(obj.fh());
				return retval;
			}
			set {
				try {
					obj.ba(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Shares its storage with PostData: both read obj.e5 and write obj.dz, so setting either
		/// replaces what the other returns.
		/// </summary>
		public byte[] PostDataB {
			get {
				byte[] retval = obj.e5();
				return retval;
			}
			set {
				try {
					obj.dz(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		public String PostData {
			get {
				// The string form passes through ipw61p.b on read and ipw61p.a on write, over the
				// same bytes PostDataB exposes.
				String retval = ipw61p.b(obj.e5());
				return retval;
			}
			set {
				try {
					obj.dz(ipw61p.a(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Only the slice starting at offset and running for length bytes is stored. Bounds are
		/// checked, if at all, by obj.bu, and its errors surface as BribeNexHttpException.
		/// </summary>
		public void SetPostData(byte[] value, int offset, int length) {
			try {
				obj.bu(value, offset, length);
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		[DefaultValue("")]
		public String Pragma {
			get {
				String retval = ipw61s.c(obj.f2());
				return retval;
			}
			set {
				try {
					obj.a9(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String ProxyAuthorization {
			get {
				String retval = ipw61s.c(obj.fb());
				return retval;
			}
			set {
				try {
					obj.a4(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String ProxyPassword {
			get {
				String retval = ipw61s.c(obj.fc());
				return retval;
			}
			set {
				try {
					obj.aw(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Seeded to 80 through obj.@do, matching this attribute.
		/// </summary>
		[DefaultValue(80)]
		public int ProxyPort {
			get {
				int retval = obj.fk();
				return retval;
			}
			set {
				try {
					obj.@do(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String ProxyServer {
			get {
				String retval = ipw61s.c(obj.fw());
				return retval;
			}
			set {
				try {
					obj.a2(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String ProxyUser {
			get {
				String retval = ipw61s.c(obj.ff());
				return retval;
			}
			set {
				try {
					obj.a3(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String Range {
			get {
				String retval = ipw61s.c(obj.fi());
				return retval;
			}
			set {
				try {
					obj.bi(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String Referer {
			get {
				String retval = ipw61s.c(obj.fj());
				return retval;
			}
			set {
				try {
					obj.bc(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String StatusLine {
			get {
				// Read-only; it changes only through obj.
				String retval = ipw61s.c(obj.fa());
				return retval;
			}
		}

		[DefaultValue(60)]
		public int Timeout {
			get {
				// Read through obj.ab but written through the ipw61b6 cast, the same pair the
				// constructor uses to seed 60.
				int retval = obj.ab();
				return retval;
			}
			set {
				try {
					((ipw61b6) obj).a2(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Read-only; TransferredData returns the same obj.fq bytes passed through ipw61p.b.
		/// </summary>
		public byte[] TransferredDataB {
			get {
				byte[] retval = obj.fq();
				return retval;
			}
		}

		public String TransferredData {
			get {
				String retval = ipw61p.b(obj.fq());
				return retval;
			}
		}

		[DefaultValue("")]
		public String TransferredHeaders {
			get {
				// Read-only, like StatusLine and the TransferredData pair.
				String retval = ipw61s.c(obj.f3());
				return retval;
			}
		}

		[DefaultValue("")]
		public String URL {
			// URL and the URLPath, URLPort, URLScheme and URLServer properties each use their own
			// obj calls; of these, only URL is seeded by the constructor.
			get {
				String retval = ipw61s.c(obj.fe());
				return retval;
			}
			set {
				try {
					obj.ax(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String URLPath {
			get {
				String retval = ipw61s.c(obj.fp());
				return retval;
			}
			set {
				try {
					obj.at(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// The DefaultValue of 80 is metadata only; the constructor does not write it to obj.
		/// </summary>
		[DefaultValue(80)]
		public int URLPort {
			get {
				int retval = obj.fs();
				return retval;
			}
			set {
				try {
					obj.df(value);
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Like URLPort, this DefaultValue is not written to obj by the constructor.
		/// </summary>
		[DefaultValue("http")]
		public String URLScheme {
			get {
				String retval = ipw61s.c(obj.f1());
				return retval;
			}
			set {
				try {
					obj.bb(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		[DefaultValue("")]
		public String URLServer {
			get {
				String retval = ipw61s.c(obj.fv());
				return retval;
			}
			set {
				try {
					obj.bd(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		/// <summary>
		/// Seeded to an empty string along with Password, the two credential values the constructor
		/// sets.
		/// </summary>
		[DefaultValue("")]
		public String User {
			get {
				String retval = ipw61s.c(obj.f0());
				return retval;
			}
			set {
				try {
					obj.a8(ipw61s.e(value));
				}
				catch(ipw61bn e) {
					throw new BribeNexHttpException(e);
				}
			}
		}

		// Public methods.
		public String Config(String configurationString) {
			// The argument goes in through ipw61s.e and obj.bt's result comes back through
			// ipw61s.c, so the method can return a value as well as accept one.
			try {
				return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		public void AddCookie(String cookieName, String cookieValue) {
			// Name and value reach obj together in one call, rather than one at a time through the
			// two indexers.
			try {
				obj.hs(ipw61s.e(cookieName), ipw61s.e(cookieValue));
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		/// <summary>
		/// Errors from obj.ha() surface here as BribeNexHttpException, like every other method.
		/// </summary>
		public void DoEvents() {
			try {
				obj.ha();
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		/// <summary>
		/// Get, Head, Post and Put each hand the URL string straight to obj. Request failures come
		/// back as BribeNexHttpException, not as return values.
		/// </summary>
		public void Get(String URL) {
			try {
				obj.bf(ipw61s.e(URL));
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		/// <summary>
		/// Takes the URL string as given and passes it through ipw61s.e to obj.bg.
		/// </summary>
		public void Head(String URL) {
			try {
				obj.bg(ipw61s.e(URL));
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		/// <summary>
		/// Takes no arguments and passes nothing but the call itself to obj.ei.
		/// </summary>
		public void Interrupt() {
			try {
				obj.ei();
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		public void Post(String URL) {
			try {
				obj.bj(ipw61s.e(URL));
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		/// <summary>
		/// Passes the URL to obj.ae; whatever request body it sends is held by obj, not passed
		/// here.
		/// </summary>
		public void Put(String URL) {
			try {
				obj.ae(ipw61s.e(URL));
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}

		/// <summary>
		/// Takes no arguments; everything it resets is held in obj, which the header properties
		/// read and write.
		/// </summary>
		public void ResetHeaders() {
			try {
				obj.e4();
			}
			catch(ipw61bn e) {
				throw new BribeNexHttpException(e);
			}
		}
	}
}

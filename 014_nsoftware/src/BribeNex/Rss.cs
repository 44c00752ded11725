/*
 * Wraps an RSS feed engine in a System.ComponentModel.Component so it can be dropped into a
 * designer container and used from .NET code. Every property, method and list indexer passes
 * through one shared engine object held in obj. On the way in, strings are converted with
 * ipw61s.e, and on the way out with ipw61s.c. Engine errors of type ipw61bn are rethrown as
 * BribeNexRssException. The engine calls back through the explicitly implemented ipw61cj members,
 * which build event-args objects and raise the public events. The constructor must create the
 * engine before it builds the indexers, applies the defaults and runs the license check; Dispose
 * releases the engine.
 */
namespace nsoftware.BribeNex {
	using System;
	using System.Runtime.CompilerServices;

	/// <summary>
	/// Implements ipw61cj explicitly, so the callback members below are reachable only through that
	/// interface and never appear on the public surface of Rss.
	/// </summary>
	public class Rss : System.ComponentModel.Component, nsoftware.core.ipw61cj {
		/// <summary>
		/// The one engine behind all members. Each indexer object keeps its own copy of this
		/// reference, taken in the constructor, so pointing obj at a different engine later would
		/// leave the indexers bound to the old one.
		/// </summary>
		internal nsoftware.core.ipw61em obj;

		/// <summary>
		/// Backing delegates for the public events. Each stays null until a handler is added, and
		/// the matching callback checks for null first, so with no subscriber it builds no
		/// event-args object at all.
		/// </summary>
		private Rss.OnConnectedHandler connectedHandler;
		private Rss.OnConnectionStatusHandler connectionStatusHandler;
		private Rss.OnDisconnectedHandler disconnectedHandler;
		private Rss.OnEndTransferHandler endTransferHandler;
		private Rss.OnErrorHandler errorHandler;
		private Rss.OnHeaderHandler headerHandler;
		private Rss.OnRedirectHandler redirectHandler;
		private Rss.OnSetCookieHandler setCookieHandler;
		private Rss.OnStartTransferHandler startTransferHandler;
		private Rss.OnStatusHandler statusHandler;
		private Rss.OnTransferHandler transferHandler;

		/// <summary>
		/// Backing fields for the per-item and namespace indexers. The constructor fills them once,
		/// and the public properties return these same objects, so every caller shares one indexer
		/// per list.
		/// </summary>
		private Rss.ItemAuthorIndexer _ItemAuthor;
		private Rss.ItemCategoryIndexer _ItemCategory;
		private Rss.ItemCategoryDomainIndexer _ItemCategoryDomain;
		private Rss.ItemCommentsIndexer _ItemComments;
		private Rss.ItemDescriptionIndexer _ItemDescription;
		private Rss.ItemGuidIndexer _ItemGuid;
		private Rss.ItemLinkIndexer _ItemLink;
		private Rss.ItemPubDateIndexer _ItemPubDate;
		private Rss.ItemSourceIndexer _ItemSource;
		private Rss.ItemSourceURLIndexer _ItemSourceURL;
		private Rss.ItemTitleIndexer _ItemTitle;
		private Rss.NamespacePrefixesIndexer _NamespacePrefixes;
		private Rss.NamespacesIndexer _Namespaces;

		#region ASP.NET Detection
		/// <summary>
		/// Returns its local variable, which holds null as written, so GetHttpContext receives null
		/// from here.
		/// </summary>
		private static System.Object GetHttpContextBase() {
		    System.Object context = null;
		
		    return context;
		}
		
		/// <summary>
		/// Calls the base helper inside a bare catch, so an exception of any type becomes a null
		/// result and never reaches the caller.
		/// </summary>
		private static System.Object GetHttpContext() {
		    try {
		        return GetHttpContextBase();
		    }
		    catch {
		        return null;
		    }
		}
		
		/// <summary>
		/// Returns its local flag, which holds false as written.
		/// </summary>
		private static bool FromLocalHostBase() {
		    bool local = false;
		
		    return local;
		}
		
		/// <summary>
		/// Same shape as GetHttpContext: any exception from the base helper is turned into false,
		/// so this method never throws.
		/// </summary>
		private static bool FromLocalHost() {
		    try {
		        return FromLocalHostBase();
		    }
		    catch {
		        return false;
		    }
		}
		#endregion

		
		/// <summary>
		/// The three shorter overloads all chain to the two-argument constructor and pass null for
		/// whatever they omit. A null init string is later replaced with an empty one for the
		/// license check.
		/// </summary>
		public Rss() : this(null, null) {}
		public Rss(System.ComponentModel.IContainer container) : this(container, null) {}
		public Rss(string initstr) : this(null, initstr) {}
		/// <summary>
		/// If a container is given, this component is added to it before anything else. The
		/// container therefore holds it even when a later step fails or the license check throws.
		/// </summary>
		public Rss(System.ComponentModel.IContainer container, string initstr) {
			if (container != null) container.Add(this);

			// Kept in a local only to choose the license-check argument after the try block.
			String strInitString = initstr;

			try {
				// The engine receives this instance for both constructor parameters. Because Rss
				// implements ipw61cj, that gives the engine a path to the explicit callback
				// members below.
				this.obj = new nsoftware.core.ipw61em(this, this);

				// All thirteen indexers are built over the same engine instance. Reads and writes
				// through any of them therefore act on the engine's own lists, not on copies held
				// here.
				this.ItemAuthor = new Rss.ItemAuthorIndexer(this.obj);
				this.ItemCategory = new Rss.ItemCategoryIndexer(this.obj);
				this.ItemCategoryDomain = new Rss.ItemCategoryDomainIndexer(this.obj);
				this.ItemComments = new Rss.ItemCommentsIndexer(this.obj);
				this.ItemDescription = new Rss.ItemDescriptionIndexer(this.obj);
				this.ItemGuid = new Rss.ItemGuidIndexer(this.obj);
				this.ItemLink = new Rss.ItemLinkIndexer(this.obj);
				this.ItemPubDate = new Rss.ItemPubDateIndexer(this.obj);
				this.ItemSource = new Rss.ItemSourceIndexer(this.obj);
				this.ItemSourceURL = new Rss.ItemSourceURLIndexer(this.obj);
				this.ItemTitle = new Rss.ItemTitleIndexer(this.obj);
				this.NamespacePrefixes = new Rss.NamespacePrefixesIndexer(this.obj);
				this.Namespaces = new Rss.NamespacesIndexer(this.obj);

				// Defaults are written straight to the engine rather than through the public
				// setters, so no BribeNexRssException wrapping happens here. Each value set
				// matches the DefaultValueAttribute on the corresponding property, for example
				// Timeout 60 and RSSVersion 3. If one write throws ipw61bn, the writes after it
				// are skipped.
				this.obj.az(nsoftware.core.j2cs.ipw61s.e("")); // Accept
				this.obj.dn(0); // AuthScheme
				this.obj.aj(nsoftware.core.j2cs.ipw61s.e("")); // ChannelCategory
				this.obj.ai(nsoftware.core.j2cs.ipw61s.e("")); // ChannelCopyright
				this.obj.al(nsoftware.core.j2cs.ipw61s.e("")); // ChannelDescription
				this.obj.ah(nsoftware.core.j2cs.ipw61s.e("http://backend.userland.com/rss2")); // ChannelDocs
				this.obj.aq(nsoftware.core.j2cs.ipw61s.e("")); // ChannelLanguage
				this.obj.v(nsoftware.core.j2cs.ipw61s.e("")); // ChannelLastBuildDate
				this.obj.ap(nsoftware.core.j2cs.ipw61s.e("")); // ChannelLink
				this.obj.z(nsoftware.core.j2cs.ipw61s.e("")); // ChannelManagingEditor
				this.obj.x(nsoftware.core.j2cs.ipw61s.e("")); // ChannelPubDate
				this.obj.ag(nsoftware.core.j2cs.ipw61s.e("")); // ChannelTitle
				this.obj.ad(nsoftware.core.j2cs.ipw61s.e("")); // ChannelWebMaster
				this.obj.br(nsoftware.core.j2cs.ipw61s.e("")); // FirewallHost
				this.obj.bn(nsoftware.core.j2cs.ipw61s.e("")); // FirewallPassword
				this.obj.dr(0); // FirewallPort
				this.obj.dt(0); // FirewallType
				this.obj.bm(nsoftware.core.j2cs.ipw61s.e("")); // FirewallUser
				this.obj.de(0); // FollowRedirects
				this.obj.ab(nsoftware.core.j2cs.ipw61s.e("")); // ImageLink
				this.obj.u(nsoftware.core.j2cs.ipw61s.e("")); // ImageTitle
				this.obj.an(nsoftware.core.j2cs.ipw61s.e("")); // ImageURL
				this.obj.ba(nsoftware.core.j2cs.ipw61s.e("")); // Password
				// The only non-zero integer defaults written here are this 3 and the Timeout of 60
				// two lines below; every other integer setting starts at 0.
				this.obj.c9(3); // RSSVersion
				this.obj.am(nsoftware.core.j2cs.ipw61s.e("")); // TextInputDescription
				this.obj.r(nsoftware.core.j2cs.ipw61s.e("")); // TextInputLink
				this.obj.ar(nsoftware.core.j2cs.ipw61s.e("")); // TextInputName
				this.obj.w(nsoftware.core.j2cs.ipw61s.e("")); // TextInputTitle
				((nsoftware.core.ipw61b6)this.obj).a2(60); // Timeout
				this.obj.a8(nsoftware.core.j2cs.ipw61s.e("")); // User
			}
			catch (nsoftware.core.ipw61bn) {
			//ignore block
			}

			// Only null is swapped for an empty string; any other init string, including an empty
			// one, goes to the license check as is. This call sits outside the try block, so an
			// exception from it leaves the constructor.
			if (strInitString != null) {
				nsoftware.core.ipw61c8.checkLicense(59, typeof(Rss), strInitString);
			} else {
				nsoftware.core.ipw61c8.checkLicense(59, typeof(Rss), "");
			}
		}

			/// <summary>
			/// Releases the engine. Dispose calls it whatever the disposing flag is, so it also
			/// runs on the false path.
			/// </summary>
			private void MyDispose() {
			this.obj.Dispose();
		}

		/// <summary>
		/// The finally block makes the base Component disposal still run if releasing the engine
		/// throws; the engine's exception then keeps propagating. When disposing is true, that base
		/// disposal removes the component from its container and raises Disposed.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {
				MyDispose();
			} 
			finally {
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// The getter always returns an empty string and the setter discards its value, so this
		/// property holds no state and never reaches the engine.
		/// </summary>
		public string About {
			get {
				string prop = "";
				//error handling completed by code gen
				return prop;
			}
			set {
				;
			}
		}

		//*******************************************************************
		// Connected event.
		//*******************************************************************

		public event Rss.OnConnectedHandler OnConnected { [MethodImpl(MethodImplOptions.Synchronized)] add { this.connectedHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.connectedHandler -= value; } }
		//*******************************************************************
		// ConnectionStatus event.
		//*******************************************************************

		public event Rss.OnConnectionStatusHandler OnConnectionStatus { [MethodImpl(MethodImplOptions.Synchronized)] add { this.connectionStatusHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.connectionStatusHandler -= value; } }
		//*******************************************************************
		// Disconnected event.
		//*******************************************************************

		public event Rss.OnDisconnectedHandler OnDisconnected { [MethodImpl(MethodImplOptions.Synchronized)] add { this.disconnectedHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.disconnectedHandler -= value; } }
		//*******************************************************************
		// EndTransfer event.
		//*******************************************************************

		public event Rss.OnEndTransferHandler OnEndTransfer { [MethodImpl(MethodImplOptions.Synchronized)] add { this.endTransferHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.endTransferHandler -= value; } }
		//*******************************************************************
		// Error event.
		//*******************************************************************

		public event Rss.OnErrorHandler OnError { [MethodImpl(MethodImplOptions.Synchronized)] add { this.errorHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.errorHandler -= value; } }
		//*******************************************************************
		// Header event.
		//*******************************************************************

		public event Rss.OnHeaderHandler OnHeader { [MethodImpl(MethodImplOptions.Synchronized)] add { this.headerHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.headerHandler -= value; } }
		//*******************************************************************
		// Redirect event.
		//*******************************************************************

		public event Rss.OnRedirectHandler OnRedirect { [MethodImpl(MethodImplOptions.Synchronized)] add { this.redirectHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.redirectHandler -= value; } }
		//*******************************************************************
		// SetCookie event.
		//*******************************************************************

		public event Rss.OnSetCookieHandler OnSetCookie { [MethodImpl(MethodImplOptions.Synchronized)] add { this.setCookieHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.setCookieHandler -= value; } }
		//*******************************************************************
		// StartTransfer event.
		//*******************************************************************

		public event Rss.OnStartTransferHandler OnStartTransfer { [MethodImpl(MethodImplOptions.Synchronized)] add { this.startTransferHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.startTransferHandler -= value; } }
		//*******************************************************************
		// Status event.
		//*******************************************************************

		public event Rss.OnStatusHandler OnStatus { [MethodImpl(MethodImplOptions.Synchronized)] add { this.statusHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.statusHandler -= value; } }
		//*******************************************************************
		// Transfer event.
		//*******************************************************************
		
		public event Rss.OnTransferHandler OnTransfer { [MethodImpl(MethodImplOptions.Synchronized)] add { this.transferHandler += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { this.transferHandler -= value; } }

		/// <summary>
		/// Surfaces as OnConnected. Several callbacks share the names aj and ak and differ only in
		/// their parameter lists, so each signature here must stay exactly as the interface
		/// declares it.
		/// </summary>
		void nsoftware.core.ipw61cj.aj(int statusCode, nsoftware.core.j2cs.ipw61s description) {
			if (this.connectedHandler != null) {
				RssConnectedEventArgs e = new RssConnectedEventArgs();
				e._StatusCode = statusCode;
				// Engine strings are converted to .NET strings before the handler sees them, as in
				// every callback that carries text.
				e._Description = (string)nsoftware.core.j2cs.ipw61s.c(description);
				
				// An exception thrown by a subscriber is wrapped in ipw61bn. It is thrown back to
				// the engine only when obj.hh() returns false; otherwise it is dropped and the
				// callback returns normally. Every callback below follows the same rule.
				try {
					this.connectedHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Surfaces as OnConnectionStatus. Unlike OnConnected, it also delivers the connection
		/// event text, converted the same way as the description.
		/// </summary>
		void nsoftware.core.ipw61cj.aj(nsoftware.core.j2cs.ipw61s connectionEvent, int statusCode, nsoftware.core.j2cs.ipw61s description) {
			if (this.connectionStatusHandler != null) {
				RssConnectionStatusEventArgs e = new RssConnectionStatusEventArgs();
				e._ConnectionEvent = (string)nsoftware.core.j2cs.ipw61s.c(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = (string)nsoftware.core.j2cs.ipw61s.c(description);
				
				try {
					this.connectionStatusHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Surfaces as OnDisconnected and carries the same status code and description pair as
		/// OnConnected.
		/// </summary>
		void nsoftware.core.ipw61cj.ak(int statusCode, nsoftware.core.j2cs.ipw61s description) {
			if (this.disconnectedHandler != null) {
				RssDisconnectedEventArgs e = new RssDisconnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = (string)nsoftware.core.j2cs.ipw61s.c(description);
				
				try {
					this.disconnectedHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Parameterless callback that surfaces as OnEndTransfer. Its args object carries no data,
		/// so subscribers learn only that this point was reached.
		/// </summary>
		void nsoftware.core.ipw61cj.ak() {
			if (this.endTransferHandler != null) {
				// A new args object is made on every call, even though no field is set on it.
				RssEndTransferEventArgs e = new RssEndTransferEventArgs();
				
				try {
					this.endTransferHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Raises OnError through a private method instead of an interface member, so only code
		/// inside Rss can invoke it. Otherwise it builds its args and applies the
		/// wrap-and-maybe-rethrow rule like the callbacks.
		/// </summary>
		private void FireError(int errorCode, nsoftware.core.j2cs.ipw61s description) {
			if (this.errorHandler != null) {
				RssErrorEventArgs e = new RssErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = (string)nsoftware.core.j2cs.ipw61s.c(description);
				
				try {
					this.errorHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Surfaces as OnHeader. Each call delivers one field name and its value, both converted
		/// from engine strings.
		/// </summary>
		void nsoftware.core.ipw61cj.aj(nsoftware.core.j2cs.ipw61s field, nsoftware.core.j2cs.ipw61s value) {
			if (this.headerHandler != null) {
				RssHeaderEventArgs e = new RssHeaderEventArgs();
				e._Field = (string)nsoftware.core.j2cs.ipw61s.c(field);
				e._Value = (string)nsoftware.core.j2cs.ipw61s.c(value);
				
				try {
					this.headerHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Surfaces as OnRedirect and is the only callback that hands a decision back. The accept
		/// array serves as an in-out slot for a single bool.
		/// </summary>
		void nsoftware.core.ipw61cj.aj(nsoftware.core.j2cs.ipw61s location, bool[] accept) {
			if (this.redirectHandler != null) {
				RssRedirectEventArgs e = new RssRedirectEventArgs();
				e._Location = (string)nsoftware.core.j2cs.ipw61s.c(location);
				// Only element 0 is read and written. An empty array throws
				// IndexOutOfRangeException here, before any handler runs, and that exception is
				// not wrapped.
				e._Accept = accept[0];
				
				try {
					this.redirectHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
				// This runs after the try block, so the handler's choice reaches the engine even
				// when its exception was swallowed. When the wrapped exception is rethrown,
				// accept[0] keeps its incoming value. For example, the engine passes true and the
				// handler leaves the args' accept value false; the engine then finds false in
				// accept[0].
				accept[0] = e._Accept;
			}
		}

		/// <summary>
		/// Surfaces as OnSetCookie. The five text parts are each converted, while secure is copied
		/// across as a plain bool.
		/// </summary>
		void nsoftware.core.ipw61cj.aj(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value, nsoftware.core.j2cs.ipw61s expires, nsoftware.core.j2cs.ipw61s domain, nsoftware.core.j2cs.ipw61s path, bool secure) {
			if (this.setCookieHandler != null) {
				RssSetCookieEventArgs e = new RssSetCookieEventArgs();
				e._Name = (string)nsoftware.core.j2cs.ipw61s.c(name);
				e._Value = (string)nsoftware.core.j2cs.ipw61s.c(value);
				e._Expires = (string)nsoftware.core.j2cs.ipw61s.c(expires);
				e._Domain = (string)nsoftware.core.j2cs.ipw61s.c(domain);
				e._Path = (string)nsoftware.core.j2cs.ipw61s.c(path);
				e._Secure = secure;
				
				try {
					this.setCookieHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Parameterless counterpart of the end-transfer callback; surfaces as OnStartTransfer with
		/// an empty args object.
		/// </summary>
		void nsoftware.core.ipw61cj.aj() {
			if (this.startTransferHandler != null) {
				RssStartTransferEventArgs e = new RssStartTransferEventArgs();
				
				try {
					this.startTransferHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Surfaces as OnStatus with the HTTP version text, the numeric status code and the
		/// description.
		/// </summary>
		void nsoftware.core.ipw61cj.ak(nsoftware.core.j2cs.ipw61s HTTPVersion, int statusCode, nsoftware.core.j2cs.ipw61s description) {
			if (this.statusHandler != null) {
				RssStatusEventArgs e = new RssStatusEventArgs();
				e._HTTPVersion = (string)nsoftware.core.j2cs.ipw61s.c(HTTPVersion);
				e._StatusCode = statusCode;
				e._Description = (string)nsoftware.core.j2cs.ipw61s.c(description);
				
				try {
					this.statusHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Surfaces as OnTransfer. Unlike the other callbacks, it passes raw bytes: it stores the
		/// engine's array itself, not a copy, so the handler and the engine see the same bytes. The
		/// byte count arrives as a long.
		/// </summary>
		void nsoftware.core.ipw61cj.aj(long bytesTransferred, byte[] text) {
			if (this.transferHandler != null) {
				RssTransferEventArgs e = new RssTransferEventArgs();
				e._BytesTransferred = bytesTransferred;
				e._TextB = text;
				
				try {
					this.transferHandler(this, e);
				} catch (System.Exception exc) {
					nsoftware.core.ipw61bn exo = new nsoftware.core.ipw61bn(exc);
					if (!obj.hh()) {
						throw exo;
					}
				}
			}
		}

		/// <summary>
		/// Property pattern used throughout: getters convert the engine string with ipw61s.c and do
		/// not wrap errors; setters convert with ipw61s.e and rethrow ipw61bn as
		/// BribeNexRssException.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute("")]
		public string Accept {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.fy()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.az((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Enum properties cast the engine's int directly, so a number with no named member still
		/// comes back as an RssAuthSchemes value. On set, the enum is cast back to int, and any
		/// range check is left to the engine.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(0)]
		public RssAuthSchemes AuthScheme {
			get {
				RssAuthSchemes prop = (RssAuthSchemes) this.obj.fo(); /* int */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.dn((int) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelCategory {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ed()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.aj((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Unlike the other channel strings, the constructor gives this one no default, so its
		/// first read returns whatever value the engine starts with.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelCategoryDomain {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ec()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.aa((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelCopyright {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.eo()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ai((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelDescription {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ea()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.al((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// This attribute value must stay in step with the string the constructor writes. Designers
		/// compare against DefaultValueAttribute to decide whether a property needs serializing, so
		/// a mismatch would make an untouched value look changed.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute("http://backend.userland.com/rss2")]
		public string ChannelDocs {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.eq()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ah((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelLanguage {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.eg()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.aq((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Dates are plain strings in both directions here; this layer neither parses nor formats
		/// them, so any format rule is the engine's.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelLastBuildDate {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ej()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.v((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelLink {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.eu()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ap((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelManagingEditor {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ev()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.z((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Same as ChannelLastBuildDate: a free-form string passed through with no date handling in
		/// this class.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelPubDate {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ek()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.x((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelTitle {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.el()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ag((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ChannelWebMaster {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ez()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ad((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Has a setter as well as a getter, and both go straight to the engine. As with the other
		/// properties, only the setter converts engine errors.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(false)]
		public bool Connected {
			get {
				bool prop = (bool) this.obj.f5(); /* boolean */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ch((bool) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string FirewallHost {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.gz()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.br((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string FirewallPassword {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.g6()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.bn((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// A plain int with no range check here. The constructor writes 0, and any rejection of a
		/// value by the engine comes back as BribeNexRssException.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(0)]
		public int FirewallPort {
			get {
				int prop = (int) this.obj.g3(); /* int */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.dr((int) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Same raw int-to-enum cast as AuthScheme; the constructor's default of 0 maps to
		/// whichever RssFirewallTypes member has that value.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(0)]
		public RssFirewallTypes FirewallType {
			get {
				RssFirewallTypes prop = (RssFirewallTypes) this.obj.g9(); /* int */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.dt((int) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string FirewallUser {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.gp()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.bm((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Same cast pattern as AuthScheme, with 0 written by the constructor as the starting
		/// value.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(0)]
		public RssFollowRedirects FollowRedirects {
			get {
				RssFollowRedirects prop = (RssFollowRedirects) this.obj.fl(); /* int */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.de((int) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Read-only. Its DefaultValueAttribute of true serves only designers; every read asks the
		/// engine.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(true)]
		public bool Idle {
			get {
				bool prop = (bool) this.obj.e3(); /* boolean */
				//error handling completed by code gen
				return prop;
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ImageLink {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ex()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ab((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ImageTitle {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ef()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.u((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string ImageURL {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.e0()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.an((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Indexer-valued properties have public setters that swap the stored object without
		/// touching the engine. Assigning null makes later element access through the property
		/// throw NullReferenceException. Because the indexer constructors are internal, code
		/// outside this assembly can only assign null or an indexer taken from another Rss, which
		/// is bound to that other engine.
		/// </summary>
		public Rss.ItemAuthorIndexer ItemAuthor {
			get {
				Rss.ItemAuthorIndexer prop = this._ItemAuthor;
				return prop;
			}
			set {
				this._ItemAuthor = value;
			}
		}

		public Rss.ItemCategoryIndexer ItemCategory {
			get {
				Rss.ItemCategoryIndexer prop = this._ItemCategory;
				return prop;
			}
			set {
				this._ItemCategory = value;
			}
		}

		public Rss.ItemCategoryDomainIndexer ItemCategoryDomain {
			get {
				Rss.ItemCategoryDomainIndexer prop = this._ItemCategoryDomain;
				return prop;
			}
			set {
				this._ItemCategoryDomain = value;
			}
		}

		public Rss.ItemCommentsIndexer ItemComments {
			get {
				Rss.ItemCommentsIndexer prop = this._ItemComments;
				return prop;
			}
			set {
				this._ItemComments = value;
			}
		}
		
		/// <summary>
		/// Writable count: the setter passes the number to the engine unchecked, so the engine
		/// decides how to treat a negative count or one that differs from the current lists. A
		/// rejection comes back as BribeNexRssException.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(0)]
		public int ItemCount {
			get {
				int prop = (int) this.obj.ee(); /* int */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.cv((int) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		public Rss.ItemDescriptionIndexer ItemDescription {
			get {
				Rss.ItemDescriptionIndexer prop = this._ItemDescription;
				return prop;
			}
			set {
				this._ItemDescription = value;
			}
		}

		public Rss.ItemGuidIndexer ItemGuid {
			get {
				Rss.ItemGuidIndexer prop = this._ItemGuid;
				return prop;
			}
			set {
				this._ItemGuid = value;
			}
		}

		public Rss.ItemLinkIndexer ItemLink {
			get {
				Rss.ItemLinkIndexer prop = this._ItemLink;
				return prop;
			}
			set {
				this._ItemLink = value;
			}
		}

		public Rss.ItemPubDateIndexer ItemPubDate {
			get {
				Rss.ItemPubDateIndexer prop = this._ItemPubDate;
				return prop;
			}
			set {
				this._ItemPubDate = value;
			}
		}

		public Rss.ItemSourceIndexer ItemSource {
			get {
				Rss.ItemSourceIndexer prop = this._ItemSource;
				return prop;
			}
			set {
				this._ItemSource = value;
			}
		}

		public Rss.ItemSourceURLIndexer ItemSourceURL {
			get {
				Rss.ItemSourceURLIndexer prop = this._ItemSourceURL;
				return prop;
			}
			set {
				this._ItemSourceURL = value;
			}
		}

		public Rss.ItemTitleIndexer ItemTitle {
			get {
				Rss.ItemTitleIndexer prop = this._ItemTitle;
				return prop;
			}
			set {
				this._ItemTitle = value;
			}
		}
		
		/// <summary>
		/// Read and written separately from the NamespacePrefixes and Namespaces indexers. Nothing
		/// here checks that an index used on those indexers falls below this count.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(0)]
		public int NamespaceCount {
			get {
				int prop = (int) this.obj.eh(); /* int */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.c8((int) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		public Rss.NamespacePrefixesIndexer NamespacePrefixes {
			get {
				Rss.NamespacePrefixesIndexer prop = this._NamespacePrefixes;
				return prop;
			}
			set {
				this._NamespacePrefixes = value;
			}
		}

		public Rss.NamespacesIndexer Namespaces {
			get {
				Rss.NamespacesIndexer prop = this._Namespaces;
				return prop;
			}
			set {
				this._Namespaces = value;
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string Password {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.fh()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ba((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Read-only, with no setter and no try block. An engine exception raised by this getter
		/// reaches the caller unwrapped.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute("")]
		public string RSSData {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ep()); /* String */
				//error handling completed by code gen
				return prop;
			}
		}

		/// <summary>
		/// The 3 here must match the value the constructor writes, for the same
		/// designer-serialization reason as ChannelDocs.
		/// </summary>
		[System.ComponentModel.DefaultValueAttribute(3)]
		public RssRSSVersions RSSVersion {
			get {
				RssRSSVersions prop = (RssRSSVersions) this.obj.en(); /* int */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.c9((int) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string TextInputDescription {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.et()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.am((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string TextInputLink {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.ey()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.r((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string TextInputName {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.em()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.ar((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string TextInputTitle {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.es()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.w((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute(60)]
		public int Timeout {
			get {
				int prop = (int) this.obj.ab(); /* int */
				//error handling completed by code gen
				return prop;
			}
			set {
				// Writes go through a cast to ipw61b6, the same path the constructor uses for its
				// default of 60, while reads use obj.ab(). The cast must succeed, because only
				// ipw61bn is caught here, so an InvalidCastException would pass through unwrapped.
				try {
					((nsoftware.core.ipw61b6)obj).a2((int) value);
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		[System.ComponentModel.DefaultValueAttribute("")]
		public string User {
			get {
				string prop = (string) nsoftware.core.j2cs.ipw61s.c(this.obj.f0()); /* String */
				//error handling completed by code gen
				return prop;
			}
			set {
				try {
					this.obj.a8((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch (nsoftware.core.ipw61bn ex) {
					throw new BribeNexRssException(ex);
				}
			}
		}

		/// <summary>
		/// Passes a raw configuration string to the engine and returns its reply; engine errors
		/// come back as BribeNexRssException.
		/// </summary>
		public string Config(string configurationString) {
			try {
				return (string) nsoftware.core.j2cs.ipw61s.c(obj.bt((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(configurationString)));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}
		
		/// <summary>
		/// Converts title, description and link in that order and hands all three to the engine in
		/// a single call.
		/// </summary>
		public void AddItem(string title, string description, string link) {
			try {
				obj.jp((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(title), (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(description), (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(link));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// Converts the prefix and namespace URI and passes them together in one engine call.
		/// </summary>
		public void AddNamespace(string prefix, string namespaceURI) {
			try {
				obj.hp((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(prefix), (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(namespaceURI));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// GetFeed and GetURL both take a URL but go to different engine calls, s and ac, so
		/// swapping one for the other changes behaviour.
		/// </summary>
		public void GetFeed(string URL) {
			try {
				obj.s((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(URL));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// Name-based property access; the name must be one the engine recognises, or it throws,
		/// which is rethrown as BribeNexRssException.
		/// </summary>
		public string GetProperty(string propertyName) {
			try {
				return (string) nsoftware.core.j2cs.ipw61s.c(obj.ak((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(propertyName)));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// Separate from GetFeed; same conversion and error wrapping, different engine entry point.
		/// </summary>
		public void GetURL(string URL) {
			try {
				obj.ac((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(URL));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// Sends the URL to a third engine call, distinct from both GetFeed and GetURL, with the
		/// same wrapping.
		/// </summary>
		public void Put(string URL) {
			try {
				obj.ae((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(URL));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// The file name is passed through as text; resolving and opening the file is left to the
		/// engine.
		/// </summary>
		public void ReadFile(string fileName) {
			try {
				obj.y((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(fileName));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// Takes no arguments. Like every method here, it converts only ipw61bn, so exceptions of
		/// other types pass through unchanged.
		/// </summary>
		public void Reset() {
			try {
				obj.ew();
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// Counterpart of GetProperty: both the name and the value travel as strings, whatever the
		/// type of the named setting.
		/// </summary>
		public void SetProperty(string propertyName, string propertyValue) {
			try {
				obj.ho((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(propertyName), (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(propertyValue));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// Mirror of ReadFile; the name is converted and handed over, and any engine error becomes
		/// BribeNexRssException.
		/// </summary>
		public void WriteFile(string filename) {
			try {
				obj.ao((nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(filename));
			}
			catch (nsoftware.core.ipw61bn ex) {
				throw new BribeNexRssException(ex);
			}
		}

		/// <summary>
		/// Static, so one lock object is shared by every Rss instance in the application domain.
		/// </summary>
		private static readonly object licenseManagerLock = new object();

		#region Indexers.

		/// <summary>
		/// All indexer classes follow one pattern: they keep the shared engine and map an int index
		/// to paired engine get and set calls. Indexes are not checked here; an out-of-range index
		/// is left to the engine and reaches the caller as BribeNexRssException.
		/// </summary>
		public class ItemAuthorIndexer
					{
			private nsoftware.core.ipw61em obj;
			/// <summary>
			/// Takes object and casts it, so passing anything other than the engine type fails with
			/// InvalidCastException at construction rather than on first use.
			/// </summary>
			internal ItemAuthorIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			/// <summary>
			/// Reads go through c1 and writes through ih, each called with the caller's index
			/// unchanged.
			/// </summary>
			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.c1(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ih(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item categories: reads through c0 and writes through h8 on the shared engine.
		/// </summary>
		public class ItemCategoryIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemCategoryIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.c0(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.h8(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item category domains: reads through c7 and writes through ig.
		/// </summary>
		public class ItemCategoryDomainIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemCategoryDomainIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.c7(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ig(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item comments: reads through dd and writes through ic.
		/// </summary>
		public class ItemCommentsIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemCommentsIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.dd(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ic(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item descriptions: reads through c3 and writes through ib.
		/// </summary>
		public class ItemDescriptionIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemDescriptionIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.c3(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ib(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item guids: reads through c4 and writes through id.
		/// </summary>
		public class ItemGuidIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemGuidIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.c4(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.id(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item links: reads through c6 and writes through ik.
		/// </summary>
		public class ItemLinkIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemLinkIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.c6(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ik(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item publication dates as plain strings: reads through da and writes through ia.
		/// </summary>
		public class ItemPubDateIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemPubDateIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.da(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ia(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item sources: reads through cw and writes through ie.
		/// </summary>
		public class ItemSourceIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemSourceIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.cw(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ie(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		public class ItemSourceURLIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemSourceURLIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.cy(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						// The @ prefix makes if usable as a method name, since if is a C# keyword.
						obj.@if(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds item titles: reads through dc and writes through ij.
		/// </summary>
		public class ItemTitleIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal ItemTitleIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.dc(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ij(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds namespace prefixes: reads through cz and writes through h9. NamespaceCount is a
		/// separate value and is not consulted here.
		/// </summary>
		public class NamespacePrefixesIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal NamespacePrefixesIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.cz(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.h9(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		/// <summary>
		/// Binds namespace URIs: reads through cx and writes through ii, positioned by the same
		/// kind of int index as NamespacePrefixes.
		/// </summary>
		public class NamespacesIndexer
					{
			private nsoftware.core.ipw61em obj;
			internal NamespacesIndexer(object obj) {
				this.obj = (nsoftware.core.ipw61em)obj;
			}

			public string this[
					int index] {
				get {
					try { 
						string val = (string) nsoftware.core.j2cs.ipw61s.c(obj.cx(index)); /* String */
						return val;
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
				set {
					try {
						obj.ii(index, (nsoftware.core.j2cs.ipw61s) nsoftware.core.j2cs.ipw61s.e(value));
					}
					catch (nsoftware.core.ipw61bn ex) {
						throw new BribeNexRssException(ex);
					}
				}
			}
		}

		#endregion Indexers.

		/// <summary>
		/// In every event, sender is the Rss that raised it, because each callback passes this as
		/// the first argument.
		/// </summary>
		public delegate void OnConnectedHandler(object sender, RssConnectedEventArgs e);
		public delegate void OnConnectionStatusHandler(object sender, RssConnectionStatusEventArgs e);
		public delegate void OnDisconnectedHandler(object sender, RssDisconnectedEventArgs e);
		public delegate void OnEndTransferHandler(object sender, RssEndTransferEventArgs e);
		public delegate void OnErrorHandler(object sender, RssErrorEventArgs e);
		public delegate void OnHeaderHandler(object sender, RssHeaderEventArgs e);
		/// <summary>
		/// The only handler type whose args carry a value back to the engine, via the accept slot
		/// copied out after the handler returns.
		/// </summary>
		public delegate void OnRedirectHandler(object sender, RssRedirectEventArgs e);
		public delegate void OnSetCookieHandler(object sender, RssSetCookieEventArgs e);
		public delegate void OnStartTransferHandler(object sender, RssStartTransferEventArgs e);
		public delegate void OnStatusHandler(object sender, RssStatusEventArgs e);
		/// <summary>
		/// Handlers receive the engine's own byte array through the args, not a copy.
		/// </summary>
		public delegate void OnTransferHandler(object sender, RssTransferEventArgs e);
	}
}

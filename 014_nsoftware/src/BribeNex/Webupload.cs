using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
	/// <summary>Uploads files and form parameters.</summary>
	/// <remarks>
	/// The Webupload component is used to upload files, form parameters, and cookies.  Upon completion of the upload, the response will be collected and made available in an event.
	/// 
	/// You will need to install the .NET Compact Framework version 2.0 or later on your mobile device to use this component.
	/// </remarks>
	public class Webupload : Component, ipw61dx {

		#region Host Helpers

		/// <summary>
		/// Always returns null, so GetHttpContext is always null as well.
		/// </summary>
		private static object GetHttpContextBase() {
			object returnValue = null;
			return returnValue;
		}

		/// <summary>
		/// Any exception from the base call is turned into null, so callers never see an exception
		/// here.
		/// </summary>
		private static object GetHttpContext() {
			try {
				return GetHttpContextBase();
			} catch {
				return null;
			}
		}

		/// <summary>
		/// Always returns false, so FromLocalHost is always false.
		/// </summary>
		private static bool FromLocalHostBase() {
			bool returnValue = false;
			return returnValue;
		}

		/// <summary>
		/// Any exception is mapped to false, the same value as the normal result.
		/// </summary>
		private static bool FromLocalHost() {
			bool returnValue;
			try {
				returnValue = FromLocalHostBase();
			} catch {
				returnValue = false;
			}
			return returnValue;
		}

		#endregion // Host Helpers

		#region Constructors 

		/// <summary>
		/// The four constructors all route into the two-argument one; a null container or init
		/// string is the default.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
		public Webupload() : this(null, null) {
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
		public Webupload(IContainer container) : this(container, null) {
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
		public Webupload(String initstr) : this(null, initstr) {
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
		public Webupload(System.ComponentModel.IContainer container, String initstr) {
			if (container != null) container.Add(this);
			// Kept as a separate copy so the license check below sees the caller's string even if
			// the setup block fails.
			string controlKey = initstr;
			// All indexers share the single engine object created here, so they must be built
			// after it and read and write its arrays directly.
			try {
				obj = new ipw61b8(this, this);
				CookieName = new CookieNameIndexer(obj);
				CookieValue = new CookieValueIndexer(obj);
				FileNames = new FileNamesIndexer(obj);
				FileVarNames = new FileVarNamesIndexer(obj);
				FormVarNames = new FormVarNamesIndexer(obj);
				FormVarValues = new FormVarValuesIndexer(obj);

				// initialize properties to default values
				obj.set_Accept(ipw61s.e(""));
				obj.set_AuthScheme((int) 0);
				obj.set_FileCount((int) 0);
				obj.set_FirewallHost(ipw61s.e(""));
				obj.set_FirewallPassword(ipw61s.e(""));
				obj.set_FirewallPort((int) 0);
				obj.set_FirewallType((int) 0);
				obj.set_FirewallUser(ipw61s.e(""));
				obj.set_FollowRedirects((int) 0);
				obj.set_Password(ipw61s.e(""));
				obj.set_ProxyPassword(ipw61s.e(""));
				obj.set_ProxyPort((int) 80);
				obj.set_ProxyServer(ipw61s.e(""));
				obj.set_ProxyUser(ipw61s.e(""));
				obj.set_Timeout((int) 60);
				obj.set_URL(ipw61s.e(""));
				obj.set_User(ipw61s.e(""));
			} catch (ipw61bn) {
			}

			// A null key is passed on as an empty string, so validateLicense never receives null.
			if(controlKey != null) {
				// Runs after the try block, so it is reached even when engine setup threw.
				BribeNexUtils.validateLicense(51, typeof(Webupload), controlKey);
			} else {
				BribeNexUtils.validateLicense(51, typeof(Webupload), "");
			}
		}

		#endregion // Constructors

		#region IDispose

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
		private void MyDispose() {
            obj.Dispose();
		}

		/// <summary>
		/// The try/finally makes base.Dispose run even when disposing the engine throws; the engine
		/// is disposed whether or not disposing is true.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {
				MyDispose();
			} finally {
				base.Dispose(disposing);
			}
		}

		#endregion  // IDispose

		#region Properties

		/// <summary>Information about the product's version.</summary>
		public string About {
			// Always returns an empty string; the setter ignores what it is given.
			get {
				string returnValue = "";
				return returnValue;
			}

			set {
			}
		}

		#endregion // Properties

		#region Methods 

		/// <summary>Returns the value of the given configuration setting.</summary>
		/// <remarks>
		/// This method is used to query configuration settings for the current implementation of the class.
		/// </remarks>
		/// <param name="configurationString">The configuration to retrieve information about. </param>
		/// <returns>The setting requested by <i>configurationString</i> parameter. </returns>
		public string Config(String configurationString) {
			try {
				return ipw61s.c(obj.config(ipw61s.e(configurationString)));
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method Config

		/// <summary>Registers a cookie name and value pair.</summary>
		/// <remarks>
		/// The value of <i>cookieName</i> is the name of the cookie that will be registered. <i>cookieValue</i> is the value of the cookie.
		/// 
		/// The cookie name and values passed with this method are sent automatically in all subsequent HTTP requests.
		/// </remarks>
		/// <param name="cookieName">The name of the cookie to register. </param>
		/// <param name="cookieValue">The value of the cookie. </param>
		public void AddCookie(string cookieName, string cookieValue) {
			try {
				obj.addCookie(ipw61s.e(cookieName), ipw61s.e(cookieValue));
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method AddCookie

		/// <summary>Adds a new file to be submitted.</summary>
		/// <remarks>
		/// This method adds a file to be submitted on the next call to <strong>Upload</strong>.  <i>fileVar</i> is the name associated with this file and must be understood by the server that is receiving the file, similarly to the NAME attribute of the FILE element in an HTML form.  <i>fileName</i> specifies the name of the file that is to be uploaded.  This method can be called multiple times to add any number of files to be submitted on the next call to <strong>Upload</strong>.
		/// </remarks>
		/// <param name="fileVar">The form variable name of the file to be uploaded. </param>
		/// <param name="fileName">The name of the file to be uploaded. </param>
		public void AddFileVar(String fileVar, String fileName) {
			try {
				obj.addFileVar(ipw61s.e(fileVar), ipw61s.e(fileName));
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method AddFileVar

		/// <summary>Adds a new form variable to be submitted.</summary>
		/// <remarks>
		/// This method adds a form-variable to be submitted, i.e. one with type="text".  <i>varName</i> is the name of the form variable.  <i>varValue</i> is the value that is to be submitted.
		/// 
		/// This method can be called multiple times to add any number of variables to be submitted on the next call to <strong>Upload</strong>.
		/// </remarks>
		/// <param name="varName">The name of the form variable. </param>
		/// <param name="varValue">The value to be submitted with this form variable. </param>
		public void AddFormVar(String varName, String varValue) {
			try {
				obj.addFormVar(ipw61s.e(varName), ipw61s.e(varValue));
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method AddFormVar

		/// <summary>Processes events from the internal message queue.</summary>
		/// <remarks>
		/// <strong>DoEvents</strong> allows other events to be processed from the internal message queue.  It is very useful for making method calls appear synchronous.
		/// </remarks>
		public void DoEvents() {
			try {
				obj.doEvents();
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method DoEvents

		/// <summary>Interrupts the current action.</summary>
		/// <remarks>
		/// Calling <strong>Interrupt</strong> will cause an in-process upload action to fail.
		/// </remarks>
		public void Interrupt() {
			try {
				obj.interrupt();
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method Interrupt

		/// <summary>Resets the Webupload object.</summary>
		public void Reset() {
			try {
				obj.reset();
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method Reset

		/// <summary>Upload files to a server.</summary>
		/// <remarks>
		/// This method will upload to the current URL. This method will submit files and data to the remote HTTP server using the POST method.
		/// 
		/// The data that is uploaded consists of any files and form variables that have been passed with the methods <strong>AddFileVar</strong> and <strong>AddFormVar</strong>.
		/// </remarks>
		public void Upload() {
			try {
				obj.upload();
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method Upload

		/// <summary>Upload files to the specified URL.</summary>
		/// <remarks>
		/// This method will upload to the given URL. <i>URL</i> is of the form:
		/// 
		/// HTTP[S]://host[:port]/[resource].
		/// </remarks>
		/// <param name="URL">The URL to upload to. </param>
		public void UploadTo(String URL) {
			try {
				obj.upload(ipw61s.e(URL));
			} catch (ipw61bn ex) {
				throw new BribeNexWebuploadException(ex);
			}
		} // method UploadTo

		#endregion  // Methods

		#region Events

		/// <summary>Fired immediately after the target server acknowledges a connection request.</summary>
		/// <remarks>
		/// This event is fired right after the target server has accepted a connection request from the Webupload.  This is the time that communication between client and server is possible.
		/// </remarks>
		public event OnConnectedHandler OnConnected;
		public delegate void OnConnectedHandler(object sender, WebuploadConnectedEventArgs e);

		/// <summary>Shows the progress of the connection.</summary>
		/// <remarks>
		/// This event is fired to indicate changes in connection state.
		/// </remarks>
		public event OnConnectionStatusHandler OnConnectionStatus;
		public delegate void OnConnectionStatusHandler(object sender, WebuploadConnectionStatusEventArgs e);

		/// <summary>Fired when a connection is closed.</summary>
		/// <remarks>
		/// This event is fired when a connection has closed, either normally or due to an error.  In the event of an abnormal disconnect, StatusCode will contain a positive error code, otherwise this parameter will be 0.
		/// </remarks>
		public event OnDisconnectedHandler OnDisconnected;
		public delegate void OnDisconnectedHandler(object sender, WebuploadDisconnectedEventArgs e);

		/// <summary>Fired when a document finishes transferring from the server.</summary>
		/// <remarks>
		/// This event is fired when a document has finished transferring.
		/// </remarks>
		public event OnEndTransferHandler OnEndTransfer;
		public delegate void OnEndTransferHandler(object sender, WebuploadEndTransferEventArgs e);

		/// <summary>Information about errors during data delivery.</summary>
		/// <remarks>
		/// The component fires the error event when it encounters an error while sending a document.
		/// </remarks>
		public event OnErrorHandler OnError;
		public delegate void OnErrorHandler(object sender, WebuploadErrorEventArgs e);

		/// <summary>Fired every time a header line comes in.</summary>
		/// <remarks>
		/// This event is fired to return the HTTP headers received by the Webupload component.
		/// 
		/// The Field and Value parameters contain the header field and value being transmitted.
		/// </remarks>
		public event OnHeaderHandler OnHeader;
		public delegate void OnHeaderHandler(object sender, WebuploadHeaderEventArgs e);

		/// <summary>Fired when the server tries to redirect the Webupload.</summary>
		/// <remarks>
		/// The Webupload receives this event some time after successfully connecting to the given host and when attempting to process a redirection from the host (i.e. status code is 301 or 302).
		/// 
		/// The redirection must be accepted in order to continue.
		/// </remarks>
		public event OnRedirectHandler OnRedirect;
		public delegate void OnRedirectHandler(object sender, WebuploadRedirectEventArgs e);

		/// <summary>Fired when a cookie is received from the server.</summary>
		/// <remarks>
		/// If the server returns a cookie to the Webupload component this event will be fired.  The Name, Value, Expires, Domain, Path and Secure parameters describe the cookie.
		/// </remarks>
		public event OnSetCookieHandler OnSetCookie;
		public delegate void OnSetCookieHandler(object sender, WebuploadSetCookieEventArgs e);

		/// <summary>Fired when a document starts transferring from the server.</summary>
		/// <remarks>
		/// This event is fired when the document is about to start transferring.
		/// </remarks>
		public event OnStartTransferHandler OnStartTransfer;
		public delegate void OnStartTransferHandler(object sender, WebuploadStartTransferEventArgs e);

		/// <summary>Fired when a status line is received from the server.</summary>
		/// <remarks>
		/// StatusCode and Description contain the status code and description being transmitted by the server.
		/// 
		/// HTTPVersion contains the version of the HTTP protocol that the server claims to support.
		/// </remarks>
		public event OnStatusHandler OnStatus;
		public delegate void OnStatusHandler(object sender, WebuploadStatusEventArgs e);

		/// <summary>Fired while a document transfers from the server.</summary>
		/// <remarks>
		/// The Text parameter contains a chunk of the document being received.
		/// </remarks>
		public event OnTransferHandler OnTransfer;
		public delegate void OnTransferHandler(object sender, WebuploadTransferEventArgs e);

		/// <summary>Fired while a document is uploading.</summary>
		/// <remarks>
		/// The PercentDone parameter reports how much of the upload has been sent.
		/// </remarks>
		public event OnUploadProgressHandler OnUploadProgress;
		public delegate void OnUploadProgressHandler(object sender, WebuploadUploadProgressEventArgs e);

		#endregion // Events

		#region Event Dispatchers

		/// <summary>
		/// The engine calls back through overloads of ipw61dx.b5, b6 and b7 that differ only by
		/// parameter list, so the parameter types are what tie each callback to its event; changing
		/// a signature rebinds it to a different event.
		/// </summary>
		void ipw61dx.b5(int statusCode, ipw61s description) {
			if(OnConnected != null) {
				WebuploadConnectedEventArgs e = new WebuploadConnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					OnConnected(this, e);
				} catch (Exception ex) {
					// An exception from any event handler is wrapped in the engine's exception
					// type; it is rethrown only when obj.isjava() is false, otherwise it is
					// dropped and the engine carries on.
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		/// <summary>
		/// Same name as the connected callback; only the extra leading string parameter separates
		/// connection status from connected.
		/// </summary>
		void ipw61dx.b5(ipw61s connectionEvent, int statusCode, ipw61s description) {
			if(OnConnectionStatus != null) {
				WebuploadConnectionStatusEventArgs e = new WebuploadConnectionStatusEventArgs();
				e._ConnectionEvent = ipw61s.c(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					OnConnectionStatus(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		/// <summary>
		/// b6 with a status code and description raises OnDisconnected, unlike b5 with the same
		/// arguments, which raises OnConnected.
		/// </summary>
		void ipw61dx.b6(int statusCode, ipw61s description) {
			if(OnDisconnected != null) {
				WebuploadDisconnectedEventArgs e = new WebuploadDisconnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					OnDisconnected(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		/// <summary>
		/// The parameterless b5 raises OnEndTransfer, while the parameterless b6 raises
		/// OnStartTransfer.
		/// </summary>
		void ipw61dx.b5() {
			if(OnEndTransfer != null) {
				WebuploadEndTransferEventArgs e = new WebuploadEndTransferEventArgs();
				try {
					OnEndTransfer(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		void ipw61dx.b7(int errorCode, ipw61s description) {
			if(OnError != null) {
				WebuploadErrorEventArgs e = new WebuploadErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);
				try {
					OnError(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		void ipw61dx.b5(ipw61s field, ipw61s value) {
			if(OnHeader != null) {
				WebuploadHeaderEventArgs e = new WebuploadHeaderEventArgs();
				e._Field = ipw61s.c(field);
				e._Value = ipw61s.c(value);
				try {
					OnHeader(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		void ipw61dx.b5(ipw61s location, bool[] accept) {
			if(OnRedirect != null) {
				WebuploadRedirectEventArgs e = new WebuploadRedirectEventArgs();
				e._Location = ipw61s.c(location);
				// The handler sees the engine's current accept flag as the starting value;
				// whatever it leaves in Accept is copied back into accept[0] on line 472, so the
				// engine reads the handler's decision through the shared one-element array.
				e._Accept = accept[0];
				try {
					OnRedirect(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
				// This write-back runs after the handler and also after a swallowed handler
				// exception, so a handler that set Accept before throwing still has its choice
				// honoured when the engine runs in its java mode.
				accept[0] = e._Accept;
			}
		}

		void ipw61dx.b5(ipw61s name, ipw61s value, ipw61s expires, ipw61s domain, ipw61s path, bool secure) {
			if(OnSetCookie != null) {
				WebuploadSetCookieEventArgs e = new WebuploadSetCookieEventArgs();
				e._Name = ipw61s.c(name);
				e._Value = ipw61s.c(value);
				e._Expires = ipw61s.c(expires);
				e._Domain = ipw61s.c(domain);
				e._Path = ipw61s.c(path);
				e._Secure = secure;
				try {
					OnSetCookie(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		void ipw61dx.b6() {
			if(OnStartTransfer != null) {
				WebuploadStartTransferEventArgs e = new WebuploadStartTransferEventArgs();
				try {
					OnStartTransfer(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		/// <summary>
		/// Unlike the other dispatchers this one is private and not an ipw61dx member, so OnStatus
		/// is raised only where this class calls FireStatus.
		/// </summary>
		private void FireStatus(ipw61s HTTPVersion, int statusCode, ipw61s description) { 
			if(OnStatus != null) {
				WebuploadStatusEventArgs e = new WebuploadStatusEventArgs();
				e._HTTPVersion = ipw61s.c(HTTPVersion);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
				try {
					OnStatus(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		/// <summary>
		/// The byte array is handed to the handler as is, with no copy made here.
		/// </summary>
		void ipw61dx.b5(long bytesTransferred, byte[] text) {
			if(OnTransfer != null) {
				WebuploadTransferEventArgs e = new WebuploadTransferEventArgs();
				e._BytesTransferred = bytesTransferred;
				e._TextB = text;
				try {
					OnTransfer(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		/// <summary>
		/// Each dispatcher builds event arguments only when a handler is attached, so with no
		/// subscriber the callback does nothing.
		/// </summary>
		void ipw61dx.b5(int percentDone) {
			if(OnUploadProgress != null) {
				WebuploadUploadProgressEventArgs e = new WebuploadUploadProgressEventArgs();
				e._PercentDone = percentDone;
				try {
					OnUploadProgress(this, e);
				} catch (Exception ex) {
					ipw61bn _ex = new ipw61bn(ex);
					if(!obj.isjava()) {
						throw _ex;
					}
				}
			}
		}

		#endregion // Event Dispatchers

		#region Indexers
		/// <summary>
		/// Each indexer keeps its own reference to the engine and reads or writes element index
		/// directly; index range is checked only by the engine, whose errors are rethrown as
		/// BribeNexWebuploadException.
		/// </summary>
		public class CookieNameIndexer {
			private ipw61b8 obj;

			/// <summary>
			/// The argument is cast to ipw61b8, so passing any other type throws
			/// InvalidCastException here.
			/// </summary>
			internal CookieNameIndexer(Object obj) {
				this.obj = (ipw61b8)obj;
			}

			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.get_CookieName(index));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
				set {
					try {
						obj.set_CookieName(index, ipw61s.e(value));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
			}
		} // CookieName

		public class CookieValueIndexer {
			private ipw61b8 obj;

			internal CookieValueIndexer(Object obj) {
				this.obj = (ipw61b8)obj;
			}

			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.get_CookieValue(index));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
				set {
					try {
						obj.set_CookieValue(index, ipw61s.e(value));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
			}
		} // CookieValue

		public class FileNamesIndexer {
			private ipw61b8 obj;

			internal FileNamesIndexer(Object obj) {
				this.obj = (ipw61b8)obj;
			}

			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.get_FileNames(index));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
				set {
					try {
						obj.set_FileNames(index, ipw61s.e(value));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
			}
		} // FileNames

		public class FileVarNamesIndexer {
			private ipw61b8 obj;

			internal FileVarNamesIndexer(Object obj) {
				this.obj = (ipw61b8)obj;
			}

			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.get_FileVarNames(index));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
				set {
					try {
						obj.set_FileVarNames(index, ipw61s.e(value));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
			}
		} // FileVarNames

		public class FormVarNamesIndexer {
			private ipw61b8 obj;

			internal FormVarNamesIndexer(Object obj) {
				this.obj = (ipw61b8)obj;
			}

			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.get_FormVarNames(index));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
				set {
					try {
						obj.set_FormVarNames(index, ipw61s.e(value));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
			}
		} // FormVarNames

		public class FormVarValuesIndexer {
			private ipw61b8 obj;

			internal FormVarValuesIndexer(Object obj) {
				this.obj = (ipw61b8)obj;
			}

			public string this[int index] {
				get {
					try {
						return ipw61s.c(obj.get_FormVarValues(index));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
				set {
					try {
						obj.set_FormVarValues(index, ipw61s.e(value));
					} catch (ipw61bn ex) {
						throw new BribeNexWebuploadException(ex);
					}
				}
			}
		} // FormVarValues

		#endregion // Indexers

		#region Properties

		/// <summary>The value for the Accept header field.</summary>
		/// <remarks>
		/// This property specifies the value to be sent in the Accept header field.
		/// </remarks>
		[DefaultValue("")]
		public string Accept {
			// Getters here do not wrap engine errors, so an ipw61bn thrown by the engine reaches
			// the caller unconverted, unlike the setters.
			get {
				string value = ipw61s.c(obj.get_Accept());
				return value;
			}
			set {
				try {
					obj.set_Accept(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Sets the Authorization header field.</summary>
		/// <remarks>
		/// If this property is set, the Authorization header field will be set to the value of this property.
		/// </remarks>
		[DefaultValue("")]
		public string Authorization {
			get {
				string value = ipw61s.c(obj.get_Authorization());
				return value;
			}
			set {
				try {
					obj.set_Authorization(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The authorization scheme to be used for the connection.</summary>
		/// <remarks>
		/// This property specifies the authorization scheme to be used when authorizing with the remote HTTP server.
		/// </remarks>
		[DefaultValue(0)]
		public WebuploadAuthSchemes AuthScheme {
			get {
				// The engine's int is cast straight to the enum, so a value with no named member
				// comes back as an unnamed enum value rather than an error.
				WebuploadAuthSchemes value = (WebuploadAuthSchemes) obj.get_AuthScheme();
				return value;
			}
			set {
				try {
					obj.set_AuthScheme((int)value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Whether the upload is connected.</summary>
		/// <remarks>
		/// This property reflects the current connection state of Webupload.  When this value is false, a connection has not been established.
		/// </remarks>
		[DefaultValue(false)]
		public bool Connected {
			get {
				bool value = obj.get_Connected();
				return value;
			}
			set {
				try {
					obj.set_Connected(value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The number of records in the Cookie arrays.</summary>
		/// <remarks>
		/// This property controls the size of the CookieName and CookieValue arrays.  Setting this property to a lesser value truncates the array.  Setting this to a greater value pads the arrays with empty strings.
		/// </remarks>
		[DefaultValue(0)]
		public int CookieCount {
			// The count is forwarded to the engine; per the remarks, lowering it truncates the
			// arrays and raising it pads them with empty strings.
			get {
				int value = obj.get_CookieCount();
				return value;
			}
			set {
				try {
					obj.set_CookieCount(value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>
		/// Filled by the constructor; the public setter can replace it, including with null.
		/// </summary>
		private CookieNameIndexer _CookieName;

		/// <summary>The cookie's name.</summary>
		/// <remarks>
		/// This property contains the cookie's name.
		/// </remarks>
		public CookieNameIndexer CookieName {
			get {
				CookieNameIndexer value = _CookieName;
				return value;
			}
			set {
				_CookieName = value;
			}
		}

		private CookieValueIndexer _CookieValue;

		/// <summary>The cookie's value.</summary>
		/// <remarks>
		/// This property contains the cookie's value.
		/// </remarks>
		public CookieValueIndexer CookieValue {
			get {
				CookieValueIndexer value = _CookieValue;
				return value;
			}
			set {
				_CookieValue = value;
			}
		}

		/// <summary>The number of records in the File arrays.</summary>
		/// <remarks>
		/// This property controls the size of the FileNames and FileVarNames arrays.  Setting this property to a lesser value truncates the array.  Setting this to a greater value pads the arrays with empty strings.
		/// 
		/// When the Uploader's <strong>Upload</strong> method is called, the form variable <i>FileVarNames[i]</i> will be submitted with the value of the file specified in <i>FileNames[i]</i>.  If <i>FileCount</i> is 1, then one file will be uploaded in the next POST.  Likewise, if <i>FileCount</i> is 2, then two files will be uploaded.  Assume:  "uploadFile1.txt" containing "abcdefg", and "uploadFile2.txt" containing "1234567".
		/// 
		/// For example:
		/// FileVarNames[0] = "uploadFile1";
		/// FileNames[0] = "uploadFile1.txt";
		/// FileVarNames[1] = "uploadFile2";
		/// FileNames[1] = "uploadFile2.txt";
		/// FileCount = 2;
		/// Upload();
		/// 
		/// The server will receive two form variables <i>uploadFile1</i> = "abcdefg" and <i>uploadFile2</i> = "1234567".
		/// </remarks>
		[DefaultValue(0)]
		public int FileCount {
			get {
				int value = obj.get_FileCount();
				return value;
			}
			set {
				try {
					obj.set_FileCount(value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		private FileNamesIndexer _FileNames;

		/// <summary>Specifies the filename of each file to be uploaded.</summary>
		/// <remarks>
		/// This property contains the files names to be uploaded.  When an upload is submitted, the files specified by this array will be uploaded.
		/// </remarks>
		public FileNamesIndexer FileNames {
			get {
				FileNamesIndexer value = _FileNames;
				return value;
			}
			set {
				_FileNames = value;
			}
		}

		private FileVarNamesIndexer _FileVarNames;

		/// <summary>Specifies the <i>name</i> for each file to be uploaded.</summary>
		/// <remarks>
		/// This property specifies the name for each file to be uploaded.  It is vitally important that the upload form, the one that the server posts to, have as many name attributes as there are names.  Otherwise the post cannot be properly processed by the server.  For example, if the following were the name attribute of the form's single file tag we would need to set the <strong>FileCount</strong> property to 1, the FileVarNames(0) = "File1", and the FileNames(0) would be the file to post.
		/// 
		/// For more on file tags see RFC1867 online at <a href="http://www.w3.org/Protocols/rfc1867.txt">http://www.w3.org/Protocols/rfc1867.txt</a>.
		/// </remarks>
		public FileVarNamesIndexer FileVarNames {
			get {
				FileVarNamesIndexer value = _FileVarNames;
				return value;
			}
			set {
				_FileVarNames = value;
			}
		}

		/// <summary>Contains the host name of the firewall.</summary>
		/// <remarks>
		/// This property should be set to the Internet host name of the firewall machine when accessing the Internet is done through a firewall.
		/// 
		/// Usually, the address of a firewall machine is given in dot notation (e.g. 203.0.113.5).
		/// </remarks>
		[DefaultValue("")]
		public string FirewallHost {
			get {
				string value = ipw61s.c(obj.get_FirewallHost());
				return value;
			}
			set {
				try {
					obj.set_FirewallHost(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Sets the password credential for accessing the Internet via the firewall.</summary>
		/// <remarks>
		/// This property should be set to the Internet password to use when accessing the Internet is done through a firewall.
		/// </remarks>
		[DefaultValue("")]
		public string FirewallPassword {
			get {
				string value = ipw61s.c(obj.get_FirewallPassword());
				return value;
			}
			set {
				try {
					obj.set_FirewallPassword(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Contains the port of the firewall.</summary>
		/// <remarks>
		/// This property should be set to the internet port on the firewall machine when accessing the Internet is done through a firewall.
		/// </remarks>
		[DefaultValue(0)]
		public int FirewallPort {
			get {
				int value = obj.get_FirewallPort();
				return value;
			}
			set {
				try {
					obj.set_FirewallPort(value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Sets the firewall type to be used for the connection.</summary>
		/// <remarks>
		/// This property specifies the type of firewall being used.
		/// </remarks>
		[DefaultValue(0)]
		public WebuploadFirewallTypes FirewallType {
			get {
				WebuploadFirewallTypes value = (WebuploadFirewallTypes) obj.get_FirewallType();
				return value;
			}
			set {
				try {
					obj.set_FirewallType((int)value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>A user name sent to the firewall host.</summary>
		/// <remarks>
		/// This property is used to authenticate the component when accessing the firewall host (similar to the User property).
		/// </remarks>
		[DefaultValue("")]
		public string FirewallUser {
			get {
				string value = ipw61s.c(obj.get_FirewallUser());
				return value;
			}
			set {
				try {
					obj.set_FirewallUser(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Sets whether the component should follow the redirection.</summary>
		/// <remarks>
		/// This property specifies whether the component should follow the redirection.
		/// </remarks>
		[DefaultValue(0)]
		public WebuploadFollowRedirects FollowRedirects {
			get {
				WebuploadFollowRedirects value = (WebuploadFollowRedirects) obj.get_FollowRedirects();
				return value;
			}
			set {
				try {
					obj.set_FollowRedirects((int)value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The number of records in the FormVar arrays.</summary>
		/// <remarks>
		/// Similar to the FileCount property, this property controls the size of the FormVarNames and FormVarValues properties.
		/// 
		/// When the Uploader's <strong>Upload</strong> method is called, these variables are submitted just like regular form fields (i.e. &lt;INPUT TYPE="TEXT"&gt;).
		/// </remarks>
		[DefaultValue(0)]
		public int FormVarCount {
			get {
				int value = obj.get_FormVarCount();
				return value;
			}
			set {
				try {
					obj.set_FormVarCount(value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		private FormVarNamesIndexer _FormVarNames;

		/// <summary>Contains the name of each form variable (non-file).</summary>
		/// <remarks>
		/// This property specifies the field-name to be used when uploading the corresponding form-variable in the FormVarValues property.  The element corresponding to one property should correspond to the element of the other.
		/// </remarks>
		public FormVarNamesIndexer FormVarNames {
			get {
				FormVarNamesIndexer value = _FormVarNames;
				return value;
			}
			set {
				_FormVarNames = value;
			}
		}

		private FormVarValuesIndexer _FormVarValues;

		/// <summary>Contains the value of each form variable.</summary>
		/// <remarks>
		/// This property specifies the field-value to be used when uploading the corresponding form-variable in the FormVarNames property.  The element corresponding to one property should correspond to the element of the other.
		/// </remarks>
		public FormVarValuesIndexer FormVarValues {
			get {
				FormVarValuesIndexer value = _FormVarValues;
				return value;
			}
			set {
				_FormVarValues = value;
			}
		}

		/// <summary>The e-mail address of the user running the Webupload application.</summary>
		/// <remarks>
		/// This property should be set to the e-mail (Internet mail) address of the user who is running the component.
		/// </remarks>
		[DefaultValue("")]
		public string From {
			get {
				string value = ipw61s.c(obj.get_From());
				return value;
			}
			set {
				try {
					obj.set_From(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Whether the upload is idle.</summary>
		/// <remarks>
		/// This property returns false when the Webupload is executing a method, and true otherwise.
		/// </remarks>
		[DefaultValue(true)]
		public bool Idle {
			// Read-only; there is no setter for Idle.
			get {
				bool value = obj.get_Idle();
				return value;
			}
		}

		/// <summary>The name of the local host or user-assigned IP interface through which connections are initiated or accepted.</summary>
		/// <remarks>
		/// This property includes the name of the local host or user-assigned IP interface through which a TCP connection is established.  Normally, this value is <i>""</i>, which lets the system assign the local host name automatically for the user.
		/// 
		/// The value of <strong>LocalHost</strong> can be either of the following:
		/// 
		/// <ul>
		/// <li>The name of the local host through which a TCP connection is made.  (The host name may not be an alias.)</li>
		/// <li>An empty string used to indicate that a default host name should be assumed.  The host system assigns the most appropriate local host name automatically.</li>
		/// </ul>
		/// </remarks>
		[DefaultValue("")]
		public string LocalHost {
			get {
				string value = ipw61s.c(obj.get_LocalHost());
				return value;
			}
			set {
				try {
					obj.set_LocalHost(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Additional HTTP headers.</summary>
		/// <remarks>
		/// When a request is made, this property may be populated with extra HTTP headers (in HTTPv1.1 notation) to send to the server.
		/// </remarks>
		[DefaultValue("")]
		public string OtherHeaders {
			get {
				string value = ipw61s.c(obj.get_OtherHeaders());
				return value;
			}
			set {
				try {
					obj.set_OtherHeaders(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Contains the password credential for accessing the url (see User).</summary>
		/// <remarks>
		/// This property should be set if a site requires authentication.
		/// </remarks>
		[DefaultValue("")]
		public string Password {
			get {
				string value = ipw61s.c(obj.get_Password());
				return value;
			}
			set {
				try {
					obj.set_Password(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The value for the Proxy-Authorization header field.</summary>
		/// <remarks>
		/// This property specifies the value to be sent in the Proxy-Authorization header field, if any.  The correct syntax varies with different HTTP servers.
		/// </remarks>
		[DefaultValue("")]
		public string ProxyAuthorization {
			get {
				string value = ipw61s.c(obj.get_ProxyAuthorization());
				return value;
			}
			set {
				try {
					obj.set_ProxyAuthorization(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The password credential for accessing the proxy server.</summary>
		/// <remarks>
		/// This property should be set if a proxy server requires authentication.
		/// </remarks>
		[DefaultValue("")]
		public string ProxyPassword {
			get {
				string value = ipw61s.c(obj.get_ProxyPassword());
				return value;
			}
			set {
				try {
					obj.set_ProxyPassword(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The port on which the proxy server listens.</summary>
		/// <remarks>
		/// This property specifies the port on which the proxy server is expecting connections.  Usually, port 80 is expected.
		/// </remarks>
		[DefaultValue(80)]
		public int ProxyPort {
			get {
				int value = obj.get_ProxyPort();
				return value;
			}
			set {
				try {
					obj.set_ProxyPort(value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The host name or IP address of the proxy server.</summary>
		/// <remarks>
		/// This property should be set to the host name or IP address of the proxy server used for Internet Access.  This property must be set before a connection is attempted.
		/// 
		/// Note: Usually, the address of a proxy server is given in dot notation (e.g. 203.0.113.5).
		/// </remarks>
		[DefaultValue("")]
		public string ProxyServer {
			get {
				string value = ipw61s.c(obj.get_ProxyServer());
				return value;
			}
			set {
				try {
					obj.set_ProxyServer(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The user credential for accessing the proxy server.</summary>
		/// <remarks>
		/// This property should be set if a proxy server requires authentication.
		/// </remarks>
		[DefaultValue("")]
		public string ProxyUser {
			get {
				string value = ipw61s.c(obj.get_ProxyUser());
				return value;
			}
			set {
				try {
					obj.set_ProxyUser(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>The URL of the referring document (can be blank).</summary>
		/// <remarks>
		/// This property may be set to the location of the referring document before posting a URL.
		/// </remarks>
		[DefaultValue("")]
		public string Referer {
			get {
				string value = ipw61s.c(obj.get_Referer());
				return value;
			}
			set {
				try {
					obj.set_Referer(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Contains the most recent status line sent by the HTTP server.</summary>
		/// <remarks>
		/// This property contains the most recent status line received from the HTTP server.
		/// </remarks>
		[DefaultValue("")]
		public string StatusLine {
			get {
				string value = ipw61s.c(obj.get_StatusLine());
				return value;
			}
		}

		/// <summary>A timeout, in seconds for the action.</summary>
		/// <remarks>
		/// This property will enable timeout functionality when set to a nonzero value.  When the Timeout value is exceeded without a response from the remote host, a timeout error will be returned.
		/// </remarks>
		[DefaultValue(60)]
		public int Timeout {
			get {
				int value = obj.get_Timeout();
				return value;
			}
			set {
				try {
					// Zero turns the timeout off, per the remarks; any nonzero value is a number
					// of seconds.
					obj.set_Timeout((int)value);
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>Contains the document received from the remote server.</summary>
		/// <remarks>
		/// This property contains the transferred data.
		/// </remarks>
		public byte[] TransferredDataB {
			get {
				// Same buffer as TransferredData, returned as bytes without conversion.
				byte[] value = obj.get_TransferredData();
				return value;
			}
		}

		/// <summary>Contains the document received from the remote server.</summary>
		/// <remarks>
		/// This property contains the transferred data.
		/// </remarks>
		public string TransferredData {
			get {
				// Converted through ipw61p.b rather than ipw61s.c as the other strings are.
				string value = ipw61p.b(obj.get_TransferredData());
				return value;
			}
		}
		/// <summary>Contains the raw headers received from the remote server.</summary>
		/// <remarks>
		/// This property contains the most recent raw headers received from the HTTP server.
		/// </remarks>
		[DefaultValue("")]
		public string TransferredHeaders {
			get {
				string value = ipw61s.c(obj.get_TransferredHeaders());
				return value;
			}
		}

		/// <summary>The Universal Resource Locator (URL) of the document posted to.</summary>
		/// <remarks>
		/// This property includes the URL for the document being posted.  The URL is composed of two parts: the server address and the document path.
		/// 
		/// The syntax for a URL is as follows:
		/// 
		/// HTTP[S]://Server[:Port]/[Resource]
		/// </remarks>
		[DefaultValue("")]
		public string URL {
			get {
				string value = ipw61s.c(obj.get_URL());
				return value;
			}
			set {
				try {
					obj.set_URL(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		/// <summary>A user credential for accessing the url (see Password).</summary>
		/// <remarks>
		/// This property should be set if a site requires authentication.
		/// </remarks>
		[DefaultValue("")]
		public string User {
			get {
				string value = ipw61s.c(obj.get_User());
				return value;
			}
			set {
				try {
					obj.set_User(ipw61s.e(value));
				} catch (ipw61bn ex) {
					throw new BribeNexWebuploadException(ex);
				}
			}
		}

		#endregion

		#region Fields

		/// <summary>
		/// Internal so that code in the same assembly can reach the engine directly.
		/// </summary>
		internal ipw61b8 obj;

		private static readonly Object licenseManagerLock = new Object();

		#endregion
	}
}

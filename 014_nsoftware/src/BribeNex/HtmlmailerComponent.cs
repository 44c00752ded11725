namespace nsoftware.BribeNex {
  using System;
  using System.ComponentModel;
  using System.Collections;
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using J2csString = nsoftware.core.j2cs.ipw61s;
  using CoreException = nsoftware.core.ipw61bn;

	#region Htmlmailer Class
  /// <summary>The Htmlmailer Component provides a quick way to send mail messages and HTML documents to mail servers via SMTP.</summary>
  public class Htmlmailer : System.ComponentModel.Component , IHtmlmailerEvents {
		internal HtmlmailerCore obj;
        private static readonly object licenseManagerLock = new object();

		#region Indexer

		#region AttachmentsIndexer
		/// <summary>
		/// Exposes the attachment list as an indexed property. Reads and writes go straight to the
		/// core object, so the valid index range follows AttachmentCount and is enforced by the
		/// core, which surfaces a violation as an BribeNexHtmlmailerException.
		/// </summary>
		public class AttachmentsIndexer {
			private HtmlmailerCore obj;

			internal AttachmentsIndexer(Object obj) {
				this.obj = (HtmlmailerCore) obj;
			}

			/// <summary>
			/// The index is passed through unchanged; the core owns the storage, so a value written
			/// here is what the next Send or Queue uses.
			/// </summary>
			public string this[int index] {
				get {
					try {
						return J2csString.getString(obj.GetAttachment(index));
					} catch(CoreException e) {
						throw new BribeNexHtmlmailerException(e);
					}
				}
				set {
					try {
						obj.SetAttachment(index, J2csString.make(value));
					} catch(CoreException e) {
						throw new BribeNexHtmlmailerException(e);
					}
				}
			}
		}
		#endregion

		#region ImageIdsIndexer
		/// <summary>
		/// Indexed view of the ids the HTML uses to refer to embedded images. The same index
		/// selects the matching entry in Images and ImageTypes, so all three should be kept aligned
		/// and bounded by ImageCount.
		/// </summary>
		public class ImageIdsIndexer {
			private HtmlmailerCore obj;

			internal ImageIdsIndexer(Object obj) {
				this.obj = (HtmlmailerCore) obj;
			}

			public string this[int index] {
				get {
					try {
						return J2csString.getString(obj.GetImageId(index));
					} catch(CoreException e) {
						throw new BribeNexHtmlmailerException(e);
					}
				}
				set {
					try {
						obj.SetImageId(index, J2csString.make(value));
					} catch(CoreException e) {
						throw new BribeNexHtmlmailerException(e);
					}
				}
			}
		}
		#endregion

		#region ImagesIndexer
		/// <summary>
		/// Indexed view of the image file entries; index i pairs with ImageIds[i] and
		/// ImageTypes[i].
		/// </summary>
		public class ImagesIndexer {
			private HtmlmailerCore obj;

			internal ImagesIndexer(Object obj) {
				this.obj = (HtmlmailerCore) obj;
			}

			public string this[int index] {
				get {
					try {
						return J2csString.getString(obj.GetImage(index));
					} catch(CoreException e) {
						throw new BribeNexHtmlmailerException(e);
					}
				}
				set {
					try {
						obj.SetImage(index, J2csString.make(value));
					} catch(CoreException e) {
						throw new BribeNexHtmlmailerException(e);
					}
				}
			}
		}
		#endregion

		#region ImageTypesIndexer
		/// <summary>
		/// Indexed view of the content types of the images; index i pairs with Images[i] and
		/// ImageIds[i].
		/// </summary>
		public class ImageTypesIndexer {
			private HtmlmailerCore obj;

			internal ImageTypesIndexer(Object obj) {
				this.obj = (HtmlmailerCore) obj;
			}

			public string this[int index] {
				get {
					try {
						return J2csString.getString(obj.GetImageType(index));
					} catch(CoreException e) {
						throw new BribeNexHtmlmailerException(e);
					}
				}
				set {
					try {
						obj.SetImageType(index, J2csString.make(value));
					} catch(CoreException e) {
						throw new BribeNexHtmlmailerException(e);
					}
				}
			}
		}
		#endregion

		#endregion Indexer

		#region Public Methods
		
		/// <summary>
		/// Passes a free-form configuration string to the core and returns its reply as text. Core
		/// failures are rethrown as BribeNexHtmlmailerException, like every other public member
		/// here.
		/// </summary>
		public string Config(string configurationString) {
			try {
				return J2csString.getString(obj.Config(J2csString.make(configurationString)));
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}
	
		/// <summary>Adds a file as an attachment to the message.</summary>
		public void AddAttachment(string fileName) {
			try {
				obj.AddAttachment(J2csString.make(fileName));
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}

		/// <summary>Connects to the mail server.</summary>
		public void Connect() {
			try {
				obj.Connect();
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}

		/// <summary>Disconnects from the mail server.</summary>
		public void Disconnect() {
			try {
				obj.Disconnect();
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}

		/// <summary>Processes events from the event queue.</summary>
		public void DoEvents() {
			try {
				obj.DoEvents();
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}

		/// <summary>Interrupts the current action.</summary>
		public void Interrupt() {
			try {
				obj.Interrupt();
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}
		
		/// <summary>Processes the queued messages in the specified directory.</summary>
		public void ProcessQueue(string queueDir) {
			try {
				obj.ProcessQueue(J2csString.make(queueDir));
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}
		
		/// <summary>Queues a message for later delivery.</summary>
		public string Queue(string queueDir) {
			try {
				return J2csString.getString(obj.Queue(J2csString.make(queueDir)));
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}
		
		/// <summary>Resets the message headers.</summary>
		public void ResetHeaders() {
			try {
				obj.ResetHeaders();
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}
		
		/// <summary>Sends an e-mail message to one or more recipients.</summary>
		public void Send() {
			try {
				obj.Send();
			} catch(CoreException e) {
				throw new BribeNexHtmlmailerException(e);
			}
		}
		#endregion
		
		#region Private Functions
		/// <summary>
		/// Always yields null in this build, so GetHttpContext also always returns null.
		/// </summary>
		private static object GetHttpContextBase() {
			object retVal = null;
			return retVal;
		}

		/// <summary>
		/// Any exception from the lookup is swallowed and reported as null, so callers see "no
		/// context" rather than an error.
		/// </summary>
		private static object GetHttpContext()
		{
			try
			{
				return GetHttpContextBase();
			}
			catch { return null; }
		}

		/// <summary>
		/// Always false in this build; FromLocalHost therefore never reports true.
		/// </summary>
		private static bool FromLocalHostBase()
		{
			bool retVal = false;
			return retVal;
		}

		/// <summary>
		/// Any exception from the check is mapped to false instead of propagating.
		/// </summary>
		private static bool FromLocalHost()
		{
			bool retValue;
			try
			{
				retValue = FromLocalHostBase();
			}
			catch
			{
				retValue = false;
			}

			return retValue;
		}
		#endregion
		
    /// <summary>
    /// The constructors chain down to the (container, initstr) overload, so all setup lives in one
    /// place; a null initstr is handled there.
    /// </summary>
    public Htmlmailer() : this((System.ComponentModel.IContainer)null) {
    }

		public Htmlmailer(System.ComponentModel.IContainer container) : this(container, (string) null) {
    }

    public Htmlmailer(string initstr) : this((System.ComponentModel.IContainer)null, initstr) {
    }

    /// <summary>
    /// Creates the core object, wires the indexers to it and pushes explicit defaults into it
    /// before registration runs.
    /// </summary>
    public Htmlmailer(System.ComponentModel.IContainer container, string initstr) {
			if (container != null) container.Add(this);
			string mInitstr = initstr;
			try {
				//base instance creation
				obj = new HtmlmailerCore(this, (IHtmlmailerEvents) this);

				// The indexers must be built after obj exists, because each one keeps the core
				// reference it is given here.
				Attachments = new AttachmentsIndexer(obj);
				ImageIds = new ImageIdsIndexer(obj);
				Images = new ImagesIndexer(obj);
				ImageTypes = new ImageTypesIndexer(obj);

				
				//Initialize base component properties 
				obj.SetAttachmentCount(0);
				// Defaults set here are meant to match the DefaultValue attributes on the
				// properties, for example ParseHTML true and Timeout 60. Change both together so
				// designer serialization stays consistent.
				obj.SetAuthMechanism(0);
				obj.SetBCc(J2csString.make(""));
				obj.SetCc(J2csString.make(""));
				obj.SetDeliveryNotificationTo(J2csString.make(""));
				obj.SetFirewallHost(J2csString.make(""));
				obj.SetFirewallPassword(J2csString.make(""));
				obj.SetFirewallPort(0);
				obj.SetFirewallType(0);
				obj.SetFirewallUser(J2csString.make(""));
				obj.SetFrom(J2csString.make(""));
				obj.SetHTMLFile(J2csString.make(""));
				obj.SetImageCount(0);
				obj.SetImportance(0);
				obj.SetMailServer(J2csString.make(""));
				obj.SetMessageHTML(J2csString.make(""));
				obj.SetMessageText(J2csString.make(""));
				obj.SetParseHTML(true);
				obj.SetPriority(0);
				obj.SetReadReceiptTo(J2csString.make(""));
				obj.SetReplyTo(J2csString.make(""));
				obj.SetSendTo(J2csString.make(""));
				obj.SetSensitivity(0);
				obj.SetSubject(J2csString.make(""));
				obj.SetTimeout(60);
			} catch(CoreException e) {  }
			// A null init string is registered as an empty string, so registration always receives
			// a non-null value.
			if (mInitstr != null)
			ipw61c8.checkLicense(42, typeof(Htmlmailer), mInitstr);
			else
			ipw61c8.checkLicense(42, typeof(Htmlmailer), "");
    }

		/// <summary>Disposes of the underlying native object.</summary>
		private void MyDispose() {
			obj.Dispose();
		}

		/// <summary>
		/// The core is released first; base.Dispose runs in finally, so component cleanup still
		/// happens if releasing the core throws.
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
		public string About {
			get {
				string s = "";
				return s;
			}
			
			set { }
		}

		/// <summary>Used to track the status of the connection.</summary>
		public event OnConnectionStatusHandler OnConnectionStatus;
		public delegate void OnConnectionStatusHandler(object sender,HtmlmailerConnectionStatusEventArgs e);

		/// <summary>Fires when the connection ends.</summary>
		public event OnEndTransferHandler OnEndTransfer;
		public delegate void OnEndTransferHandler(object sender,HtmlmailerEndTransferEventArgs e);

		/// <summary>Reports any errors from the component.</summary>
		public event OnErrorHandler OnError;
		public delegate void OnErrorHandler(object sender,HtmlmailerErrorEventArgs e);

		/// <summary>Fires when a server command is sent to a server or a response is received.</summary>
		public event OnPITrailHandler OnPITrail;
		public delegate void OnPITrailHandler(object sender,HtmlmailerPITrailEventArgs e);

		/// <summary>Fires when the connection starts.</summary>
		public event OnStartTransferHandler OnStartTransfer;
		public delegate void OnStartTransferHandler(object sender,HtmlmailerStartTransferEventArgs e);

		/// <summary>Fires while a message is being sent.</summary>
		public event OnTransferHandler OnTransfer;
		public delegate void OnTransferHandler(object sender,HtmlmailerTransferEventArgs e);

		/// <summary>
		/// Raised by the core. The event args are built only when a handler is attached, which
		/// saves the string conversions when nobody listens.
		/// </summary>
		void IHtmlmailerEvents.FireConnectionStatus(J2csString connectionEvent, int statusCode, J2csString description) {
			if (OnConnectionStatus != null) {
				HtmlmailerConnectionStatusEventArgs e = new HtmlmailerConnectionStatusEventArgs();
				e._ConnectionEvent = J2csString.getString(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = J2csString.getString(description);

				
				// A handler exception is wrapped in a CoreException and rethrown into the core
				// unless the core reports that event errors are to be ignored, in which case the
				// failure is dropped.
				try {
					OnConnectionStatus(this, e);
				} catch (System.Exception ex) {
					CoreException be = new CoreException(ex);
					if (!obj.IgnoreEventErrors())
						throw be;
				}

				
			}
		}

		/// <summary>
		/// Has no payload. Handler errors follow the same wrap-or-ignore rule as
		/// FireConnectionStatus.
		/// </summary>
		void IHtmlmailerEvents.FireEndTransfer() {
			if (OnEndTransfer != null) {
				HtmlmailerEndTransferEventArgs e = new HtmlmailerEndTransferEventArgs();

				
				try {
					OnEndTransfer(this, e);
				} catch (System.Exception ex) {
					CoreException be = new CoreException(ex);
					if (!obj.IgnoreEventErrors())
						throw be;
				}

				
			}
		}

		/// <summary>
		/// Handler errors are rethrown into the core unless the core is set to ignore event errors.
		/// </summary>
		void IHtmlmailerEvents.FireError(int errorCode, J2csString description) {
			if (OnError != null) {
				HtmlmailerErrorEventArgs e = new HtmlmailerErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = J2csString.getString(description);

				
				try {
					OnError(this, e);
				} catch (System.Exception ex) {
					CoreException be = new CoreException(ex);
					if (!obj.IgnoreEventErrors())
						throw be;
				}

				
			}
		}

		/// <summary>
		/// The direction value is passed through unchanged from the core as a raw integer.
		/// </summary>
		void IHtmlmailerEvents.FirePITrail(int direction, J2csString message) {
			if (OnPITrail != null) {
				HtmlmailerPITrailEventArgs e = new HtmlmailerPITrailEventArgs();
				e._Direction = direction;
				e._Message = J2csString.getString(message);

				
				try {
					OnPITrail(this, e);
				} catch (System.Exception ex) {
					CoreException be = new CoreException(ex);
					if (!obj.IgnoreEventErrors())
						throw be;
				}

				
			}
		}

		void IHtmlmailerEvents.FireStartTransfer() {
			if (OnStartTransfer != null) {
				HtmlmailerStartTransferEventArgs e = new HtmlmailerStartTransferEventArgs();

				
				try {
					OnStartTransfer(this, e);
				} catch (System.Exception ex) {
					CoreException be = new CoreException(ex);
					if (!obj.IgnoreEventErrors())
						throw be;
				}

				
			}
		}

		/// <summary>
		/// bytesTransferred is a long, so counts above int range are carried without overflow.
		/// </summary>
		void IHtmlmailerEvents.FireTransfer(long bytesTransferred) {
			if (OnTransfer != null) {
				HtmlmailerTransferEventArgs e = new HtmlmailerTransferEventArgs();
				e._BytesTransferred = bytesTransferred;

				
				try {
					OnTransfer(this, e);
				} catch (System.Exception ex) {
					CoreException be = new CoreException(ex);
					if (!obj.IgnoreEventErrors())
						throw be;
				}

				
			}
		}

		/// <summary>The number of records in the Attachment arrays.</summary>
		[DefaultValue(0)]
		public int AttachmentCount {
			// The getter calls the core without the try/catch used by the setters, so a
			// CoreException raised here is not converted to BribeNexHtmlmailerException.
			get {
				int val = obj.GetAttachmentCount();
				return val;
			}
			set {
				try {
					obj.SetAttachmentCount(value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>
		/// The indexer instances are set by the constructor. Replacing one through the setter swaps
		/// only the managed wrapper; the core data is not reset.
		/// </summary>
		private AttachmentsIndexer _Attachments;
		/// <summary>The attachments of the message.</summary>
		public AttachmentsIndexer Attachments {
			get {
				AttachmentsIndexer val = _Attachments;
				return val;
			}
			set {
				_Attachments = value;
			}
		}

		/// <summary>Sets the authentication mechanism.</summary>
		[DefaultValue(0)]
		public HtmlmailerAuthMechanisms AuthMechanism {
			get {
				// Casts the core integer to the enum without checking it, so the value is only as
				// valid as the core keeps it.
				HtmlmailerAuthMechanisms val = (HtmlmailerAuthMechanisms) obj.GetAuthMechanism();
				return val;
			}
			set {
				try {
					obj.SetAuthMechanism((int) value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Extra recipients (Bcc) that should receive the message but whose names should not be included in the message header. This property accepts multiple addresses separated by commas. </summary>
		[DefaultValue("")]
		public string BCc {
			get {
				string val = J2csString.getString(obj.GetBCc());
				return val;
			}
			set {
				try {
					obj.SetBCc(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>This field contains optional carbon copy (Cc) recipients for a message.  </summary>
		[DefaultValue("")]
		public string Cc {
			get {
				string val = J2csString.getString(obj.GetCc());
				return val;
			}
			set {
				try {
					obj.SetCc(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Specifies any additional commands to send to the server.   </summary>
		[DefaultValue("")]
		public string Command {
			// Write-only; the value is handed to the core and cannot be read back through this
			// property.
			set {
				try {
					obj.SetCommand(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Indicates if the server is connected.</summary>
		[DefaultValue(false)]
		public bool Connected {
			get {
				bool val = obj.GetConnected();
				return val;
			}
			// The setter forwards to the core, which decides how to handle true or false, for
			// example whether it opens or closes the connection.
			set {
				try {
					obj.SetConnected(value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>This field specifies the recipient(s) of the delivery notification message.  </summary>
		[DefaultValue("")]
		public string DeliveryNotificationTo {
			get {
				string val = J2csString.getString(obj.GetDeliveryNotificationTo());
				return val;
			}
			set {
				try {
					obj.SetDeliveryNotificationTo(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>A firewall host name or IP address.</summary>
		[DefaultValue("")]
		public string FirewallHost {
			get {
				string val = J2csString.getString(obj.GetFirewallHost());
				return val;
			}
			set {
				try {
					obj.SetFirewallHost(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>A password if authentication is to be used when connecting through the firewall.</summary>
		[DefaultValue("")]
		public string FirewallPassword {
			get {
				string val = J2csString.getString(obj.GetFirewallPassword());
				return val;
			}
			set {
				try {
					obj.SetFirewallPassword(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>A firewall TCP port.</summary>
		[DefaultValue(0)]
		public int FirewallPort {
			get {
				int val = obj.GetFirewallPort();
				return val;
			}
			set {
				try {
					obj.SetFirewallPort(value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>The type of firewall to connect through.</summary>
		[DefaultValue(0)]
		public HtmlmailerFirewallTypes FirewallType {
			get {
				HtmlmailerFirewallTypes val = (HtmlmailerFirewallTypes) obj.GetFirewallType();
				return val;
			}
			set {
				try {
					obj.SetFirewallType((int) value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>A user id if authentication is to be used when connecting through the firewall.</summary>
		[DefaultValue("")]
		public string FirewallUser {
			get {
				string val = J2csString.getString(obj.GetFirewallUser());
				return val;
			}
			set {
				try {
					obj.SetFirewallUser(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Specifies the value that will appear in the From field of the message (person sending the message).   </summary>
		[DefaultValue("")]
		public string From {
			get {
				string val = J2csString.getString(obj.GetFrom());
				return val;
			}
			set {
				try {
					obj.SetFrom(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>The HTML document to be sent as the content of the message body</summary>
		[DefaultValue("")]
		public string HTMLFile {
			get {
				string val = J2csString.getString(obj.GetHTMLFile());
				return val;
			}
			set {
				try {
					obj.SetHTMLFile(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Indicates whether the Component is busy or idle.</summary>
		[DefaultValue(true)]
		public bool Idle {
			// Read-only; it reflects the core state at the moment it is read.
			get {
				bool val = obj.GetIdle();
				return val;
			}
		}

		/// <summary>The number of records in the ImageId arrays.</summary>
		[DefaultValue(0)]
		public int ImageCount {
			get {
				int val = obj.GetImageCount();
				return val;
			}
			set {
				try {
					obj.SetImageCount(value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		private ImageIdsIndexer _ImageIds;
		/// <summary>The ids by which the HTML refers to the images.</summary>
		public ImageIdsIndexer ImageIds {
			get {
				ImageIdsIndexer val = _ImageIds;
				return val;
			}
			set {
				_ImageIds = value;
			}
		}

		private ImagesIndexer _Images;
		/// <summary>Specifies the images to be used with HTML file.   </summary>
		public ImagesIndexer Images {
			get {
				ImagesIndexer val = _Images;
				return val;
			}
			set {
				_Images = value;
			}
		}

		private ImageTypesIndexer _ImageTypes;
		/// <summary>The content types of the images.</summary>
		public ImageTypesIndexer ImageTypes {
			get {
				ImageTypesIndexer val = _ImageTypes;
				return val;
			}
			set {
				_ImageTypes = value;
			}
		}

		/// <summary>Used to set the Importance flag on the message. </summary>
		[DefaultValue(0)]
		public HtmlmailerImportances Importance {
			get {
				HtmlmailerImportances val = (HtmlmailerImportances) obj.GetImportance();
				return val;
			}
			set {
				try {
					obj.SetImportance((int) value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>The last response from the mail server.</summary>
		[DefaultValue("")]
		public string LastReply {
			// Read-only; its value comes from the core.
			get {
				string val = J2csString.getString(obj.GetLastReply());
				return val;
			}
		}

		/// <summary>The default internet host name for the computer running the control.</summary>
		[DefaultValue("")]
		public string LocalHost {
			get {
				string val = J2csString.getString(obj.GetLocalHost());
				return val;
			}
			set {
				try {
					obj.SetLocalHost(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Specifies the port that the component will connect to mail server on.  </summary>
		[DefaultValue(25)]
		public int MailPort {
			get {
				int val = obj.GetMailPort();
				return val;
			}
			set {
				try {
					obj.SetMailPort(value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Specifies the IP address or name of the SMTP mail server to send a message through.  </summary>
		[DefaultValue("")]
		public string MailServer {
			get {
				string val = J2csString.getString(obj.GetMailServer());
				return val;
			}
			set {
				try {
					obj.SetMailServer(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>The date that the message was sent.</summary>
		[DefaultValue("")]
		public string MessageDate {
			get {
				string val = J2csString.getString(obj.GetMessageDate());
				return val;
			}
			set {
				try {
					obj.SetMessageDate(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>HTML format of the message body to send.    </summary>
		[DefaultValue("")]
		public string MessageHTML {
			get {
				string val = J2csString.getString(obj.GetMessageHTML());
				return val;
			}
			set {
				try {
					obj.SetMessageHTML(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>The Message-Id that uniquely identifies the message.</summary>
		[DefaultValue("")]
		public string MessageId {
			get {
				string val = J2csString.getString(obj.GetMessageId());
				return val;
			}
			set {
				try {
					obj.SetMessageId(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>The message text to send.    </summary>
		[DefaultValue("")]
		public string MessageText {
			get {
				string val = J2csString.getString(obj.GetMessageText());
				return val;
			}
			set {
				try {
					obj.SetMessageText(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Other non-standard headers to include in the message.</summary>
		[DefaultValue("")]
		public string OtherHeaders {
			get {
				string val = J2csString.getString(obj.GetOtherHeaders());
				return val;
			}
			set {
				try {
					obj.SetOtherHeaders(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>This value specifies if HTML parsing is to be performed.</summary>
		[DefaultValue(true)]
		public bool ParseHTML {
			get {
				bool val = obj.GetParseHTML();
				return val;
			}
			set {
				try {
					obj.SetParseHTML(value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>The password used for SMTP authentication.</summary>
		[DefaultValue("")]
		public string Password {
			get {
				string val = J2csString.getString(obj.GetPassword());
				return val;
			}
			set {
				try {
					obj.SetPassword(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Used to set the priority flag on the message. </summary>
		[DefaultValue(0)]
		public HtmlmailerPriorities Priority {
			get {
				HtmlmailerPriorities val = (HtmlmailerPriorities) obj.GetPriority();
				return val;
			}
			set {
				try {
					obj.SetPriority((int) value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>This field is used to ask that the mail server send the sender a message when the receiver has read this message.  </summary>
		[DefaultValue("")]
		public string ReadReceiptTo {
			get {
				string val = J2csString.getString(obj.GetReadReceiptTo());
				return val;
			}
			set {
				try {
					obj.SetReadReceiptTo(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Specifies the value that will appear in the Reply-To field of the message.   </summary>
		[DefaultValue("")]
		public string ReplyTo {
			get {
				string val = J2csString.getString(obj.GetReplyTo());
				return val;
			}
			set {
				try {
					obj.SetReplyTo(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Indicates the main recipients of a message. </summary>
		[DefaultValue("")]
		public string SendTo {
			get {
				string val = J2csString.getString(obj.GetSendTo());
				return val;
			}
			set {
				try {
					obj.SetSendTo(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Used to set the sensitivity flag on the message.  </summary>
		[DefaultValue(0)]
		public HtmlmailerSensitivities Sensitivity {
			get {
				HtmlmailerSensitivities val = (HtmlmailerSensitivities) obj.GetSensitivity();
				return val;
			}
			set {
				try {
					obj.SetSensitivity((int) value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>Specifies the value that will appear in the Subject: header of the message.   </summary>
		[DefaultValue("")]
		public string Subject {
			get {
				string val = J2csString.getString(obj.GetSubject());
				return val;
			}
			set {
				try {
					obj.SetSubject(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>A timeout for the component (in seconds).</summary>
		[DefaultValue(60)]
		public int Timeout {
			get {
				int val = obj.GetTimeout();
				return val;
			}
			set {
				try {
					obj.SetTimeout(value);
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}

		/// <summary>The username sent to the server for authentication.</summary>
		[DefaultValue("")]
		public string User {
			get {
				string val = J2csString.getString(obj.GetUser());
				return val;
			}
			set {
				try {
					obj.SetUser(J2csString.make(value));
				} catch(CoreException e) {
					throw new BribeNexHtmlmailerException(e);
				}
			}
		}
	
  }
  #endregion
}

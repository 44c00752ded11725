using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.BribeNex {
    /// <summary>
    /// The Mx component is used to obtain mail server information for one or more domains.
    ///
    /// <h3>Introduction</h3>
    /// The Mx component provides a convenient way to retrieve mail server information for
    /// different domains.
    ///
    /// <h3>Methods</h3>
    /// The component includes the following methods:
    /// <ul>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#Resolve">Resolve</A></b> - Obtains mail servers for the specified email address.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#Config">Config</A></b> - Sets or retrieves a configuration setting.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#DoEvents">DoEvents</A></b> - Processes events in the event queue.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#Interrupt">Interrupt</A></b> - Interrupts the current action.
    /// </li>
    /// </ul>
    ///
    /// <h3>Events</h3>
    /// The component fires the following events:
    /// <ul>
    /// <li>
    /// <b><A HREF="./docs/Events.html#OnError">OnError</A></b> - Information about errors during data delivery.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Events.html#OnResponse">OnResponse</A></b> - MX response detailing a mail server for the specified email address domain.
    /// </li>
    /// </ul>
    /// </summary>
    public class Mx : System.ComponentModel.Component, ipw61c4 {
        /// <summary>
        /// Every public property and method forwards to this inner object, so it must be created in
        /// the constructor before any member is used.
        /// </summary>
        internal ipw61d8 obj;

        /// <summary>
        /// This always returns null in this build, so GetHttpContext always returns null as well.
        /// </summary>
        private static object GetHttpContextBase() {
            object o = null;
            return o;
        }

        /// <summary>
        /// Any exception from the base lookup is swallowed, and the caller sees null as if no
        /// context were present.
        /// </summary>
        private static object GetHttpContext() {
            try {
                return GetHttpContextBase();
            }
            catch (Exception) {
                return null;
            }
        }

        /// <summary>
        /// This always returns false in this build.
        /// </summary>
        private static bool FromLocalHostBase() {
            bool local = false;
            return local;
        }

        /// <summary>
        /// A failing lookup is treated as a non-local caller, so this falls back to false rather
        /// than throwing.
        /// </summary>
        private static bool FromLocalHost() {
            try {
                return FromLocalHostBase();
            }
            catch {
                return false;
            }
        }

        public Mx() : this(null, null) { }

        public Mx(IContainer container) : this(container, null) { }
        public Mx(string initstr) : this(null, initstr) { }

        /// <summary>
        /// All other constructors chain here. The container argument is accepted but is not used in
        /// this body.
        /// </summary>
        public Mx(IContainer container, string initstr) {
            if (container != null) container.Add(this);
            String tempstr;
            tempstr = initstr;
            // Errors from the inner object while it is created or while the timeout is applied are
            // swallowed. If construction fails, obj stays null and later member calls fail on
            // first use.
            try {
                obj = new ipw61d8(this, this);

                // This sets the initial timeout to 60, which matches the DefaultValue on Timeout.
                // The two must change together, or the designer will serialize the wrong default.
                obj.a2(60);
            }
            catch (ipw61bn e) {
            }
            // A null init string is passed on as an empty string, so the call below always gets a
            // non-null value.
            if (tempstr != null) {
                ipw61c8.checkLicense(29, typeof(Mx), tempstr);
            }
            else {
                ipw61c8.checkLicense(29, typeof(Mx), "");
            }
        }

        /// <summary>
        /// obj is not null-checked here. If the constructor failed to create it, Dispose throws
        /// before base.Dispose runs, but the finally block still calls it.
        /// </summary>
        private void MyDispose() {
            obj.Dispose();
        }

        /// <summary>
        /// The finally block makes sure base.Dispose runs even when disposing the inner object
        /// throws.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try {
                MyDispose();
            }
            finally {
                base.Dispose(disposing);
            }
        }

        private static readonly object licenseManagerLock = new object();

        /// <summary>
        /// This always reads as an empty string, and assignments to it are ignored.
        /// </summary>
        public string About {
            get {
                String tempstr;
                tempstr = "";
                return tempstr;
            }
            set {
            }
        }

        public delegate void OnErrorHandler(object sender, MxErrorEventArgs e);
        public delegate void OnResponseHandler(object sender, MxResponseEventArgs e);

	    private OnErrorHandler mxinst_OnError = null;
	    private OnResponseHandler mxinst_OnResponse = null;

        /// <summary>
        /// The Synchronized attribute locks on the instance for add and remove, so concurrent
        /// subscriptions cannot lose a handler.
        /// </summary>
        public event OnErrorHandler OnError {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                mxinst_OnError += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                mxinst_OnError -= value;
            }
        }

        public event OnResponseHandler OnResponse {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                mxinst_OnResponse += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                mxinst_OnResponse -= value;
            }
        }

        /// <summary>
        /// This is the error callback from the inner object. When no handler is subscribed it does
        /// nothing, so an error with no listener is silently dropped here.
        /// </summary>
        void ipw61c4.bz(
            int errorCode, 
            ipw61s description) {
            if (mxinst_OnError != null) {
                MxErrorEventArgs e = new MxErrorEventArgs();
                e._ErrorCode = errorCode;
                e._Description = ipw61s.c(description);
                // A handler exception is wrapped, and it is rethrown only when obj.hh() is false.
                // Otherwise it is swallowed, and the operation carries on.
                try {
                    mxinst_OnError(this, e); 
                }
                catch (Exception err) {
                    ipw61bn eUserEx = new ipw61bn(err);
                    if (!obj.hh()) {
                        throw eUserEx;
                    }
                }
            } 
        }

        /// <summary>
        /// This is the response callback, fired once for each mail server record. It has the same
        /// name as the error callback but is distinguished by its parameter list.
        /// </summary>
        void ipw61c4.bz(
            int requestId, 
            ipw61s domain, 
            ipw61s mailServer, 
            int precedence, 
            int timeToLive, 
            int statusCode, 
            ipw61s description, 
            bool authoritative) {
            if (mxinst_OnResponse != null) {
                MxResponseEventArgs e = new MxResponseEventArgs();
                e._RequestId = requestId;
                e._Domain = ipw61s.c(domain);
                e._MailServer = ipw61s.c(mailServer);
                e._Precedence = precedence;
                e._TimeToLive = timeToLive;
                e._StatusCode = statusCode;
                e._Description = ipw61s.c(description);
                e._Authoritative = authoritative;
                // Exceptions thrown by handlers follow the same rule as OnError: they are rethrown
                // only when obj.hh() is false.
                try {
                    mxinst_OnResponse(this, e); 
                }
                catch (Exception err) {
                    ipw61bn eUserEx = new ipw61bn(err);
                    if (!obj.hh()) {
                        throw eUserEx;
                    }
                }
            } 
        }

		/// <summary>
		/// The port for sending DNS queries.
		/// 
		/// The UDP port to be used when sending queries to a DNS server is specified by
		/// the DNSPort property. By default this is set to 53 which is the standard DNS
		/// port.
		/// </summary>
		[DefaultValue(53)]
        public int DNSPort {
            get {
                int retVal = obj.em();
                return retVal;
            }
            // Errors from the inner object are rethrown as BribeNexMxException, so callers only
            // ever see that public type. Every setter and method below follows this pattern.
            set {
                try {
                    obj.c6(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexMxException(e);
                }
            }
        }

		/// <summary>
		/// The name or IP address of a valid DNS server.
		/// 
		/// Before the component can send queries for a domain's information, it must know
		/// the query server. The component assumes the DNS server has been supplied by
		/// the user.
		/// 
		/// You may use this property to specify a DNS server. If this property is not set,
		/// the component may assume the first DNS server address found in the target platform.
		/// </summary>
		[DefaultValue("")]
        public string DNSServer {
            get {
                string retVal = ipw61s.c(obj.ej());
                return retVal;
            }
            set {
                try {
                    obj.o(ipw61s.e(value));
                }
                catch (ipw61bn e) {
                    throw new BribeNexMxException(e);
                }
            }
        }

		/// <summary>
		/// The email address whose MX record you would like to resolve.
		/// 
		/// EmailAddress is the email address whose MX record you would like to retrieve.
		/// This should be set prior to calling
		/// the
		/// <A href="bribenexmx.html#resolve">Resolve</A>
		/// method.
		/// </summary>
		[DefaultValue("")]
        public string EmailAddress {
            get {
                string retVal = ipw61s.c(obj.ek());
                return retVal;
            }
            set {
                try {
                    obj.r(ipw61s.e(value));
                }
                catch (ipw61bn e) {
                    throw new BribeNexMxException(e);
                }
            }
        }

		/// <summary>
		/// Whether the control is busy.
		/// 
		/// When
		/// <B>Idle</B>
		/// returns true, the component is available
		/// for a communications operation. When this property returns false, the component
		/// is not available. In effect, it is simply another way of querying the component
		/// for its current state.
		/// 
		/// Idle should be used whenever performing a long operation (such as
		/// <A href="MethodDescriptors:Resolve">Resolve</a>
		/// ) as an additional means of keeping track of the component's state.
		/// <B>Idle</B>
		/// is useful because it is not necessary to set up an event
		/// handler for a counter variable in order to determine when an operation has been
		/// completed.
		/// 
		/// The advantages of using
		/// <B>Idle</B>
		/// versus using another state become apparent in situations where the OnResponse event is not fired, such as when the end
		/// user is invoking the user interface. In the user interface, instead of typing in
		/// data and clicking on a button, then waiting for a return value, the end user might
		/// enter the data, click on the button, and attend to other matters (such as editing
		/// other data fields) while waiting for a return value. This implementation is much
		/// more flexible and allows for better application design.
		/// </summary>
		[DefaultValue(true)]
        public bool Idle {
            get {
                bool retVal = obj.eo();
                return retVal;
            }
        }

		/// <summary>
		/// The local IP to bind to.
		/// 
		/// By default this value is an empty string "". In such cases the component lets the TCP/IP stack pick the IP to use. This property forces the component to
		/// use the specified address. Note that an incorrect IP address may cause
		/// no DNS queries to be sent, and the component to issue a timeout error soon after an attempt is made
		/// to send a request. Setting LocalHost to an empty string, or "0.0.0.0", will
		/// restore the default behavior.
		/// </summary>
		[DefaultValue("")]
        public string LocalHost {
            // Unlike the other string properties, LocalHost is passed through without the ipw61s
            // conversion in either direction.
            get {
                string retVal = obj.e7();
                return retVal;
            }
            set {
                try {
                    obj.b2(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexMxException(e);
                }
            }
        }

		/// <summary>
		/// The mail server of the domain after a resolving request has been completed.
		/// 
		/// <B>MailServer</B>
		/// is set after both the domain and email address provided by
		/// the user have been resolved successfully. The properties,
		/// <A href="./PropertyDescriptors:RequestId"><b>RequestId</b></A>
		/// , DNSServer, and EmailAddress, must be
		/// set before making a call to Resolve to determine mail server information about
		/// an email address.
		/// </summary>
		[DefaultValue("")]
        public string MailServer {
            get {
                string retVal = ipw61s.c(obj.el());
                return retVal;
            }
        }

		/// <summary>
		/// The ID of the current request.
		/// 
		/// The component stores the user-provided request ID in
		/// the
		/// <A href="#requestid"><B>RequestId</B></A>
		/// property. This value identifies the request being resolved when the OnResponse event is fired.
		/// 
		/// You may use the RequestId property to specify the ID of a request.
		/// </summary>
		[DefaultValue(0)]
        public int RequestId {
            get {
                int retVal = obj.en();
                return retVal;
            }
            set {
                try {
                    obj.c7(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexMxException(e);
                }
            }
        }

		/// <summary>
		/// The current status of the component.
		/// 
		/// Returns the current status of the component.
		/// </summary>
		[DefaultValue("")]
        public string Status {
            get {
                string retVal = ipw61s.c(obj.d8());
                return retVal;
            }
        }

		/// <summary>
		/// A timeout for the component.
		/// 
		/// If the component times out before the response to either a
		/// <A href="MethodDescriptors:Resolve">Resolve</A>
		/// or
		/// <A href="MethodDescriptors:Interrupt">Interrupt</A>
		/// method is complete, an exception is thrown.
		/// 
		/// The Timeout property is adjustable to help the user control the component. When
		/// its value is set to 0, the timeout is disabled and the component is blocking.
		/// 
		/// It is strongly suggested that the user still put in place timeouts for cases where,
		/// for example, the DNS is not responding or the query packets cannot be processed
		/// due to the network traffic. All sockets have timeouts, so it is always best to
		/// set the value to something other than 0.
		/// </summary>
		[DefaultValue(60)]
        public int Timeout {
            get {
                int retVal = obj.ab();
                return retVal;
            }
            set {
                try {
                    obj.a2(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexMxException(e);
                }
            }
        }

		/// <summary>
		/// Sets or retrieves a configuration setting.
		/// 
		/// Config can be used to set a configuration setting.
		/// </summary>
        public string Config(string configurationString) {
            try {
                return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
            }
            catch (ipw61bn e) {
                throw new BribeNexMxException(e);
            }
        }

		/// <summary>
		/// This method processes events from the internal event queue.
		/// 
		/// The component uses events as a primary method of communicating with its container. In most
		/// cases no further attention is necessary. However, certain methods in long-running processes,
		/// such as
		/// <code>Resolve</code>
		/// , will block the user interface.
		/// For such cases, certain controls have a
		/// <code>DoEvents</code>
		/// function that can be called to
		/// process events from the event queue manually. For example:
		/// <code>
		/// while (!Mx1.Idle) {
		/// Mx1.DoEvents();
		/// }
		/// </code>
		/// </summary>
        public void DoEvents() {
            try {
                obj.ha();
            }
            catch (ipw61bn e) {
                throw new BribeNexMxException(e);
            }
        }

		/// <summary>
		/// Cancels the current operation.
		/// 
		/// Interrupt can be used to cancel a
		/// <A href="MethodDescriptors:Resolve">Resolve</A>
		/// operation that is currently in process.
		/// </summary>
        public void Interrupt() {
            try {
                obj.d9();
            }
            catch (ipw61bn e) {
                throw new BribeNexMxException(e);
            }
        }

		/// <summary>
		/// Uses the DNS server to resolve the MX(s).
		/// 
		/// Resolve uses the DNS server specified in
		/// <A href="#dnsserver"><B>DNSServer</B></A>
		/// to resolve the MX record of the domain of the email address specified in the
		/// <A href="./PropertyDescriptors:EmailAddress"><b>EmailAddress</b></A>
		/// field. The
		/// DNSServer and <b>EmailAddress</b> properties must be set prior to calling
		/// Resolve.
		/// 
		/// <code>Resolve</code>
		/// is generally the method used to retrieve mail server information.
		/// <code>Resolve</code>
		/// will fire the event
		/// <VAL>Response</VAL>
		/// for each domain resolved.
		/// <B>MailServer</B>
		/// is set after both the domain and email
		/// address provided by the user have been resolved successfully.
		/// <code>Resolve</code>
		/// can be used
		/// synchronously or asynchronously.
		/// </summary>
        public void Resolve(string emailAddress) {
            try {
                obj.s(ipw61s.e(emailAddress));
            }
            catch (ipw61bn e) {
                throw new BribeNexMxException(e);
            }
        }


    } // class Mx

} // namespace nsoftware.BribeNex

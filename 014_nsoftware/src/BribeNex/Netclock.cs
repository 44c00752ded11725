using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.BribeNex {
    /// <summary>
    /// This is the public exception type. The internal constructor wraps ipw61bn errors raised by
    /// the inner object.
    /// </summary>
    public class BribeNexNetclockException : BribeNexException {
        public BribeNexNetclockException() : base() {
        }
        public BribeNexNetclockException(String msg) : base(msg) {
        }
        public BribeNexNetclockException(String msg, System.Exception e) : base(msg, e) {
        }
        internal BribeNexNetclockException(ipw61bn e) : base(e) {
        }
    }

    /// <summary>
    /// The NetclockErrorEventArgs type is what's passed back by the Error event.
    /// </summary>
    ///
    public class NetclockErrorEventArgs : System.EventArgs {	
    // These properties define the state of this message.
    
        internal int _ErrorCode;
        internal string _Description;
    
	    public int ErrorCode {
	        get {
                int retVal = _ErrorCode;
	            return retVal;
	        }
	    }
	
	    public string Description {
	        get {
                string retVal = _Description;
	            return retVal;
	        }
	    }
	
	    public NetclockErrorEventArgs() : base() {
	    }
	
    }


    /// <summary>
    /// The Netclock component is used to retrieve and adjust the local time to the time on a remote time server.
    ///
    /// <h3>Introduction</h3>
    ///
    /// The Netclock component implements the SNTP protocol, and allows you to query a remote time server for the
    /// time and adjust your local time to that value if it proves to be inaccurate based on a user-specified
    /// threshold.
    ///
    /// <h3>Methods</h3>
    /// The component includes the following methods:
    /// <ul>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#GetAndSetTime">GetAndSetTime</A></b> - Get the time from a remote time server and adjust local time if necessary.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#GetTime">GetTime</A></b> - Get the time from a remote time server without adjusting local time.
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
    /// <b><A HREF="./docs/Events.html#OnError">OnError</A></b> - Information about errors during sync operation.
    /// </li>
    /// </ul>
    /// </summary>
    public class Netclock : System.ComponentModel.Component, ipw61ct {
        /// <summary>
        /// Every public member forwards to this inner object. It stays null if construction fails.
        /// </summary>
        internal ipw61co obj;

        /// <summary>
        /// This always returns null in this build.
        /// </summary>
        private static object GetHttpContextBase() {
            object o = null;
            return o;
        }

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

        private static bool FromLocalHost() {
            try {
                return FromLocalHostBase();
            }
            catch {
                return false;
            }
        }

        public Netclock() : this(null, null) { }

        public Netclock(IContainer container) : this(container, null) { }
        public Netclock(string initstr) : this(null, initstr) { }

        /// <summary>
        /// All other constructors chain here. Errors during setup are swallowed, which can leave
        /// obj null.
        /// </summary>
        public Netclock(IContainer container, string initstr) {
            if (container != null) container.Add(this);
            String tempstr;
            tempstr = initstr;
            try {
                obj = new ipw61co(this, this);

                // The timeout starts at 60, which matches the DefaultValue on Timeout.
                obj.a2(60);
                // This initial server value must stay identical to the DefaultValue on TimeServer,
                // or the designer will treat the real initial value as a change.
                obj.o(ipw61s.e("128.118.25.3"));
            }
            catch (ipw61bn e) {
            }
            // A null init string is passed on as an empty string.
            if (tempstr != null) {
                ipw61c8.checkLicense(43, typeof(Netclock), tempstr);
            }
            else {
                ipw61c8.checkLicense(43, typeof(Netclock), "");
            }
        }

        /// <summary>
        /// obj is not null-checked here, so this throws if construction failed. Dispose still
        /// reaches base.Dispose through its finally block.
        /// </summary>
        private void MyDispose() {
            obj.Dispose();
        }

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

        public delegate void OnErrorHandler(object sender, NetclockErrorEventArgs e);

	    private OnErrorHandler netclockinst_OnError = null;

        /// <summary>
        /// Add and remove are synchronized on the instance so concurrent subscriptions cannot lose
        /// a handler.
        /// </summary>
        public event OnErrorHandler OnError {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                netclockinst_OnError += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                netclockinst_OnError -= value;
            }
        }

        /// <summary>
        /// This is the error callback from the inner object. It is a no-op when no handler is
        /// subscribed.
        /// </summary>
        void ipw61ct.i(
            int errorCode, 
            ipw61s description) {
            if (netclockinst_OnError != null) {
                NetclockErrorEventArgs e = new NetclockErrorEventArgs();
                e._ErrorCode = errorCode;
                e._Description = ipw61s.c(description);
                // A handler exception is rethrown only when obj.hh() is false. Otherwise it is
                // swallowed.
                try {
                    netclockinst_OnError(this, e); 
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
		/// Whether the component is ready for another operation.
		/// 
		/// Idle can be checked to determine if the component is ready for another operation. You should check the value of Idle whenever performing a long operation (such as GetTime)
		/// as an additional means of keeping track of the component's state. Applications should not initiate method calls until idle is true.
		/// </summary>
		[DefaultValue(true)]
        public bool Idle {
            get {
                bool retVal = obj.d8();
                return retVal;
            }
        }

		/// <summary>
		/// The local IP to bind to.
		/// 
		/// By default this value is an empty string "". In such cases the component lets the TCP/IP stack pick the IP to use. This property forces the component to
		/// use the specified address. Note that an incorrect IP address may cause
		/// no communication to occur, and the component to issue an error soon after an attempt is made
		/// to connect to the remote time server. Setting LocalHost to an empty string, or "0.0.0.0", will
		/// restore the default behavior.
		/// </summary>
		[DefaultValue("")]
        public string LocalHost {
            get {
                string retVal = obj.e7();
                return retVal;
            }
            // LocalHost is passed raw, without the ipw61s conversion that the other string
            // properties use.
            set {
                try {
                    obj.b2(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetclockException(e);
                }
            }
        }

		/// <summary>
		/// The current system time.
		/// 
		/// Retrieves the current system time.
		/// </summary>
		[DefaultValue("")]
        public string LocalTime {
            get {
                string retVal = ipw61s.c(obj.eb());
                return retVal;
            }
        }

		/// <summary>
		/// The time returned from the remote time server.
		/// 
		/// Retrieves the time from the remote time server.
		/// </summary>
		[DefaultValue("")]
        public string ServerTime {
            get {
                string retVal = ipw61s.c(obj.ef());
                return retVal;
            }
        }

		/// <summary>
		/// The time-out interval for the component.
		/// 
		/// If the component times out before the response to either a
		/// <A href="MethodDescriptors:GetTime">GetTime</A>
		/// or
		/// <A href="MethodDescriptors:Interrupt">Interrupt</A>
		/// method is complete, an exception is thrown.
		/// 
		/// The
		/// Timeout
		/// property is adjustable to help the
		/// user control the component. When its value is set to 0,
		/// the timeout is disabled and the component is blocking.
		/// 
		/// It is
		/// strongly suggested that the user still put in place
		/// timeouts for cases where, for example, the remote server
		/// is unavailable or does not accept connections. If the 
		/// timeout value is 0, the component may need to wait for the a timeout
		/// from the operating system.
		/// All sockets have timeouts, so it is always best to set the value to something
		/// other than 0.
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
                    throw new BribeNexNetclockException(e);
                }
            }
        }

		/// <summary>
		/// The port on the remote time server to contact.
		/// 
		/// Default is port 37 for the Time protocol.
		/// </summary>
		[DefaultValue(37)]
        public int TimePort {
            // TimePort reads from obj.d9(). In this class that member name belongs to the port
            // getter, not to an interrupt call.
            get {
                int retVal = obj.d9();
                return retVal;
            }
            set {
                try {
                    obj.cv(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetclockException(e);
                }
            }
        }

		/// <summary>
		/// The remote time server to contact.
		/// 
		/// Specifies the IP address or hostname of the remote time server.
		/// </summary>
		[DefaultValue("128.118.25.3")]
        public string TimeServer {
            get {
                string retVal = ipw61s.c(obj.ea());
                return retVal;
            }
            set {
                try {
                    obj.o(ipw61s.e(value));
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetclockException(e);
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
                throw new BribeNexNetclockException(e);
            }
        }

		/// <summary>
		/// This method processes events from the internal event queue.
		/// 
		/// The component uses events as a primary method of communicating with its container. In most
		/// cases no further attention is necessary. However, certain methods in long-running processes,
		/// such as
		/// <code>GetTime</code>
		/// , will block the user interface.
		/// For such cases, certain controls have a
		/// <code>DoEvents</code>
		/// function that can be called to
		/// process events from the event queue manually. For example:
		/// <code>
		/// while (!Netclock1.Idle) {
		/// Netclock1.DoEvents();
		/// }
		/// </code>
		/// </summary>
        public void DoEvents() {
            try {
                obj.ha();
            }
            catch (ipw61bn e) {
                throw new BribeNexNetclockException(e);
            }
        }

		/// <summary>
		/// Get the time from a remote time server and adjust local time if necessary.
		/// 
		/// The GetAndSetTime method is used to retrieve the time on a remote time server and adjust the local time to the returned value if they differ by
		/// a certain threshold. The property Threshold is used to specify an acceptable difference between the returned time value and the local time (10
		/// seconds by default).
		/// 
		/// If g
		/// <A href="MethodDescriptors:Netclock_GetAndSetTime">GetAndSetTime</A>
		/// returns an error the application should check the values of
		/// LocalTime
		/// and
		/// ServerTime
		/// . Due to the lack of sub-second precision in
		/// the returned values, it is very possible that LocalTime is greater (even if slightly) than
		/// ServerTime
		/// .
		/// </summary>
        public void GetAndSetTime() {
            // Compared with GetTime, this method may also change the system clock, depending on
            // how far the local time differs from the server time.
            try {
                obj.ed();
            }
            catch (ipw61bn e) {
                throw new BribeNexNetclockException(e);
            }
        }

		/// <summary>
		/// Retrieve the time on a remote time server.
		/// 
		/// The GetTime method is used to retrieve the time on a remote time server. The property
		/// <A href="#timeserver">TimeServer</a>
		/// is used to specify the server's hostname or IP address. The returned time is displayed in the
		/// <A href="#servertime">ServerTime</a>
		/// property.
		/// 
		/// If GetTime returns an error the application should check the values of
		/// LocalTime
		/// and
		/// ServerTime
		/// . Due to the lack of sub-second precision in
		/// the returned values, it is very possible that
		/// LocalTime
		/// is greater (even if slightly) than
		/// ServerTime
		/// .
		/// </summary>
        public void GetTime() {
            try {
                obj.ec();
            }
            catch (ipw61bn e) {
                throw new BribeNexNetclockException(e);
            }
        }

		/// <summary>
		/// Cancels the current operation.
		/// 
		/// Interrupt can be used to cancel the GetTime
		/// or
		/// GetAndSetTime
		/// operation that is currently in process.
		/// </summary>
        public void Interrupt() {
            try {
                obj.ee();
            }
            catch (ipw61bn e) {
                throw new BribeNexNetclockException(e);
            }
        }

    } // class Netclock

} // namespace nsoftware.BribeNex

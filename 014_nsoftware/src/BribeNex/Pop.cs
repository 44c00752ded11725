/*
 * Ping is a component that forwards its settings, state queries and commands to an engine object
 * created in its constructor. Engine exceptions are rethrown as BribeNexPingException. The engine
 * calls back through the two ipw61ex.cd overloads, which build event arguments and raise OnError
 * or OnResponse. Disposing the component also disposes the engine. The file also declares a Pop
 * exception type and Pop event argument classes. Their internal fields can only be filled by code
 * in this assembly, and their public getters only read them.
 */
using System;
using System.ComponentModel;
using nsoftware.core.j2cs;
using nsoftware.core;

namespace nsoftware.BribeNex {
    public class Ping: System.ComponentModel.Component, nsoftware.core.ipw61ex {
        /// <summary>
        /// Engine instance assigned in the constructor; all public properties except About, and all
        /// public methods, read or write their values through it.
        /// </summary>
        internal nsoftware.core.ipw61b obj;
        /// <summary>
        /// Signature for OnError subscribers; the arguments carry the engine's error code and
        /// description.
        /// </summary>
        public delegate void OnErrorHandler(object sender, PingErrorEventArgs e);

        /// <summary>
        /// Signature for OnResponse subscribers; the arguments carry the request id, source, status
        /// and time reported by the engine.
        /// </summary>
        public delegate void OnResponseHandler(object sender, PingResponseEventArgs e);


        /// <summary>
        /// Backing delegate for OnError; it is null while no handler is attached, and the error
        /// callback then raises nothing.
        /// </summary>
        private OnErrorHandler errorHandler;
        /// <summary>
        /// Backing delegate for OnResponse; it is null while no handler is attached, and the
        /// response callback then builds no arguments.
        /// </summary>
        private OnResponseHandler responseHandler;

        private static object licenseManagerLock = new object();
        private static System.Object GetHttpContextBase() {
            System.Object r = null;
            return r;
        }

        private static System.Object GetHttpContext() {
            try {
                return GetHttpContextBase();
            } catch (Exception e) {
                return null;
            }
        }

        private static bool FromLocalHostBase() {
            bool r = false;
            return r;
        }

        private static bool FromLocalHost() {
            try {
                return FromLocalHostBase();
            } catch (Exception e) {
                return false;
            }
        }

        /* * 
         *      Default constructor * 
         */
        public Ping()
            : this(null, null) {
        }

        /// <summary>
        /// Delegates to the two-argument constructor with no init string, so the license check
        /// receives an empty string.
        /// </summary>
        public Ping(System.ComponentModel.IContainer container)
            : this(container, null) {
        }

        /// <summary>
        /// Delegates to the two-argument constructor without a container, so the component is not
        /// registered anywhere.
        /// </summary>
        public Ping(string initstr)
            : this(null, initstr) {
        }

        /// <summary>
        /// Every other constructor ends here; it registers with the container, creates the engine,
        /// applies initial values and then runs the license check.
        /// </summary>
        public Ping(System.ComponentModel.IContainer container, string initstr) {
            // Adding to the container lets the container's own disposal dispose this component
            // and, through Dispose, the engine.
            if (container != null) container.Add(this);
            string _ipwInitString = initstr;
            // An ipw61bn thrown while creating the engine or applying initial values is swallowed,
            // so construction always continues to the license check.
            try {
                /* * obj                    */
                obj = new nsoftware.core.ipw61b(this, this);

                /* * Initial Property Values        */
                obj.cu(64);
                // These initial values match the DefaultValue attributes below: PacketSize 64, an
                // empty RemoteHost and a Timeout of 60. RemoteHost goes through the same ipw61s.e
                // conversion its setter uses.
                obj.t(nsoftware.core.j2cs.ipw61s.e(""));
                obj.a2(60);
            }            catch (nsoftware.core.ipw61bn _e0) {
            }
            // A null init string is replaced by "" for the check, so checkLicense always receives
            // a string together with this type.
            if (_ipwInitString != null) {
                nsoftware.core.ipw61c8.checkLicense(44, typeof(Ping), _ipwInitString);
            } else {
                nsoftware.core.ipw61c8.checkLicense(44, typeof(Ping), "");
            }
        }

        /// <summary>
        /// Releases the engine; it is called from Dispose for both values of the disposing flag.
        /// </summary>
        private void MyDispose() {
            obj.Dispose();
        }

        /// <summary>
        /// The try/finally lets base.Dispose run even when disposing the engine throws; that
        /// exception still propagates afterwards.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try {
                MyDispose();
            } finally {
                base.Dispose(disposing);
            }
        }

        /*  About  */
        public string About {
            // Returns an empty string without asking the engine.
            get {
                string _retval;
                _retval = "";
                return _retval;
            }
            // The assigned value is discarded, so setting About has no effect.
            set {
            }
        }

        /*  OnError  */
        public event OnErrorHandler OnError {
            // Synchronized on an instance accessor locks this instance, so concurrent subscribe
            // and unsubscribe calls cannot lose a handler from the combined delegate.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.errorHandler += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.errorHandler -= value;
            }
        }

        /*  OnResponse  */
        public event OnResponseHandler OnResponse {
            // Same locking as OnError, applied to the response handler list.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.responseHandler += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.responseHandler -= value;
            }
        }

        /// <summary>
        /// Engine callback for errors. It copies the code and the converted description into fresh
        /// arguments and invokes the subscribers. An exception thrown by a handler is wrapped in
        /// ipw61bn and rethrown into the engine unless obj.hh() returns true, in which case it is
        /// dropped.
        /// </summary>
        void nsoftware.core.ipw61ex.cd(int errorCode, ipw61s description) {
            if (errorHandler != null) {
                PingErrorEventArgs _e = new PingErrorEventArgs();
                _e._ErrorCode = errorCode;
                // The engine hands over an ipw61s; ipw61s.c converts it to the string exposed by
                // Description.
                _e._Description = nsoftware.core.j2cs.ipw61s.c(description);
                try {
                    errorHandler(this, _e);
                } catch (System.Exception _ex) {
                    ipw61bn ipwex = new ipw61bn(_ex);
                    if (!obj.hh()) {
                        throw ipwex;
                    }
                }
            }
        }

        /// <summary>
        /// Engine callback for a ping reply. It fills all four response fields, converting the two
        /// ipw61s values to strings, and then invokes the subscribers. Handler exceptions follow
        /// the same hh() rule as the error callback.
        /// </summary>
        void nsoftware.core.ipw61ex.cd(int requestId, ipw61s responseSource, ipw61s responseStatus, int responseTime) {
            if (responseHandler != null) {
                PingResponseEventArgs _e = new PingResponseEventArgs();
                _e._RequestId = requestId;
                _e._ResponseSource = nsoftware.core.j2cs.ipw61s.c(responseSource);
                _e._ResponseStatus = nsoftware.core.j2cs.ipw61s.c(responseStatus);
                _e._ResponseTime = responseTime;
                try {
                    responseHandler(this, _e);
                } catch (System.Exception _ex) {
                    ipw61bn ipwex = new ipw61bn(_ex);
                    if (!obj.hh()) {
                        throw ipwex;
                    }
                }
            }
        }

        /*  Active                      */
        /// <summary>Controls the ping control's active state.</summary>
        [DefaultValue(false)]
        public bool Active {
            // The value is read from the engine on every access and is not cached here.
            get {
                bool _retval;
                _retval = obj.c2();
                return _retval;
            }
            // Engine exceptions from every setter and method below are rewrapped as
            // BribeNexPingException, so callers catch one type for this component.
            set {
                try {
                    obj.cg(value);
                } catch (nsoftware.core.ipw61bn _e) {
                    throw new BribeNexPingException(_e);
                }
            }
        }

        /*  LocalHost                   */
        /// <summary>The local host name or address.</summary>
        [DefaultValue("")]
        public string LocalHost {
            // Reads the engine's current local host value each time.
            get {
                string _retval;
                _retval = obj.e7();
                return _retval;
            }
            set {
                try {
                    // The string is passed to the engine as is, without the ipw61s conversion that
                    // RemoteHost applies.
                    obj.b2(value);
                } catch (nsoftware.core.ipw61bn _e) {
                    throw new BribeNexPingException(_e);
                }
            }
        }

        /*  PacketSize                  */
        /// <summary>This specifies the number of bytes of data to send in the ping packet.</summary>
        [DefaultValue(64)]
        public int PacketSize {
            get {
                int _retval;
                _retval = obj.ea();
                return _retval;
            }
            set {
                try {
                    // The constructor sets this same engine value to 64 as the initial value.
                    obj.cu(value);
                } catch (nsoftware.core.ipw61bn _e) {
                    throw new BribeNexPingException(_e);
                }
            }
        }

        /*  RemoteHost                  */
        /// <summary>The name or IP address of the host to ping.</summary>
        [DefaultValue("")]
        public string RemoteHost {
            get {
                string _retval;
                _retval = obj.fi();
                return _retval;
            }
            set {
                try {
                    // The value is wrapped with ipw61s.e before being handed to the engine;
                    // reading it back goes through obj.fi().
                    obj.t(nsoftware.core.j2cs.ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn _e) {
                    throw new BribeNexPingException(_e);
                }
            }
        }

        /*  RequestId                   */
        /// <summary>This is the unique request id of the last ping operation.</summary>
        [DefaultValue(0)]
        public int RequestId {
            // Read-only; the same id is also delivered to OnResponse subscribers as RequestId.
            get {
                int _retval;
                _retval = obj.eb();
                return _retval;
            }
        }

        /*  ResponseSource              */
        /// <summary>Contains the source of the ping's final destination.</summary>
        [DefaultValue("")]
        public string ResponseSource {
            // Read-only value from the engine; OnResponse also supplies a ResponseSource for each
            // reply.
            get {
                string _retval;
                _retval = obj.d9();
                return _retval;
            }
        }

        /*  ResponseTime                */
        /// <summary>Identifies the time in milliseconds it took to reach the remote host.</summary>
        [DefaultValue(0)]
        public int ResponseTime {
            // Read-only value in milliseconds from the engine; OnResponse also supplies a
            // ResponseTime for each reply.
            get {
                int _retval;
                _retval = obj.ee();
                return _retval;
            }
        }

        /*  Timeout                     */
        /// <summary>The timeout (in seconds) before giving up on a PING request</summary>
        [DefaultValue(60)]
        public int Timeout {
            get {
                int _retval;
                _retval = obj.ab();
                return _retval;
            }
            set {
                try {
                    // The constructor sets this same engine value to 60 as the initial value.
                    obj.a2(value);
                } catch (nsoftware.core.ipw61bn _e) {
                    throw new BribeNexPingException(_e);
                }
            }
        }

        /*  TimeToLive                  */
        /// <summary>Represents either the number of hops or the number of seconds the ping packet will live.</summary>
        [DefaultValue(0)]
        public int TimeToLive {
            get {
                int _retval;
                _retval = obj.an();
                return _retval;
            }
            set {
                try {
                    // The value goes straight to the engine; this wrapper does no range check.
                    obj.ao(value);
                } catch (nsoftware.core.ipw61bn _e) {
                    throw new BribeNexPingException(_e);
                }
            }
        }

        /*  TypeOfService               */
        /// <summary>Specifies the type of service.</summary>
        [DefaultValue(8)]
        public int TypeOfService {
            get {
                int _retval;
                _retval = obj.ec();
                return _retval;
            }
            set {
                try {
                    // The value goes straight to the engine; this wrapper does no range check.
                    obj.cv(value);
                } catch (nsoftware.core.ipw61bn _e) {
                    throw new BribeNexPingException(_e);
                }
            }
        }

        /*  Config                       */
        /// <summary> * Used to set or retrieve configuration settings for this ping control. * * Each control has a set of configuration settings * that rarely need to be used (generally to correct an unusual situation, * such as a firewall). * </summary>
        public string Config(  string configurationString  ) {
            try {
                // The setting string is wrapped with ipw61s.e for the engine, and the engine's
                // reply is converted back with ipw61s.c before it is returned.
                return nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e(configurationString)));
            }            catch (nsoftware.core.ipw61bn _e) {
                throw new BribeNexPingException(_e);
            }
        }

        /*  DoEvents                    */
        /// <summary>Processes events from the internal message queue.</summary>
        public void DoEvents() {
            try {
                // Runs the engine's event processing on the calling thread, so any OnError or
                // OnResponse raised here reach handlers on that thread.
                obj.ha();
            }            catch (nsoftware.core.ipw61bn _e) {
                throw new BribeNexPingException(_e);
            }
        }

        /*  Interrupt                   */
        /// <summary>Interrupts a currently executing ping.</summary>
        public void Interrupt() {
            try {
                // A failure inside the engine while interrupting surfaces as
                // BribeNexPingException, like the other calls.
                obj.ed();
            }            catch (nsoftware.core.ipw61bn _e) {
                throw new BribeNexPingException(_e);
            }
        }

        /*  PingHost                    */
        /// <summary>Pings a host.</summary>
        public void PingHost(  string host  ) {
            try {
                // The host string goes to the engine unchanged; results are then available through
                // RequestId, ResponseSource and ResponseTime and through OnResponse.
                obj.b0(host);
            }            catch (nsoftware.core.ipw61bn _e) {
                throw new BribeNexPingException(_e);
            }
        }

        /*  WakeOnLAN                   */
        /// <summary>Turn on remote machine.</summary>
        public void WakeOnLAN(  string remoteHost, string MACAddress  ) {
            try {
                // Both arguments go to the engine unchanged; their format is checked there, and a
                // failure surfaces as BribeNexPingException.
                obj.dx(remoteHost, MACAddress);
            }            catch (nsoftware.core.ipw61bn _e) {
                throw new BribeNexPingException(_e);
            }
        }

    }

    /*  BribeNexPopException  */
    /**  A pop control-specific exception class. */
    public class BribeNexPopException: BribeNexException {
        public BribeNexPopException() {
        }

        public BribeNexPopException(  string msg  ) : 
                base(msg) {
        }

        public BribeNexPopException(  string msg, Exception e  ) : 
                base(msg, e) {
        }

        /// <summary>
        /// Internal, so only code in this assembly can wrap an engine exception in this type.
        /// </summary>
        internal BribeNexPopException(ipw61bn e)
            : base(e) {
        }

    }

    /*  PopConnectionStatusEventArgs  */
    public class PopConnectionStatusEventArgs: System.EventArgs {
        /// <summary>
        /// The three fields are internal and are filled by code in this assembly; until they are
        /// assigned, the strings are null and StatusCode is 0.
        /// </summary>
        internal string _ConnectionEvent;
        internal int _StatusCode;
        internal string _Description;

        /*  ConnectionEvent  */
        public string ConnectionEvent {
            get {
                string _retval;
                _retval = this._ConnectionEvent;
                return _retval;
            }
        }

        /*  StatusCode  */
        public int StatusCode {
            get {
                int _retval;
                _retval = this._StatusCode;
                return _retval;
            }
        }

        /*  Description  */
        public string Description {
            get {
                string _retval;
                _retval = this._Description;
                return _retval;
            }
        }

        public PopConnectionStatusEventArgs() {
        }

    }

    /*  PopEndTransferEventArgs  */
    public class PopEndTransferEventArgs: System.EventArgs {
        /// <summary>
        /// Carries no data; subscribers learn only that the event occurred.
        /// </summary>
        public PopEndTransferEventArgs() {
        }

    }

    /*  PopErrorEventArgs  */
    public class PopErrorEventArgs: System.EventArgs {
        /// <summary>
        /// Filled inside the assembly; the getters return the stored code and description
        /// unchanged.
        /// </summary>
        internal int _ErrorCode;
        internal string _Description;

        /*  ErrorCode  */
        public int ErrorCode {
            get {
                int _retval;
                _retval = this._ErrorCode;
                return _retval;
            }
        }

        /*  Description  */
        public string Description {
            get {
                string _retval;
                _retval = this._Description;
                return _retval;
            }
        }

        public PopErrorEventArgs() {
        }

    }

    /*  PopHeaderEventArgs  */
    public class PopHeaderEventArgs: System.EventArgs {
        /// <summary>
        /// Holds one header field and its value; both are null until assigned.
        /// </summary>
        internal string _Field;
        internal string _Value;

        /*  Field  */
        public string Field {
            get {
                string _retval;
                _retval = this._Field;
                return _retval;
            }
        }

        /*  Value  */
        public string Value {
            get {
                string _retval;
                _retval = this._Value;
                return _retval;
            }
        }

        public PopHeaderEventArgs() {
        }

    }

    /*  PopMessageListEventArgs  */
    public class PopMessageListEventArgs: System.EventArgs {
        /// <summary>
        /// Describes one listed message: its number, its unique id string and its size.
        /// </summary>
        internal int _MessageNumber;
        internal string _MessageUID;
        internal int _MessageSize;

        /*  MessageNumber  */
        public int MessageNumber {
            get {
                int _retval;
                _retval = this._MessageNumber;
                return _retval;
            }
        }

        /*  MessageUID  */
        public string MessageUID {
            get {
                string _retval;
                _retval = this._MessageUID;
                return _retval;
            }
        }

        /*  MessageSize  */
        public int MessageSize {
            get {
                int _retval;
                _retval = this._MessageSize;
                return _retval;
            }
        }

        public PopMessageListEventArgs() {
        }

    }

    /*  PopPITrailEventArgs  */
    public class PopPITrailEventArgs: System.EventArgs {
        /// <summary>
        /// Direction is kept as a raw int, and Message is the text passed with it.
        /// </summary>
        internal int _Direction;
        internal string _Message;

        /*  Direction  */
        public int Direction {
            get {
                int _retval;
                _retval = this._Direction;
                return _retval;
            }
        }

        /*  Message  */
        public string Message {
            get {
                string _retval;
                _retval = this._Message;
                return _retval;
            }
        }

        public PopPITrailEventArgs() {
        }

    }

    /*  PopStartTransferEventArgs  */
    public class PopStartTransferEventArgs: System.EventArgs {
        /// <summary>
        /// Carries no data, like PopEndTransferEventArgs.
        /// </summary>
        public PopStartTransferEventArgs() {
        }

    }

    /*  PopTransferEventArgs  */
    public class PopTransferEventArgs: System.EventArgs {
        /// <summary>
        /// A long, so counts above int.MaxValue can be represented.
        /// </summary>
        internal long _BytesTransferred;
        internal byte[] _TextB;
        internal bool _EOL;

        /*  BytesTransferred  */
        public long BytesTransferred {
            get {
                long _retval;
                _retval = this._BytesTransferred;
                return _retval;
            }
        }

        /*  TextB  */
        public byte[] TextB {
            // Returns the stored array reference itself, so a caller that changes its contents
            // changes what Text returns afterwards.
            get {
                byte[] _retval;
                _retval = this._TextB;
                return _retval;
            }
        }

        /*  Text  */
        public string Text {
            get {
                string _retval;
                // Converted from TextB through ipw61p.b on every read; the result is not cached.
                _retval = ipw61p.b(this.TextB);
                return _retval;
            }
        }

        /*  EOL  */
        public bool EOL {
            // Returns the stored flag that accompanies this chunk of transferred data.
            get {
                bool _retval;
                _retval = this._EOL;
                return _retval;
            }
        }

        public PopTransferEventArgs() {
        }

    }
}

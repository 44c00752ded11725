/*
 * Component that sends every property and method to one ipw61ek instance held in obj, converting
 * strings and enums on the way. Setters and methods turn ipw61bn failures into
 * BribeNexRshellException. The constructor builds obj, gives several settings starting values,
 * then runs a license check. Callbacks arrive through the explicit ipw61bl methods, which copy
 * their arguments into event-args objects and invoke the matching public event. A handler
 * exception is rethrown only when obj.hh() returns false. Disposing the component disposes obj
 * first and then the base Component.
 */
using System;
using System.ComponentModel;
using nsoftware.core.j2cs;
using nsoftware.core;

namespace nsoftware.BribeNex {
    /// <summary>
    /// The ipw61bl members are implemented explicitly, so they can only be reached through an
    /// ipw61bl reference, such as the this that the constructor passes to ipw61ek, and not through
    /// Rshell's public surface.
    /// </summary>
    public class Rshell : System.ComponentModel.Component, nsoftware.core.ipw61bl {
        /// <summary>
        /// Created once in the constructor; every property, method and callback below goes through
        /// it, and Dispose releases it.
        /// </summary>
        internal nsoftware.core.ipw61ek obj;

        /// <summary>
        /// Each handler receives this Rshell as sender and a dedicated event-args object filled in
        /// by the matching ipw61bl callback further down.
        /// </summary>
        public delegate void OnConnectedHandler(Object sender, RshellConnectedEventArgs e);
        public delegate void OnConnectionStatusHandler(Object sender, RshellConnectionStatusEventArgs e);
        public delegate void OnDisconnectedHandler(Object sender, RshellDisconnectedEventArgs e);
        public delegate void OnErrorHandler(Object sender, RshellErrorEventArgs e);
        public delegate void OnStderrHandler(Object sender, RshellStderrEventArgs e);
        public delegate void OnStdoutHandler(Object sender, RshellStdoutEventArgs e);

        /// <summary>
        /// Backing multicast delegates for the six events; each is null until a handler is added
        /// and becomes null again once the last one is removed, which is why every raise method
        /// tests for null first.
        /// </summary>
        private OnConnectedHandler mOnConnected;
        private OnConnectionStatusHandler mOnConnectionStatus;
        private OnDisconnectedHandler mOnDisconnected;
        private OnErrorHandler mOnError;
        private OnStderrHandler mOnStderr;
        private OnStdoutHandler mOnStdout;

        /******************************************************
           Licensing Code Begins
        *******************************************************/

        private static object GetHttpContextBase() {
            // Nothing assigns Context after this, so the method returns null.
            System.Object Context = null;

            return Context;
        }

        /// <summary>
        /// Any exception from GetHttpContextBase becomes a null result, so callers never see this
        /// method throw.
        /// </summary>
        private static object GetHttpContext() {
          try {
            return GetHttpContextBase();
          }
          catch {
            return null;
          }
        }

        private static bool FromLocalHostBase()
        {
            // Nothing changes IsLocal after this, so the method returns false.
            bool IsLocal = false;

            return IsLocal;
        }

        /// <summary>
        /// Same pattern as GetHttpContext: an exception from the base method is turned into false.
        /// </summary>
        private static bool FromLocalHost()
        {
          try {
            return FromLocalHostBase();
          }
          catch {
            return false;
          }
        }

        /// <summary>
        /// Static and readonly, so one lock object is shared by every Rshell instance in the
        /// AppDomain.
        /// </summary>
        private static readonly Object licenseManagerLock = new Object();

        /******************************************************
           Licensing Code Ends
        *******************************************************/

        public Rshell() : this((IContainer) null, (string) null) {}
        /// <summary>
        /// The three shorter constructors chain to the two-argument one, passing null for whatever
        /// they omit, so all setup lives in that one constructor.
        /// </summary>
        public Rshell(IContainer container) : this(container, (string) null) {}
        public Rshell(string initstr) : this((IContainer) null, initstr) { }
        public Rshell(IContainer container, string initstr) {
            // Adding to a container makes the container's own Dispose dispose this component as
            // well; with null, the caller must dispose it.
            if (container != null) container.Add(this);
            // Keeps initstr for the license check that runs after obj is set up.
            String origType = initstr;

            try {
                // this is passed for both constructor arguments.
                obj = new ipw61ek(this, this);
                // These calls go to the same obj members that the FirewallHost, FirewallPassword,
                // FirewallPort, FirewallType, FirewallUser, LocalUser, RemoteHost, RemoteUser and
                // Timeout setters use. They give those settings empty-string, zero and 60 starting
                // values. LocalHost, LocalPort, RemotePort, Command, EOL and ErrEOL are not
                // assigned here.
                obj.br(ipw61s.e(""));
                obj.bn(ipw61s.e(""));
                obj.dr(0);
                obj.dt(0);
                obj.bm(ipw61s.e(""));
                obj.o(ipw61s.e(""));
                obj.bq(ipw61s.e(""));
                obj.p(ipw61s.e(""));
                // 60 matches the DefaultValue attribute on Timeout; the attribute itself sets
                // nothing at run time.
                obj.a2(60);
            }
            catch (ipw61bn e) {
            }
            // Any ipw61bn thrown during the setup above has already been caught and dropped, so
            // the license check runs either way. A null initstr is passed on as an empty string.
            if (origType != null) {
                ipw61c8.checkLicense(21, typeof(Rshell), origType);
            } else {
                ipw61c8.checkLicense(21, typeof(Rshell), "");
            }
        }

        /// <summary>
        /// Releases obj; Dispose(bool) is the only caller.
        /// </summary>
        private void MyDispose() {
            obj.Dispose();
        }

        /// <summary>
        /// obj is disposed whatever the disposing flag says. The finally makes base.Dispose run
        /// even when obj.Dispose throws, and that exception still propagates afterwards.
        /// </summary>
        protected override void Dispose(bool disposing) {
          try {
            this.MyDispose();
          }
          finally {
            base.Dispose(disposing);
          }
        }

        /// <summary> This property displays general information about the product.<summary>
        public string About {
            // The getter returns an empty string on every read, and the setter below discards the
            // value assigned to it.
            get {
                String origType = "";

                return origType;
            }

            set {
            }
        }

        /// <summary>
        /// Each add and remove accessor is MethodImplOptions.Synchronized, which locks on this
        /// Rshell instance, so two threads subscribing at once cannot overwrite each other's
        /// Combine or Remove result. The other five events repeat this pattern.
        /// </summary>
        public event OnConnectedHandler OnConnected {
          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          add {
            // Delegate.Combine with a null current value returns just the new handler; adding the
            // same handler twice makes it run twice per raise.
            mOnConnected = (OnConnectedHandler) System.Delegate.Combine(mOnConnected, value);
          }

          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          remove {
            // Delegate.Remove drops the last matching occurrence and returns null once the list is
            // empty; removing a handler that was never added leaves the list as it was.
            mOnConnected = (OnConnectedHandler) System.Delegate.Remove(mOnConnected, value);
          }
        }

        public event OnConnectionStatusHandler OnConnectionStatus {
          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          add {
            mOnConnectionStatus = (OnConnectionStatusHandler) System.Delegate.Combine(mOnConnectionStatus, value);
          }

          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          remove {
            mOnConnectionStatus = (OnConnectionStatusHandler) System.Delegate.Remove(mOnConnectionStatus, value);
          }
        }

        public event OnDisconnectedHandler OnDisconnected {
          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          add {
            mOnDisconnected = (OnDisconnectedHandler) System.Delegate.Combine(mOnDisconnected, value);
          }

          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          remove {
            mOnDisconnected = (OnDisconnectedHandler) System.Delegate.Remove(mOnDisconnected, value);
          }
        }

        public event OnErrorHandler OnError {
          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          add {
            mOnError = (OnErrorHandler) System.Delegate.Combine(mOnError, value);
          }

          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          remove {
            mOnError = (OnErrorHandler) System.Delegate.Remove(mOnError, value);
          }
        }

        public event OnStderrHandler OnStderr {
          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          add {
            mOnStderr = (OnStderrHandler) System.Delegate.Combine(mOnStderr, value);
          }

          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          remove {
            mOnStderr = (OnStderrHandler) System.Delegate.Remove(mOnStderr, value);
          }
        }

        public event OnStdoutHandler OnStdout {
          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          add {
            mOnStdout = (OnStdoutHandler) System.Delegate.Combine(mOnStdout, value);
          }

          [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
          remove {
            mOnStdout = (OnStdoutHandler) System.Delegate.Remove(mOnStdout, value);
          }
        }

        /// <summary>
        /// Raises OnConnected; the args object is built only when there is a subscriber. If a
        /// handler throws, the exception is wrapped in an ipw61bn. That wrapper is thrown back to
        /// the caller of this callback when obj.hh() is false and dropped when it is true. Handlers
        /// later in the multicast list do not run after a throw in either case. The other five
        /// callbacks follow the same steps.
        /// </summary>
        void nsoftware.core.ipw61bl.aq(int statusCode, ipw61s description) {
          if (mOnConnected != null) {
            RshellConnectedEventArgs e = new RshellConnectedEventArgs();
            e._StatusCode = statusCode;
            e._Description = ipw61s.c(description);
            try {
              mOnConnected(this, e);
            }
            catch (Exception ex) {
              ipw61bn ex2 = new ipw61bn(ex);
              if (!obj.hh()) {
                throw ex2;
              }
            }
          }
        }

        /// <summary>
        /// This three-argument aq feeds OnConnectionStatus; aq(int, ipw61s) feeds OnConnected and
        /// aq(byte[], bool) feeds OnStderr, and only their parameter types tell them apart.
        /// </summary>
        void nsoftware.core.ipw61bl.aq(ipw61s connectionEvent, int statusCode, ipw61s description) {
          if (mOnConnectionStatus != null) {
            RshellConnectionStatusEventArgs e = new RshellConnectionStatusEventArgs();
            e._ConnectionEvent = ipw61s.c(connectionEvent);
            e._StatusCode = statusCode;
            e._Description = ipw61s.c(description);
            try {
              mOnConnectionStatus(this, e);
            }
            catch (Exception ex) {
              ipw61bn ex2 = new ipw61bn(ex);
              if (!obj.hh()) {
                throw ex2;
              }
            }
          }
        }

        /// <summary>
        /// ar(int, ipw61s) feeds OnDisconnected, while ar(byte[], bool) further down feeds
        /// OnStdout.
        /// </summary>
        void nsoftware.core.ipw61bl.ar(int statusCode, ipw61s description) {
          if (mOnDisconnected != null) {
            RshellDisconnectedEventArgs e = new RshellDisconnectedEventArgs();
            e._StatusCode = statusCode;
            e._Description = ipw61s.c(description);
            try {
              mOnDisconnected(this, e);
            }
            catch (Exception ex) {
              ipw61bn ex2 = new ipw61bn(ex);
              if (!obj.hh()) {
                throw ex2;
              }
            }
          }
        }

        /// <summary>
        /// The @ prefix lets the C# keyword as serve as a method name; this callback feeds OnError
        /// with the code and the converted description.
        /// </summary>
        void nsoftware.core.ipw61bl.@as(int errorCode, ipw61s description) {
          if (mOnError != null) {
            RshellErrorEventArgs e = new RshellErrorEventArgs();
            e._ErrorCode = errorCode;
            e._Description = ipw61s.c(description);
            try {
              mOnError(this, e);
            }
            catch (Exception ex) {
              ipw61bn ex2 = new ipw61bn(ex);
              if (!obj.hh()) {
                throw ex2;
              }
            }
          }
        }

        /// <summary>
        /// The incoming byte array and EOL flag are handed to the args as they are. The
        /// description-carrying callbacks instead pass their ipw61s arguments through ipw61s.c.
        /// </summary>
        void nsoftware.core.ipw61bl.aq(byte[] text, bool EOL) {
          if (mOnStderr != null) {
            RshellStderrEventArgs e = new RshellStderrEventArgs();
            e._TextB = text;
            e._EOL = EOL;
            try {
              mOnStderr(this, e);
            }
            catch (Exception ex) {
              ipw61bn ex2 = new ipw61bn(ex);
              if (!obj.hh()) {
                throw ex2;
              }
            }
          }
        }

        /// <summary>
        /// Same steps as the Stderr callback above, delivered through OnStdout instead.
        /// </summary>
        void nsoftware.core.ipw61bl.ar(byte[] text, bool EOL) {
          if (mOnStdout != null) {
            RshellStdoutEventArgs e = new RshellStdoutEventArgs();
            e._TextB = text;
            e._EOL = EOL;
            try {
              mOnStdout(this, e);
            }
            catch (Exception ex) {
              ipw61bn ex2 = new ipw61bn(ex);
              if (!obj.hh()) {
                throw ex2;
              }
            }
          }
        }
        /// <summary> Returns the number of Data Bytes sent over the network.<summary>
        [DefaultValue(0)]
        public int BytesSent {
            // The getters call obj without a try block, so an ipw61bn thrown while reading reaches
            // the caller unwrapped, unlike in the setters and methods.
            get {
              int retVal = obj.gx();
              return retVal;
            }
        }
        /// <summary> Specify the command that the server will perform.<summary>
        [DefaultValue("")]
        public string Command {
            get {
              // Command is read through em and written through t, while Execute passes its own
              // argument to obj.u; setting Command does not go through Execute.
              String retVal = ipw61s.c(obj.em());
              return retVal;
            }

            set {
              // Every setter and method below catches ipw61bn and rethrows it as
              // BribeNexRshellException, so callers only need to catch that type.
              try {
                obj.t(ipw61s.e(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> True if connected; False otherwise.<summary>
        [DefaultValue(false)]
        public bool Connected {
            get {
              // Read through f5 and written through ch, two separate obj members.
              bool retVal = obj.f5();
              return retVal;
            }

            set {
              try {
                obj.ch(value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The end-of-line byte.<summary>
        public byte[] EOLB {
            get {
              // EOLB hands back the byte array from gv without conversion; the EOL string form
              // below wraps the same members.
              byte[] retVal = obj.gv();
              return retVal;
            }

            set {
              try {
                obj.d7(value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The end-of-line byte.<summary>
        public string EOL {
            // EOL and EOLB read through the same gv and write through the same d7, so they are two
            // views of one value; the string form only adds ipw61p.b on read and ipw61p.a on
            // write.
            get {
              String retVal = ipw61p.b(obj.gv());
              return retVal;
            }

            set {
              try {
                obj.d7(ipw61p.a(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The end-of-line byte.<summary>
        public void SetEOL(byte[] value, int offset, int length) {
          // No bounds check is made here; value, offset and length go to obj.bz unchanged, without
          // going through d7 as the EOL setters do.
          try {
            obj.bz(value, offset, length);
          }
          catch (ipw61bn e) {
            throw new BribeNexRshellException(e);
          }
        }
        /// <summary> The contents of the Stderr end-of-line byte.<summary>
        public byte[] ErrEOLB {
            // ErrEOLB, ErrEOL and SetErrEOL follow the EOL pattern through ek and dz, and through
            // bv for the offset-and-length form.
            get {
              byte[] retVal = obj.ek();
              return retVal;
            }

            set {
              try {
                obj.dz(value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The contents of the Stderr end-of-line byte.<summary>
        public string ErrEOL {
            get {
              String retVal = ipw61p.b(obj.ek());
              return retVal;
            }

            set {
              try {
                obj.dz(ipw61p.a(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The contents of the Stderr end-of-line byte.<summary>
        public void SetErrEOL(byte[] value, int offset, int length) {
          try {
            obj.bv(value, offset, length);
          }
          catch (ipw61bn e) {
            throw new BribeNexRshellException(e);
          }
        }
        /// <summary> Displays the full error message from the last error.<summary>
        [DefaultValue("")]
        public string ErrorMessage {
            get {
              // Read-only; there is no setter, so the text can only change inside obj.
              String retVal = ipw61s.c(obj.ej());
              return retVal;
            }
        }
        /// <summary> The host name of the resolved firewall or a firewall in a chained firewall configuration.<summary>
        [DefaultValue("")]
        public string FirewallHost {
            // The five Firewall setters use the same obj members the constructor calls, so
            // assigning an empty string or 0 brings a setting back to its starting value.
            get {
              String retVal = ipw61s.c(obj.gz());
              return retVal;
            }

            set {
              try {
                obj.br(ipw61s.e(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> This property is used to supply a password if authentication is required.<summary>
        [DefaultValue("")]
        public string FirewallPassword {
            get {
              String retVal = ipw61s.c(obj.g6());
              return retVal;
            }

            set {
              try {
                obj.bn(ipw61s.e(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The transmission port on the firewall through which the connection is made.<summary>
        [DefaultValue(0)]
        public int FirewallPort {
            get {
              int retVal = obj.g3();
              return retVal;
            }

            set {
              try {
                obj.dr(value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The type of firewall to connect through.<summary>
        [DefaultValue(0)]
        public RshellFirewallTypes FirewallType {
            get {
              // The int from obj is cast without any check, so a number that no
              // RshellFirewallTypes member defines comes back as that bare numeric enum value.
              // Likewise, the setter passes something like (RshellFirewallTypes)99 straight to
              // obj.dt.
              RshellFirewallTypes retVal = (RshellFirewallTypes) obj.g9();
              return retVal;
            }

            set {
              try {
                obj.dt((int) value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> This property is used to supply a username if authentication is required<summary>
        [DefaultValue("")]
        public string FirewallUser {
            get {
              String retVal = ipw61s.c(obj.gp());
              return retVal;
            }

            set {
              try {
                obj.bm(ipw61s.e(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> If specified, the control will bind to the given interface.<summary>
        [DefaultValue("")]
        public string LocalHost {
            get {
              String retVal = ipw61s.c(obj.gq());
              return retVal;
            }

            set {
              try {
                // LocalHost and LocalPort get no starting value from the constructor, unlike the
                // other string and port settings above.
                obj.bo(ipw61s.e(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> If specified, Rshell will bind to the given local port.<summary>
        [DefaultValue(0)]
        public int LocalPort {
            get {
              int retVal = obj.gr();
              return retVal;
            }

            set {
              try {
                obj.du(value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The username for LOCAL system.<summary>
        [DefaultValue("")]
        public string LocalUser {
            get {
              String retVal = ipw61s.c(obj.d9());
              return retVal;
            }

            set {
              try {
                obj.o(ipw61s.e(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The address of the remote host.<summary>
        [DefaultValue("")]
        public string RemoteHost {
            get {
              String retVal = ipw61s.c(obj.f6());
              return retVal;
            }

            set {
              try {
                obj.bq(ipw61s.e(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The Port for REMOTE computer RSH/REXEC service. Defaults to 514.<summary>
        [DefaultValue(514)]
        public int RemotePort {
            get {
              // DefaultValue(514) only tells designers and serializers which value counts as the
              // default. The constructor never calls dv, so the first value read comes from obj.
              int retVal = obj.f7();
              return retVal;
            }

            set {
              try {
                obj.dv(value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The username for REMOTE system.<summary>
        [DefaultValue("")]
        public string RemoteUser {
            get {
              String retVal = ipw61s.c(obj.d8());
              return retVal;
            }

            set {
              try {
                obj.p(ipw61s.e(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The contents of the Stdin channel.<summary>
        public byte[] StdinB {
            set {
              try {
                // Stdin, StdinB and SetStdin have no getter. StdinB and Stdin both write through
                // dy, Stdin after ipw61p.a converts the string, while SetStdin sends an
                // offset-and-length slice through bu.
                obj.dy(value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The contents of the Stdin channel.<summary>
        public string Stdin {
            set {
              try {
                obj.dy(ipw61p.a(value));
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> The contents of the Stdin channel.<summary>
        public void SetStdin(byte[] value, int offset, int length) {
          try {
            obj.bu(value, offset, length);
          }
          catch (ipw61bn e) {
            throw new BribeNexRshellException(e);
          }
        }
        /// <summary> Determines the timeout period in seconds for the method.<summary>
        [DefaultValue(60)]
        public int Timeout {
            get {
              // Starts at 60 because the constructor calls a2(60), the same member this setter
              // uses.
              int retVal = obj.ab();
              return retVal;
            }

            set {
              try {
                obj.a2(value);
              }
              catch (ipw61bn e) {
                throw new BribeNexRshellException(e);
              }
            }
        }
        /// <summary> Sets or retrieves a configuration setting.<summary>
        /// <param name="configurationString"> A string containing the configuration setting to set or retrieve.<param>
        public string Config(string configurationString) {
          try {
            // The setting string goes in through ipw61s.e and the answer comes back through
            // ipw61s.c, so the same call serves both setting and reading a value.
            return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
          }
          catch (ipw61bn e) {
            throw new BribeNexRshellException(e);
          }
        }
        /// <summary> Closes the connection.</summary>
        public void Disconnect() {
          try {
            obj.e2();
          }
          catch (ipw61bn e) {
            throw new BribeNexRshellException(e);
          }
        }
        /// <summary> Processes events from the internal message queue.</summary>
        public void DoEvents() {
          try {
            // Runs synchronously on the calling thread; any ipw61bl callback it causes runs the
            // event handlers on this thread too.
            obj.ha();
          }
          catch (ipw61bn e) {
            throw new BribeNexRshellException(e);
          }
        }
        /// <summary> Executes a command on a remote computer.</summary>
        /// <param name="command"> The command to be executed on the remote computer.<param>
        public void Execute(string command) {
          try {
            obj.u(ipw61s.e(command));
          }
          catch (ipw61bn e) {
            throw new BribeNexRshellException(e);
          }
        }
        /// <summary> Sends a string of characters to the remote host.</summary>
        /// <param name="text"> The text to be sent.<param>
        public void Send(byte[] text) {
          try {
            // The byte array goes to obj.d0 without conversion, unlike Execute, whose string is
            // passed through ipw61s.e first.
            obj.d0(text);
          }
          catch (ipw61bn e) {
            throw new BribeNexRshellException(e);
          }
        }

    }

}

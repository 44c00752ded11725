using System;
using System.ComponentModel;
using nsoftware.BribeNex;

namespace nsoftware.BribeNex {
	/// <summary>
	///   The Rexec component is used to execute commands remotely.
	/// </summary>
	/// <remarks>
	/// 	<para>
	/// 	The Rexec component is used to execute commands on hosts running a
	/// 	REXEC server. Once connected, the component will send the Command,
	/// 	and return the output from that command.
	/// 	</para>
	/// 	<para>
	/// 	Authentication is handled with a username and password. The component
	/// 	uses cleartext authentication.
	/// 	</para>
	/// 	<para>
	///   Responses are shown in the stdout and stderr events.
	/// 	</para>
	/// </remarks>
	public class Rexec : System.ComponentModel.Component, nsoftware.core.ipw61bq {
		/// <summary>
		/// This lock is never read or written anywhere in this file.
		/// </summary>
		private static readonly object licenseManagerLock = new object();

		
		#region attribs

		/// <summary>
		/// Every property, method and event callback forwards to this one instance. It is created
		/// once in the constructor and released in Dispose. The component is handed to it, and
		/// Rexec implements ipw61bq, whose members below raise the public events.
		/// </summary>
		internal nsoftware.core.ipw61a3 obj;

		#endregion

		#region gethttpctx

		private static object GetHttpContextBase()
        {
			object ctx = null;
			
            return ctx;
        }

		private static object GetHttpContext()
		{
			try
			{
            	return GetHttpContextBase();
			}
			catch
			{
				return null;
			}
		}

        private static bool FromLocalHostBase()
        {
            bool islocal = false;

            return islocal;
        }

		private static bool FromLocalHost()
		{
			try
			{
				return FromLocalHostBase();
			}
			catch
			{
				return false;
			}
		}

		#endregion

		/// <summary>
		///   Creates an instance of Rexec.
		/// </summary>
		public Rexec() : this(null, null)
		{
		}

		/// <summary>
		///   Creates an instance of Rexec.
		/// </summary>
		public Rexec(System.ComponentModel.IContainer container) : this(container, null)
		{
		}

		/// <summary>
		///   Creates an instance of Rexec with a license key.
		/// </summary>
		public Rexec(string initstr) : this(null, initstr)
		{
		}


		/// <summary>
		///   Creates an instance of Rexec with a license key.
		/// </summary>
		public Rexec(System.ComponentModel.IContainer container, string initstr)
		{
			if (container != null) container.Add(this);
			string istr = initstr;
			// Seeds the starting property values. An ipw61bn thrown here is swallowed, so
			// construction still completes; any seeding calls after the one that threw are then
			// skipped.
			try
			{
				obj = new nsoftware.core.ipw61a3(this, this);
				obj.br(nsoftware.core.j2cs.ipw61s.e(""));
				obj.bn(nsoftware.core.j2cs.ipw61s.e(""));
				obj.dr(0);
				obj.dt(0);
				obj.bm(nsoftware.core.j2cs.ipw61s.e(""));
				obj.bq(nsoftware.core.j2cs.ipw61s.e(""));
				obj.p(nsoftware.core.j2cs.ipw61s.e(""));
				obj.o(nsoftware.core.j2cs.ipw61s.e(""));
				// Timeout starts at 60, matching the DefaultValue(60) on Timeout. The designer
				// does not serialize a property whose value equals its DefaultValue, so the two
				// must stay in step.
				obj.a2(60);
			}
			catch(nsoftware.core.ipw61bn) {
			}
			// This runs whether or not seeding above failed. A null key is passed on as an empty
			// string, so ipw61c8.y never gets null from here.
			if (initstr != null)
				nsoftware.core.ipw61c8.checkLicense(22, typeof(Rexec), istr);
			else
				nsoftware.core.ipw61c8.checkLicense(22, typeof(Rexec), "");
		}

		private void MyDispose()
		{
			obj.Dispose();
		}

		protected override void Dispose(bool disposing) 
		{
			// The finally makes sure the base Component is still disposed if obj.Dispose throws.
			// This path also runs when disposing is false.
			try 
			{
				MyDispose();
			} 
			finally 
			{
				base.Dispose(disposing);
			}
		}

		#region Properties

		/// <summary>
		///   Information about the component.
		/// </summary>
		public string About {
			get {
				string val = "";
				return val;
			}
			set {
			}
		}

		#endregion

		#region Events

		/// <summary>
		///   Fired when a connection completes (successfully or not).
		/// </summary>
		public event OnConnectedHandler OnConnected;
		public delegate void OnConnectedHandler(object sender, RexecConnectedEventArgs e);

		/// <summary>
		///   Fired to indicate changes in the connection state.
		/// </summary>
		public event OnConnectionStatusHandler OnConnectionStatus;
		public delegate void OnConnectionStatusHandler(object sender, RexecConnectionStatusEventArgs e);

		/// <summary>
		///   Fired when a connection is closed.
		/// </summary>
		public event OnDisconnectedHandler OnDisconnected;
		public delegate void OnDisconnectedHandler(object sender, RexecDisconnectedEventArgs e);

		/// <summary>
		///   Information about errors during data delivery.
		/// </summary>
		public event OnErrorHandler OnError;
		public delegate void OnErrorHandler(object sender, RexecErrorEventArgs e);

		/// <summary>
		///   Returns output from the standard error stream of the command.
		/// </summary>
		public event OnStderrHandler OnStderr;
		public delegate void OnStderrHandler(object sender, RexecStderrEventArgs e);

		/// <summary>
		///   Returns ouput from the standard output stream of the command.
		/// </summary>
		public event OnStdoutHandler OnStdout;
		public delegate void OnStdoutHandler(object sender, RexecStdoutEventArgs e);

		// Implement the ipw61bq interface to raise the events
		void nsoftware.core.ipw61bq.a(int statusCode, nsoftware.core.j2cs.ipw61s description) {
			// With no handler attached, no event args are built and nothing is raised.
			if (OnConnected != null) {
				RexecConnectedEventArgs e = new RexecConnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = nsoftware.core.j2cs.ipw61s.c(description);
				// A handler's exception is wrapped in ipw61bn. It is rethrown only when obj.hh()
				// returns false; otherwise it is dropped. Every raiser below follows the same
				// rule.
				try {
					OnConnected(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.ipw61bn exception = new nsoftware.core.ipw61bn(ex);
					if (!obj.hh())
						throw exception;
				}
			}
		}

		/// <summary>
		/// This three-argument overload of a raises OnConnectionStatus. Both strings go through
		/// ipw61s.c before the handler sees them.
		/// </summary>
		void nsoftware.core.ipw61bq.a(nsoftware.core.j2cs.ipw61s connectionEvent, int statusCode, nsoftware.core.j2cs.ipw61s description) {
			if (OnConnectionStatus != null) {
				RexecConnectionStatusEventArgs e = new RexecConnectionStatusEventArgs();
				e._ConnectionEvent = nsoftware.core.j2cs.ipw61s.c(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = nsoftware.core.j2cs.ipw61s.c(description);
				try {
					OnConnectionStatus(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.ipw61bn exception = new nsoftware.core.ipw61bn(ex);
					if (!obj.hh())
						throw exception;
				}
			}
		}

		void nsoftware.core.ipw61bq.b(int statusCode, nsoftware.core.j2cs.ipw61s description) {
			if (OnDisconnected != null) {
				RexecDisconnectedEventArgs e = new RexecDisconnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = nsoftware.core.j2cs.ipw61s.c(description);
				try {
					OnDisconnected(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.ipw61bn exception = new nsoftware.core.ipw61bn(ex);
					if (!obj.hh())
						throw exception;
				}
			}
		}

		/// <summary>
		/// Raises OnError with an error code rather than a status code; the description is
		/// converted with ipw61s.c.
		/// </summary>
		void nsoftware.core.ipw61bq.c(int errorCode, nsoftware.core.j2cs.ipw61s description) {
			if (OnError != null) {
				RexecErrorEventArgs e = new RexecErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = nsoftware.core.j2cs.ipw61s.c(description);
				try {
					OnError(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.ipw61bn exception = new nsoftware.core.ipw61bn(ex);
					if (!obj.hh())
						throw exception;
				}
			}
		}

		/// <summary>
		/// Output arrives as bytes. The args hold this same array reference, and EOL is passed
		/// through unchanged.
		/// </summary>
		void nsoftware.core.ipw61bq.a(byte[] text, bool EOL) {
			if (OnStderr != null) {
				RexecStderrEventArgs e = new RexecStderrEventArgs();
				e._TextB = text;
				e._EOL = EOL;
				try {
					OnStderr(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.ipw61bn exception = new nsoftware.core.ipw61bn(ex);
					if (!obj.hh())
						throw exception;
				}
			}
		}

		/// <summary>
		/// The same as the stderr raiser, but for OnStdout.
		/// </summary>
		void nsoftware.core.ipw61bq.b(byte[] text, bool EOL) {
			if (OnStdout != null) {
				RexecStdoutEventArgs e = new RexecStdoutEventArgs();
				e._TextB = text;
				e._EOL = EOL;
				try {
					OnStdout(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.ipw61bn exception = new nsoftware.core.ipw61bn(ex);
					if (!obj.hh())
						throw exception;
				}
			}
		}

		#endregion

		/// <summary>
		///   Returns the number of bytes sent in the last command.
		/// </summary>
		[DefaultValue(0)]
		public int BytesSent {
			get {
				int val = obj.gx();
				return val;
			}
		}

		/// <summary>
		///   The command to be executed.
		/// </summary>
		/// <remarks>
		/// 	This is the command that will be executed by the remote server.
		/// </remarks>
		[DefaultValue("")]
		public string Command {
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.em());
				return val;
			}
			set {
				// Any ipw61bn from obj is rethrown as BribeNexRexecException. Every setter and
				// method below wraps the same way, so callers only see the public exception type.
				try {
					obj.t(nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   Reflects whether the component is connected.
		/// </summary>
		[DefaultValue(false)]
		public bool Connected {
			get {
				bool val = obj.f5();
				return val;
			}
			set {
				// The getter reads through a different member (f5), so it reports obj's state
				// rather than echoing the last value assigned.
				try {
					obj.ch(value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The end of line character used in outgoing commands.
		/// </summary>
		public byte[] EOLB {
			// EOLB and EOL share one value through obj.gv and obj.d7, so setting either changes
			// what the other returns.
			get {
				byte[] val = obj.gv();
				return val;
			}
			set {
				try {
					obj.d7(value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		/// This is the string view of EOLB, converted with ipw61p in both directions.
		/// </summary>
		public string EOL {
			get {
				string val = nsoftware.core.j2cs.ipw61p.b(obj.gv());
				return val;
			}
			set {
				try {
					obj.d7(nsoftware.core.j2cs.ipw61p.a(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		/// Takes length bytes of value starting at offset, through obj.bz rather than the d7
		/// setter.
		/// </summary>
		public void SetEOL(byte[] value, int offset, int length) {
			try {
				obj.bz(value, offset, length);
			}
			catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexRexecException(e);
			}
		}

		/// <summary>
		///   The end of line character used in the stderr stream.
		/// </summary>
		public byte[] ErrEOLB {
			// ErrEOLB and ErrEOL share one value through obj.ek and obj.dz, so setting either
			// changes the other.
			get {
				byte[] val = obj.ek();
				return val;
			}
			set {
				try {
					obj.dz(value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		public string ErrEOL {
			get {
				string val = nsoftware.core.j2cs.ipw61p.b(obj.ek());
				return val;
			}
			set {
				try {
					obj.dz(nsoftware.core.j2cs.ipw61p.a(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		/// Takes length bytes of value starting at offset, through obj.bv.
		/// </summary>
		public void SetErrEOL(byte[] value, int offset, int length) {
			try {
				obj.bv(value, offset, length);
			}
			catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexRexecException(e);
			}
		}

		/// <summary>
		///   A description of the last error that occurred.
		/// </summary>
		[DefaultValue("")]
		public string ErrorMessage {
			// This property is read-only and has no setter.
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.ej());
				return val;
			}
		}

		/// <summary>
		///   The host name of the firewall (optional).
		/// </summary>
		/// <remarks>
		/// If a FirewallHost is specified, the component will connect and authenticate
		/// through the specified host. For no firewall, leave FirewallHost blank (the default).
		/// </remarks>
		[DefaultValue("")]
		public string FirewallHost {
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.gz());
				return val;
			}
			set {
				try {
					obj.br(nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   A password if authentication is to be used when connecting through the firewall.
		/// </summary>
		/// <remarks>
		/// If no authentication is to be used, leave this and FirewallUser blank.
		/// </remarks>
		[DefaultValue("")]
		public string FirewallPassword {
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.g6());
				return val;
			}
			set {
				try {
					obj.bn(nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The TCP port for the FirewallHost. (optional).
		/// </summary>
		[DefaultValue(0)]
		public int FirewallPort {
			get {
				int val = obj.g3();
				return val;
			}
			set {
				try {
					obj.dr(value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The type of firewall.
		/// </summary>
		[DefaultValue(RexecFirewallTypes.ftNone)]
		public RexecFirewallTypes FirewallType {
			get {
				// Casting between int and an enum does no range check, so a stored int outside
				// RexecFirewallTypes comes back as an unnamed enum value, not an error.
				RexecFirewallTypes val = (RexecFirewallTypes)obj.g9();
				return val;
			}
			set {
				try {
					obj.dt((int)value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   A username if authentication is to be used when connecting through the firewall.
		/// </summary>
		/// <remarks>
		/// If no authentication is to be used, leave this and FirewallPassword blank.
		/// </remarks>
		[DefaultValue("")]
		public string FirewallUser {
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.gp());
				return val;
			}
			set {
				try {
					obj.bm(nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The name of the localhost.
		/// </summary>
		/// <remarks>
		/// This property allows you to specify the local hostname used for authentication.
		/// </remarks>
		[DefaultValue("")]
		public string LocalHost {
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.gq());
				return val;
			}
			set {
				try {
					obj.bo(nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The source port for connections.
		/// </summary>
		/// <remarks>
		/// This property allows you to specify a specific port as the source port the component will use for connections.
		/// </remarks>
		[DefaultValue(0)]
		public int LocalPort {
			get {
				int val = obj.gr();
				return val;
			}
			set {
				try {
					obj.du(value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The name of the remote host to connect to (String).
		/// </summary>
		/// <remarks>
		///   The name of the remote host to connect to (String).<br/>
		/// </remarks>
		[DefaultValue("")]
		public string RemoteHost {
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.f6());
				return val;
			}
			set {
				try {
					obj.bq(nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The password for the remote user.
		/// </summary>
		[DefaultValue("")]
		public string RemotePassword {
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.d8());
				return val;
			}
			set {
				try {
					obj.p(nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The port on which the remote server is listening.
		/// </summary>
		[DefaultValue(512)]
		public int RemotePort {
			get {
				int val = obj.f7();
				return val;
			}
			set {
				try {
					obj.dv(value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   The username for the remote user.
		/// </summary>
		[DefaultValue("")]
		public string RemoteUser {
			get {
				string val = nsoftware.core.j2cs.ipw61s.c(obj.d9());
				return val;
			}
			set {
				try {
					obj.o(nsoftware.core.j2cs.ipw61s.e(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		///   Data to be sent to the standard input stream of the executed command
		/// </summary>
		public byte[] StdinB {
			// This property is write-only. StdinB and Stdin both go through obj.dy; only the slice
			// form SetStdin uses obj.bu.
			set {
				try {
					obj.dy(value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		public string Stdin {
			set {
				try {
					obj.dy(nsoftware.core.j2cs.ipw61p.a(value));
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary>
		/// Sends length bytes of value starting at offset.
		/// </summary>
		public void SetStdin(byte[] value, int offset, int length) {
			try {
				obj.bu(value, offset, length);
			}
			catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexRexecException(e);
			}
		}

		/// <summary>
		///   A timeout for the component.
		/// </summary>
		/// <remarks>
		///  If this property is set to a positive value, the component will wait for the operation to complete
		///  before returning control.
		///
		///  If this property is set to 0, the component will not block. Instead, it will fire the Connected event
		///  when the connection completes. At this point, if the StatusCode parameter of the event is 0 (success), data
		///  exchange may commence.
		/// </remarks>
		[DefaultValue(60)]
		public int Timeout {
			get {
				int val = obj.ab();
				return val;
			}
			set {
				try {
					// This is the same call the constructor uses to seed 60.
					obj.a2(value);
				}
				catch(nsoftware.core.ipw61bn e) {
					throw new BribeNexRexecException(e);
				}
			}
		}

		/// <summary> 
		///    Sets or retrieves a configuration setting.
		/// </summary>
		/// <remarks>
		/// This method is provided to give you direct access to the components configuration settings for more advanced usage.
		/// </remarks>
		/// <returns>Returns the current setting of the configuration setting specified.</returns>
		public string Config(string configurationString) {
			try {
				// Both the setting string and the reply are converted with ipw61s.
				return nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e(configurationString)));
			}
			catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexRexecException(e);
			}
		}

		/// <summary> 
		///    Disconnects from the server.
		/// </summary>
		/// <remarks>
		/// This method disconnects from the remote host.
		/// </remarks>
		public void Disconnect() {
			try {
				obj.e2();
			}
			catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexRexecException(e);
			}
		}

		/// <summary> 
		///    Processes events from the internal message queue.
		/// </summary>
		public void DoEvents() {
			try {
				obj.ha();
			}
			catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexRexecException(e);
			}
		}

		/// <summary> 
		///    Executes the command.
		/// </summary>
		/// <remarks>
		/// Settings for the component should already be configured prior to calling this method.
		/// </remarks>
		/// <param name="command">The command.</param>
		public void Execute(string command) {
			try {
				// The argument goes to obj.u, which is a separate call from the Command setter
				// (obj.t).
				obj.u(nsoftware.core.j2cs.ipw61s.e(command));
			}
			catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexRexecException(e);
			}
		}

		/// <summary> 
		///    Sends data to the remote process.
		/// </summary>
		/// <param name="text">The data to be sent.</param>
		public void Send(byte[] text) {
			try {
				// The bytes are passed as given; no end-of-line conversion happens here.
				obj.d0(text);
			}
			catch(nsoftware.core.ipw61bn e) {
				throw new BribeNexRexecException(e);
			}
		}

	}
}

/*
 * Puts a .NET Component face on one inner ipw61x object: each property and method forwards to it,
 * with strings going in through ipw61s.e and coming out through ipw61s.c. Calls made on the
 * explicit ipw61b1 members build the matching event-args object and raise the public event. Every
 * setter, every public method and the Attachments indexer turn an ipw61bn into
 * BribeNexFilemailerException. The constructor creates the inner object, the indexer over it and
 * the starting values before anything else can run, and Dispose releases the inner object.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
/// <summary>
/// Implements ipw61b1 explicitly, so its callback members stay off the public surface and can be
/// reached only through an ipw61b1 reference.
/// </summary>
public class Filemailer : Component, ipw61b1 {

	/// <summary>
	/// The single inner object behind every property, method and callback. The Attachments indexer
	/// is handed this same instance, so both see one state.
	/// </summary>
	internal ipw61x obj;
	private static readonly Object licenseManagerLock = new Object();
	private static Object GetHttpContextBase() { Object o = null; return o; }
	private static Object GetHttpContext() {
		try { return GetHttpContextBase(); } catch { return null; }
	}
	private static bool FromLocalHostBase() { bool retval = false; return retval; }
	private static bool FromLocalHost() {
		try { return FromLocalHostBase(); }
		catch { return false; }
	}
	/// <summary>
	/// The three shorter constructors fill the missing container or init string with null, so all
	/// setup happens in the four-argument constructor.
	/// </summary>
	public Filemailer() : this(null, null) {}
	public Filemailer(IContainer container) : this(container, null) {}
	public Filemailer(String initstr) : this(null, initstr) {}
	public Filemailer(IContainer container, String initstr) {
		// Adding to a container sites this component there, and the container disposes it when the
		// container itself is disposed. With no container, the caller must call Dispose.
		if (container != null) container.Add(this);
		String rtstr = initstr;
		try {
			// obj must exist before the indexer and the calls below, since each of them uses it.
			obj = new ipw61x(this, this);
			Attachments = new AttachmentsIndexer(obj);
			// Each call here is the one a property setter makes (cu is AttachmentCount, dq is
			// AuthMechanism, a2 is Timeout, and so on). These lines therefore put those properties
			// at their [DefaultValue] values: 60 for Timeout and zero or empty for the rest.
			// LocalHost, MailPort, MessageDate, MessageId, OtherHeaders, Password and User are not
			// set here. If any call throws ipw61bn, the catch skips the remaining calls without
			// raising.
			obj.cu(0);
			obj.dq(0);
			obj.ap(ipw61s.e(""));
			obj.ax(ipw61s.e(""));
			obj.an(ipw61s.e(""));
			obj.br(ipw61s.e(""));
			obj.bn(ipw61s.e(""));
			obj.dr(0);
			obj.dt(0);
			obj.bm(ipw61s.e(""));
			obj.af(ipw61s.e(""));
			obj.c7(0);
			obj.ag(ipw61s.e(""));
			obj.p(ipw61s.e(""));
			obj.c5(0);
			obj.ak(ipw61s.e(""));
			obj.ai(ipw61s.e(""));
			obj.at(ipw61s.e(""));
			obj.c4(0);
			obj.aj(ipw61s.e(""));
			obj.a2(60);
		} catch (ipw61bn e) {
		}
		// The license check runs after setup whether or not setup threw; a null init string is
		// sent as an empty one.
		if (rtstr != null)
			ipw61c8.checkLicense(41, typeof(Filemailer), rtstr);
		else
			ipw61c8.checkLicense(41, typeof(Filemailer), "");
	}

	private void MyDispose() {
		obj.Dispose();
	}

	/// <summary>
	/// MyDispose sits in try so that base.Dispose still runs from finally if the inner Dispose
	/// throws. The inner object is disposed whatever the disposing flag is.
	/// </summary>
	protected override void Dispose(bool disposing) {
		try {
			MyDispose();
		} finally {
			base.Dispose(disposing);
		}
	}

	public String About {
		get {
			String retval = "";
			return retval;
		}
		set {
		}
	}

	#region OnConnectionStatus Event

	public delegate void OnConnectionStatusHandler(object sender, FilemailerConnectionStatusEventArgs e);

	public event OnConnectionStatusHandler OnConnectionStatus;
	/// <summary>
	/// When no handler is attached, nothing is built or raised. A handler's exception is wrapped in
	/// ipw61bn and rethrown to whoever called this member only when obj.hh() returns false;
	/// otherwise it is dropped and the call returns normally. Every callback below follows this
	/// same pattern.
	/// </summary>
	void ipw61b1.cm(ipw61s connectionEvent, int statusCode, ipw61s description) {
		if (OnConnectionStatus != null) {
			FilemailerConnectionStatusEventArgs e = new FilemailerConnectionStatusEventArgs();
			e._ConnectionEvent = ipw61s.c(connectionEvent);
			e._StatusCode = statusCode;
			e._Description = ipw61s.c(description);
			try {
				OnConnectionStatus(this, e);
			} catch (Exception ex) {
				ipw61bn be = new ipw61bn(ex);
				if (!obj.hh())
					throw be;
			}
		}
	}
	#endregion
	#region OnEndTransfer Event

	public delegate void OnEndTransferHandler(object sender, FilemailerEndTransferEventArgs e);

	public event OnEndTransferHandler OnEndTransfer;
	/// <summary>
	/// The parameterless cm raises OnEndTransfer and the parameterless cn raises OnStartTransfer.
	/// These members differ only by name and signature, so exchanging the two would swap which
	/// event fires.
	/// </summary>
	void ipw61b1.cm() {
		if (OnEndTransfer != null) {
			FilemailerEndTransferEventArgs e = new FilemailerEndTransferEventArgs();
			try {
				OnEndTransfer(this, e);
			} catch (Exception ex) {
				ipw61bn be = new ipw61bn(ex);
				if (!obj.hh())
					throw be;
			}
		}
	}
	#endregion
	#region OnError Event

	public delegate void OnErrorHandler(object sender, FilemailerErrorEventArgs e);

	public event OnErrorHandler OnError;
	/// <summary>
	/// As in every callback here, a handler exception leaves as ipw61bn rather than
	/// BribeNexFilemailerException, unlike the property and method wrappers.
	/// </summary>
	void ipw61b1.cm(int errorCode, ipw61s description) {
		if (OnError != null) {
			FilemailerErrorEventArgs e = new FilemailerErrorEventArgs();
			e._ErrorCode = errorCode;
			e._Description = ipw61s.c(description);
			try {
				OnError(this, e);
			} catch (Exception ex) {
				ipw61bn be = new ipw61bn(ex);
				if (!obj.hh())
					throw be;
			}
		}
	}
	#endregion
	#region OnPITrail Event

	public delegate void OnPITrailHandler(object sender, FilemailerPITrailEventArgs e);

	public event OnPITrailHandler OnPITrail;
	/// <summary>
	/// direction is stored as the raw int; this class does no mapping to names or values.
	/// </summary>
	void ipw61b1.cn(int direction, ipw61s message) {
		if (OnPITrail != null) {
			FilemailerPITrailEventArgs e = new FilemailerPITrailEventArgs();
			e._Direction = direction;
			e._Message = ipw61s.c(message);
			try {
				OnPITrail(this, e);
			} catch (Exception ex) {
				ipw61bn be = new ipw61bn(ex);
				if (!obj.hh())
					throw be;
			}
		}
	}
	#endregion
	#region OnStartTransfer Event

	public delegate void OnStartTransferHandler(object sender, FilemailerStartTransferEventArgs e);

	public event OnStartTransferHandler OnStartTransfer;
	void ipw61b1.cn() {
		if (OnStartTransfer != null) {
			FilemailerStartTransferEventArgs e = new FilemailerStartTransferEventArgs();
			try {
				OnStartTransfer(this, e);
			} catch (Exception ex) {
				ipw61bn be = new ipw61bn(ex);
				if (!obj.hh())
					throw be;
			}
		}
	}
	#endregion
	#region OnTransfer Event

	public delegate void OnTransferHandler(object sender, FilemailerTransferEventArgs e);

	public event OnTransferHandler OnTransfer;
	/// <summary>
	/// bytesTransferred is copied as received; this class keeps no running total and does no range
	/// check.
	/// </summary>
	void ipw61b1.cm(long bytesTransferred) {
		if (OnTransfer != null) {
			FilemailerTransferEventArgs e = new FilemailerTransferEventArgs();
			e._BytesTransferred = bytesTransferred;
			try {
				OnTransfer(this, e);
			} catch (Exception ex) {
				ipw61bn be = new ipw61bn(ex);
				if (!obj.hh())
					throw be;
			}
		}
	}
	#endregion

	[DefaultValue(0)]
	public int AttachmentCount {
		get {
			// Getters read the inner object without the try/catch that the setters use, so only
			// setters here turn ipw61bn into BribeNexFilemailerException. The other properties
			// follow the same split.
			int retval = obj.d8();
			return retval;
		}
		set {
			try {
				obj.cu(value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	/// <summary>
	/// Set once by the constructor. The public Attachments setter can replace it, even with null,
	/// and that does not change obj.
	/// </summary>
	private AttachmentsIndexer _Attachments;
	/// <summary>
	/// Gives index access to attachment names, read and written through the inner object. Inner
	/// errors come out as BribeNexFilemailerException.
	/// </summary>
	public class AttachmentsIndexer {
		private ipw61x obj;
		/// <summary>
		/// Takes Object and casts, so anything but an ipw61x throws InvalidCastException here.
		/// Being internal, it can be called only inside this assembly, as the Filemailer
		/// constructor does.
		/// </summary>
		internal AttachmentsIndexer(Object obj) {
			this.obj = (ipw61x) obj;
		}
		/// <summary>
		/// Reads and writes go straight to obj for the given index, with no bounds check here.
		/// AttachmentCount and AddAttachment act on the same inner object.
		/// </summary>
		public String this[int index] {
			get {
				try {
					return ipw61s.c(obj.cw(index));
				} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
			}
			set {
				try {
					obj.h8(index, ipw61s.e(value));
				} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
			}
		}
	}

	public AttachmentsIndexer Attachments {
		get { return _Attachments; }
		set { _Attachments = value; }
	}

	[DefaultValue(0)]
	public FilemailerAuthMechanisms AuthMechanism {
		get {
			// The inner int is cast with no range check, so a value with no named member still
			// comes back as a FilemailerAuthMechanisms. The setter sends the enum's underlying
			// int. FirewallType, Importance, Priority and Sensitivity work the same way.
			FilemailerAuthMechanisms retval = (FilemailerAuthMechanisms) obj.gh();
			return retval;
		}
		set {
			try {
				obj.dq((int) value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String BCc {
		get {
			String retval = ipw61s.c(obj.fc());
			return retval;
		}
		set {
			try {
				obj.ap(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String Cc {
		get {
			String retval = ipw61s.c(obj.ek());
			return retval;
		}
		set {
			try {
				obj.ax(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	/// <summary>
	/// Write-only: with no getter, a command sent here cannot be read back through this class.
	/// </summary>
	[DefaultValue("")]
	public String Command {
		set {
			try {
				obj.al(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue(false)]
	public bool Connected {
		get {
			bool retval = obj.f5();
			return retval;
		}
		set {
			try {
				// The Connected setter calls obj.ch, a different inner member from those that
				// Connect and Disconnect call; this class does not tie them together.
				obj.ch(value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String DeliveryNotificationTo {
		get {
			String retval = ipw61s.c(obj.eo());
			return retval;
		}
		set {
			try {
				obj.an(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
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
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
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
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue(0)]
	public int FirewallPort {
		get {
			int retval = obj.g3();
			return retval;
		}
		set {
			try {
				obj.dr(value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue(0)]
	public FilemailerFirewallTypes FirewallType {
		get {
			FilemailerFirewallTypes retval = (FilemailerFirewallTypes) obj.g9();
			return retval;
		}
		set {
			try {
				obj.dt((int) value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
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
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String From {
		get {
			String retval = ipw61s.c(obj.es());
			return retval;
		}
		set {
			try {
				obj.af(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	/// <summary>
	/// Read-only; [DefaultValue(true)] is designer metadata and does not set anything.
	/// </summary>
	[DefaultValue(true)]
	public bool Idle {
		get {
			bool retval = obj.eh();
			return retval;
		}
	}

	[DefaultValue(0)]
	public FilemailerImportances Importance {
		get {
			FilemailerImportances retval = (FilemailerImportances) obj.et();
			return retval;
		}
		set {
			try {
				obj.c7((int) value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String LastReply {
		get {
			String retval = ipw61s.c(obj.gi());
			return retval;
		}
	}

	[DefaultValue("")]
	public String LocalHost {
		get {
			String retval = ipw61s.c(obj.gq());
			return retval;
		}
		set {
			try {
				obj.bo(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	/// <summary>
	/// [DefaultValue(25)] only informs the designer. The constructor leaves this unset, so the
	/// starting value is whatever the inner object holds.
	/// </summary>
	[DefaultValue(25)]
	public int MailPort {
		get {
			int retval = obj.er();
			return retval;
		}
		set {
			try {
				obj.c8(value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String MailServer {
		get {
			String retval = ipw61s.c(obj.e7());
			return retval;
		}
		set {
			try {
				obj.ag(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String MessageDate {
		get {
			String retval = ipw61s.c(obj.e1());
			return retval;
		}
		set {
			try {
				obj.ao(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String MessageId {
		get {
			String retval = ipw61s.c(obj.el());
			return retval;
		}
		set {
			try {
				obj.az(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String MessageText {
		get {
			String retval = ipw61s.c(obj.eb());
			return retval;
		}
		set {
			try {
				obj.p(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String OtherHeaders {
		get {
			String retval = ipw61s.c(obj.ec());
			return retval;
		}
		set {
			try {
				obj.q(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String Password {
		get {
			String retval = ipw61s.c(obj.ep());
			return retval;
		}
		set {
			try {
				obj.au(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue(0)]
	public FilemailerPriorities Priority {
		get {
			FilemailerPriorities retval = (FilemailerPriorities) obj.eu();
			return retval;
		}
		set {
			try {
				obj.c5((int) value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String ReadReceiptTo {
		get {
			String retval = ipw61s.c(obj.e9());
			return retval;
		}
		set {
			try {
				obj.ak(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String ReplyTo {
		get {
			String retval = ipw61s.c(obj.ez());
			return retval;
		}
		set {
			try {
				obj.ai(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String SendTo {
		get {
			String retval = ipw61s.c(obj.ev());
			return retval;
		}
		set {
			try {
				obj.at(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue(0)]
	public FilemailerSensitivities Sensitivity {
		get {
			FilemailerSensitivities retval = (FilemailerSensitivities) obj.e4();
			return retval;
		}
		set {
			try {
				obj.c4((int) value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String Subject {
		get {
			String retval = ipw61s.c(obj.ey());
			return retval;
		}
		set {
			try {
				obj.aj(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	/// <summary>
	/// The constructor sets 60, so a new component matches [DefaultValue(60)] here.
	/// </summary>
	[DefaultValue(60)]
	public int Timeout {
		get {
			int retval = obj.ab();
			return retval;
		}
		set {
			try {
				obj.a2(value);
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	[DefaultValue("")]
	public String User {
		get {
			String retval = ipw61s.c(obj.e0());
			return retval;
		}
		set {
			try {
				obj.@as(ipw61s.e(value));
			} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
		}
	}

	/// <summary>
	/// Sends the whole string to the inner object and returns its reply; the format of both is
	/// handled there.
	/// </summary>
	public String Config(String configurationString) {
		try {
			return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	public void AddAttachment(String fileName) {
		try {
			obj.o(ipw61s.e(fileName));
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	public void Connect() {
		try {
			obj.eq();
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	public void Disconnect() {
		try {
			obj.e2();
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	public void DoEvents() {
		try {
			obj.ha();
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	public void Interrupt() {
		try {
			obj.ed();
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	public void ProcessQueue(String queueDir) {
		try {
			obj.aw(ipw61s.e(queueDir));
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	/// <summary>
	/// Unlike ProcessQueue, which returns nothing, Queue returns a string from the inner object for
	/// the given directory.
	/// </summary>
	public String Queue(String queueDir) {
		try {
			return ipw61s.c(obj.ah(ipw61s.e(queueDir)));
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	public void ResetHeaders() {
		try {
			obj.en();
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

	/// <summary>
	/// Like every member here, inner ipw61bn errors are rethrown as BribeNexFilemailerException so
	/// callers see only the public exception type.
	/// </summary>
	public void Send() {
		try {
			// MessageText's setter also calls a member named p, but with one argument; this
			// zero-argument call is a different overload.
			obj.p();
		} catch (ipw61bn e) { throw new BribeNexFilemailerException(e); }
	}

}

}

namespace nsoftware.BribeNex {
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Security.Permissions;

/// <summary>Sends and receives files to/from a remote directory using the Trivial File Transfer Protocol.</summary>
///
/// <remarks>
/// Tftp implements the Trivial File Protocol. TFTP provides for the transfer of files
/// from client to server or vice versa. TFTP does not authenticate users (or encrypt the
/// data being transferred).
///
/// Note that although Tftp was created to adhere to the standard laid out in RFC1350,
/// extensions have been added to provide better functionality. We have extended this class to support
/// blocksize negotiation (RFC2348), transfer size negotiation (RFC2349), and timeout interval negotiation (RFC2349). It is
/// possible to disable this by setting the MaxRetransmits option.
/// </remarks>
public class Tftp : System.ComponentModel.Component, nsoftware.core.ipw61bf {
	private static readonly Object licenseManagerLock = new Object();

//The component obj.
internal nsoftware.core.ipw61bc obj = null;

	/// <summary>
	/// Always yields null; the try/catch in GetHttpContext only matters if this body is ever made
	/// to throw.
	/// </summary>
	private static Object GetHttpContextBase() {
		Object m = null;
		return m;
	}
	/// <summary>
	/// Wraps GetHttpContextBase so any exception becomes a null result instead of escaping to the
	/// caller.
	/// </summary>
	private static Object GetHttpContext() {
		try {
			return GetHttpContextBase();
		} catch {
			return null;
		}
	}
	private static bool FromLocalHostBase() {
		bool m = false;
		return m;
	}
	/// <summary>
	/// Reports false both when the base check says false and when it throws, so a failure is never
	/// read as local.
	/// </summary>
	private static bool FromLocalHost() {
		bool r;
		try {
			r = FromLocalHostBase();
		} catch {
			r = false;
		}
		return r;
	}

	public Tftp() : this(null, null) {  }
	public Tftp(System.ComponentModel.IContainer container) : this(container, null) {  }
	public Tftp(String initstr) : this(null, initstr) {  }
	/// <summary>
	/// Every other constructor funnels here; the container argument is accepted but not stored by
	/// this body.
	/// </summary>
	public Tftp(System.ComponentModel.IContainer container, String initstr) {
		if (container != null) container.Add(this);
		String j2cs_is = initstr;
		try {
			// The core object is created before any setter runs, since every property below
			// forwards to it.
			obj = new nsoftware.core.ipw61bc(this, this);
			obj.q(nsoftware.core.j2cs.ipw61s.e(""));
			// These values match the DefaultValue attributes on MaxRetransmits (3),
			// RetransmitTimeout (5) and Timeout (60), so designer reset and a fresh instance
			// agree.
			obj.cu(3);
			obj.p(nsoftware.core.j2cs.ipw61s.e(""));
			obj.cw(5);
			obj.o(nsoftware.core.j2cs.ipw61s.e(""));
			obj.a2(60);
		}
		catch (nsoftware.core.ipw61bn e) {
		}
		// A null init string is passed on as an empty string; the call is the same apart from that
		// argument.
		if (j2cs_is != null) {
			nsoftware.core.ipw61c8.checkLicense(46, typeof(Tftp), j2cs_is);
		}
		else {
			nsoftware.core.ipw61c8.checkLicense(46, typeof(Tftp), "");
		}
	}

	private void MyDispose() {
		obj.Dispose();
	}

	/// <summary>
	/// The finally ensures base disposal still runs when disposing the core object throws.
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
	/// Always returns an empty string and ignores any value set, so it carries no state.
	/// </summary>
	public string About {
		get { 
			String r = "";
			return r;
		}
		set {}
	}


	/// <summary>Fired after a transfer has completed.</summary>
	///
	/// <remarks>
	/// TFTP disables this event after ending a transfer. To do multiple transfers,
	/// call GetFile again to get another file.
	/// </remarks>
	public delegate void OnEndTransferHandler(object sender, TftpEndTransferEventArgs e);
	public event OnEndTransferHandler OnEndTransfer;
	
	/// <summary>Information about errors during data delivery.</summary>
	///
	/// <remarks>
	/// The Error event is fired in case of exceptional conditions (errors) during
	/// processing.
	/// 
	/// ErrorCode contains an error code (possibly a code sent by the TFTP service).
	/// Description contains a textual description of the error.
	/// </remarks>
	public delegate void OnErrorHandler(object sender, TftpErrorEventArgs e);
	public event OnErrorHandler OnError;
	
	/// <summary>Fired after a transfer has successfully started.</summary>
	///
	/// <remarks>
	/// This event is fired when the transfer begins (after receiving the first block).
	/// 
	/// The default behavior when creating a new file is to create the file with the default file permissions (0x1FF).
	/// 
	/// The default behavior of Tftp when receiving a file is to always overwrite any existing files of
	/// the same name. To avoid this behavior, you must check if the file (LocalFile) exists each time this event fires (if transferring more than one file).
	/// </remarks>
	public delegate void OnStartTransferHandler(object sender, TftpStartTransferEventArgs e);
	public event OnStartTransferHandler OnStartTransfer;
	
	/// <summary>Fired immediately after a block of data has been received.</summary>
	///
	/// <remarks>
	/// Tftp fires this event after a block has been successfully sent to/received by TFTPServer.
	/// 
	/// This event gives you information about the status of the data transfer including the number of bytes 
	/// that have been sent/received. If an error has occurred, an event is fired to provide details.
	/// 
	/// You may change the Timeout property from within this event to affect the amount of time that will elapse while waiting before this event is fired again. 
	/// </remarks>
	public delegate void OnTransferHandler(object sender, TftpTransferEventArgs e);
	public event OnTransferHandler OnTransfer;
	
	/// <summary>
	/// Each handler below follows one pattern: build the args only if someone subscribed, run the
	/// handler, and wrap any exception it throws in the core exception type.
	/// </summary>
	void nsoftware.core.ipw61bf.ab() {
		if (this.OnEndTransfer != null) {
			TftpEndTransferEventArgs e = new TftpEndTransferEventArgs();
			try {
				OnEndTransfer(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				// The wrapped handler exception is rethrown only when obj.hh() is false; otherwise
				// it is dropped and the transfer goes on.
				if (!obj.hh()) {
					throw ex2;
				}
			}
		}
	}

	void nsoftware.core.ipw61bf.ab(int errorCode, nsoftware.core.j2cs.ipw61s description) {
		if (this.OnError != null) {
			TftpErrorEventArgs e = new TftpErrorEventArgs();
			e._ErrorCode = errorCode;
			e._Description = nsoftware.core.j2cs.ipw61s.c(description);
			try {
				OnError(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
		}
	}

	void nsoftware.core.ipw61bf.ac() {
		if (this.OnStartTransfer != null) {
			TftpStartTransferEventArgs e = new TftpStartTransferEventArgs();
			try {
				OnStartTransfer(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
		}
	}

	void nsoftware.core.ipw61bf.ab(long bytesTransferred, byte[] text) {
		if (this.OnTransfer != null) {
			TftpTransferEventArgs e = new TftpTransferEventArgs();
			e._BytesTransferred = bytesTransferred;
			// The block bytes are handed over as given, with no copy made here.
			e._TextB = text;
			try {
				OnTransfer(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
		}
	}

	/// <summary>The current status of the control.</summary>
	///
	/// <remarks>
	/// This property shows whether the control has a transfer in progress. You can use this 
	/// property to prevent the control from performing operations it is not meant to perform.
	/// 
	/// </remarks>
	[DefaultValue(true)]
	public bool Idle {
		get {
			bool r = obj.d8();
			return r;
		}
	}
	
	/// <summary>The local file to store the incoming file or read from.</summary>
	///
	/// <remarks>
	/// This property specifies the name of the file to be read from or written to, depending on the
	/// transfer direction.
	/// 
	/// The local file must be opened in order to access the data it contains. An exception will be thrown if
	/// it cannot be opened.
	/// 
	/// The local file is opened by Tftp after the first block has been received. You may check if the file
	/// already exists or check the size of the local file at that time.
	/// 
	/// The default behavior of Tftp when receiving a file is to always overwrite any existing local file
	/// having the same name. To avoid this behavior, an error message must be called in the event handler for
	/// the OnStartTransfer.
	/// </remarks>
	[DefaultValue("")]
	public string LocalFile {
		get {
			String r = nsoftware.core.j2cs.ipw61s.c(obj.ec());
			return r;
		}
		// Core exceptions from every setter are rethrown as BribeNexTftpException so callers see
		// one exception type per component.
		set {
			try {
				obj.q(nsoftware.core.j2cs.ipw61s.e(value));
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTftpException(e);
			}
		}
	}
	
	/// <summary>The local host name or IP address of the user.</summary>
	///
	/// <remarks>
	/// Set this property to the host name or IP address of a network interface (such as a NIC or modem) on
	/// the local machine to bind to. If left empty TCP will attempt to bind to any (default) network
	/// interface.
	/// 
	/// This property must be in the format of a standard 32 bit IP address expressed in "." notation, or a
	/// valid host name.
	/// 
	/// 
	/// </remarks>
	[DefaultValue("")]
	public string LocalHost {
		get {
			String r = obj.e7();
			return r;
		}
		set {
			try {
				obj.b2(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTftpException(e);
			}
		}
	}
	
	/// <summary>The maximum number of packets that can be resent before giving up.</summary>
	///
	/// <remarks>
	/// This property controls the number of times the same packet will be sent to the TFTP server (TFTPServer).
	/// 
	/// If you attempt to transfer a file to a TFTP server that uses record locking and your request is denied,
	/// you need only to retry the transfer at a later time.
	/// 
	/// To disable negotiation of transfer parameters set this property to zero.
	/// </remarks>
	[DefaultValue(3)]
	public int MaxRetransmits {
		get {
			int r = obj.ee();
			return r;
		}
		set {
			try {
				obj.cu(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTftpException(e);
			}
		}
	}
	
	/// <summary>The path of the remote file to read from or write to.</summary>
	///
	/// <remarks>
	/// This is the remote path and filename of the file that will be read from or written to,
	/// depending on the transfer direction of the file.
	/// 
	/// If Tftp is receiving a file, this path is the path on the remote server from which to get the file from. If Tftp is sending a file, this path is the path on the remote server to put the file.
	/// </remarks>
	[DefaultValue("")]
	public string RemoteFile {
		get {
			String r = nsoftware.core.j2cs.ipw61s.c(obj.d9());
			return r;
		}
		set {
			try {
				obj.p(nsoftware.core.j2cs.ipw61s.e(value));
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTftpException(e);
			}
		}
	}
	
	/// <summary>The length of time, in seconds, to wait for an ack packet before retransmitting.</summary>
	///
	/// <remarks>
	/// This is the length of time to wait in seconds. The value of zero (0) is not valid.
	/// 
	/// The default value is 5 seconds.
	/// 
	/// This value is to determine how long the component will wait before retransmitting. It is recommended 
	/// that you use the Timeout property.
	/// 
	/// When the timeout value has expired, the packet will be sent again. Each subsequent timeout period will 
	/// increase by 1 second(s) until the maximum time out value has been reached (RetransmitTimeout 
	/// * 60 seconds or RetransmitTimeout * 60000 milliseconds).
	/// </remarks>
	[DefaultValue(5)]
	public int RetransmitTimeout {
		get {
			int r = obj.ef();
			return r;
		}
		set {
			try {
				obj.cw(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTftpException(e);
			}
		}
	}
	
	/// <summary>The TFTP port to be used by the server.</summary>
	///
	/// <remarks>
	/// This allows the user to specify which port to attempt to connect on. The standard port is 69 for TFTP communication.
	/// </remarks>
	[DefaultValue(69)]
	public int TFTPPort {
		get {
			int r = obj.eb();
			return r;
		}
		set {
			try {
				obj.cv(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTftpException(e);
			}
		}
	}
	
	/// <summary>The IP address or host name of the remote TFTP host.</summary>
	///
	/// <remarks>
	/// The address of the TFTP server is specified using either a valid hostname or a
	/// dotted IP address.
	/// </remarks>
	[DefaultValue("")]
	public string TFTPServer {
		get {
			String r = nsoftware.core.j2cs.ipw61s.c(obj.eh());
			return r;
		}
		set {
			try {
				obj.o(nsoftware.core.j2cs.ipw61s.e(value));
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTftpException(e);
			}
		}
	}
	
	/// <summary>A timeout for the component.</summary>
	///
	/// <remarks>
	/// This property includes a timeout (in seconds) for the component. By default, the timeout 
	/// is set to 60 seconds.
	/// 
	/// If the timeout expires prior to the completion of a particular
	/// action call, then the component performs one of two actions.
	/// By default, the component will return an error to let
	/// the calling application know that the call did not succeed.
	/// Alternatively, the component will simply return whatever
	/// results it has from the operation it was performing
	/// (leaving the client to decide what to do with the incomplete 
	/// results).
	/// 
	/// To specify which action the component should take, use
	/// the property. By default, the TimeoutIsError property is set to
	/// to True,
	/// meaning that the control will throw an exception upon timeout.
	/// However, if you prefer the alternative behavior, you can set 
	/// TimeoutIsError to
	/// False.
	/// A value of 0 for the Timeout indicates that no timeout will occur (i.e. the component will run until completion).
	/// 
	/// 
	/// 
	/// </remarks>
	[DefaultValue(60)]
	public int Timeout {
		get {
			int r = obj.ab();
			return r;
		}
		set {
			try {
				obj.a2(value);
			}
			catch (nsoftware.core.ipw61bn e) {
				throw new BribeNexTftpException(e);
			}
		}
	}
	
	/// <summary>Set or retrieve a configuration setting.</summary>
	///
	/// <remarks>
	/// Config is a generic mechanism for setting or retrieving various settings from within
	/// the control. Normally you will never have to use the Config method. 
	/// </remarks>
	public string Config(string configurationString) {
		try {
			// The string is converted to the core string type on the way in and back to a .NET
			// string on the way out.
			return nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e(configurationString)));
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTftpException(e);
		}
	}
	
	/// <summary>Processes events from the internal message queue.</summary>
	///
	/// <remarks>
	/// DoEvents processes events from the internal message queue. This can be useful when waiting for a method to finish.
	/// Note that only certain events will be processed in this way.
	/// </remarks>
	public void DoEvents() {
		try {
			obj.ha();
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTftpException(e);
		}
	}
	
	/// <summary>Retrieves the file specified by RemoteFile from the server specified by TFTPServer.</summary>
	///
	/// <remarks>
	/// This method performs an asynchronous transfer of a file from the TFTP server specified by TFTPServer. 
	/// The file to be retrieved is specified by RemoteFile.
	/// 
	/// GetFile will return immediately, before the transfer is complete. It will
	/// continue in the background and fire events for each block of data read then
	/// fire an EndTransfer event when the transfer is complete. After calling GetFile,
	/// Tftp will not be available until the transfer has completed.
	/// </remarks>
	public void GetFile() {
		try {
			// Returns as soon as the core call returns; completion is reported through
			// OnEndTransfer, not by this method.
			obj.ed();
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTftpException(e);
		}
	}
	
	/// <summary>Interrupts the current action.</summary>
	///
	/// <remarks>
	/// Interrupt forces Tftp to halt any current operation. This can be 
	/// useful if the other methods are called regularly during the transfer. Interrupting
	/// allows for the early termination of a file transfer.
	/// 
	/// This method is actually only useful from a multi-threaded program,
	/// where the intent is to call one method in one thread, and interrupt
	/// it from another. Calling Interrupt from a single-threaded application has
	/// no effect, since the method will not yield until it is finished.
	/// </remarks>
	public void Interrupt() {
		try {
			obj.eg();
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTftpException(e);
		}
	}
	
	/// <summary>Sends the file specified by LocalFile to the server specified by TFTPServer. </summary>
	///
	/// <remarks>
	/// This method performs an asynchronous transfer of a file to the TFTP server specified by TFTPServer. 
	/// The file to be sent is specified by LocalFile.
	/// 
	/// PutFile will return immediately. It will send all data in the background
	/// firing events as necessary, and finish with the EndTransfer event. After
	/// calling PutFile, Tftp will not be ready again until the transfer has completed.
	/// 
	/// PutFile opens and starts reading the local file in the background as the transfer begins. 
	/// 
	/// </remarks>
	public void PutFile() {
		try {
			obj.ei();
		}
		catch (nsoftware.core.ipw61bn e) {
			throw new BribeNexTftpException(e);
		}
	}
	}
	}

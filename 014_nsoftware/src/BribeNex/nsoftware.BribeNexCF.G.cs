using System;
using System.Runtime.CompilerServices;
using System.ComponentModel;

namespace nsoftware.BribeNex {
public class Ipport : System.ComponentModel.Component, nsoftware.core.ipw61du {
	internal nsoftware.core.ipw61a9 obj;

	public delegate void OnConnectedHandler(object sender, IpportConnectedEventArgs e);
	public delegate void OnConnectionStatusHandler(object sender, IpportConnectionStatusEventArgs e);
	public delegate void OnDataInHandler(object sender, IpportDataInEventArgs e);
	public delegate void OnDisconnectedHandler(object sender, IpportDisconnectedEventArgs e);
	public delegate void OnErrorHandler(object sender, IpportErrorEventArgs e);
	public delegate void OnReadyToSendHandler(object sender, IpportReadyToSendEventArgs e);

	private static object GetHttpContextBase()
	{
		object instance = null;
		return instance;
	}

	private static object GetHttpContext() {
		try {	
			return GetHttpContextBase();
		} catch {
			return null;
		}
	}

	private static bool FromLocalHostBase()
	 {
		bool fromLocal = false;
		return fromLocal;
	}

	private static bool FromLocalHost() {
		try {
			return FromLocalHostBase();
		} catch {
			return false;
		}
	}



	public Ipport() : this((System.ComponentModel.IContainer)null, null) {}
	public Ipport(System.ComponentModel.IContainer container) : this(container, null) {
	}
	public Ipport(string initstr) : this((System.ComponentModel.IContainer)null, initstr) {}
	public Ipport(System.ComponentModel.IContainer container, string initstr) {
		if (container != null) container.Add(this);
		String _initstr = initstr;
		try {
			obj = new nsoftware.core.ipw61a9(this, this);

			obj.d7(new byte[0]); 
	
			obj.br(nsoftware.core.j2cs.ipw61s.e(""));
	
			obj.bn(nsoftware.core.j2cs.ipw61s.e(""));
	
			obj.dr(0);
	
			obj.dt(0);
	
			obj.bm(nsoftware.core.j2cs.ipw61s.e(""));
	
			obj.ci(false);
	
			obj.cm(true);
	
			obj.du(0);
	
			obj.bq(nsoftware.core.j2cs.ipw61s.e(""));
	
			obj.dv(0);
	
			obj.a2(0);
	
		} catch (nsoftware.core.ipw61bn e) {}

		if (_initstr != null) {
			nsoftware.core.ipw61c8.checkLicense(11, typeof(Ipport), _initstr);
		} else {
			nsoftware.core.ipw61c8.checkLicense(11, typeof(Ipport), "");
		}
	}

	private void MyDispose() {
		obj.Dispose();
	}

	protected override void Dispose(Boolean disposing) {
		try {
			MyDispose();
		} finally {
			base.Dispose(disposing);
		}
	}

	public  string About {
		get {
			string val = "";
			return val;
		} 
		set {
		}
	}



	public event OnConnectedHandler OnConnected {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			connectedHandlers += value;
		} 
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			connectedHandlers -= value;
		} 
	}
	private event OnConnectedHandler connectedHandlers;

	public event OnConnectionStatusHandler OnConnectionStatus {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			connectionStatusHandlers += value;
		} 
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			connectionStatusHandlers -= value;
		} 
	}
	private event OnConnectionStatusHandler connectionStatusHandlers;

	public event OnDataInHandler OnDataIn {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			dataInHandlers += value;
		} 
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			dataInHandlers -= value;
		} 
	}
	private event OnDataInHandler dataInHandlers;

	public event OnDisconnectedHandler OnDisconnected {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			disconnectedHandlers += value;
		} 
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			disconnectedHandlers -= value;
		} 
	}
	private event OnDisconnectedHandler disconnectedHandlers;

	public event OnErrorHandler OnError {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			errorHandlers += value;
		} 
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			errorHandlers -= value;
		} 
	}
	private event OnErrorHandler errorHandlers;

	public event OnReadyToSendHandler OnReadyToSend {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			readyToSendHandlers += value;
		} 
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			readyToSendHandlers -= value;
		} 
	}
	private event OnReadyToSendHandler readyToSendHandlers;
	void nsoftware.core.ipw61du.b9(int statusCode, nsoftware.core.j2cs.ipw61s description) {
		if (connectedHandlers != null) {
			IpportConnectedEventArgs e = new IpportConnectedEventArgs();
			e._StatusCode = statusCode;
			e._Description = nsoftware.core.j2cs.ipw61s.c(description);
			try {
				connectedHandlers(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
			return;
		}
	}

	void nsoftware.core.ipw61du.b9(nsoftware.core.j2cs.ipw61s connectionEvent, int statusCode, nsoftware.core.j2cs.ipw61s description) {
		if (connectionStatusHandlers != null) {
			IpportConnectionStatusEventArgs e = new IpportConnectionStatusEventArgs();
			e._ConnectionEvent = nsoftware.core.j2cs.ipw61s.c(connectionEvent);
			e._StatusCode = statusCode;
			e._Description = nsoftware.core.j2cs.ipw61s.c(description);
			try {
				connectionStatusHandlers(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
			return;
		}
	}

	void nsoftware.core.ipw61du.b9(byte[] text, bool EOL) {
		if (dataInHandlers != null) {
			IpportDataInEventArgs e = new IpportDataInEventArgs();
			e._TextB = text;
			e._EOL = EOL;
			try {
				dataInHandlers(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
			return;
		}
	}

	void nsoftware.core.ipw61du.ca(int statusCode, nsoftware.core.j2cs.ipw61s description) {
		if (disconnectedHandlers != null) {
			IpportDisconnectedEventArgs e = new IpportDisconnectedEventArgs();
			e._StatusCode = statusCode;
			e._Description = nsoftware.core.j2cs.ipw61s.c(description);
			try {
				disconnectedHandlers(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
			return;
		}
	}

	void nsoftware.core.ipw61du.cb(int errorCode, nsoftware.core.j2cs.ipw61s description) {
		if (errorHandlers != null) {
			IpportErrorEventArgs e = new IpportErrorEventArgs();
			e._ErrorCode = errorCode;
			e._Description = nsoftware.core.j2cs.ipw61s.c(description);
			try {
				errorHandlers(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
			return;
		}
	}

	void nsoftware.core.ipw61du.b9() {
		if (readyToSendHandlers != null) {
			IpportReadyToSendEventArgs e = new IpportReadyToSendEventArgs();
			try {
				readyToSendHandlers(this, e);
			} catch (Exception ex) {
				nsoftware.core.ipw61bn ex2 = new nsoftware.core.ipw61bn(ex);
				if (!obj.hh()) {
					throw ex2;
				}
			}
			return;
		}
	}


	[DefaultValue(true)]
	public bool AcceptData {
		get {
			bool val = obj.go();
			return val;
		} 
		set {
			try {
				obj.cj(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(0)]
	public int BytesSent {
		get {
			int val = obj.gx();
			return val;
		} 
	}

	[DefaultValue(false)]
	public bool Connected {
		get {
			bool val = obj.f5();
			return val;
		} 
		set {
			try {
				obj.ch(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	public byte[] DataToSendB {
		set {
			try {
				obj.d5(value);
				} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	public string DataToSend {
		set {
			try {
				obj.d5(nsoftware.core.j2cs.ipw61p.a(value));
				} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}
	public void SetDataToSend(byte[] value, int offset, int length) {
			try {
				obj.bw(value, offset, length);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	}

	public byte[] EOLB {
		get {
			byte[] val = obj.gv();
			return val;
		} 
		set {
			try {
				obj.d7(value);
				} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	public string EOL {
		get {
			string val = nsoftware.core.j2cs.ipw61p.b(obj.gv());
			return val;
		} 
		set {
			try {
				obj.d7(nsoftware.core.j2cs.ipw61p.a(value));
				} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}
	public void SetEOL(byte[] value, int offset, int length) {
			try {
				obj.bz(value, offset, length);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	}

	[DefaultValue("")]
	public string FirewallHost {
		get {
			string val = nsoftware.core.j2cs.ipw61s.c(obj.gz());
			return val;
		} 
		set {
			try {
				obj.br(nsoftware.core.j2cs.ipw61s.e(value));
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue("")]
	public string FirewallPassword {
		get {
			string val = nsoftware.core.j2cs.ipw61s.c(obj.g6());
			return val;
		} 
		set {
			try {
				obj.bn(nsoftware.core.j2cs.ipw61s.e(value));
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(0)]
	public int FirewallPort {
		get {
			int val = obj.g3();
			return val;
		} 
		set {
			try {
				obj.dr(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(0)]
	public IpportFirewallTypes FirewallType {
		get {
			IpportFirewallTypes val = (IpportFirewallTypes) obj.g9();
			return val;
		} 
		set {
			try {
				obj.dt((int)value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue("")]
	public string FirewallUser {
		get {
			string val = nsoftware.core.j2cs.ipw61s.c(obj.gp());
			return val;
		} 
		set {
			try {
				obj.bm(nsoftware.core.j2cs.ipw61s.e(value));
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(false)]
	public bool KeepAlive {
		get {
			bool val = obj.f4();
			return val;
		} 
		set {
			try {
				obj.ci(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(true)]
	public bool Linger {
		get {
			bool val = obj.gy();
			return val;
		} 
		set {
			try {
				obj.cm(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue("")]
	public string LocalHost {
		get {
			string val = nsoftware.core.j2cs.ipw61s.c(obj.gq());
			return val;
		} 
		set {
			try {
				obj.bo(nsoftware.core.j2cs.ipw61s.e(value));
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(0)]
	public int LocalPort {
		get {
			int val = obj.gr();
			return val;
		} 
		set {
			try {
				obj.du(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue("")]
	public string RemoteHost {
		get {
			string val = nsoftware.core.j2cs.ipw61s.c(obj.f6());
			return val;
		} 
		set {
			try {
				obj.bq(nsoftware.core.j2cs.ipw61s.e(value));
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(0)]
	public int RemotePort {
		get {
			int val = obj.f7();
			return val;
		} 
		set {
			try {
				obj.dv(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(false)]
	public bool SingleLineMode {
		get {
			bool val = obj.g7();
			return val;
		} 
		set {
			try {
				obj.cl(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	[DefaultValue(0)]
	public int Timeout {
		get {
			int val = obj.ab();
			return val;
		} 
		set {
			try {
				obj.a2(value);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
		} 
	}

	public string Config(string configurationString) {
			try {
				return nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e(configurationString)));
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	}

	public void Connect(string host, int port) {
			try {
				obj.i1(nsoftware.core.j2cs.ipw61s.e(host), port);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	}

	public void Disconnect() {
			try {
				obj.e2();
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	}

	public void DoEvents() {
			try {
				obj.ha();
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	}

	public string GetLine() {
			try {
				return nsoftware.core.j2cs.ipw61s.c(obj.g5());
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	}

	public void Send(byte[] text) {
			try {
				obj.d0(text);
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	}

	public void SendLine(string text) {
			try {
				obj.bp(nsoftware.core.j2cs.ipw61s.e(text));
			} catch (nsoftware.core.ipw61bn e) {
				throw new nsoftware.BribeNex.BribeNexIpportException(e);
			}
	} 
	private static readonly object licenseManagerLock = new object();
}
public class BribeNexLdapException : BribeNexException {
	public BribeNexLdapException() : base() {}
	public BribeNexLdapException(string msg) : base(msg) {}
	public BribeNexLdapException(string msg, Exception e) : base(msg, e) {}
	internal BribeNexLdapException(nsoftware.core.ipw61bn e) : base(e) { }
}

public class LdapConnectedEventArgs : System.EventArgs {

	internal int _StatusCode;
	public int StatusCode {
		get {
			int val = _StatusCode;
			return val;
		} 
	}

	internal string _Description;
	public string Description {
		get {
			string val = _Description;
			return val;
		} 
	}

}

public class LdapConnectionStatusEventArgs : System.EventArgs {

	internal string _ConnectionEvent;
	public string ConnectionEvent {
		get {
			string val = _ConnectionEvent;
			return val;
		} 
	}

	internal int _StatusCode;
	public int StatusCode {
		get {
			int val = _StatusCode;
			return val;
		} 
	}

	internal string _Description;
	public string Description {
		get {
			string val = _Description;
			return val;
		} 
	}

}

public class LdapDisconnectedEventArgs : System.EventArgs {

	internal int _StatusCode;
	public int StatusCode {
		get {
			int val = _StatusCode;
			return val;
		} 
	}

	internal string _Description;
	public string Description {
		get {
			string val = _Description;
			return val;
		} 
	}

}

public class LdapErrorEventArgs : System.EventArgs {

	internal int _ErrorCode;
	public int ErrorCode {
		get {
			int val = _ErrorCode;
			return val;
		} 
	}

	internal string _Description;
	public string Description {
		get {
			string val = _Description;
			return val;
		} 
	}

}

public class LdapExtendedResponseEventArgs : System.EventArgs {

	internal int _MessageId;
	public int MessageId {
		get {
			int val = _MessageId; 
			return val;
		} 
	}

	internal string _DN;
	public string DN {
		get {
			string val = _DN;
			return val;
		} 
	}

	internal int _ResultCode;
	public int ResultCode {
		get {
			int val = _ResultCode;
			return val;
		} 
	}

	internal string _Description;
	public string Description {
		get {
			string val = _Description;
			return val;
		} 
	}

	internal string _ResponseName;
	public string ResponseName {
		get {
			string val = _ResponseName;
			return val;
		} 
	}

	internal byte[] _ResponseValueB;
	public byte[] ResponseValueB {
		get {
			byte[] val = _ResponseValueB;
			return val;
		} 
	}

	public string ResponseValue {
		get {
			string val =  nsoftware.core.j2cs.ipw61p.b(ResponseValueB);
			return val;
		} 
	}

}

public class LdapResultEventArgs : System.EventArgs {

	internal int _MessageId;
	public int MessageId {
		get {
			int val = _MessageId;
			return val;
		} 
	}

	internal string _DN;
	public string DN {
		get {
			string val = _DN;
			return val;
		} 
	}

	internal int _ResultCode;
	public int ResultCode {
		get {
			int val = _ResultCode;
			return val;
		} 
	}

	internal string _Description;
	public string Description {
		get {
			string val = _Description;
			return val;
		} 
	}

}

public class LdapSearchCompleteEventArgs : System.EventArgs {

	internal int _MessageId;
	public int MessageId {
		get {
			int val = _MessageId;
			return val;
		} 
	}

	internal string _DN;
	public string DN {
		get {
			string val = _DN;
			return val;
		} 
	}

	internal int _ResultCode;
	public int ResultCode {
		get {
			int val = _ResultCode;
			return val;
		} 
	}

	internal string _Description;
	public string Description {
		get {
			string val = _Description;
			return val;
		} 
	}

}

public class LdapSearchPageEventArgs : System.EventArgs {

	internal int _MessageId;
	public int MessageId {
		get {
			int val = _MessageId;
			return val;
		} 
	}

	internal string _DN;
	public string DN {
		get {
			string val = _DN;
			return val;
		} 
	}

	internal int _ResultCode;
	public int ResultCode {
		get {
			int val = _ResultCode;
			return val;
		} 
	}

	internal string _Description;
	public string Description {
		get {
			string val = _Description;
			return val;
		} 
	}

	internal bool _CancelSearch;
	public bool CancelSearch {
		get {
			bool val = _CancelSearch;
			return val;
		} 
		set {
			_CancelSearch = value;
		} 
	}

}

public class LdapSearchResultEventArgs : System.EventArgs {

	internal int _MessageId;
	public int MessageId {
		get {
			int val = _MessageId;
			return val;
		} 
	}

	internal string _DN;
	public string DN {
		get {
			string val = _DN;
			return val;
		} 
	}

}
}

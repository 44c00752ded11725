/*
 * Exposes a Telnet client as a designer Component by forwarding its properties (other than About)
 * and its methods to a single ipw61da held in obj, and turning ipw61bn failures from setters and
 * methods into BribeNexTelnetException. Telnet also implements ipw61e3, and obj is built with this
 * as its arguments. Activity reported through the explicit ipw61e3 methods is packed into the
 * matching Telnet…EventArgs and raised on the public event. Construction creates obj, applies
 * defaults and then runs the license check. Dispose releases obj before the base Component
 * cleanup.
 */
using nsoftware.core;
using nsoftware.core.j2cs;
using System;
using System.ComponentModel;
using System.Runtime.InteropServices.ComTypes;
using System.Runtime.CompilerServices;
using System.Security;

namespace nsoftware.BribeNex {
public class Telnet :  System.ComponentModel.Component
	, ipw61e3
{
	

	

	/// <summary>
	/// The one ipw61da every property and method delegates to; it is created in the constructor and
	/// released only in MyDispose.
	/// </summary>
	internal ipw61da obj;
	/// <summary>
	/// Each event has a delegate type and a private backing field; the fields are changed only by
	/// the synchronized add and remove accessors below and are read by the ipw61e3 callbacks.
	/// </summary>
	public delegate void OnCommandHandler(Object sender, TelnetCommandEventArgs e);
	private OnCommandHandler onCommand;
	public delegate void OnConnectedHandler(Object sender, TelnetConnectedEventArgs e);
	private OnConnectedHandler onConnected;
	public delegate void OnConnectionStatusHandler(Object sender, TelnetConnectionStatusEventArgs e);
	private OnConnectionStatusHandler onConnectionStatus;
	public delegate void OnDataInHandler(Object sender, TelnetDataInEventArgs e);
	private OnDataInHandler onDataIn;
	public delegate void OnDisconnectedHandler(Object sender, TelnetDisconnectedEventArgs e);
	private OnDisconnectedHandler onDisconnected;
	public delegate void OnDoHandler(Object sender, TelnetDoEventArgs e);
	private OnDoHandler onDo;
	public delegate void OnDontHandler(Object sender, TelnetDontEventArgs e);
	private OnDontHandler onDont;
	public delegate void OnErrorHandler(Object sender, TelnetErrorEventArgs e);
	private OnErrorHandler onError;
	public delegate void OnReadyToSendHandler(Object sender, TelnetReadyToSendEventArgs e);
	private OnReadyToSendHandler onReadyToSend;
	public delegate void OnSubOptionHandler(Object sender, TelnetSubOptionEventArgs e);
	private OnSubOptionHandler onSubOption;
	public delegate void OnWillHandler(Object sender, TelnetWillEventArgs e);
	private OnWillHandler onWill;
	public delegate void OnWontHandler(Object sender, TelnetWontEventArgs e);
	private OnWontHandler onWont;

	private static readonly Object licenseManagerLock = new Object();

	private static Object GetHttpContextBase() 
	{ return null; }

	/// <summary>
	/// Wraps GetHttpContextBase so that any exception it throws yields null instead of propagating.
	/// </summary>
	private static Object GetHttpContext() {
		try {
			return GetHttpContextBase();
		} catch {
			return null;
		}
	}

	private static bool FromLocalHostBase() 
	{ return false; }

	/// <summary>
	/// Same guard as GetHttpContext: any exception from FromLocalHostBase yields false.
	/// </summary>
	private static bool FromLocalHost() {
		try {
			return FromLocalHostBase();
		} catch {
			return false;
		}
	}

	public Telnet()
		: this(null, null)
	{
	}

	public Telnet(System.ComponentModel.IContainer container)
		: this(container, null)
	{
	}

	public Telnet(String initstr)
		: this(null, initstr)
	{
	}

	/// <summary>
	/// The other three constructors chain here with null for whichever argument they lack; a null
	/// container just leaves the component unsited.
	/// </summary>
	public Telnet(System.ComponentModel.IContainer container, String initstr)
	{
		if (container != null) container.Add(this);
		String strInitString = initstr;

		// An ipw61bn thrown while creating obj or applying defaults is swallowed, so construction
		// still goes on to the license check with whatever settings were already applied.
		try {

		// this is passed for both arguments; because Telnet implements ipw61e3, the callback
		// methods below are reachable through it.
		obj = new ipw61da(this, this);
		// These defaults go through the same obj calls the property setters use (br for
		// FirewallHost, dt for FirewallType, ci for KeepAlive, cm for Linger, a2 for Timeout and
		// so on), and each value matches that property's DefaultValue attribute.
		obj.br(ipw61s.e(""));
		obj.bn(ipw61s.e(""));
		obj.dr(0);
		obj.dt(0);
		obj.bm(ipw61s.e(""));
		obj.ci(false);
		obj.cm(true);
		obj.du(0);
		obj.bq(ipw61s.e(""));
		obj.a2(0);
		obj.ce(false);

		} catch (ipw61bn) {

		}
		// The license check runs after obj setup whether or not setup failed; a null initstr is
		// passed as an empty string, so checkLicense never receives null.
		if(strInitString!=null) {
		ipw61c8.checkLicense(19, typeof(Telnet), strInitString);
		}
		else {
		ipw61c8.checkLicense(19, typeof(Telnet), "");
		}
	}

	#region nsoftware.BribeNex.ipw61e3 Members

	private void MyDispose() {
		obj.Dispose();
	}

	/// <summary>
	/// MyDispose runs inside try so that base.Dispose still executes from finally when obj.Dispose
	/// throws; the exception itself still propagates. obj is released for either value of
	/// disposing.
	/// </summary>
	protected override void Dispose(bool disposing) {
		try {
			MyDispose();
		} finally {
		base.Dispose(disposing);
		}
	}
#region "Designer Version"
   /// <summary>
   /// Design-time only: reads always return an empty string and assigned values are discarded.
   /// </summary>
   public String About {
		get {
		   return "";
		}
		set {
		}
	}
#endregion


	/// <summary>
	/// Synchronized accessors lock on this instance, so concurrent subscribe and unsubscribe calls
	/// cannot lose a handler while the delegate is being combined or removed.
	/// </summary>
	public event OnCommandHandler OnCommand {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onCommand += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onCommand -= value; }
	}

	public event OnConnectedHandler OnConnected {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onConnected += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onConnected -= value; }
	}

	public event OnConnectionStatusHandler OnConnectionStatus {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onConnectionStatus += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onConnectionStatus -= value; }
	}

	public event OnDataInHandler OnDataIn {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onDataIn += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onDataIn -= value; }
	}

	public event OnDisconnectedHandler OnDisconnected {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onDisconnected += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onDisconnected -= value; }
	}

	public event OnDoHandler OnDo {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onDo += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onDo -= value; }
	}

	public event OnDontHandler OnDont {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onDont += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onDont -= value; }
	}

	public event OnErrorHandler OnError {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onError += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onError -= value; }
	}

	public event OnReadyToSendHandler OnReadyToSend {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onReadyToSend += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onReadyToSend -= value; }
	}

	public event OnSubOptionHandler OnSubOption {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onSubOption += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onSubOption -= value; }
	}

	public event OnWillHandler OnWill {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onWill += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onWill -= value; }
	}

	public event OnWontHandler OnWont {
		[MethodImpl(MethodImplOptions.Synchronized)] add { onWont += value; }
		[MethodImpl(MethodImplOptions.Synchronized)] remove { onWont -= value; }
	}

	/// <summary>
	/// The callbacks share the names c0 to c4 and are told apart only by their parameter lists, so
	/// c0(int) raises OnCommand while c0(int, ipw61s) raises OnConnected; keep each signature
	/// paired with its event when editing. Each callback builds its args only when a handler is
	/// attached and wraps any handler exception in ipw61bn.
	/// </summary>
	void ipw61e3.c0(int commandCode) {
		if(onCommand != null) {
			TelnetCommandEventArgs e = new TelnetCommandEventArgs();
				e._CommandCode = commandCode;
			try {
				onCommand(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				// The wrapped exception is rethrown to whoever invoked the callback only when
				// obj.hh() returns false; when it returns true the handler's exception is dropped
				// and the callback returns normally.
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	/// <summary>
	/// The ipw61s description is converted with ipw61s.c before it reaches the handler, as in every
	/// callback that takes an ipw61s.
	/// </summary>
	void ipw61e3.c0(int statusCode, ipw61s description) {
		if(onConnected != null) {
			TelnetConnectedEventArgs e = new TelnetConnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
			try {
				onConnected(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	/// <summary>
	/// Three-argument c0 raises OnConnectionStatus; both ipw61s arguments are converted, the status
	/// code is copied as is.
	/// </summary>
	void ipw61e3.c0(ipw61s connectionEvent, int statusCode, ipw61s description) {
		if(onConnectionStatus != null) {
			TelnetConnectionStatusEventArgs e = new TelnetConnectionStatusEventArgs();
				e._ConnectionEvent = ipw61s.c(connectionEvent);
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
			try {
				onConnectionStatus(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	/// <summary>
	/// byte[] form of c0 raises OnDataIn; the array reference is stored in the args without copying
	/// here, so the handler sees the very array the caller passed.
	/// </summary>
	void ipw61e3.c0(byte[] text) {
		if(onDataIn != null) {
			TelnetDataInEventArgs e = new TelnetDataInEventArgs();
				e._TextB = text;
			try {
				onDataIn(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	/// <summary>
	/// c1(int, ipw61s) raises OnDisconnected, while c1(int) below raises OnDo and c1(byte[]) raises
	/// OnSubOption.
	/// </summary>
	void ipw61e3.c1(int statusCode, ipw61s description) {
		if(onDisconnected != null) {
			TelnetDisconnectedEventArgs e = new TelnetDisconnectedEventArgs();
				e._StatusCode = statusCode;
				e._Description = ipw61s.c(description);
			try {
				onDisconnected(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	void ipw61e3.c1(int optionCode) {
		if(onDo != null) {
			TelnetDoEventArgs e = new TelnetDoEventArgs();
				e._OptionCode = optionCode;
			try {
				onDo(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	/// <summary>
	/// c2(int) raises OnDont, and c2(int, ipw61s) below raises OnError.
	/// </summary>
	void ipw61e3.c2(int optionCode) {
		if(onDont != null) {
			TelnetDontEventArgs e = new TelnetDontEventArgs();
				e._OptionCode = optionCode;
			try {
				onDont(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	void ipw61e3.c2(int errorCode, ipw61s description) {
		if(onError != null) {
			TelnetErrorEventArgs e = new TelnetErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);
			try {
				onError(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	/// <summary>
	/// Parameterless c0 raises OnReadyToSend with an args object on which no fields are set.
	/// </summary>
	void ipw61e3.c0() {
		if(onReadyToSend != null) {
			TelnetReadyToSendEventArgs e = new TelnetReadyToSendEventArgs();
			try {
				onReadyToSend(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	/// <summary>
	/// c1(byte[]) raises OnSubOption, storing the array reference unchanged like the OnDataIn
	/// callback.
	/// </summary>
	void ipw61e3.c1(byte[] subOption) {
		if(onSubOption != null) {
			TelnetSubOptionEventArgs e = new TelnetSubOptionEventArgs();
				e._SubOptionB = subOption;
			try {
				onSubOption(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	/// <summary>
	/// c3 raises OnWill and c4 below raises OnWont; both copy the option code unchanged into the
	/// args.
	/// </summary>
	void ipw61e3.c3(int optionCode) {
		if(onWill != null) {
			TelnetWillEventArgs e = new TelnetWillEventArgs();
				e._OptionCode = optionCode;
			try {
				onWill(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

	void ipw61e3.c4(int optionCode) {
		if(onWont != null) {
			TelnetWontEventArgs e = new TelnetWontEventArgs();
				e._OptionCode = optionCode;
			try {
				onWont(this, e);
			} catch (Exception ex) {
				ipw61bn itne = new ipw61bn(ex);
				if (!obj.hh()) {
					throw itne;
				}
			}
			
		}
	}

#endregion

	#region "Properties"

	/// <summary>
	/// Every getter below reads obj directly and lets any exception through unchanged, while every
	/// setter converts an ipw61bn into BribeNexTelnetException and lets other exceptions pass.
	/// </summary>
	[DefaultValue(true)]
	public bool AcceptData {
		get
		{
			bool retVal = obj.go();
			return retVal;
		}
		set
		{
			try {
			obj.cj(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(0)]
	public int BytesSent {
		get
		{
			int retVal = obj.gx();
			return retVal;
		}
	}

	/// <summary>
	/// Write-only: each assignment passes the code straight to obj.c0, an ipw61da member distinct
	/// from the ipw61e3 callback of the same name, and nothing is kept here to read back.
	/// </summary>
	[DefaultValue(0)]
	public int Command {
		set
		{
			try {
			obj.c0(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(false)]
	public bool Connected {
		get
		{
			bool retVal = obj.f5();
			return retVal;
		}
		set
		{
			try {
			obj.ch(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	/// <summary>
	/// DataToSendB, DataToSend and SetDataToSend feed one setting: the string form is converted by
	/// ipw61p.a and then reaches the same obj.d5 as the byte form, while SetDataToSend passes the
	/// array, offset and length unchanged to a separate call, obj.bw.
	/// </summary>
	public byte[] DataToSendB {
		set
		{
			try {
			obj.d5(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	public string DataToSend {
		set
		{
			try {
			obj.d5(ipw61p.a(value));
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	public void SetDataToSend(byte[] value, int offset, int length) {
		try {
			obj.bw(value, offset, length);
		} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
		}
	}

	/// <summary>
	/// DontOption, DoOption, WillOption and WontOption are write-only and map to obj.c2, c3, c1 and
	/// cz respectively; their setters are the only way these values reach obj.
	/// </summary>
	[DefaultValue(0)]
	public int DontOption {
		set
		{
			try {
			obj.c2(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(0)]
	public int DoOption {
		set
		{
			try {
			obj.c3(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	/// <summary>
	/// Same three-entry pattern as DataToSend: string and byte forms both end in obj.dz, and
	/// SetDoSubOption goes to obj.bv with offset and length.
	/// </summary>
	public byte[] DoSubOptionB {
		set
		{
			try {
			obj.dz(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	public string DoSubOption {
		set
		{
			try {
			obj.dz(ipw61p.a(value));
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	public void SetDoSubOption(byte[] value, int offset, int length) {
		try {
			obj.bv(value, offset, length);
		} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
		}
	}

	[DefaultValue("")]
	public string FirewallHost {
		get
		{
			string retVal = ipw61s.c(obj.gz());
			return retVal;
		}
		set
		{
			try {
			obj.br(ipw61s.e(value));
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue("")]
	public string FirewallPassword {
		get
		{
			string retVal = ipw61s.c(obj.g6());
			return retVal;
		}
		set
		{
			try {
			obj.bn(ipw61s.e(value));
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(0)]
	public int FirewallPort {
		get
		{
			int retVal = obj.g3();
			return retVal;
		}
		set
		{
			try {
			obj.dr(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	/// <summary>
	/// The enum and int are cast both ways without range checks, so an int from obj.g9 that matches
	/// no named TelnetFirewallTypes member still comes back as an unnamed enum value rather than
	/// failing.
	/// </summary>
	[DefaultValue(0)]
	public TelnetFirewallTypes FirewallType {
		get
		{
			TelnetFirewallTypes retVal = (TelnetFirewallTypes)obj.g9();
			return retVal;
		}
		set
		{
			try {
			obj.dt((int)value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue("")]
	public string FirewallUser {
		get
		{
			string retVal = ipw61s.c(obj.gp());
			return retVal;
		}
		set
		{
			try {
			obj.bm(ipw61s.e(value));
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(false)]
	public bool KeepAlive {
		get
		{
			bool retVal = obj.f4();
			return retVal;
		}
		set
		{
			try {
			obj.ci(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(true)]
	public bool Linger {
		get
		{
			bool retVal = obj.gy();
			return retVal;
		}
		set
		{
			try {
			obj.cm(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue("")]
	public string LocalHost {
		get
		{
			string retVal = ipw61s.c(obj.gq());
			return retVal;
		}
		set
		{
			try {
			obj.bo(ipw61s.e(value));
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(0)]
	public int LocalPort {
		get
		{
			int retVal = obj.gr();
			return retVal;
		}
		set
		{
			try {
			obj.du(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue("")]
	public string RemoteHost {
		get
		{
			string retVal = ipw61s.c(obj.f6());
			return retVal;
		}
		set
		{
			try {
			obj.bq(ipw61s.e(value));
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(23)]
	public int RemotePort {
		get
		{
			int retVal = obj.f7();
			return retVal;
		}
		set
		{
			try {
			obj.dv(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(0)]
	public int Timeout {
		get
		{
			int retVal = obj.ab();
			return retVal;
		}
		set
		{
			try {
			obj.a2(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(false)]
	public bool Transparent {
		get
		{
			bool retVal = obj.d9();
			return retVal;
		}
		set
		{
			try {
			obj.ce(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	/// <summary>
	/// Same three-entry pattern again: string and byte forms both end in obj.d2, and SetUrgentData
	/// goes to obj.bu with offset and length.
	/// </summary>
	public byte[] UrgentDataB {
		set
		{
			try {
			obj.d2(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	public string UrgentData {
		set
		{
			try {
			obj.d2(ipw61p.a(value));
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	public void SetUrgentData(byte[] value, int offset, int length) {
		try {
			obj.bu(value, offset, length);
		} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
		}
	}

	[DefaultValue(0)]
	public int WillOption {
		set
		{
			try {
			obj.c1(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	[DefaultValue(0)]
	public int WontOption {
		set
		{
			try {
			obj.cz(value);
			} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
			}
		}
	}

	#endregion
	#region "Methods"

	/// <summary>
	/// Each method below makes one obj call inside try, so only ipw61bn is translated into
	/// BribeNexTelnetException. Config converts its argument with ipw61s.e, passes it to obj.bt and
	/// converts the reply back with ipw61s.c.
	/// </summary>
	public string Config(String configurationString) {
		
		try {
			return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
		} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
		}
	}

	public void Connect(String host) {
		
		try {
			obj.o(ipw61s.e(host));
		} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
		}
	}

	public void Disconnect() {
		
		try {
			obj.e2();
		} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
		}
	}

	public void DoEvents() {
		try {
			obj.ha();
		} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
		}
	}

	/// <summary>
	/// Send hands the byte array to obj.d0 unchanged; unlike the data properties, it has no string
	/// overload.
	/// </summary>
	public void Send(byte[] text) {
		
		try {
			obj.d0(text);
		} catch (ipw61bn e) {
			throw new BribeNexTelnetException(e);
		}
		
	}




	#endregion

}

}

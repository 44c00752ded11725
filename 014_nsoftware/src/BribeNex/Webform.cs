/*
 * Wraps one internal ipw61ce instance, held in obj, as a designer-ready Component that exposes
 * settings such as URL, credentials, proxy and firewall values, cookie and form-variable
 * collections, submit operations and events. Property setters and methods forward to obj and turn
 * its ipw61bn failures into BribeNexWebformException; the string properties pass values through
 * ipw61s.e going in and ipw61s.c coming out, except TransferredData, which uses ipw61p.b. obj
 * reports activity back through ipw61f, whose explicit implementations copy the arguments into
 * event-args objects and raise the matching public events. The constructor runs first and in a set
 * order: it creates obj, builds the four indexer objects that share it, seeds starting values, and
 * then performs the license check.
 */
using System;
using System.ComponentModel;
using nsoftware.core.j2cs;
using nsoftware.core;
using System.Runtime.CompilerServices;

namespace nsoftware.BribeNex {
  /// <summary>
  /// Implements ipw61f explicitly, so obj, which receives this instance in its constructor, can
  /// call back into it while those callback members stay off the public surface.
  /// </summary>
  public class Webform : System.ComponentModel.Component, ipw61f {
    /// <summary>
    /// Assigned once in the constructor and shared by reference with all four indexer objects; if
    /// creating it throws ipw61bn, it stays null, and every later member that touches it throws
    /// NullReferenceException.
    /// </summary>
    internal ipw61ce obj;
    /// <summary>
    /// As shown, this always yields null.
    /// </summary>
    private object GetHttpContextBase() {
      object result = null;
return result;
}

/// <summary>
/// Returns the base result and turns any exception from it into null, so callers never see a throw
/// from this lookup.
/// </summary>
private object GetHttpContext() {
      try {
        return GetHttpContextBase();
      } catch {
        return null;
      }
    }

/// <summary>
/// As shown, this always yields false.
/// </summary>
private bool FromLocalHostBase() {
      bool result = false;
return result;
}

/// <summary>
/// Same pattern as GetHttpContext: any exception from the base lookup becomes false.
/// </summary>
private bool FromLocalHost() {
      try {
        return FromLocalHostBase();
      } catch {
        return false;
      }
    }

/// <summary>
/// The three shorter constructors chain to the two-argument one and pass null for whatever they
/// omit.
/// </summary>
public Webform()
			: this((IContainer)null, (string)null) {
    }

public Webform(IContainer container)
			: this(container, (string)null) {
    }

public Webform(string initstr)
			: this((IContainer)null, initstr) {
    }

public Webform(IContainer container, string initstr) {
      // Adding to a non-null container lets that container dispose this component along with its
      // other members.
      if (container != null) container.Add(this);
      string strInitStr = initstr;
      try {
        // Passing this twice gives obj both of the roles its constructor takes; the indexers below
        // need obj to exist, so they must come after this line.
        obj = new ipw61ce(this, this);
        CookieName = new CookieNameIndexer(obj); 
        CookieValue = new CookieValueIndexer(obj); 
        FormVarNames = new FormVarNamesIndexer(obj); 
        FormVarValues = new FormVarValuesIndexer(obj);         
        // Seeds obj through the same calls the property setters use. Where named constants appear,
        // the values match the DefaultValue attributes below, while AuthScheme is set with the raw
        // number 0. Properties such as Authorization, ContentType, From, Referer and OtherHeaders
        // are not touched here and keep whatever obj starts with.
        obj.az(ipw61s.e(""));
        obj.dn(0);
        obj.cx((int) (WebformEncodings.whteDefault));
        obj.br(ipw61s.e(""));
        obj.bn(ipw61s.e(""));
        obj.dr(0);
        obj.dt((int) (WebformFirewallTypes.whftNone));
        obj.bm(ipw61s.e(""));
        obj.de((int) (WebformFollowRedirects.whfrNever));
        obj.m(ipw61s.e(""));
        obj.ba(ipw61s.e(""));
        obj.aw(ipw61s.e(""));
        // ProxyPort starts at 80, the same number as its DefaultValue.
        obj.@do(80);
        obj.a2(ipw61s.e(""));
        obj.a3(ipw61s.e(""));
        ((ipw61b6)obj).a2(60);
        obj.ax(ipw61s.e(""));
        obj.a8(ipw61s.e(""));
      }
      catch (ipw61bn) {
      }
      // An ipw61bn thrown during setup is caught above without action, so the license check still
      // runs; a null initstr is checked as an empty string.
      if (strInitStr != null) {
        ipw61c8.checkLicense(49, typeof(Webform), strInitStr);
      }
      else {
        ipw61c8.checkLicense(49, typeof(Webform), "");
      }
    }

/// <summary>
/// Expects obj to exist; if obj is null this throws, and the finally in Dispose still runs base
/// disposal.
/// </summary>
private void MyDispose() {
      obj.Dispose();
    }

/// <summary>
/// Releases obj whatever the disposing flag is, so this also runs on the Component finalizer path.
/// The finally makes base.Dispose run even when obj.Dispose throws.
/// </summary>
protected override void Dispose(bool disposing)
		 {
      try {
        MyDispose();
      }
      finally {
        base.Dispose(disposing);
      }
    }

private static object licenseManagerLock = new object();

/// <summary>
/// The getter always returns an empty string and the setter discards its value; nothing here
/// reaches obj.
/// </summary>
public string About
		{
      get {
        string result = "";
        return result;
      }
      set {
      }
    }

/// <summary>
/// Each event is raised only from its matching callback below; with no subscriber, that callback
/// returns without building event args.
/// </summary>
public event OnConnectedHandler OnConnected;
    public delegate void OnConnectedHandler(object sender, WebformConnectedEventArgs e);

public event OnConnectionStatusHandler OnConnectionStatus;
    public delegate void OnConnectionStatusHandler(object sender, WebformConnectionStatusEventArgs e);

public event OnDisconnectedHandler OnDisconnected;
    public delegate void OnDisconnectedHandler(object sender, WebformDisconnectedEventArgs e);

public event OnEndTransferHandler OnEndTransfer;
    public delegate void OnEndTransferHandler(object sender, WebformEndTransferEventArgs e);

public event OnErrorHandler OnError;
    public delegate void OnErrorHandler(object sender, WebformErrorEventArgs e);

public event OnHeaderHandler OnHeader;
    public delegate void OnHeaderHandler(object sender, WebformHeaderEventArgs e);

public event OnRedirectHandler OnRedirect;
    public delegate void OnRedirectHandler(object sender, WebformRedirectEventArgs e);

public event OnSetCookieHandler OnSetCookie;
    public delegate void OnSetCookieHandler(object sender, WebformSetCookieEventArgs e);

public event OnStartTransferHandler OnStartTransfer;
    public delegate void OnStartTransferHandler(object sender, WebformStartTransferEventArgs e);

public event OnStatusHandler OnStatus;
    public delegate void OnStatusHandler(object sender, WebformStatusEventArgs e);

public event OnTransferHandler OnTransfer;
    public delegate void OnTransferHandler(object sender, WebformTransferEventArgs e);

/// <summary>
/// obj calls this for OnConnected. ipw61f has several members named p and q that differ only in
/// their parameter lists, so which event a callback raises depends on its signature alone.
/// </summary>
void ipw61f.p(int statusCode, ipw61s description) {
      if (OnConnected != null) {
        WebformConnectedEventArgs e = new WebformConnectedEventArgs();
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          OnConnected(this, e);
        }
        catch (System.Exception ex) {
          // Every callback follows this rule: the handler's exception is wrapped and thrown back
          // into obj unless obj.hh() returns true, in which case it is dropped and the callback
          // returns normally.
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// Differs from the OnConnected overload only by its leading ipw61s argument, which becomes
/// e._ConnectionEvent.
/// </summary>
void ipw61f.p(ipw61s connectionEvent, int statusCode, ipw61s description) {
      if (OnConnectionStatus != null) {
        WebformConnectionStatusEventArgs e = new WebformConnectionStatusEventArgs();
        e._ConnectionEvent = ipw61s.c(connectionEvent);
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          OnConnectionStatus(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// Uses the q name with the same parameters as the OnConnected p overload; only the name separates
/// the two.
/// </summary>
void ipw61f.q(int statusCode, ipw61s description) {
      if (OnDisconnected != null) {
        WebformDisconnectedEventArgs e = new WebformDisconnectedEventArgs();
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          OnDisconnected(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// Parameterless p raises OnEndTransfer, while the parameterless q further down raises
/// OnStartTransfer.
/// </summary>
void ipw61f.p() {
      if (OnEndTransfer != null) {
        WebformEndTransferEventArgs e = new WebformEndTransferEventArgs();
        try {
          OnEndTransfer(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// errorCode is copied unchanged; only the description passes through ipw61s.c.
/// </summary>
void ipw61f.r(int errorCode, ipw61s description) {
      if (OnError != null) {
        WebformErrorEventArgs e = new WebformErrorEventArgs();
        e._ErrorCode = errorCode;
        e._Description = ipw61s.c(description);
        try {
          OnError(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// Raised once per callback, so each field and value pair arrives as its own event.
/// </summary>
void ipw61f.p(ipw61s field, ipw61s value) {
      if (OnHeader != null) {
        WebformHeaderEventArgs e = new WebformHeaderEventArgs();
        e._Field = ipw61s.c(field);
        e._Value = ipw61s.c(value);
        try {
          OnHeader(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// accept is an in/out slot: only element 0 is read and written, so the array needs at least one
/// element whenever a handler is attached. The handler sees the incoming value and may change
/// e._Accept.
/// </summary>
void ipw61f.p(ipw61s location, bool[] accept) {
      if (OnRedirect != null) {
        WebformRedirectEventArgs e = new WebformRedirectEventArgs();
        e._Location = ipw61s.c(location);
        e._Accept = accept[0];
        try {
          OnRedirect(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
        // Writes the handler's choice back for obj to read. This is skipped when the handler's
        // exception is rethrown but still happens when obj.hh() lets it be dropped; with no
        // subscriber, accept[0] stays as obj set it.
        accept[0] = e._Accept;
      }
    }

/// <summary>
/// The five string parts each pass through ipw61s.c, and secure is copied as is.
/// </summary>
void ipw61f.p(ipw61s name, ipw61s value, ipw61s expires, ipw61s domain, ipw61s path, bool secure) {
      if (OnSetCookie != null) {
        WebformSetCookieEventArgs e = new WebformSetCookieEventArgs();
        e._Name = ipw61s.c(name);
        e._Value = ipw61s.c(value);
        e._Expires = ipw61s.c(expires);
        e._Domain = ipw61s.c(domain);
        e._Path = ipw61s.c(path);
        e._Secure = secure;
        try {
          OnSetCookie(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

void ipw61f.q() {
      if (OnStartTransfer != null) {
        WebformStartTransferEventArgs e = new WebformStartTransferEventArgs();
        try {
          OnStartTransfer(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// Private and outside ipw61f, so only code inside this class can reach it; it follows the same
/// event-args and exception rules as the callbacks.
/// </summary>
private void FireStatus(ipw61s HTTPVersion, int statusCode, ipw61s description) {
      if (OnStatus != null) {
        WebformStatusEventArgs e = new WebformStatusEventArgs();
        e._HTTPVersion = ipw61s.c(HTTPVersion);
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          OnStatus(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// e._TextB receives the same array reference obj passed, so a handler sees obj's buffer itself,
/// not a copy; bytesTransferred passes through unchanged.
/// </summary>
void ipw61f.p(long bytesTransferred, byte[] text) {
      if (OnTransfer != null) {
        WebformTransferEventArgs e = new WebformTransferEventArgs();
        e._BytesTransferred = bytesTransferred;
        e._TextB = text;
        try {
          OnTransfer(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn bnEx = new ipw61bn(ex);
          if (!obj.hh()) {
            throw bnEx;
          }
        }
      }
    }

/// <summary>
/// Getters across these properties call obj without a try block, so an ipw61bn raised on a read
/// reaches the caller unwrapped; only setters convert it. DefaultValue only informs designers and
/// serializers, and the constructor is what actually seeds obj.
/// </summary>
[DefaultValue("")]
		public string Accept
		{
      get {
        string result = ipw61s.c(obj.fy());
        return result;
      }
      set {
        try {
          obj.az(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string Authorization
		{
      get {
        string result = ipw61s.c(obj.e7());
        return result;
      }
      set {
        try {
          obj.be(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

/// <summary>
/// The getter casts obj's int straight to the enum, so a number with no named member still comes
/// back as an unnamed enum value instead of throwing.
/// </summary>
[DefaultValue(WebformAuthSchemes.whasNone)]
		public WebformAuthSchemes AuthScheme
		{
      get {
        WebformAuthSchemes result = (WebformAuthSchemes) (obj.fo());
        return result;
      }
      set {
        try {
          obj.dn((int) (value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

	/// <summary>
	/// Setting this property drives the connection itself through obj.ch, not just a stored flag;
	/// failures surface as BribeNexWebformException.
	/// </summary>
	[DefaultValue(false)]
	public bool Connected
	{
      // Nothing is cached here: each read asks obj.f5, a different call from the ch used by the
      // setter.
      get {
        bool result = obj.f5();
        return result;
      }
      set {
        try {
          obj.ch(value);
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string ContentType
		{
      get {
        string result = ipw61s.c(obj.fz());
        return result;
      }
      set {
        try {
          obj.a1(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

/// <summary>
/// The count lives in obj; the CookieName and CookieValue indexers address entries by position in
/// that same obj.
/// </summary>
[DefaultValue(0)]
		public int CookieCount
		{
      get {
        int result = obj.e9();
        return result;
      }
      set {
        try {
          obj.dl(value);
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

/// <summary>
/// Returns the indexer built in the constructor. The public setter can replace it, and a null
/// replacement makes later indexing throw NullReferenceException.
/// </summary>
public CookieNameIndexer CookieName
		{
      get {
        CookieNameIndexer result = _CookieName;
        return result;
      }
      set {
        _CookieName = value;
      }
    }

/// <summary>
/// Index-based access to cookie names; any ipw61bn from an out-of-range or rejected index is
/// rethrown as BribeNexWebformException.
/// </summary>
public class CookieNameIndexer {
      /// <summary>
      /// The same instance as the outer component's obj, so reads and writes here act on that
      /// component's state.
      /// </summary>
      private ipw61ce obj;

/// <summary>
/// Internal, so only code in this assembly creates indexers; an argument that is not an ipw61ce
/// fails the cast with InvalidCastException, while null passes through as null.
/// </summary>
internal CookieNameIndexer(object obj) {
        this.obj = (ipw61ce) obj;
      }

/// <summary>
/// The getter reads through dk and the setter writes through im; this indexer does no range check
/// of its own.
/// </summary>
public string this[int index] {
        get {
          try {
            return ipw61s.c(obj.dk(index));
          }
          catch (ipw61bn e) {
            throw new BribeNexWebformException(e);
          }
        }
        set {
          try {
            obj.im(index, ipw61s.e(value));
          }
          catch (ipw61bn e) {
            throw new BribeNexWebformException(e);
          }
        }
      }
	}

private CookieNameIndexer _CookieName;

public CookieValueIndexer CookieValue
		{
      get {
        CookieValueIndexer result = _CookieValue;
        return result;
      }
      set {
        _CookieValue = value;
      }
    }

/// <summary>
/// Mirrors CookieNameIndexer but reads through dj and writes through il, converting every ipw61bn
/// the same way.
/// </summary>
public class CookieValueIndexer {
      private ipw61ce obj;

internal CookieValueIndexer(object obj) {
        this.obj = (ipw61ce) obj;
      }

public string this[int index] {
        get {
          try {
            return ipw61s.c(obj.dj(index));
          }
          catch (ipw61bn e) {
            throw new BribeNexWebformException(e);
          }
        }
        set {
          try {
            obj.il(index, ipw61s.e(value));
          }
          catch (ipw61bn e) {
            throw new BribeNexWebformException(e);
          }
        }
      }
	}

private CookieValueIndexer _CookieValue;

[DefaultValue(WebformEncodings.whteDefault)]
		public WebformEncodings Encoding
		{
      get {
        WebformEncodings result = (WebformEncodings) (obj.ea());
        return result;
      }
      set {
        try {
          obj.cx((int) (value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string FirewallHost
		{
      get {
        string result = ipw61s.c(obj.gz());
        return result;
      }
      set {
        try {
          obj.br(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string FirewallPassword
		{
      get {
        string result = ipw61s.c(obj.g6());
        return result;
      }
      set {
        try {
          obj.bn(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue(0)]
		public int FirewallPort
		{
      get {
        int result = obj.g3();
        return result;
      }
      set {
        try {
          obj.dr(value);
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue(WebformFirewallTypes.whftNone)]
		public WebformFirewallTypes FirewallType
		{
      get {
        WebformFirewallTypes result = (WebformFirewallTypes) (obj.g9());
        return result;
      }
      set {
        try {
          obj.dt((int) (value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string FirewallUser
		{
      get {
        string result = ipw61s.c(obj.gp());
        return result;
      }
      set {
        try {
          obj.bm(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue(WebformFollowRedirects.whfrNever)]
		public WebformFollowRedirects FollowRedirects
		{
      get {
        WebformFollowRedirects result = (WebformFollowRedirects) (obj.fl());
        return result;
      }
      set {
        try {
          obj.de((int) (value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

/// <summary>
/// The count lives in obj; FormVarNames and FormVarValues address entries by position in that same
/// obj.
/// </summary>
[DefaultValue(0)]
		public int FormVarCount
		{
      get {
        int result = obj.d9();
        return result;
      }
      set {
        try {
          obj.cv(value);
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

public FormVarNamesIndexer FormVarNames
		{
      get {
        FormVarNamesIndexer result = _FormVarNames;
        return result;
      }
      set {
        _FormVarNames = value;
      }
    }

/// <summary>
/// Positional access to form-variable names through cu and h8, with ipw61bn converted as in the
/// cookie indexers and no range check here.
/// </summary>
public class FormVarNamesIndexer {
      private ipw61ce obj;

internal FormVarNamesIndexer(object obj) {
        this.obj = (ipw61ce) obj;
      }

public string this[int index] {
        get {
          try {
            return ipw61s.c(obj.cu(index));
          }
          catch (ipw61bn e) {
            throw new BribeNexWebformException(e);
          }
        }
        set {
          try {
            obj.h8(index, ipw61s.e(value));
          }
          catch (ipw61bn e) {
            throw new BribeNexWebformException(e);
          }
        }
      }
	}

private FormVarNamesIndexer _FormVarNames;

public FormVarValuesIndexer FormVarValues
		{
      get {
        FormVarValuesIndexer result = _FormVarValues;
        return result;
      }
      set {
        _FormVarValues = value;
      }
    }

/// <summary>
/// Positional access to form-variable values through cw and h9, following the same rules as
/// FormVarNamesIndexer.
/// </summary>
public class FormVarValuesIndexer {
      private ipw61ce obj;

internal FormVarValuesIndexer(object obj) {
        this.obj = (ipw61ce) obj;
      }

public string this[int index] {
        get {
          try {
            return ipw61s.c(obj.cw(index));
          }
          catch (ipw61bn e) {
            throw new BribeNexWebformException(e);
          }
        }
        set {
          try {
            obj.h9(index, ipw61s.e(value));
          }
          catch (ipw61bn e) {
            throw new BribeNexWebformException(e);
          }
        }
      }
	}

private FormVarValuesIndexer _FormVarValues;

[DefaultValue("")]
		public string From
		{
      get {
        string result = ipw61s.c(obj.ft());
        return result;
      }
      set {
        try {
          obj.av(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

	/// <summary>
	/// Read-only, so its true DefaultValue is only a designer hint; each read asks obj.e3 for the
	/// current state.
	/// </summary>
	[DefaultValue(true)]
	public bool Idle
	{
      get {
        bool result = obj.e3();
        return result;
      }
    }

[DefaultValue("")]
		public string LocalFile
		{
      get {
        string result = ipw61s.c(obj.l());
        return result;
      }
      set {
        try {
          obj.m(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string LocalHost
		{
      get {
        string result = ipw61s.c(obj.gq());
        return result;
      }
      set {
        try {
          obj.bo(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string OtherHeaders
		{
      get {
        string result = ipw61s.c(obj.e1());
        return result;
      }
      set {
        try {
          obj.af(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string Password
		{
      get {
        string result = ipw61s.c(obj.fh());
        return result;
      }
      set {
        try {
          obj.ba(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string ProxyAuthorization
		{
      get {
        string result = ipw61s.c(obj.fb());
        return result;
      }
      set {
        try {
          obj.a4(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string ProxyPassword
		{
      get {
        string result = ipw61s.c(obj.fc());
        return result;
      }
      set {
        try {
          obj.aw(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue(80)]
		public int ProxyPort
		{
      get {
        int result = obj.fk();
        return result;
      }
      set {
        try {
          obj.@do(value);
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string ProxyServer
		{
      get {
        string result = ipw61s.c(obj.fw());
        return result;
      }
      set {
        try {
          obj.a2(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string ProxyUser
		{
      get {
        string result = ipw61s.c(obj.ff());
        return result;
      }
      set {
        try {
          obj.a3(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string Referer
		{
      get {
        string result = ipw61s.c(obj.fj());
        return result;
      }
      set {
        try {
          obj.bc(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

/// <summary>
/// Read-only; each read takes the current text from obj.fa.
/// </summary>
[DefaultValue("")]
		public string StatusLine
		{
      get {
        string result = ipw61s.c(obj.fa());
        return result;
      }
    }

/// <summary>
/// The getter reads obj.ab, while the setter goes through the ipw61b6 cast, the same route the
/// constructor uses to seed 60.
/// </summary>
[DefaultValue(60)]
		public int Timeout
		{
      get {
        int result = obj.ab();
        return result;
      }
      set {
        // The cast selects ipw61b6's a2 taking this int, kept apart from the a2 call that
        // ProxyServer makes with an ipw61s value.
        try {
          ((ipw61b6)obj).a2(value);
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

/// <summary>
/// Returns whatever array obj.fq hands back, with no copy made here.
/// </summary>
public byte[] TransferredDataB
		{
      get {
        byte[] result = obj.fq();
        return result;
      }
    }

/// <summary>
/// Reads obj.fq again on every call and turns the bytes into text through ipw61p.b, unlike the
/// other string properties, which use ipw61s.c.
/// </summary>
public string TransferredData
		{
      get {
        string result = ipw61p.b(obj.fq());
        return result;
      }
    }

[DefaultValue("")]
		public string TransferredHeaders
		{
      get {
        string result = ipw61s.c(obj.f3());
        return result;
      }
    }

[DefaultValue("")]
		public string URL
		{
      get {
        string result = ipw61s.c(obj.fe());
        return result;
      }
      set {
        try {
          obj.ax(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

[DefaultValue("")]
		public string User
		{
      get {
        string result = ipw61s.c(obj.f0());
        return result;
      }
      set {
        try {
          obj.a8(ipw61s.e(value));
        }
        catch (ipw61bn e) {
          throw new BribeNexWebformException(e);
        }
      }
    }

/// <summary>
/// Passes the string through ipw61s.e to obj.bt and returns obj's answer through ipw61s.c; an
/// ipw61bn comes back as BribeNexWebformException.
/// </summary>
public string Config(string configurationString) {
      try {
        return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
      }
      catch (ipw61bn e) {
        throw new BribeNexWebformException(e);
      }
    }

/// <summary>
/// Hands both strings to obj.hs in one call and does no duplicate, null or empty-name check of its
/// own.
/// </summary>
public void AddCookie(string cookieName, string cookieValue) {
      try {
        obj.hs(ipw61s.e(cookieName), ipw61s.e(cookieValue));
      }
      catch (ipw61bn e) {
        throw new BribeNexWebformException(e);
      }
    }

/// <summary>
/// Same shape as AddCookie but goes to obj.hn, again with no duplicate or empty-name check here.
/// </summary>
public void AddFormVar(string varName, string varValue) {
      try {
        obj.hn(ipw61s.e(varName), ipw61s.e(varValue));
      }
      catch (ipw61bn e) {
        throw new BribeNexWebformException(e);
      }
    }

/// <summary>
/// Each of these methods forwards to a single obj call and converts ipw61bn into
/// BribeNexWebformException; any ordering rules between them are enforced by obj, not here.
/// </summary>
public void DoEvents() {
      try {
        obj.ha();
      }
      catch (ipw61bn e) {
        throw new BribeNexWebformException(e);
      }
    }

public void Interrupt() {
      try {
        obj.ei();
      }
      catch (ipw61bn e) {
        throw new BribeNexWebformException(e);
      }
    }

public void Reset() {
      try {
        obj.ec();
      }
      catch (ipw61bn e) {
        throw new BribeNexWebformException(e);
      }
    }

public void Submit() {
      try {
        obj.eb();
      }
      catch (ipw61bn e) {
        throw new BribeNexWebformException(e);
      }
    }

/// <summary>
/// The parameter URL hides the URL property inside this method, so obj.o receives the argument, not
/// the property value.
/// </summary>
public void SubmitTo(string URL) {
      try {
        obj.o(ipw61s.e(URL));
      }
      catch (ipw61bn e) {
        throw new BribeNexWebformException(e);
      }
    }
  }
}

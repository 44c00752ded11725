/*
 * Exposes a component whose settings and operations forward to a single ipw61ef engine object held
 * in obj, which the constructor creates and seeds with defaults. Property setters and the public
 * methods turn engine ipw61bn failures into BribeNexRcpException, while getters read from the
 * engine without that translation. The engine calls back through the ipw61bd interface methods,
 * which build the matching event-args object, copy the values in and invoke any subscribed
 * handlers. An exception thrown by a handler is wrapped in ipw61bn and rethrown into the engine
 * unless obj.hh() returns true. Disposing the component disposes the engine first.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
  //event classes
  public class RcpConnectedEventArgs : EventArgs {
    /// <summary>
    /// Filled in by Rcp just before handlers run; handlers read it only through the read-only
    /// StatusCode property.
    /// </summary>
    internal int _StatusCode;
    public int StatusCode {      get { int retVal = _StatusCode;
return retVal; }    }
    internal string _Description;
    public string Description {      get { string retVal = _Description;
return retVal; }    }
  }

  public class RcpConnectionStatusEventArgs : EventArgs {
    /// <summary>
    /// Arrives as an engine string and is converted with ipw61s.c before handlers see it.
    /// </summary>
    internal string _ConnectionEvent;
    public string ConnectionEvent {      get { string retVal = _ConnectionEvent;
return retVal; }    }
    internal int _StatusCode;
    public int StatusCode {      get { int retVal = _StatusCode;
return retVal; }    }
    internal string _Description;
    public string Description {      get { string retVal = _Description;
return retVal; }    }
  }

  public class RcpDisconnectedEventArgs : EventArgs {
    /// <summary>
    /// Set from the engine callback argument as passed, with no mapping or checking.
    /// </summary>
    internal int _StatusCode;
    public int StatusCode {      get { int retVal = _StatusCode;
return retVal; }    }
    internal string _Description;
    public string Description {      get { string retVal = _Description;
return retVal; }    }
  }

  public class RcpErrorEventArgs : EventArgs {
    /// <summary>
    /// Copied unchanged from the errorCode given to FireError.
    /// </summary>
    internal int _ErrorCode;
    public int ErrorCode {      get { int retVal = _ErrorCode;
return retVal; }    }
    internal string _Description;
    public string Description {      get { string retVal = _Description;
return retVal; }    }
  }

  public class RcpProgressEventArgs : EventArgs {
    /// <summary>
    /// Copied as given to FireProgress, with no clamping to any range.
    /// </summary>
    internal int _PercentDone;
    public int PercentDone {      get { int retVal = _PercentDone;
return retVal; }    }
  }


  /// <summary>
  /// Thin wrapper over an internal engine object; every property and method forwards to it and
  /// every engine failure surfaces as BribeNexRcpException.
  /// </summary>
  public class Rcp: System.ComponentModel.Component, ipw61bd {
    /// <summary>
    /// The one engine instance the members delegate to; it receives this component for both of its
    /// constructor arguments.
    /// </summary>
    internal ipw61ef obj;

    /// <summary>
    /// Backing multicast delegates for the events; null means no subscriber, and each raise method
    /// checks for that before building event args.
    /// </summary>
    private OnConnectedHandler onConnected;
    private OnConnectionStatusHandler onConnectionStatus;
    private OnDisconnectedHandler onDisconnected;
    private OnErrorHandler onError;
    private OnProgressHandler onProgress;

    /// <summary>
    /// Each shorter constructor chains to the two-argument one, passing null for whatever it omits.
    /// </summary>
    public Rcp() : this((IContainer)null, (string)null) {}

    public Rcp(IContainer container) : this(container, (string)null) {}

    public Rcp(string initstr) : this((IContainer)null, initstr) {}

    public Rcp(IContainer container, string initstr) {
      // Registering with the container first lets the container dispose this component along with
      // its other components.
      if (container != null) container.Add(this);
      // An ipw61bn raised while creating or seeding the engine is caught and ignored, so
      // construction still reaches the license check.
      try {
        obj = new ipw61ef(this, this);
        // Seeds the engine with the values the DefaultValue attributes declare, for example
        // FileMode "0600" and Timeout 60, so designer defaults and runtime state agree for these
        // properties.
        obj.r(ipw61s.e("0600"));
        obj.br(ipw61s.e(""));
        obj.bn(ipw61s.e(""));
        obj.dr(0);
        obj.dt(0);
        obj.bm(ipw61s.e(""));
        obj.m(ipw61s.e(""));
        obj.q(ipw61s.e(""));
        obj.cu(0);
        obj.o(ipw61s.e(""));
        obj.bq(ipw61s.e(""));
        obj.a2(60);
        obj.p(ipw61s.e(""));
      } catch (ipw61bn) {
      }
      // A null initstr is passed to checkLicense as an empty string.
      if (initstr != null) {
        ipw61c8.checkLicense(45, typeof(Rcp), initstr);
      } else {
        ipw61c8.checkLicense(45, typeof(Rcp), "");
      }
    }

    private void MyDispose() {
      obj.Dispose();
    }

    /// <summary>
    /// The finally makes the base Component disposal, including removal from its container, run
    /// even if disposing the engine throws.
    /// </summary>
    protected override void Dispose(bool disposing) {
      try {
        MyDispose();
      } finally {
        base.Dispose(disposing);
      }
    }

    public string About {
      get { string retVal = "";
return retVal; }
      set { }
    }

    //events
    public event OnConnectedHandler OnConnected {
      // Synchronized locks on this instance, so concurrent subscribe and unsubscribe calls do not
      // lose updates to the delegate field.
      [MethodImpl(MethodImplOptions.Synchronized)]
      add { onConnected += value; }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove { onConnected -= value; }
    }

    public event OnConnectionStatusHandler OnConnectionStatus {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add { onConnectionStatus += value; }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove { onConnectionStatus -= value; }
    }

    public event OnDisconnectedHandler OnDisconnected {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add { onDisconnected += value; }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove { onDisconnected -= value; }
    }

    public event OnErrorHandler OnError {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add { onError += value; }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove { onError -= value; }
    }

    public event OnProgressHandler OnProgress {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add { onProgress += value; }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove { onProgress -= value; }
    }

    /// <summary>
    /// Engine callback for a finished connection; it builds args only when a handler is subscribed.
    /// </summary>
    void ipw61bd.b1(int statusCode, ipw61s description) {
      if (onConnected != null) {
        RcpConnectedEventArgs e = new RcpConnectedEventArgs();
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          onConnected(this, e);
        } catch (Exception ex) {
          // Wrapping gives the engine its own exception type; the wrapped exception is rethrown
          // only when obj.hh() is false and is otherwise dropped.
          ipw61bn wrapped = new ipw61bn(ex);
          if (!obj.hh()) throw wrapped;
        }
      }
    }

    /// <summary>
    /// Overload of b1 told apart by its leading connectionEvent argument; it raises
    /// OnConnectionStatus rather than OnConnected.
    /// </summary>
    void ipw61bd.b1(ipw61s connectionEvent, int statusCode, ipw61s description) {
      if (onConnectionStatus != null) {
        RcpConnectionStatusEventArgs e = new RcpConnectionStatusEventArgs();
        e._ConnectionEvent = ipw61s.c(connectionEvent);
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          onConnectionStatus(this, e);
        } catch (Exception ex) {
          ipw61bn wrapped = new ipw61bn(ex);
          if (!obj.hh()) throw wrapped;
        }
      }
    }

    /// <summary>
    /// Raises OnDisconnected with the same null check and handler-exception handling as b1.
    /// </summary>
    void ipw61bd.b2(int statusCode, ipw61s description) {
      if (onDisconnected != null) {
        RcpDisconnectedEventArgs e = new RcpDisconnectedEventArgs();
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          onDisconnected(this, e);
        } catch (Exception ex) {
          ipw61bn wrapped = new ipw61bn(ex);
          if (!obj.hh()) throw wrapped;
        }
      }
    }

    /// <summary>
    /// Raises OnError following the same pattern as the interface callbacks, with errorCode copied
    /// unchanged.
    /// </summary>
    private void FireError(int errorCode, ipw61s description) {
      if (onError != null) {
        RcpErrorEventArgs e = new RcpErrorEventArgs();
        e._ErrorCode = errorCode;
        e._Description = ipw61s.c(description);
        try {
          onError(this, e);
        } catch (Exception ex) {
          ipw61bn wrapped = new ipw61bn(ex);
          if (!obj.hh()) throw wrapped;
        }
      }
    }

    /// <summary>
    /// Raises OnProgress with percentDone passed through; no range check is made here.
    /// </summary>
    private void FireProgress(int percentDone) {
      if (onProgress != null) {
        RcpProgressEventArgs e = new RcpProgressEventArgs();
        e._PercentDone = percentDone;
        try {
          onProgress(this, e);
        } catch (Exception ex) {
          ipw61bn wrapped = new ipw61bn(ex);
          if (!obj.hh()) throw wrapped;
        }
      }
    }

    /// <summary>
    /// The getter reads via obj.ed() while the setter writes via obj.r(); only the setter
    /// translates engine exceptions.
    /// </summary>
    [DefaultValue("0600")]
    public string FileMode {
      get { string retVal = ipw61s.c(obj.ed());
return retVal; }
      set {
        try { obj.r(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue("")]
    public string FirewallHost {
      get { string retVal = ipw61s.c(obj.gz());
return retVal; }
      set {
        try { obj.br(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue("")]
    public string FirewallPassword {
      get { string retVal = ipw61s.c(obj.g6());
return retVal; }
      set {
        try { obj.bn(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue(0)]
    public int FirewallPort {
      get { int retVal = obj.g3();
return retVal; }
      set {
        try { obj.dr(value); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue(0)]
    public RcpFirewallTypes FirewallType {
      // The cast does not check that the engine value is a defined RcpFirewallTypes member, so an
      // unknown number comes back as an unnamed enum value.
      get { RcpFirewallTypes retVal = (RcpFirewallTypes)obj.g9();
return retVal; }
      set {
        try { obj.dt((int)value); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue("")]
    public string FirewallUser {
      get { string retVal = ipw61s.c(obj.gp());
return retVal; }
      set {
        try { obj.bm(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    /// <summary>
    /// Read-only with no setter, so DefaultValue here is only designer metadata.
    /// </summary>
    [DefaultValue(true)]
    public bool Idle {
      get { bool retVal = obj.d8();
return retVal; }
    }

    [DefaultValue("")]
    public string LocalFile {
      get { string retVal = ipw61s.c(obj.l());
return retVal; }
      set {
        try { obj.m(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    /// <summary>
    /// Not seeded in the constructor, so its starting value is whatever the engine holds.
    /// </summary>
    [DefaultValue("")]
    public string LocalHost {
      get { string retVal = ipw61s.c(obj.gq());
return retVal; }
      set {
        try { obj.bo(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue(0)]
    public int LocalPort {
      get { int retVal = obj.gr();
return retVal; }
      set {
        try { obj.du(value); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue("")]
    public string Password {
      get { string retVal = ipw61s.c(obj.ec());
return retVal; }
      set {
        try { obj.q(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue(0)]
    public RcpProtocols Protocol {
      // Same unchecked enum cast as FirewallType.
      get { RcpProtocols retVal = (RcpProtocols)obj.eb();
return retVal; }
      set {
        try { obj.cu((int)value); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue("")]
    public string RemoteFile {
      get { string retVal = ipw61s.c(obj.d9());
return retVal; }
      set {
        try { obj.o(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue("")]
    public string RemoteHost {
      get { string retVal = ipw61s.c(obj.f6());
return retVal; }
      set {
        try { obj.bq(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue(0)]
    public int RemotePort {
      get { int retVal = obj.f7();
return retVal; }
      set {
        try { obj.dv(value); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    /// <summary>
    /// No range check is made in this wrapper; if the engine rejects a value, that surfaces as
    /// BribeNexRcpException.
    /// </summary>
    [DefaultValue(60)]
    public int Timeout {
      get { int retVal = obj.ab();
return retVal; }
      set {
        try { obj.a2(value); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    [DefaultValue("")]
    public string User {
      get { string retVal = ipw61s.c(obj.eg());
return retVal; }
      set {
        try { obj.p(ipw61s.e(value)); }
        catch (ipw61bn ex) { throw new BribeNexRcpException(ex); }
      }
    }

    /// <summary>
    /// Sends the string to the engine through obj.bt and returns the engine's reply converted back
    /// with ipw61s.c.
    /// </summary>
    public string Config(string configurationString) {
      try {
        return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
      } catch (ipw61bn ex) {
        throw new BribeNexRcpException(ex);
      }
    }

    /// <summary>
    /// Forwards to obj.ha(); like the other methods, it rethrows engine failures as a
    /// BribeNexRcpException built from the engine exception.
    /// </summary>
    public void DoEvents() {
      try {
        obj.ha();
      } catch (ipw61bn ex) {
        throw new BribeNexRcpException(ex);
      }
    }

    /// <summary>
    /// Forwards to obj.ee() with no arguments, so any inputs must already be set through the
    /// properties.
    /// </summary>
    public void GetFile() {
      try {
        obj.ee();
      } catch (ipw61bn ex) {
        throw new BribeNexRcpException(ex);
      }
    }

    /// <summary>
    /// Aborts the current operation; engine failures come back as BribeNexRcpException.
    /// </summary>
    public void Interrupt() {
      try {
        obj.ea();
      } catch (ipw61bn ex) {
        throw new BribeNexRcpException(ex);
      }
    }

    /// <summary>
    /// Forwards to obj.ef() with no arguments; as with GetFile, inputs come from the properties set
    /// beforehand.
    /// </summary>
    public void PutFile() {
      try {
        obj.ef();
      } catch (ipw61bn ex) {
        throw new BribeNexRcpException(ex);
      }
    }

    /// <summary>
    /// Handler delegates are nested in Rcp, so callers name them as Rcp.OnConnectedHandler and so
    /// on; each pairs the sender with its event-args type.
    /// </summary>
    public delegate void OnConnectedHandler(object sender, RcpConnectedEventArgs e);
    public delegate void OnConnectionStatusHandler(object sender, RcpConnectionStatusEventArgs e);
    public delegate void OnDisconnectedHandler(object sender, RcpDisconnectedEventArgs e);
    public delegate void OnErrorHandler(object sender, RcpErrorEventArgs e);
    public delegate void OnProgressHandler(object sender, RcpProgressEventArgs e);
  }

}

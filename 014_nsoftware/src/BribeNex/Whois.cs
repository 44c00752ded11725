namespace nsoftware.BribeNex {
  using System;
  using System.ComponentModel;
  using System.Threading;
  using nsoftware.core;
  using nsoftware.core.j2cs;
  
  /// <summary>
  /// The Whois component is used to send whois queries to a server.
  /// </summary>
  /// <remarks>
  /// <para><b>Remarks:</b></para> <para> The Whois component is used to send a whois query to an internet whois
  /// server.  The Query method is the primary method, it queries a domain. The host of the Whois
  /// server that is queried can be set through the DefaultServer property, the default is
  /// whois.internic.net.
  /// </para>
  /// <para> The Config method is a generic method that can be used to set static configuration data.
  /// </para>
  /// </remarks>
  public class Whois : System.ComponentModel.Component , ipw61d5 {

  /// <summary>
  /// Core engine that does all the real work; every property and method forwards to it, so it must
  /// exist before any member is used.
  /// </summary>
  internal ipw61ah obj;
  
  /// <summary>
  /// Always returns null here, so GetHttpContext also yields null.
  /// </summary>
  private static object GetHttpContextBase() {
    object retVal = null;
    return retVal;
  }
  
  /// <summary>
  /// A failure is turned into null so callers never see an exception from this lookup.
  /// </summary>
  private static object GetHttpContext() {
    try {
      return GetHttpContextBase();
    }  catch {
      return null;
    }
  }
  
  /// <summary>
  /// Always returns false here.
  /// </summary>
  private static bool FromLocalHostBase() {
    bool retVal = false;
    return retVal;
  }
  
  /// <summary>
  /// A failure is turned into false rather than thrown.
  /// </summary>
  private static bool FromLocalHost() {
    try {
      return FromLocalHostBase();
    }  catch {
      return false;
    }
  }

    private static readonly object licenseManagerLock = new object();
    /// <summary>
    /// This constructor is used when the component is NOT
    /// being constructed in an InitializeComponent method.
    ///  E.g. it is being constructed programatically rather than
    /// from a form's controls collection.
    /// </summary>
    public Whois() : this(null, null) {
    }

    /// <summary>
    /// This constructor is used by the form designer.
    /// </summary>
    public Whois(System.ComponentModel.IContainer container) : this(container, null) {
    }

    /// <summary>
    /// Create a new Whois instance, optionally specifying a license key.
    /// </summary>
    public Whois(string initstr) : this(null, initstr) {
    }

    /// <summary>
    /// This constructor is used by the Form designer.
    /// </summary>
    public Whois(System.ComponentModel.IContainer container, string initstr) {
      if (container != null) container.Add(this);
      // Builds the engine first and then applies the defaults. They match the DefaultValue
      // attributes on the properties, so those attributes and these calls must be changed
      // together. LocalHost is not set here.
      string info = initstr;
      try  {
        // The component is passed twice, once as owner and once as the ipw61d5 event sink, so the
        // engine calls back into the interface methods below.
        this.obj = new ipw61ah(this, this);
        this.obj.o(ipw61s.e("whois.internic.net"));
        this.obj.br(ipw61s.e(""));
        this.obj.bn(ipw61s.e(""));
        this.obj.dr(0);
        this.obj.dt(0);
        this.obj.bm(ipw61s.e(""));
        this.obj.p(ipw61s.e(""));
        this.obj.a2(60);
      }  catch (core.ipw61bn e) {
      }
      // A null initstr is replaced by an empty string, so ipw61c8.y always receives a non-null
      // value.
      if (info != null) {
        ipw61c8.checkLicense(53, typeof(Whois), info);
      }  else {
        ipw61c8.checkLicense(53, typeof(Whois), "");
      }
    }
    /// <summary>
    /// Disposes the engine. The outer finally runs even when this throws.
    /// </summary>
    private void MyDispose() {
      this.obj.Dispose();
    }
    protected override void Dispose(bool disposing) {
      try  {
        this.MyDispose();
      }  finally {
        base.Dispose(disposing);
      }
    }
    /// <summary>
    /// About information; always returns an empty string.
    /// </summary>
    public string About {
      // The getter always returns an empty string, and the setter ignores its value.
      get {
        string retVal = "";
        return retVal;
      }
      set {
      }
    }

    /// <summary>
    ///   Fired when the connection to the server is established.
    /// </summary>
    public delegate void OnConnectedHandler(object sender, WhoisConnectedEventArgs e);
    
    /// <summary>
    ///   Fired when the connection to the server is established.
    /// </summary>
    public event OnConnectedHandler OnConnected;
    
    /// <summary>
    ///   Fired to indicate changes in the connection state.
    /// </summary>
    public delegate void OnConnectionStatusHandler(object sender, WhoisConnectionStatusEventArgs e);
    
    /// <summary>
    ///   Fired to indicate changes in the connection state.
    /// </summary>
    public event OnConnectionStatusHandler OnConnectionStatus;
    
    /// <summary>
    ///   Fired when the server closes the connection.
    /// </summary>
    public delegate void OnDisconnectedHandler(object sender, WhoisDisconnectedEventArgs e);
    
    /// <summary>
    ///   Fired when the server closes the connection.
    /// </summary>
    public event OnDisconnectedHandler OnDisconnected;
    
    /// <summary>
    ///   Information about normal and error conditions.
    /// </summary>
    public delegate void OnErrorHandler(object sender, WhoisErrorEventArgs e);
    
    /// <summary>
    ///   Information about normal and error conditions.
    /// </summary>
    public event OnErrorHandler OnError;
    /// <summary>
    /// Engine callback for OnConnected. The event args are built only if a handler is attached. An
    /// exception from a handler is wrapped, and it is rethrown only when obj.hh() returns false.
    /// </summary>
    void ipw61d5.e(int statusCode,  ipw61s description){
      if (OnConnected != null) {
        WhoisConnectedEventArgs e = new WhoisConnectedEventArgs();
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          OnConnected(this, e);
        }  catch (System.Exception ex) {
          ipw61bn ipwex = new ipw61bn(ex);
          if (!this.obj.hh()) {
            throw ipwex;
          }
        }
      }
    }
    /// <summary>
    /// Engine callback for OnConnectionStatus. Handler exceptions get the same
    /// wrap-and-maybe-rethrow treatment as the other callbacks.
    /// </summary>
    void ipw61d5.e(ipw61s connectionEvent,  int statusCode,  ipw61s description){
      if (OnConnectionStatus != null) {
        WhoisConnectionStatusEventArgs e = new WhoisConnectionStatusEventArgs();
        e._ConnectionEvent = ipw61s.c(connectionEvent);
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          OnConnectionStatus(this, e);
        }  catch (System.Exception ex) {
          ipw61bn ipwex = new ipw61bn(ex);
          if (!this.obj.hh()) {
            throw ipwex;
          }
        }
      }
    }
    /// <summary>
    /// Engine callback for OnDisconnected. Handler exceptions are rethrown only when obj.hh() is
    /// false.
    /// </summary>
    void ipw61d5.f(int statusCode,  ipw61s description){
      if (OnDisconnected != null) {
        WhoisDisconnectedEventArgs e = new WhoisDisconnectedEventArgs();
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          OnDisconnected(this, e);
        }  catch (System.Exception ex) {
          ipw61bn ipwex = new ipw61bn(ex);
          if (!this.obj.hh()) {
            throw ipwex;
          }
        }
      }
    }
    /// <summary>
    /// Engine callback for OnError. Handler exceptions are rethrown only when obj.hh() is false.
    /// </summary>
    void ipw61d5.g(int errorCode,  ipw61s description){
      if (OnError != null) {
        WhoisErrorEventArgs e = new WhoisErrorEventArgs();
        e._ErrorCode = errorCode;
        e._Description = ipw61s.c(description);
        try {
          OnError(this, e);
        }  catch (System.Exception ex) {
          ipw61bn ipwex = new ipw61bn(ex);
          if (!this.obj.hh()) {
            throw ipwex;
          }
        }
      }
    }
    /// <summary>
    ///   The default whois server used to process the query.
    /// </summary>
    [DefaultValue("whois.internic.net")]
    public string DefaultServer {
      get {
        string retVal;
        retVal = ipw61s.c(this.obj.ea());
        return retVal;
      }
      set {
        try  {
          this.obj.o(ipw61s.e(value));
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   A domain object retrieved from the whois server.
    /// </summary>
    [DefaultValue("")]
    public string Domain {
      get {
        string retVal;
        retVal = ipw61s.c(this.obj.eb());
        return retVal;
      }
      set {
        try  {
          this.obj.q(ipw61s.e(value));
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   The contents of the "WHOIS search results" page.
    /// </summary>
    /// <remarks>
    ///   This property returns the page returned by the whois server after a domain has been queried.
    /// </remarks>
    [DefaultValue("")]
    public string DomainInfo {
      get {
        string retVal;
        retVal = ipw61s.c(this.obj.d9());
        return retVal;
      }
    }
    
    /// <summary>
    ///   The name or address of the firewall (optional).
    /// </summary>
    [DefaultValue("")]
    public string FirewallHost {
      get {
        string retVal;
        retVal = ipw61s.c(this.obj.gz());
        return retVal;
      }
      set {
        try  {
          this.obj.br(ipw61s.e(value));
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   A password if authentication is to be used when connecting through the firewall.
    /// </summary>
    [DefaultValue("")]
    public string FirewallPassword {
      get {
        string retVal;
        retVal = ipw61s.c(this.obj.g6());
        return retVal;
      }
      set {
        try  {
          this.obj.bn(ipw61s.e(value));
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   The TCP port for the firewall (optional).
    /// </summary>
    [DefaultValue(0)]
    public int FirewallPort {
      get {
        int retVal;
        retVal = this.obj.g3();
        return retVal;
      }
      set {
        try  {
          this.obj.dr(value);
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   The type of firewall to connect through.
    /// </summary>
    [DefaultValue(0)]
    public WhoisFirewallTypes FirewallType {
      get {
        // The engine's int is cast straight to the enum. A value with no named member still passes
        // through.
        WhoisFirewallTypes retVal = (WhoisFirewallTypes)this.obj.g9();
        return retVal;
      }
      set {
        try  {
          // The enum is passed to the engine as its underlying int.
          this.obj.dt((int)value);
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   A user name if authentication is to be used connecting through a firewall.
    /// </summary>
    [DefaultValue("")]
    public string FirewallUser {
      get {
        string retVal;
        retVal = ipw61s.c(this.obj.gp());
        return retVal;
      }
      set {
        try  {
          this.obj.bm(ipw61s.e(value));
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   The interface through which to make the connection.
    /// </summary>
    [DefaultValue("")]
    public string LocalHost {
      get {
        string retVal;
        retVal = ipw61s.c(this.obj.gq());
        return retVal;
      }
      set {
        try  {
          this.obj.bo(ipw61s.e(value));
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   Specific whois server to query.
    /// </summary>
    [DefaultValue("")]
    public string Server {
      get {
        string retVal;
        retVal = ipw61s.c(this.obj.ec());
        return retVal;
      }
      set {
        try  {
          this.obj.p(ipw61s.e(value));
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    
    /// <summary>
    ///   A timeout for the component.
    /// </summary>
    [DefaultValue(60)]
    public int Timeout {
      get {
        int retVal;
        retVal = this.obj.ab();
        return retVal;
      }
      set {
        try  {
          this.obj.a2(value);
        } catch (core.ipw61bn e) {
          throw new BribeNexWhoisException(e);
        }
      }
    }
    /// <summary>
    /// Sets or retrieves a configuration setting.
    /// </summary>
    public string Config(string configurationString) {
      // A single string carries both get and set requests; the engine's reply string is returned
      // as is.
      try  {
        return ipw61s.c(this.obj.bt(ipw61s.e(configurationString)));
      } catch (core.ipw61bn e) {
        throw new BribeNexWhoisException(e);
      }
    }
    /// <summary>
    /// Processes events from the internal message queue.
    /// </summary>
    /// <remarks>
    /// DoEvents processes events from the internal message queue. It should be called frequently 
    /// to process incoming events.
    /// </remarks>
    public void DoEvents() {
      // Must be called often for queued events to fire.
      try  {
        this.obj.ha();
      } catch (core.ipw61bn e) {
        throw new BribeNexWhoisException(e);
      }
    }
    /// <summary>
    /// Interrupt a blocking operation.
    /// </summary>
    /// <remarks>
    /// The Interrupt method stops any blocking operation, 
    /// returning control to the caller.
    /// </remarks>
    public void Interrupt() {
      try  {
        this.obj.d8();
      } catch (core.ipw61bn e) {
        throw new BribeNexWhoisException(e);
      }
    }
    /// <summary>
    /// Query a domain.
    /// </summary>
    /// <remarks>
    /// Query is used to query a domain. The DefaultServer property may be set to the host of the
    /// whois server to query (the default is, interNIC's whois.internic.net.)
    /// <para> When a successful query is returned the Domain and DomainInfo properties are set to the query result.
    /// </para>
    /// </remarks>
    public void Query(string domain) {
      try  {
        // Engine errors are wrapped in BribeNexWhoisException. On success, Domain and DomainInfo
        // hold the result.
        this.obj.r(ipw61s.e(domain));
      } catch (core.ipw61bn e) {
        throw new BribeNexWhoisException(e);
      }
    }
  }
}

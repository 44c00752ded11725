namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  using System.ComponentModel;
  using System.Runtime.CompilerServices;
  using System.Security.Permissions;

  /// <summary>
  ///   The Syslog component receives Syslog packets as defined in RFC 3164 The BSD syslog Protocol.
  /// </summary>
  /// <remarks>
  ///   The Syslog component receives Syslog packets as defined in RFC 3164 The BSD syslog Protocol. These
  ///   packets are collected in a log. Applications using syslog then check the log periodically and act upon
  ///   any events that are found. For example, a firewall might log the receipt of a message packet from a
  ///   particular IP. The accumulated log can use considerably large amounts of disk space unless old
  ///   messages are removed periodically and/or messages are suppressed.
  /// 
  ///   Other terms you may be familiar with for the Syslog component are trap receiver and trap listener.
  /// 
  ///   The Syslog component will invoke the OnPacketIn event each time a packet is received;
  ///   if so desired the OnPacketIn event data (of type SyslogPacketInEventArgs) may be saved in a log file.
  /// 
  /// </remarks>
  public class Syslog : System.ComponentModel.Component, core.ipw61ac
  {
  
    /// <summary>
    /// All property, method and event work is delegated to this core object; it is created in the
    /// constructor.
    /// </summary>
    internal core.ipw61p obj;

    /// <summary>Handler for the OnError event.</summary>
    public delegate void OnErrorHandler(object sender, SyslogErrorEventArgs e);
    private OnErrorHandler mOnError;
      
    /// <summary>Handler for the OnPacketIn event.</summary>
    public delegate void OnPacketInHandler(object sender, SyslogPacketInEventArgs e);
    private OnPacketInHandler mOnPacketIn;

    /// <summary>
    /// Declared for shared locking but not referenced by the code shown here.
    /// </summary>
    private static readonly object licenseManagerLock = new object();

    /// <summary>
    /// Always returns null here; the wrapper below still guards against exceptions.
    /// </summary>
    private static object GetHttpContextBase(){
      object retval = null;
      return retval;
    }
    private static object GetHttpContext() { try { return GetHttpContextBase(); } catch { return null; } }
    
    /// <summary>
    /// Always returns false here.
    /// </summary>
    private static bool FromLocalHostBase(){
      bool retval = false;
      return retval;
    }
    private static bool FromLocalHost() { try { return FromLocalHostBase(); } catch { return false; } }

    /// <summary>
    /// Creates a new instance of Syslog.
    /// </summary>
    public Syslog() : this(null, null) {}
    /// <summary>
    /// Creates a new instance of Syslog.
    /// </summary>
    /// <param name='container'>An IContainer that will contain this instance.</param>
    public Syslog(IContainer container) : this(container, null) {}
    /// <summary>
    /// Creates a new instance of Syslog.
    /// </summary>
    /// <param name='initstr'>An initialization string in the form: "PropertyName1=Value1;PropertyName2=Value2;..."</param>
    public Syslog(string initstr) : this(null, initstr) {}
    /// <summary>
    /// Creates a new instance of Syslog.
    /// </summary>
    /// <param name='container'>An IContainer that will contain this instance.</param>
    /// <param name='initstr'>An initialization string in the form: "PropertyName1=Value1;PropertyName2=Value2;..."</param>
    public Syslog(IContainer container, string initstr){
      if (container != null) container.Add(this);
      // A null initialization string is replaced by an empty one before being passed on.
      string ist = initstr;

      try{
        // The component is passed twice, as owner and as the event sink that receives packet
        // callbacks.
        obj = new core.ipw61p(this, this);
        
        obj.dq(514);
        obj.t(ipw61s.e("255.255.255.255"));
        obj.dn(514);
      }catch(core.ipw61bn){}
      
      // Runs even if core setup above failed, since that failure is swallowed.
      if(ist != null) core.ipw61c8.checkLicense(62, typeof(Syslog), ist);
      else core.ipw61c8.checkLicense(62, typeof(Syslog), "");
      
    }

    private void MyDispose(){
      // Throws if the core object was never created; base.Dispose still runs through the finally
      // block.
      obj.Dispose();
    }
    protected override void Dispose(bool disposing) {
      try{
        MyDispose();
      }finally{
        base.Dispose(disposing);
      }
    }

    /// <summary>
    ///  Information about the component.
    /// </summary>
    public string About{
      // Always returns an empty string, and the setter ignores its value.
      get{
        string retval = "";
        return retval;
      }
      set{}
    }

    /// <summary>
    ///   Fired when information is available about errors during data delivery.
    /// </summary>
    public event OnErrorHandler OnError {
      // Synchronized accessors keep concurrent subscribe and unsubscribe from losing handlers.
      [MethodImpl(MethodImplOptions.Synchronized)]
      add { mOnError += value; }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove { mOnError -= value; }
    }

    /// <summary>
    ///   Fired every time a message is received.
    /// </summary>
    public event OnPacketInHandler OnPacketIn {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add { mOnPacketIn += value; }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove { mOnPacketIn -= value; }
    }

    /// <summary>
    /// Does nothing when no handler is attached.
    /// </summary>
    private void FireOnError(int errorCode, ipw61s description){
      if(mOnError != null){
        SyslogErrorEventArgs retval = new SyslogErrorEventArgs();
        retval._ErrorCode = errorCode;
        retval._Description = ipw61s.c(description);
        
        // A handler exception is rethrown wrapped only when the core check returns false;
        // otherwise it is dropped.
        try{
          mOnError(this, retval);
        }catch(Exception exc){
          core.ipw61bn tmpExc = new core.ipw61bn(exc);
          if(!obj.hh())throw tmpExc;
        }
      }
    }

    /// <summary>
    /// Core callback for each received packet; strings are converted to .NET strings before the
    /// handler sees them.
    /// </summary>
    void core.ipw61ac.bi(int facilityCode, ipw61s facility, int severityCode, ipw61s severity, ipw61s timestamp, ipw61s hostname, ipw61s message, bool conforms, byte[] packet, ipw61s sourceAddress, int sourcePort){
      if(mOnPacketIn != null){
        SyslogPacketInEventArgs retval = new SyslogPacketInEventArgs();
        retval._FacilityCode = facilityCode;
        retval._Facility = ipw61s.c(facility);
        retval._SeverityCode = severityCode;
        retval._Severity = ipw61s.c(severity);
        retval._Timestamp = ipw61s.c(timestamp);
        retval._Hostname = ipw61s.c(hostname);
        retval._Message = ipw61s.c(message);
        retval._Conforms = conforms;
        retval._PacketB = packet;
        retval._SourceAddress = ipw61s.c(sourceAddress);
        retval._SourcePort = sourcePort;
        
        // Same rule as OnError: a handler exception escapes only when the core check returns
        // false.
        try{
          mOnPacketIn(this, retval);
        }catch(Exception exc){
          core.ipw61bn tmpExc = new core.ipw61bn(exc);
          if(!obj.hh())throw tmpExc;
        }
      }
    }

    /// <summary>Whether the component is active and listening for messages.</summary>
    [DefaultValue(false)]
    public bool Active{
      get{
        bool retval = obj.c2();
        return retval;
      }
      // Turning this on starts listening on LocalHost and LocalPort; core failures surface as
      // BribeNexSyslogException.
      set{
        
        try{
          obj.cg(value);
        }catch(core.ipw61bn e){
          throw new BribeNexSyslogException(e);
        }
        
      }
    }

    /// <summary>The IP address to listen on.</summary>
    [DefaultValue("")]
    public string LocalHost{
      get{
        string retval = obj.e7();
        return retval;
      }
      set{
        
        try{
          obj.b2(value);
        }catch(core.ipw61bn e){
          throw new BribeNexSyslogException(e);
        }
        
      }
    }

    /// <summary>The UDP port to listen on for Syslog packets.</summary>
    [DefaultValue(514)]
    public int LocalPort{
      get{
        int retval = obj.fc();
        return retval;
      }
      set{
        
        try{
          obj.dq(value);
        }catch(core.ipw61bn e){
          throw new BribeNexSyslogException(e);
        }
        
      }
    }

    /// <summary>The remote host to send messages to when sending.</summary>
    /// <remarks>
    ///  This property must be set to either the domain name or IP address of the remote host to send messages
    ///  to.
    /// </remarks>
    [DefaultValue("255.255.255.255")]
    public string RemoteHost{
      get{
        string retval = obj.fi();
        return retval;
      }
      set{
        
        try{
          // The value is converted to the core string type before being stored.
          obj.t(ipw61s.e(value));
        }catch(core.ipw61bn e){
          throw new BribeNexSyslogException(e);
        }
        
      }
    }

    /// <summary>The UDP port to send messages to, on the remote host.</summary>
    [DefaultValue(514)]
    public int RemotePort{
      get{
        int retval = obj.e9();
        return retval;
      }
      set{
        
        try{
          obj.dn(value);
        }catch(core.ipw61bn e){
          throw new BribeNexSyslogException(e);
        }
        
      }
    }

    /// <summary>
    /// Sets or retrieves a configuration setting.
    /// </summary>
    public string Config(string configurationString){
      // Both the input and the result pass through the core string conversion.
      try{
        return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
      }catch(core.ipw61bn e){
        throw new BribeNexSyslogException(e);
      }
    }

    /// <summary>
    /// Processes events from the internal message queue.
    /// </summary>
    public void DoEvents(){
      try{
        // Lets queued events, including OnPacketIn, be delivered when the caller pumps them.
        obj.ha();
      }catch(core.ipw61bn e){
        throw new BribeNexSyslogException(e);
      }
    }

    /// <summary>
    /// Sends a syslog entry to the remote host through the selected port.
    /// </summary>
    public void SendPacket(int facility, int severity, string message){
      try{
        // Facility and severity are passed to the core unchecked; RemoteHost and RemotePort choose
        // the target.
        obj.i8(facility, severity, ipw61s.e(message));
      }catch(core.ipw61bn e){
        throw new BribeNexSyslogException(e);
      }
    }
  }
}

using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  ///   The Netdial component is used to dial and hang up RAS connections.
  ///
  ///  <para> The Netdial component can be used to quickly initiate, monitor, and terminate RAS
  ///  connections programmatically.  The component can also list connections, devices, and entries
  ///  in the Phone Book. See Establishing a Dialup Connection for an example of a typical use
  ///  scenario of the Netdial component, and sensitivity to network and transport events.</para>
  ///
  ///  <para> The Phonebook setting must be set to a file name or the empty string.  File names may be
  ///  fully qualified or relative to the calling application.  Especially on Windows CE, however,
  ///  it is a good idea to specify a full path name in order to avoid possible confusion about the
  ///  location of the file.  If Phonebook is unset, the operating system's default
  ///  file name is used.   Phonebook must specify a valid filename in order to
  ///  create or retrieve a Phonebook entry.</para>
  ///
  ///  <para> In order to create a new connection the following configuration settings must be set: PhonebookEntry,
  /// CallbackNumber, Domain, EntryDeviceName, EntryDeviceType, EntryDNSServer, EntryIPAddress, EntryPhoneNumber,
  /// EntryWINSServer, PhoneNumber, User, and Password.  If a connection already exists, it is not necessary set
  /// all of these configuration settings; instead only PhonebookEntry, PhoneNumber, User, and Password may be used.</para>
  /// </summary>
  public class Netdial : System.ComponentModel.Component, ipw61e4 {

    /// <summary>
    /// Every public property and method forwards to this object, so it must exist before any setter
    /// or call runs; the constructor creates it first.
    /// </summary>
    internal ipw61bv obj;

    /// <summary>
    /// All constructors chain to the two-argument form, so the defaults and the license call are
    /// applied in exactly one place.
    /// </summary>
    public Netdial() : this(null, null) {
    }

    public Netdial(System.ComponentModel.IContainer container) : this(container, null) {
    }

    public Netdial(string initstr) : this(null, initstr) {
    }

    /// <summary>
    /// Always returns null; the wrapper below turns any exception into null as well.
    /// </summary>
    private static object GetHttpContextBase() {
      object httpCtx = null;

      return httpCtx;
    }
    private static object GetHttpContext() {
      try {
        return GetHttpContextBase();
      } catch  {
        return null;
      }
    }

    /// <summary>
    /// Always returns false; the wrapper below turns any exception into false as well.
    /// </summary>
    private static bool FromLocalHostBase() {
      bool result = false;

      return result;
    }
    private static bool FromLocalHost() {
      try {
        return FromLocalHostBase();
      } catch  {
        return false;
      }
    }

    /// <summary>
    /// Builds the inner object, then resets every setting to its documented default: empty strings
    /// and a 60 second Timeout.
    /// </summary>
    public Netdial(System.ComponentModel.IContainer container, string initstr) {
      if (container != null) {
        container.Add(this);
      }
      string _key = initstr;
      try {
        obj = new ipw61bv(this, this);
        // The setters are called in a fixed order; keep each default in step with the
        // DefaultValueAttribute on the matching property.
        obj.cd("");
        obj.cb("");
        obj.b6("");
        obj.b1("");
        obj.ca("");
        obj.b5("");
        obj.b7("");
        obj.b4("");
        obj.b9("");
        obj.b8("");
        obj.b2("");
        obj.cc("");
        // 60 here must match the DefaultValueAttribute(60) on Timeout, or a designer will treat
        // the default as changed.
        obj.a2(60);
        obj.b3("");
      } catch (ipw61bn) {
      }
      // A null initstr is passed on as the empty string, so the call below never receives null.
      if (_key != null) {
        ipw61c8.checkLicense(27, typeof(Netdial), _key);
      } else {
        ipw61c8.checkLicense(27, typeof(Netdial), "");
      }
    }

    /// <summary>
    /// Releases the inner object; it runs before base.Dispose so the base still runs even if this
    /// throws.
    /// </summary>
    private void MyDispose() {
      obj.Dispose();
    }

    /// <summary>
    /// The finally block guarantees base.Dispose is called even when MyDispose throws.
    /// </summary>
    protected override void Dispose(bool disposing) {
      try {
        MyDispose();
      } finally {
        base.Dispose(disposing);
      }
    }

    /// <summary>
    ///   Shows information on the component usage (version, runtime,license)
    /// </summary>
    public string About {
      // Always returns the empty string, and the setter ignores its value.
      get {
        string dummyValue_ = "";
        return dummyValue_;
      }
      set {
      }
    }

    /// <summary>
    ///   Fires when a new connection is established.
    ///
    ///  <para> Note that this event may not fire if the connection is established almost immediately.</para>
    /// </summary>
    public event OnConnectedEntryHandler OnConnectedEntry;

    public delegate void OnConnectedEntryHandler(object sender, NetdialConnectedEntryEventArgs e);
    /// <summary>
    /// Converts each native string to a .NET string only when a handler is attached, so listeners
    /// that are never subscribed cost nothing.
    /// </summary>
    void ipw61e4.cv(object handle, ipw61s entry, ipw61s deviceName, ipw61s deviceType, ipw61s statusDescription) {
      if (OnConnectedEntry != null) {
        NetdialConnectedEntryEventArgs e = new NetdialConnectedEntryEventArgs();
        e._Handle = handle;
        e._Entry = ipw61s.c(entry);
        e._DeviceName = ipw61s.c(deviceName);
        e._DeviceType = ipw61s.c(deviceType);
        e._StatusDescription = ipw61s.c(statusDescription);
        // A handler exception is wrapped and rethrown unless obj.hh() returns true, in which case
        // it is dropped.
        try {
          OnConnectedEntry(this,e);
        } catch (Exception _ex) {
          ipw61bn __ex = new ipw61bn(_ex);
          if (!obj.hh())
            throw __ex;
        }
      }
    }

    /// <summary>
    ///   Fires once for each device while listing the devices.
    /// </summary>
    public event OnDeviceHandler OnDevice;

    public delegate void OnDeviceHandler(object sender, NetdialDeviceEventArgs e);
    /// <summary>
    /// Raised once for each device during ListDevices.
    /// </summary>
    void ipw61e4.cv(ipw61s deviceName, ipw61s deviceType) {
      if (OnDevice != null) {
        NetdialDeviceEventArgs e = new NetdialDeviceEventArgs();
        e._DeviceName = ipw61s.c(deviceName);
        e._DeviceType = ipw61s.c(deviceType);
        // The same rule applies here: rethrow unless obj.hh() returns true.
        try {
          OnDevice(this,e);
        } catch (Exception _ex) {
          ipw61bn __ex = new ipw61bn(_ex);
          if (!obj.hh())
            throw __ex;
        }
      }
    }

    /// <summary>
    ///   Information about errors during data delivery.
    /// </summary>
    public event OnErrorHandler OnError;

    public delegate void OnErrorHandler(object sender, NetdialErrorEventArgs e);
    /// <summary>
    /// This handler has a private name instead of an explicit interface member, so it is reached
    /// only through that name.
    /// </summary>
    private void __n82efa94e4cbe332bca99d06b(int errorCode, ipw61s description) {
      if (OnError != null) {
        NetdialErrorEventArgs e = new NetdialErrorEventArgs();
        e._ErrorCode = errorCode;
        e._Description = ipw61s.c(description);
        try {
          OnError(this,e);
        } catch (Exception _ex) {
          ipw61bn __ex = new ipw61bn(_ex);
          if (!obj.hh())
            throw __ex;
        }
      }
    }

    /// <summary>
    ///   Fires once for each phonebook entry while listing the phonebook contents.
    /// </summary>
    public event OnPhonebookEntryHandler OnPhonebookEntry;

    public delegate void OnPhonebookEntryHandler(object sender, NetdialPhonebookEntryEventArgs e);
    /// <summary>
    /// Raised once for each entry during ListPhonebook.
    /// </summary>
    void ipw61e4.cv(ipw61s entry) {
      if (OnPhonebookEntry != null) {
        NetdialPhonebookEntryEventArgs e = new NetdialPhonebookEntryEventArgs();
        e._Entry = ipw61s.c(entry);
        try {
          OnPhonebookEntry(this,e);
        } catch (Exception _ex) {
          ipw61bn __ex = new ipw61bn(_ex);
          if (!obj.hh())
            throw __ex;
        }
      }
    }

    /// <summary>
    ///   Information about the current status of a RAS connection.
    ///
    ///  <para> The Netdial component fires this event two different times while connecting:</para>
    ///
    ///  <para> It first fires with Status OpenPort.  At this point the Netdial control is opening the port before dialing.
    ///  It fires a second time with status ConnectionEstablished when the connection has been established.</para>
    ///
    ///  <para> The Netdial component will continue to fire this event while establishing a new connection.</para>
    /// </summary>
    public event OnStatusHandler OnStatus;

    public delegate void OnStatusHandler(object sender, NetdialStatusEventArgs e);
    /// <summary>
    /// Raised several times while connecting, and at least at OpenPort and ConnectionEstablished.
    /// </summary>
    void ipw61e4.cv(int operation, int statusCode, ipw61s operationDescription, ipw61s statusDescription) {
      if (OnStatus != null) {
        NetdialStatusEventArgs e = new NetdialStatusEventArgs();
        e._Operation = operation;
        e._StatusCode = statusCode;
        e._OperationDescription = ipw61s.c(operationDescription);
        e._StatusDescription = ipw61s.c(statusDescription);
        try {
          OnStatus(this,e);
        } catch (Exception _ex) {
          ipw61bn __ex = new ipw61bn(_ex);
          if (!obj.hh())
            throw __ex;
        }
      }
    }
    
    /// <summary>
    ///   Specifies the number the remote connection will callback.
    ///
    ///  <para> CallbackNumber is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string CallbackNumber {
      get {
        // Every getter reads straight from the inner object; nothing is cached in this class.
        string dummyValue_ = obj.ex();
        return dummyValue_; }

      set {
        // Errors from the inner object are rethrown as BribeNexNetdialException, so callers only
        // need to catch one exception type.
        try {
          obj.cd(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the domain name of the host.
    ///
    ///  <para> Domain is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string Domain {
      get {
        string dummyValue_ = obj.eo();
        return dummyValue_; }

      set {
        try {
          obj.cb(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the name of the network device used to connect.
    ///
    ///  <para> The EntryDeviceName configuration setting is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string EntryDeviceName {
      get {
        string dummyValue_ = obj.et();
        return dummyValue_; }

      set {
        try {
          obj.b6(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the type of the network device used to connect.
    ///
    ///  <para> The EntryDeviceType configuration setting is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string EntryDeviceType {
      get {
        string dummyValue_ = obj.ed();
        return dummyValue_; }

      set {
        try {
          obj.b1(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the IP Address of the DNS server.
    ///
    ///  <para> The EntryDNSServer configuration setting is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string EntryDNSServer {
      get {
        string dummyValue_ = obj.eu();
        return dummyValue_; }

      set {
        try {
          obj.ca(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the IP Address of the host.
    ///
    ///  <para> The EntryIPAddress configuration setting is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string EntryIPAddress {
      get {
        string dummyValue_ = obj.ee();
        return dummyValue_; }

      set {
        try {
          obj.b5(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the phone number of the server to dial.
    ///
    ///  <para> The EntryPhoneNumber configuration setting is optional and is defaulted to the empty string.
    /// EntryPhoneNumber only applies when listing phonebook entries.  The PhoneNumber setting should be used when connecting
    /// to or creating a phonebook entry.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string EntryPhoneNumber {
      get {
        string dummyValue_ = obj.el();
        return dummyValue_; }

      set {
        try {
          obj.b7(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the IP Address of the WINS server.
    ///
    ///  <para> The EntryWINSServer configuration setting is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string EntryWINSServer {
      get {
        string dummyValue_ = obj.ev();
        return dummyValue_; }

      set {
        try {
          obj.b4(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   The value supplied with the OnConnectedEntry event.
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute((string)null)]
    public object Handle {
      get {
        // Returns whatever object was last stored through the setter, or null by default.
        object dummyValue_ = obj.em();
        return dummyValue_; }

      set {
        try {
          obj.f(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Returns whether the connection is idle or not.
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute(true)]
    public bool Idle {
      get {
        // Read-only; there is no setter because the inner object manages this state.
        bool dummyValue_ = obj.ec();
        return dummyValue_; }
    }

    /// <summary>
    ///   Specifies the login password.
    ///
    ///  <para> The Password configuration setting is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string Password {
      get {
        string dummyValue_ = obj.ej();
        return dummyValue_; }

      set {
        try {
          obj.b9(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the full pathname to the Phone Book file.
    ///
    ///  <para> Phonebook is optional and is defaulted to the empty string, in which case the operating system's default
    /// filename is used.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string Phonebook {
      get {
        // The empty string means the operating system default file is used.
        string dummyValue_ = obj.eg();
        return dummyValue_; }

      set {
        try {
          obj.b8(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the phonebook entry to create, modify, list, or connect to depending on the action taken.
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string PhonebookEntry {
      get {
        string dummyValue_ = obj.er();
        return dummyValue_; }

      set {
        try {
          obj.b2(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the number to dial.
    ///
    ///  <para> PhoneNumber is optional and is defaulted to the empty string.  This setting must be set when connecting to or
    /// while creating a new entry.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string PhoneNumber {
      get {
        string dummyValue_ = obj.eq();
        return dummyValue_; }

      set {
        try {
          obj.cc(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Whether RAS is available and enabled.
    ///
    ///  <para> If true, then RAS is available and enabled.  If false, then it is not.  Many platforms do not contain RAS,
    /// including Windows XP Home Edition.  In situations where RAS is not available, the component will not function.</para>
    ///
    ///  <para> This property is read-only.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute(true)]
    public bool RASAvailable {
      get {
        // Read-only; when this is false the other calls will not work.
        bool dummyValue_ = obj.eh();
        return dummyValue_; }
    }

    /// <summary>
    ///   A timeout for the component.
    ///
    ///  <para> This property sets a timeout delay in seconds for inactivity in communications.  When any component method
    /// is called, the control waits for the happening of the action that the call is supposed to cause.  If the timeout period elapses
    /// before a response is received, the method throws an error.  If the Timeout property is set to 0, the component will wait
    /// indefinitely until the action is carried out.</para>
    ///
    ///  <para> The default value for the duration of the Timeout is 60 seconds.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute(60)]
    public int Timeout {
      get {
        // Measured in seconds, and 0 means wait with no limit.
        int dummyValue_ = obj.ab();
        return dummyValue_; }

      set {
        try {
          obj.a2(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Specifies the login username.
    ///
    ///  <para> The User setting is optional and is defaulted to the empty string.</para>
    ///
    ///  <para> Note: This configuration setting may not be set when using Config or ShowDialDialog.</para>
    /// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string User {
      get {
        string dummyValue_ = obj.ey();
        return dummyValue_; }

      set {
        try {
          obj.b3(value);
        } catch (ipw61bn _ex) {
          throw new BribeNexNetdialException(_ex);
        }
      }
    }

    /// <summary>
    ///   Reset the component or invokes a configuration dialog.
    ///
    ///  <para> Available configuration settings are:</para>
    ///
    ///  <para>   CallbackNumber     The number the remote machine will call to establish the connection.
    /// Default is empty string (not specified).  This configuration setting may only be used when creating new entries (ie using CreateEntry).  Must be
    /// specified when creating new entries if using Callback.</para>
    ///
    ///  <para>   Domain     Domain name for host.  Default is empty string (not specified).  This configuration setting may only be used when creating new entries (ie using
    /// CreateEntry).</para>
    ///
    ///  <para>   EntryDeviceName     Specifies the name of the network device used to connect.  Default is empty string (use system default).  This configuration setting may
    /// only be used when creating new entries (ie using CreateEntry).</para>
    ///
    ///  <para>   EntryDeviceType     Specifies the type of network device to connect to.  Default is "modem."  This configuration setting may only be used when creating new
    /// entries (ie using CreateEntry).  Valid values are "modem" , "x25" , "vpn" , "pad" , "isdn" , "infrared" , and "parallel"</para>
    ///
    ///  <para>   EntryDNSServer     IP address of DNS server.  Default is empty string (not specified).  This configuration setting may only be used when creating new entries
    /// (ie using CreateEntry).</para>
    ///
    ///  <para>   EntryIPAddress     IP address to assign to the entry.  Default is empty string (auto-assign IP address using DHCP).  This configuration setting may only be
    /// used when creating new entries (ie using CreateEntry).  Must be specified in n.n.n.n notation.</para>
    ///
    ///  <para>   EntryWINSServer     IP address of WINS server.  Default is empty string (not specified).  This configuration setting may only be used when creating new entries
    /// (ie using CreateEntry).</para>
    /// </summary>
    public string Config(string configurationString) {
      try {
        // Converts the string to the native form for the call and the result back, so both
        // directions go through ipw61s.
        return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Connects to a remote login server.
    ///
    ///  <para> This method connects to the remote login service.  If PhonebookEntry is not set, it connects to the known phone
    /// number with the properties that have been set.</para>
    /// </summary>
    public void Connect() {
      try {
        // Blocks until the call completes or Timeout expires; Interrupt can end the wait early.
        obj.en();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Creates a persistent phonebook entry.
    ///
    ///  <para> This method creates a persistent phonebook entry.  The properties used on creation are those set.</para>
    /// </summary>
    public void CreateEntry() {
      try {
        obj.eb();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Deletes a persistent phonebook entry.
    ///
    ///  <para> This method deletes a persistent entry as identified by PhonebookEntry.</para>
    /// </summary>
    public void DeleteEntry() {
      try {
        obj.ep();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Disconnects a remote login.
    ///
    ///  <para> This method disconnects the remote session started by calling Connect.</para>
    /// </summary>
    public void Disconnect() {
      try {
        obj.ek();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Processes events from the internal message queue.
    ///
    ///  <para> This method processes events from the component's internal message queue.  This method should be called whenever the host
    ///  application is not otherwise processing messages.</para>
    /// </summary>
    public void DoEvents() {
      try {
        // Call this regularly while idle, or the queued events will not fire.
        obj.ha();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Interrupt the current method.
    ///
    ///  <para> This method stops the component from blocking and executes the calling statement.  It is best called from within an event
    /// handler in response to lengthy calls (like Connect and Disconnect).</para>
    /// </summary>
    public void Interrupt() {
      try {
        // Intended to be called from an event handler while Connect or Disconnect is blocking.
        obj.ew();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Lists the current connections.
    /// </summary>
    public void ListConnections() {
      try {
        // Results arrive through OnConnectedEntry while this call runs.
        obj.ez();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Lists the available devices.
    /// </summary>
    public void ListDevices() {
      try {
        // Results arrive through OnDevice, once for each device.
        obj.es();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Lists out the connections described in the phone book.
    /// </summary>
    public void ListPhonebook() {
      try {
        // Results arrive through OnPhonebookEntry, once for each entry.
        obj.ei();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }

    /// <summary>
    ///   Shows the Microsoft Dial-Up Networking Dialer user interface.
    ///
    ///  <para> This method launches the Microsoft Dial-Up Networking Dialer user interface.  This current implementation only shows this
    /// dialog, without falling back on showing the alternate Telephony Dialer user interface if Dial-Up Networking is not installed.  Most Pocket
    /// PC 2003 devices fall into this category, and if the Dial-Up Networking Dialer is not installed ShowDialDialog will fail.</para>
    /// </summary>
    public void ShowDialDialog() {
      try {
        // Fails when the Dial-Up Networking dialer is missing, with no fallback to another dialer.
        obj.ef();
      } catch (ipw61bn _ex) {
        throw new BribeNexNetdialException(_ex);
      }
    }
    private static readonly object licenseManagerLock = new object();
  }

}

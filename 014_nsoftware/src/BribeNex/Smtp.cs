namespace nsoftware.BribeNex {
  using System;
  using System.Collections;
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System.Net.Sockets;
  using System.ComponentModel;
  using System.Runtime.InteropServices;
  using System.Runtime.CompilerServices;
  using System.Threading;


  /// <summary>
/// The Smtp Control allows you to send Internet mail via a mail relay server by contacting the SMTP relay directly.
/// </summary>
  public class Smtp : System.ComponentModel.Component, ipw61cc {
    private static readonly object licenseManagerLock = new object();

    public delegate void OnConnectionStatusHandler(object sender, SmtpConnectionStatusEventArgs e);
    public delegate void OnEndTransferHandler(object sender, SmtpEndTransferEventArgs e);
    public delegate void OnErrorHandler(object sender, SmtpErrorEventArgs e);
    public delegate void OnExpandHandler(object sender, SmtpExpandEventArgs e);
    public delegate void OnPITrailHandler(object sender, SmtpPITrailEventArgs e);
    public delegate void OnStartTransferHandler(object sender, SmtpStartTransferEventArgs e);
    public delegate void OnTransferHandler(object sender, SmtpTransferEventArgs e);


    internal ipw61ch obj;


    // Private Shadow Functions
    private static object GetHttpContextBase() {
      object s = null;
      return s;
    }
    
    private static object GetHttpContext() {
      try {
        return GetHttpContextBase();
      }
      catch {
        return null;
      }
    }
    
    private static bool FromLocalHostBase() {
      bool localhost = false;
      return localhost;
    }

    private static bool FromLocalHost() {
      try {
        return FromLocalHostBase();
      } catch {
        return false;
      }
    }

    /// <summary>
    /// Creates a new SMTP component.
    /// </summary>
    public Smtp() :
      this((System.ComponentModel.IContainer)null, null) {
    }

    /// <summary>
    /// Creates a new SMTP component.
    /// </summary>
    public Smtp(System.ComponentModel.IContainer container) :
      this(container, null) {
    }

    /// <summary>
    /// Creates a new SMTP component.
    /// </summary>
    public Smtp(String initstr) :
      this((System.ComponentModel.IContainer)null, initstr) {
    }

    /// <summary>
    /// Creates a new SMTP component.
    /// </summary>
    public Smtp(System.ComponentModel.IContainer container, String initstr) {
      if (container != null) container.Add(this);
      String initTemp = initstr;
      try {
        // The engine receives this component twice, and the event callbacks below come back
        // through the ipw61cc interface this class implements.
        obj = new ipw61ch(this, this);
        // The values set here form the initial state for a new instance. The numeric fields start
        // at zero and Timeout starts at 60, which matches the DefaultValue attributes on the
        // related properties.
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
        // Timeout is measured in seconds, and zero means no timeout, so 60 gives an idle
        // connection a one-minute limit before an exception is raised.
        obj.a2(60);
      }
      catch(ipw61bn) {}

      // A null init string is passed on as an empty string, so the call below always receives a
      // non-null value.
      if (initTemp != null)
        ipw61c8.checkLicense(23,typeof(Smtp),initTemp);
      else
        ipw61c8.checkLicense(23,typeof(Smtp),""); 
    }

    /// <summary>
    /// The engine is disposed before the base component, and this class never rebuilds obj
    /// afterwards. Any member used after Dispose therefore works on a disposed engine.
    /// </summary>
    private void MyDispose() {
      obj.Dispose();
    }

    /// <summary>
    /// The finally block makes sure base.Dispose runs even when disposing the engine throws, so the
    /// container still releases this component.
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
    /// About always returns an empty string, and setting it has no effect. It exists only as a
    /// designer-visible property.
    /// </summary>
    public string About {
      get { 
        String val = "";
        return val;
      }
      set { }
    }



    public event OnConnectionStatusHandler OnConnectionStatus;
    public event OnEndTransferHandler OnEndTransfer;
    public event OnErrorHandler OnError;
    public event OnExpandHandler OnExpand;
    public event OnPITrailHandler OnPITrail;
    public event OnStartTransferHandler OnStartTransfer;
    public event OnTransferHandler OnTransfer;

    /// <summary>
    /// Event bridge: each ipw61cc callback below builds its own EventArgs, converts ipw61s text to
    /// string, and raises the public event only when a handler is attached.
    /// </summary>
    void ipw61cc.an(ipw61s connectionEvent, int statusCode, ipw61s description) {
      if (OnConnectionStatus != null) {
        SmtpConnectionStatusEventArgs args = new SmtpConnectionStatusEventArgs();
        args._ConnectionEvent = ipw61s.c(connectionEvent);
        args._StatusCode = statusCode;
        args._Description = ipw61s.c(description);

        try {
          // An exception thrown by a handler is wrapped in ipw61bn. It is rethrown into the engine
          // unless obj.hh() returns true, in which case it is dropped and the operation continues.
          OnConnectionStatus(this, args);
        }
        catch(System.Exception ex) {
          ipw61bn e = new ipw61bn(ex);
          if (!obj.hh())
            throw e;
        }
      }
    }

    /// <summary>
    /// This overload takes no arguments and raises OnEndTransfer. The event args carry no data, so
    /// handlers learn only that a transfer finished.
    /// </summary>
    void ipw61cc.an() {
      if (OnEndTransfer != null) {
        SmtpEndTransferEventArgs args = new SmtpEndTransferEventArgs();

        try {
          OnEndTransfer(this, args);
        }
        catch(System.Exception ex) {
          ipw61bn e = new ipw61bn(ex);
          if (!obj.hh())
            throw e;
        }
      }
    }

    /// <summary>
    /// The error code and description are copied into the args exactly as the engine supplies them.
    /// </summary>
    void ipw61cc.an(int errorCode, ipw61s description) {
      if (OnError != null) {
        SmtpErrorEventArgs args = new SmtpErrorEventArgs();
        args._ErrorCode = errorCode;
        args._Description = ipw61s.c(description);

        try {
          OnError(this, args);
        }
        catch(System.Exception ex) {
          ipw61bn e = new ipw61bn(ex);
          if (!obj.hh())
            throw e;
        }
      }
    }

    /// <summary>
    /// OnExpand can fire once for each address the server returns during Expand.
    /// </summary>
    void ipw61cc.an(ipw61s address) {
      if (OnExpand != null) {
        SmtpExpandEventArgs args = new SmtpExpandEventArgs();
        args._Address = ipw61s.c(address);

        try {
          OnExpand(this, args);
        }
        catch(System.Exception ex) {
          ipw61bn e = new ipw61bn(ex);
          if (!obj.hh())
            throw e;
        }
      }
    }

    /// <summary>
    /// The direction and raw protocol line are passed through unchanged, which lets handlers log
    /// the session traffic in both directions.
    /// </summary>
    void ipw61cc.ao(int direction, ipw61s message) {
      if (OnPITrail != null) {
        SmtpPITrailEventArgs args = new SmtpPITrailEventArgs();
        args._Direction = direction;
        args._Message = ipw61s.c(message);

        try {
          OnPITrail(this, args);
        }
        catch(System.Exception ex) {
          ipw61bn e = new ipw61bn(ex);
          if (!obj.hh())
            throw e;
        }
      }
    }

    void ipw61cc.ao() {
      if (OnStartTransfer != null) {
        SmtpStartTransferEventArgs args = new SmtpStartTransferEventArgs();

        try {
          OnStartTransfer(this, args);
        }
        catch(System.Exception ex) {
          ipw61bn e = new ipw61bn(ex);
          if (!obj.hh())
            throw e;
        }
      }
    }

    /// <summary>
    /// bytesTransferred is a long, so the running count of a large message cannot overflow an int.
    /// </summary>
    void ipw61cc.an(long bytesTransferred) {
      if (OnTransfer != null) {
        SmtpTransferEventArgs args = new SmtpTransferEventArgs();
        args._BytesTransferred = bytesTransferred;

        try {
          OnTransfer(this, args);
        }
        catch(System.Exception ex) {
          ipw61bn e = new ipw61bn(ex);
          if (!obj.hh())
            throw e;
        }
      }
    }

    /// <summary>
/// If set to True, the component will use ESMTP extensions.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(true)]
    public bool AllowExtensions {
      // Every property getter below reads straight from the engine, so a value set earlier comes
      // back as the engine stores it, not necessarily exactly as it was written.
      get {
        bool val = obj.ex();
        return val;
      }
      set {
        // Every setter below turns an engine ipw61bn into an BribeNexSmtpException. Callers only
        // ever see the public exception type, and the original error is kept as its cause.
        try {
          obj.cf( value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Name of file to be attached to message.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string AttachedFile {
      get {
        String val = ipw61s.c(obj.gj());
        return val;
      }
      set {
        try {
          obj.bl(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Specifies the authentication scheme used by the component when securing a connection.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(0)]
    public SmtpAuthMechanisms AuthMechanism {
      get {
        // The engine's int is cast to the enum without any range check, so an undefined value
        // would still be returned as an SmtpAuthMechanisms.
        SmtpAuthMechanisms val = (SmtpAuthMechanisms)obj.gh();
        return val;
      }
      set {
        try {
          // The enum is passed to the engine as its underlying int.
          obj.dq( (int) value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// List of blind carbon-copied email addresses.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string BCc {
      get {
        String val = ipw61s.c(obj.fc());
        return val;
      }
      set {
        try {
          obj.ap(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// List of carbon-copied email addresses.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string Cc {
      get {
        String val = ipw61s.c(obj.ek());
        return val;
      }
      set {
        try {
          obj.ax(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Specifies a command to send to the server.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string Command {
      // Command has no getter, so the text written here cannot be read back through this property.
      set {
        try {
          obj.al(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Indicates whether the component is connected to the mail server.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(false)]
    public bool Connected {
      get {
        bool val = obj.f5();
        return val;
      }
      // Connected can be set as well as read, and the setter passes the requested state to the
      // engine.
      set {
        try {
          obj.ch( value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Email address to which a Delivery Status Notification (DSN) will be sent.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string DeliveryNotificationTo {
      get {
        String val = ipw61s.c(obj.eo());
        return val;
      }
      set {
        try {
          obj.an(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Configures the firewall host name or IP address.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string FirewallHost {
      get {
        String val = ipw61s.c(obj.gz());
        return val;
      }
      set {
        try {
          obj.br(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Configures the firewall password if authentication is being used.
/// </summary>
    /// <remarks>
/// When no FirewallUser and FirewallPassword values are supplied, the component will not attempt any firewall authentication and instead attempt to connect to the server automatically.
/// </remarks>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string FirewallPassword {
      get {
        String val = ipw61s.c(obj.g6());
        return val;
      }
      set {
        try {
          obj.bn(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Configures the firewall port be used.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(0)]
    public int FirewallPort {
      get {
        int val = obj.g3();
        return val;
      }
      set {
        try {
          obj.dr( value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Configures the firewall type.
/// </summary>
    /// <remarks>
/// If a firewall type other than none is specified, the FirewallHost and FirewallPort properties are required. When the firewall type is set to none, the component will not use a firewall.
/// </remarks>
    [System.ComponentModel.DefaultValueAttribute(0)]
    public SmtpFirewallTypes FirewallType {
      get {
        SmtpFirewallTypes val = (SmtpFirewallTypes)obj.g9();
        return val;
      }
      set {
        try {
          obj.dt( (int) value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Configures the firewall user name if authentication is being used.
/// </summary>
    /// <remarks>
/// When no FirewallUser and FirewallPassword values are supplied, the component will not attempt any firewall authentication and instead attempt to connect to the server automatically.
/// </remarks>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string FirewallUser {
      get {
        String val = ipw61s.c(obj.gp());
        return val;
      }
      set {
        try {
          obj.bm(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Return email address of sender.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string From {
      get {
        String val = ipw61s.c(obj.es());
        return val;
      }
      set {
        try {
          obj.af(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Whether there is a pending operation.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(true)]
    public bool Idle {
      // Idle is read-only and comes from the engine's state, not from any field in this class.
      get {
        bool val = obj.eh();
        return val;
      }
    }

    /// <summary>
/// Importance header set on outgoing mail.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(0)]
    public SmtpImportances Importance {
      get {
        SmtpImportances val = (SmtpImportances)obj.et();
        return val;
      }
      set {
        try {
          obj.c7( (int) value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// The last status line returned from the server.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string LastReply {
      // LastReply is read-only and returns whatever the engine last recorded from the server.
      get {
        String val = ipw61s.c(obj.gi());
        return val;
      }
    }

    /// <summary>
/// Name of local host (defaults to local hostname).
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string LocalHost {
      get {
        String val = ipw61s.c(obj.gq());
        return val;
      }
      set {
        try {
          obj.bo(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// The port on which to connect to the mail server.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(25)]
    public int MailPort {
      get {
        int val = obj.er();
        return val;
      }
      set {
        try {
          obj.c8( value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Domain name or IP address of mail server to connect to.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string MailServer {
      get {
        String val = ipw61s.c(obj.e7());
        return val;
      }
      set {
        try {
          obj.ag(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Date of message being sent.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string MessageDate {
      get {
        String val = ipw61s.c(obj.e1());
        return val;
      }
      set {
        try {
          obj.ao(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// All the message headers as a block of text.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string MessageHeaders {
      // MessageHeaders is read-only, so headers have to be changed through the individual header
      // properties or OtherHeaders.
      get {
        String val = ipw61s.c(obj.ew());
        return val;
      }
    }

    /// <summary>
/// Id number to be put in header of message.
/// </summary>
    /// <remarks>
/// If set this property will override the automatically generated Message-Id for the sent message.  In this case the value of MessageId will be included in the message header.
/// </remarks>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string MessageId {
      get {
        String val = ipw61s.c(obj.el());
        return val;
      }
      set {
        try {
          obj.az(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Mail message body.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string MessageText {
      get {
        String val = ipw61s.c(obj.eb());
        return val;
      }
      set {
        try {
          obj.p(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// List of headers to be sent with each message.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string OtherHeaders {
      get {
        String val = ipw61s.c(obj.ec());
        return val;
      }
      set {
        try {
          obj.q(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Password for authentication if AuthMechanism is not 'None'.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string Password {
      get {
        String val = ipw61s.c(obj.ep());
        return val;
      }
      set {
        try {
          obj.au(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Priority header set on outgoing mail.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(0)]
    public SmtpPriorities Priority {
      get {
        SmtpPriorities val = (SmtpPriorities)obj.eu();
        return val;
      }
      set {
        try {
          obj.c5( (int) value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Email address to which a message disposition will be sent.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string ReadReceiptTo {
      get {
        String val = ipw61s.c(obj.e9());
        return val;
      }
      set {
        try {
          obj.ak(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Sets the value of Reply-To email header.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string ReplyTo {
      get {
        String val = ipw61s.c(obj.ez());
        return val;
      }
      set {
        try {
          obj.ai(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// List of email addresses to whom email is to be sent.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string SendTo {
      get {
        String val = ipw61s.c(obj.ev());
        return val;
      }
      set {
        try {
          obj.at(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Specifies the sensitivity of the message sent.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute(0)]
    public SmtpSensitivities Sensitivity {
      get {
        SmtpSensitivities val = (SmtpSensitivities)obj.e4();
        return val;
      }
      set {
        try {
          obj.c4( (int) value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Sets the value of Subject header.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string Subject {
      get {
        String val = ipw61s.c(obj.ey());
        return val;
      }
      set {
        try {
          obj.aj(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Timeout for the component.
/// </summary>
    /// <remarks>
/// A value of 0 indicates no timeout.
/// 
/// The component will wait for an amount of time determined by the Timeout property before returning control to the calling program. If no data is received or if an outstanding request is not completed before the Timeout expires, the component will throw an exception.
/// </remarks>
    [System.ComponentModel.DefaultValueAttribute(60)]
    public int Timeout {
      get {
        int val = obj.ab();
        return val;
      }
      set {
        try {
          obj.a2( value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }

    /// <summary>
/// Authentication user name if AuthMechanism is not 'None'.
/// </summary>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string User {
      get {
        String val = ipw61s.c(obj.e0());
        return val;
      }
      set {
        try {
          obj.@as(ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSmtpException(e);
        }
      }
    }


    /// <summary>
/// Sets or retrieves a configuration setting.
/// </summary>
    public string Config(string configurationString) {
      // The same call both reads and writes settings. Whatever the engine returns is converted
      // back to a string for the caller.
      try {
        return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Connects to a server.
/// </summary>
    /// <remarks>
/// This method is used to explicity connect to the mail server. An exception will be thrown if the mail server cannot be reached.
/// </remarks>
    public void Connect() {
      try {
        // Every method below follows the same rule: the engine call is wrapped so that ipw61bn
        // reaches callers only as BribeNexSmtpException.
        obj.eq();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Disconnects from server.
/// </summary>
    /// <remarks>
/// This method is used to explicity disconnect from the mail server.
/// </remarks>
    public void Disconnect() {
      try {
        obj.e2();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Processes events from the internal message queue.
/// </summary>
    /// <remarks>
/// This method will cause the component to check its internal message queue and fire any appropriate events.
/// </remarks>
    public void DoEvents() {
      try {
        // Queued engine messages are processed on the calling thread, so the events fired here run
        // on that thread.
        obj.ha();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Expands a specific email address.
/// </summary>
    /// <remarks>
/// This method is used to expand an email address. Any additional email address returned will be fired in the Expand event.
/// </remarks>
    public void Expand(string emailAddress) {
      try {
        obj.aq(ipw61s.e(emailAddress));
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Interrupts the current process.
/// </summary>
    /// <remarks>
/// This method can be called to interrupt the current process, if any.
/// </remarks>
    public void Interrupt() {
      try {
        obj.ed();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Sends all the messages in the queue.
/// </summary>
    /// <remarks>
/// This method is used to retry sending the messages in the queue directory.
/// </remarks>
    public void ProcessQueue(string queueDir) {
      try {
        // queueDir is passed to the engine unchanged and is not validated here.
        obj.aw(ipw61s.e(queueDir));
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Get a list of messages in the queue directory.
/// </summary>
    public string Queue(string queueDir) {
      try {
        // The message list comes back from the engine as a single string, not as a collection.
        return ipw61s.c(obj.ah(ipw61s.e(queueDir)));
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Resets all the headers you have made effective for a new message.
/// </summary>
    /// <remarks>
/// This method is used to reset all the message headers that were set for the last message sent.
/// </remarks>
    public void ResetHeaders() {
      try {
        // The headers are cleared inside the engine, so the properties above read back the
        // engine's state after the reset.
        obj.en();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Sends a mail message to one or more recipients.
/// </summary>
    /// <remarks>
/// This method is used to send a message to one or more email addresses.
/// </remarks>
    public void Send() {
      try {
        obj.p();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Delivers message to the terminal and to the SendTo addresses.
/// </summary>
    public void SendToTerminalAndEmail() {
      try {
        obj.fd();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Delivers message to Terminal only.
/// </summary>
    public void SendToTerminalOnly() {
      try {
        obj.fa();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Delivers message to either the Terminal or email (SendTo addresses).
/// </summary>
    public void SendToTerminalOrEmail() {
      try {
        obj.e5();
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }

    /// <summary>
/// Verifies a specific email address.
/// </summary>
    /// <remarks>
/// This method is used to verify an email address.
/// </remarks>
    public void Verify(string emailAddress) {
      try {
        obj.ar(ipw61s.e(emailAddress));
      }
      catch(ipw61bn e) {
        throw new BribeNexSmtpException(e);
      }
    }


  }

}

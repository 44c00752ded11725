/*
 * Wraps a single inner ipw61z object as a System.ComponentModel Component whose members are named
 * after mailbox and message operations. The constructor creates obj, builds three read-only list
 * indexers on that same obj, writes a set of initial settings and then calls checkLicense.
 * Outbound, every property, indexer and method forwards to obj, with strings passing through
 * ipw61s.e going in and ipw61s.c coming out. Failures of type ipw61bn are rethrown as
 * BribeNexImapException. Inbound, obj calls back through explicit ipw61ci members, each of which
 * fills one event-args object and invokes the matching delegate. Disposing the component disposes
 * obj.
 */
namespace nsoftware.BribeNex {
  #region Imports.
  using System;
  using System.ComponentModel;
  using System.ComponentModel.Design;
  using System.Runtime.CompilerServices;
  using System.Windows.Forms;
  using System.Threading;
  using nsoftware.core;
  using nsoftware.core.j2cs;
  #endregion.

  #region Imap Component.
  public class Imap : System.ComponentModel.Component, ipw61ci {
    #region Native methods.
    /// <summary>
    /// The one shared inner object that every member of Imap and its three indexers talks to. It is
    /// assigned in the constructor and disposed in MyDispose.
    /// </summary>
    internal ipw61z obj;

    private static object GetHttpContextBase() {
      object ctx = null;
      return ctx;
    }

    private static object GetHttpContext() {
      try {
        return GetHttpContextBase();
      } catch {
        return null;
      }
    }

    private static bool FromLocalHostBase() {
      bool ret = false;
      return ret;
    }

    private static bool FromLocalHost() {
      bool ret = false;
      try {
        ret = FromLocalHostBase();
      } catch {}
      return ret;
    }

    static readonly object licenseManagerLock = new object();
    #endregion.

    #region Constructors.
    /// <summary>
    /// Each shorter constructor chains to the four-argument one with null for what it omits. For
    /// example, Imap("x") passes a null container, so nothing is registered, and passes initstr "x"
    /// on to checkLicense.
    /// </summary>
    public Imap() : this(null, null) {}

    public Imap(IContainer container) : this(container, null) {}

    public Imap(string initstr) : this(null, initstr) {}

    /// <summary>
    /// Setup order matters: obj must exist before the indexers, which capture it, and before the
    /// initial setter calls.
    /// </summary>
    public Imap(IContainer container, string initstr) {
      // Adding to the container means disposing that container also disposes this component, and
      // with it obj.
      if (container != null) container.Add(this);
      String rfc = initstr;
      try {
        // Passes this instance as both constructor arguments. That gives obj an ipw61ci reference,
        // which is the only way the explicit callback members below can be reached.
        obj = new ipw61z(this, this);
        // All three indexers hold the same obj, so they always read its current state rather than
        // a snapshot.
        _MessageBCc = new MessageBCcIndexer(obj);
        _MessageCc = new MessageCcIndexer(obj);
        _MessageTo = new MessageToIndexer(obj);
        // These calls use the same obj members that the property setters use: dq for
        // AuthMechanism, br/bn/dr/dt/bm for the firewall settings, m for LocalFile, al for
        // Mailbox, z for MailServer, ab for MessageSet, ag for Password, am for SearchCriteria, ah
        // for SortCriteria, a2 for Timeout and ad for User.
        obj.dq(0);
        obj.br(ipw61s.e(""));
        obj.bn(ipw61s.e(""));
        obj.dr(0);
        obj.dt(0);
        obj.bm(ipw61s.e(""));
        obj.m(ipw61s.e(""));
        // Matches Mailbox's [DefaultValue("Inbox")], so a designer will not serialize the property
        // while it keeps this value.
        obj.al(ipw61s.e("Inbox"));
        obj.z(ipw61s.e(""));
        obj.ab(ipw61s.e(""));
        obj.ag(ipw61s.e(""));
        obj.am(ipw61s.e(""));
        obj.ah(ipw61s.e(""));
        // Goes through Timeout's setter member and matches its [DefaultValue(60)]. MailPort (cz)
        // and LocalHost (bo) are not written here, so they keep whatever obj starts with.
        obj.a2(60);
        obj.ad(ipw61s.e(""));
      } catch (ipw61bn) {}
      // Runs after the try block, so it runs even when setup stopped early. A null initstr is
      // passed on as "".
      if (rfc != null)
        ipw61c8.checkLicense(31, typeof(Imap), rfc);
      else
        ipw61c8.checkLicense(31, typeof(Imap), "");
    }

    /// <summary>
    /// Releases only obj. The indexers keep their reference to it, but they are not disposed
    /// separately.
    /// </summary>
    private void MyDispose() {
      obj.Dispose();
    }

    /// <summary>
    /// Calls obj.Dispose whether disposing is true or false. The finally block makes sure
    /// base.Dispose still runs, and the component is still removed from its container, even if
    /// obj.Dispose throws.
    /// </summary>
    protected override void Dispose(bool disposing) {
      try {
        MyDispose();
      }
      finally {
        base.Dispose(disposing);
      }
    }
    #endregion.

    #region Properties.
    public string About {
      get {
        String ret = "";
        return ret;
      } 
      set {} 
    }
    #endregion.

    #region Events.
    /// <summary>
    /// Each event uses explicit add/remove accessors marked Synchronized, which lock on this Imap
    /// instance. Two threads subscribing at once therefore cannot lose a handler from the combined
    /// delegate.
    /// </summary>
    public delegate void OnConnectionStatusHandler(object sender, ImapConnectionStatusEventArgs e);
    public event OnConnectionStatusHandler OnConnectionStatus {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        connectionStatusHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        connectionStatusHandler -= value;
      }
    }
    /// <summary>
    /// Null until the first subscription, and null again once the last handler is removed. The
    /// callbacks test for null before they build any arguments.
    /// </summary>
    private OnConnectionStatusHandler connectionStatusHandler;

    public delegate void OnEndTransferHandler(object sender, ImapEndTransferEventArgs e);
    public event OnEndTransferHandler OnEndTransfer {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        endTransferHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        endTransferHandler -= value;
      }
    }
    private OnEndTransferHandler endTransferHandler;

    public delegate void OnErrorHandler(object sender, ImapErrorEventArgs e);
    public event OnErrorHandler OnError {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        errorHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        errorHandler -= value;
      }
    }
    private OnErrorHandler errorHandler;

    public delegate void OnMailboxACLHandler(object sender, ImapMailboxACLEventArgs e);
    public event OnMailboxACLHandler OnMailboxACL {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        mailboxACLHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        mailboxACLHandler -= value;
      }
    }
    private OnMailboxACLHandler mailboxACLHandler;

    public delegate void OnMailboxListHandler(object sender, ImapMailboxListEventArgs e);
    public event OnMailboxListHandler OnMailboxList {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        mailboxListHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        mailboxListHandler -= value;
      }
    }
    private OnMailboxListHandler mailboxListHandler;

    public delegate void OnMessageInfoHandler(object sender, ImapMessageInfoEventArgs e);
    public event OnMessageInfoHandler OnMessageInfo {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        messageInfoHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        messageInfoHandler -= value;
      }
    }
    private OnMessageInfoHandler messageInfoHandler;

    public delegate void OnMessagePartHandler(object sender, ImapMessagePartEventArgs e);
    public event OnMessagePartHandler OnMessagePart {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        messagePartHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        messagePartHandler -= value;
      }
    }
    private OnMessagePartHandler messagePartHandler;

    public delegate void OnPITrailHandler(object sender, ImapPITrailEventArgs e);
    public event OnPITrailHandler OnPITrail {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        piTrailHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        piTrailHandler -= value;
      }
    }
    private OnPITrailHandler piTrailHandler;

    public delegate void OnStartTransferHandler(object sender, ImapStartTransferEventArgs e);
    public event OnStartTransferHandler OnStartTransfer {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        startTransferHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        startTransferHandler -= value;
      }
    }
    private OnStartTransferHandler startTransferHandler;

    public delegate void OnTransferHandler(object sender, ImapTransferEventArgs e);
    public event OnTransferHandler OnTransfer {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        transferHandler += value;
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        transferHandler -= value;
      }
    }
    private OnTransferHandler transferHandler;

    /// <summary>
    /// Each explicit ipw61ci member handles one event, chosen by name and parameter list: ci with
    /// (string, int, string) is ConnectionStatus, and ci with no arguments is EndTransfer. These
    /// members cannot be called as public members of Imap.
    /// </summary>
    void ipw61ci.ci(ipw61s connectionEvent, int statusCode, ipw61s description) {
      // With no subscriber, no arguments object is built and obj's values are dropped.
      if (connectionStatusHandler != null) {
        ImapConnectionStatusEventArgs e = new ImapConnectionStatusEventArgs();
        e._ConnectionEvent = ipw61s.c(connectionEvent);
        e._StatusCode = statusCode;
        e._Description = ipw61s.c(description);
        try {
          connectionStatusHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    void ipw61ci.ci() {
      if (endTransferHandler != null) {
        ImapEndTransferEventArgs e = new ImapEndTransferEventArgs();
        try {
          endTransferHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    /// <summary>
    /// ci(int, ipw61s) is Error, while cj(int, ipw61s) below is PITrail. The shapes match, so only
    /// the member name tells them apart.
    /// </summary>
    void ipw61ci.ci(int errorCode, ipw61s description) {
      if (errorHandler != null) {
        ImapErrorEventArgs e = new ImapErrorEventArgs();
        e._ErrorCode = errorCode;
        e._Description = ipw61s.c(description);
        try {
          errorHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    /// <summary>
    /// Shares the (ipw61s, ipw61s, ipw61s) shape with cj below. ci is MailboxACL and cj is
    /// MailboxList.
    /// </summary>
    void ipw61ci.ci(ipw61s mailbox, ipw61s user, ipw61s rights) {
      if (mailboxACLHandler != null) {
        ImapMailboxACLEventArgs e = new ImapMailboxACLEventArgs();
        e._Mailbox = ipw61s.c(mailbox);
        e._User = ipw61s.c(user);
        e._Rights = ipw61s.c(rights);
        try {
          mailboxACLHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    void ipw61ci.cj(ipw61s mailbox, ipw61s separator, ipw61s flags) {
      if (mailboxListHandler != null) {
        ImapMailboxListEventArgs e = new ImapMailboxListEventArgs();
        e._Mailbox = ipw61s.c(mailbox);
        e._Separator = ipw61s.c(separator);
        e._Flags = ipw61s.c(flags);
        try {
          mailboxListHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    /// <summary>
    /// The six-parameter ci, with size as the last int, is MessageInfo. The seven-parameter ci
    /// below, with size second, is MessagePart.
    /// </summary>
    void ipw61ci.ci(ipw61s messageId, ipw61s subject, ipw61s messageDate, ipw61s from, ipw61s flags, int size) {
      if (messageInfoHandler != null) {
        ImapMessageInfoEventArgs e = new ImapMessageInfoEventArgs();
        e._MessageId = ipw61s.c(messageId);
        e._Subject = ipw61s.c(subject);
        e._MessageDate = ipw61s.c(messageDate);
        e._From = ipw61s.c(from);
        e._Flags = ipw61s.c(flags);
        e._Size = size;
        try {
          messageInfoHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    void ipw61ci.ci(ipw61s partId, int size, ipw61s contentType, ipw61s filename, ipw61s contentEncoding, ipw61s parameters, ipw61s multipartMode) {
      if (messagePartHandler != null) {
        ImapMessagePartEventArgs e = new ImapMessagePartEventArgs();
        e._PartId = ipw61s.c(partId);
        e._Size = size;
        e._ContentType = ipw61s.c(contentType);
        e._Filename = ipw61s.c(filename);
        e._ContentEncoding = ipw61s.c(contentEncoding);
        e._Parameters = ipw61s.c(parameters);
        e._MultipartMode = ipw61s.c(multipartMode);
        try {
          messagePartHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    void ipw61ci.cj(int direction, ipw61s message) {
      if (piTrailHandler != null) {
        ImapPITrailEventArgs e = new ImapPITrailEventArgs();
        e._Direction = direction;
        e._Message = ipw61s.c(message);
        try {
          piTrailHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    /// <summary>
    /// The parameterless cj is StartTransfer, and the parameterless ci above is EndTransfer.
    /// </summary>
    void ipw61ci.cj() {
      if (startTransferHandler != null) {
        ImapStartTransferEventArgs e = new ImapStartTransferEventArgs();
        try {
          startTransferHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }

    /// <summary>
    /// Differs from the Error overload only in its first parameter being long. A C# call ci(5, s)
    /// binds to the int overload (Error), while ci(5L, s) binds to this one (Transfer).
    /// </summary>
    void ipw61ci.ci(long bytesTransferred, ipw61s text) {
      if (transferHandler != null) {
        ImapTransferEventArgs e = new ImapTransferEventArgs();
        e._BytesTransferred = bytesTransferred;
        e._Text = ipw61s.c(text);
        try {
          transferHandler(this, e);
        }
        catch (System.Exception ex) {
          ipw61bn exc = new ipw61bn(ex);
          if (!obj.hh()) throw exc;
        }
      }
    }
    #endregion.

    #region Indexers.
    /// <summary>
    /// Read-only view over obj. Any range check on index happens inside obj, and an ipw61bn from
    /// there becomes BribeNexImapException. The Cc and To indexers follow the same pattern with cv
    /// and cy.
    /// </summary>
    public class MessageBCcIndexer {
      private ipw61z obj;

      /// <summary>
      /// Takes object and casts it. Passing anything that is not an ipw61z throws
      /// InvalidCastException when the indexer is constructed.
      /// </summary>
      internal MessageBCcIndexer(object obj) {
        this.obj = (ipw61z) obj;
      }

      /// <summary>
      /// Each read calls obj.c0 afresh, so the result reflects obj at that moment. The indexer has
      /// no setter, so the list cannot be written through it.
      /// </summary>
      public string this[int index] {
        get {
          try {
            return ipw61s.c(obj.c0(index));
          }
          catch (ipw61bn ex) {
            throw new BribeNexImapException(ex);
          }
        } 
      }
    }

    /// <summary>
    /// Built once in the constructor. After that it changes only if the MessageBCc setter assigns a
    /// different object.
    /// </summary>
    private MessageBCcIndexer _MessageBCc;

    public class MessageCcIndexer {
      private ipw61z obj;

      internal MessageCcIndexer(object obj) {
        this.obj = (ipw61z) obj;
      }

      public string this[int index] {
        get {
          try {
            return ipw61s.c(obj.cv(index));
          }
          catch (ipw61bn ex) {
            throw new BribeNexImapException(ex);
          }
        } 
      }
    }

    private MessageCcIndexer _MessageCc;

    public class MessageToIndexer {
      private ipw61z obj;

      internal MessageToIndexer(object obj) {
        this.obj = (ipw61z) obj;
      }

      public string this[int index] {
        get {
          try {
            return ipw61s.c(obj.cy(index));
          }
          catch (ipw61bn ex) {
            throw new BribeNexImapException(ex);
          }
        } 
      }
    }

    private MessageToIndexer _MessageTo;
    #endregion.

    #region Properties.
    /// <summary>
    /// Across the properties, getters call obj with no try block, so a failure surfaces as whatever
    /// obj throws. Setters convert only ipw61bn into BribeNexImapException.
    /// </summary>
    [DefaultValue(ImapAuthMechanisms.amAuto)]
    public ImapAuthMechanisms AuthMechanism {
      get {
        // The int from gh is cast straight to the enum. C# enum casts do not check for defined
        // members, so an int outside the enum's named values still comes back as a value.
        ImapAuthMechanisms ret = (ImapAuthMechanisms) obj.gh();
        return ret;
      }
      set {
        try {
          obj.dq((int) value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string Command {
      // Write-only: there is no getter, so a command sent this way cannot be read back through
      // Imap.
      set {
        try {
          obj.y(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue(false)]
    public bool Connected {
      // Reading uses obj.f5 and writing uses obj.ch. Setting the property goes through a different
      // obj member than reading it.
      get {
        bool ret = obj.f5();
        return ret;
      }
      set {
        try {
          obj.ch(value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue(0)]
    public int EndByte {
      get {
        int ret = obj.es();
        return ret;
      }
      set {
        try {
          obj.cw(value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string FirewallHost {
      get {
        String ret = ipw61s.c(obj.gz());
        return ret;
      }
      set {
        try {
          obj.br(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string FirewallPassword {
      get {
        String ret = ipw61s.c(obj.g6());
        return ret;
      }
      set {
        try {
          obj.bn(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue(0)]
    public int FirewallPort {
      get {
        int ret = obj.g3();
        return ret;
      }
      set {
        try {
          obj.dr(value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue(ImapFirewallTypes.fwNone)]
    public ImapFirewallTypes FirewallType {
      get {
        ImapFirewallTypes ret = (ImapFirewallTypes) obj.g9();
        return ret;
      }
      set {
        try {
          obj.dt((int) value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string FirewallUser {
      get {
        String ret = ipw61s.c(obj.gp());
        return ret;
      }
      set {
        try {
          obj.bm(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    /// <summary>
    /// Read-only. The [DefaultValue(true)] attribute only guides designers; it does not set the
    /// value, which comes from obj.gb.
    /// </summary>
    [DefaultValue(true)]
    public bool Idle {
      get {
        bool ret = obj.gb();
        return ret;
      }
    }

    [DefaultValue("")]
    public string LastReply {
      get {
        String ret = ipw61s.c(obj.gi());
        return ret;
      }
    }

    /// <summary>
    /// Read with obj.l and written with obj.m. The constructor writes "" through m.
    /// </summary>
    [DefaultValue("")]
    public string LocalFile {
      get {
        String ret = ipw61s.c(obj.l());
        return ret;
      }
      set {
        try {
          obj.m(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string LocalHost {
      get {
        String ret = ipw61s.c(obj.gq());
        return ret;
      }
      set {
        try {
          obj.bo(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("Inbox")]
    public string Mailbox {
      get {
        String ret = ipw61s.c(obj.fm());
        return ret;
      }
      set {
        try {
          obj.al(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string MailboxFlags {
      get {
        String ret = ipw61s.c(obj.fu());
        return ret;
      }
    }

    /// <summary>
    /// [DefaultValue(143)] does not initialize anything, and the constructor never calls cz. The
    /// value read here is whatever obj reports.
    /// </summary>
    [DefaultValue(143)]
    public int MailPort {
      get {
        int ret = obj.gc();
        return ret;
      }
      set {
        try {
          obj.cz(value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string MailServer {
      get {
        String ret = ipw61s.c(obj.fy());
        return ret;
      }
      set {
        try {
          obj.z(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    /// <summary>
    /// The setter replaces the stored indexer object, and the getter returns whatever was last
    /// assigned, including null. The BCc, Cc and To properties all behave this way.
    /// </summary>
    public MessageBCcIndexer MessageBCc {
      get {
        MessageBCcIndexer ret = _MessageBCc;
        return ret;
      }
      set {
        _MessageBCc = value;
      }
    }

    public MessageCcIndexer MessageCc {
      get {
        MessageCcIndexer ret = _MessageCc;
        return ret;
      }
      set {
        _MessageCc = value;
      }
    }

    [DefaultValue("")]
    public string MessageContentEncoding {
      get {
        String ret = ipw61s.c(obj.fl());
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageContentType {
      get {
        String ret = ipw61s.c(obj.fz());
        return ret;
      }
    }

    /// <summary>
    /// Read-only count taken from obj.ej. Imap does not cache it, so it can differ between two
    /// reads.
    /// </summary>
    [DefaultValue(0)]
    public int MessageCount {
      get {
        int ret = obj.ej();
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageDate {
      get {
        String ret = ipw61s.c(obj.fx());
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageDeliveryTime {
      get {
        String ret = ipw61s.c(obj.fw());
        return ret;
      }
    }

    /// <summary>
    /// Readable and writable, unlike most Message* properties, which only read from obj.
    /// </summary>
    [DefaultValue("")]
    public string MessageFlags {
      get {
        String ret = ipw61s.c(obj.fa());
        return ret;
      }
      set {
        try {
          obj.ae(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string MessageFrom {
      get {
        String ret = ipw61s.c(obj.ez());
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageHeaders {
      get {
        String ret = ipw61s.c(obj.f3());
        return ret;
      }
      set {
        try {
          obj.x(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string MessageId {
      get {
        String ret = ipw61s.c(obj.ey());
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageInReplyTo {
      get {
        String ret = ipw61s.c(obj.en());
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageNetId {
      get {
        String ret = ipw61s.c(obj.ex());
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageReplyTo {
      get {
        String ret = ipw61s.c(obj.fg());
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageSender {
      get {
        String ret = ipw61s.c(obj.fn());
        return ret;
      }
    }

    /// <summary>
    /// Read through obj.ek and written through obj.ab(ipw61s). The constructor's initial "" for
    /// MessageSet goes through the same ab call.
    /// </summary>
    [DefaultValue("")]
    public string MessageSet {
      get {
        String ret = ipw61s.c(obj.ek());
        return ret;
      }
      set {
        try {
          obj.ab(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue(0)]
    public int MessageSize {
      get {
        int ret = obj.ft();
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageSubject {
      get {
        String ret = ipw61s.c(obj.fb());
        return ret;
      }
    }

    [DefaultValue("")]
    public string MessageText {
      get {
        String ret = ipw61s.c(obj.ep());
        return ret;
      }
      set {
        try {
          obj.ac(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    public MessageToIndexer MessageTo {
      get {
        MessageToIndexer ret = _MessageTo;
        return ret;
      }
      set {
        _MessageTo = value;
      }
    }

    [DefaultValue("")]
    public string PartId {
      get {
        String ret = ipw61s.c(obj.e8());
        return ret;
      }
      set {
        try {
          obj.aj(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    /// <summary>
    /// The getter returns whatever string obj.er yields. Nothing in Imap masks or clears it.
    /// </summary>
    [DefaultValue("")]
    public string Password {
      get {
        String ret = ipw61s.c(obj.er());
        return ret;
      }
      set {
        try {
          obj.ag(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue(false)]
    public bool PeekMode {
      get {
        bool ret = obj.e9();
        return ret;
      }
      set {
        try {
          obj.cf(value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    /// <summary>
    /// Read-only, like MessageCount, and taken from a separate obj member, e0.
    /// </summary>
    [DefaultValue(0)]
    public int RecentMessageCount {
      get {
        int ret = obj.e0();
        return ret;
      }
    }

    [DefaultValue("")]
    public string SearchCriteria {
      get {
        String ret = ipw61s.c(obj.fk());
        return ret;
      }
      set {
        try {
          obj.am(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string SortCriteria {
      get {
        String ret = ipw61s.c(obj.fp());
        return ret;
      }
      set {
        try {
          obj.ah(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    /// <summary>
    /// StartByte (e4/cx) and EndByte (es/cw) are separate obj values. Imap does not check how one
    /// relates to the other.
    /// </summary>
    [DefaultValue(0)]
    public int StartByte {
      get {
        int ret = obj.e4();
        return ret;
      }
      set {
        try {
          obj.cx(value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue(60)]
    public int Timeout {
      get {
        // The parameterless obj.ab() is a different overload from the obj.ab(ipw61s) that
        // MessageSet's setter uses. One returns this int; the other takes a string.
        int ret = obj.ab();
        return ret;
      }
      set {
        try {
          obj.a2(value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    /// <summary>
    /// Read through fo and written through cg. The constructor does not write it.
    /// </summary>
    [DefaultValue(false)]
    public bool UIDMode {
      get {
        bool ret = obj.fo();
        return ret;
      }
      set {
        try {
          obj.cg(value);
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }

    [DefaultValue("")]
    public string User {
      get {
        String ret = ipw61s.c(obj.fe());
        return ret;
      }
      set {
        try {
          obj.ad(ipw61s.e(value));
        }
        catch (ipw61bn ex) {
          throw new BribeNexImapException(ex);
        }
      } 
    }
    #endregion.

    #region Methods.
    /// <summary>
    /// Each method here forwards one call to obj. Only ipw61bn is converted to
    /// BribeNexImapException; any other exception type reaches the caller unchanged.
    /// </summary>
    public string Config(string configurationString) {
      // Both the argument and the returned string pass through ipw61s conversions. The result is
      // exactly what obj.bt returns.
      try {
        return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Only this method and ResetMessageFlags/UnsetMessageFlags deal with flags. Of the three, only
    /// this one takes a string argument.
    /// </summary>
    public void AddMessageFlags(string flags) {
      try {
        obj.aa(ipw61s.e(flags));
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Has no parameters, so whatever it acts on comes from obj's current state, which the property
    /// setters write.
    /// </summary>
    public void AppendToMailbox() {
      try {
        obj.ei();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void CheckMailbox() {
      try {
        obj.fv();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void CloseMailbox() {
      try {
        obj.gd();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Connect forwards to f9, while the Connected setter forwards to ch. They are separate entry
    /// points into obj.
    /// </summary>
    public void Connect() {
      try {
        obj.f9();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void CopyToMailbox() {
      try {
        obj.eo();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void CreateMailbox() {
      try {
        obj.fj();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void DeleteFromMailbox() {
      try {
        obj.fc();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void DeleteMailbox() {
      try {
        obj.f0();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Passes only the user. The mailbox it applies to can come only from obj's state.
    /// </summary>
    public void DeleteMailboxACL(string user) {
      try {
        obj.af(ipw61s.e(user));
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void Disconnect() {
      try {
        obj.e2();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Forwards to obj.ha. An ipw61bn raised by a callback during this call is converted like any
    /// other failure.
    /// </summary>
    public void DoEvents() {
      try {
        obj.ha();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void ExamineMailbox() {
      try {
        obj.ga();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void ExpungeMailbox() {
      try {
        obj.ff();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void FetchMessageHeaders() {
      try {
        obj.e1();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void FetchMessageInfo() {
      try {
        obj.em();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void FetchMessagePart() {
      try {
        obj.fq();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void FetchMessageText() {
      try {
        obj.eq();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void GetMailboxACL() {
      try {
        obj.fr();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Interrupt forwards to obj.f1. It adds no locking of its own around the call.
    /// </summary>
    public void Interrupt() {
      try {
        obj.f1();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void ListMailboxes() {
      try {
        obj.et();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void ListSubscribedMailboxes() {
      try {
        obj.fi();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// One of only two methods here that return a value. The input and the result both pass through
    /// ipw61s conversions.
    /// </summary>
    public string LocalizeDate(string dateTime) {
      try {
        return ipw61s.c(obj.ak(ipw61s.e(dateTime)));
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void MoveToMailbox() {
      try {
        obj.e3();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void Noop() {
      try {
        obj.fh();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Only the new name is passed. The name being renamed can come only from obj's state.
    /// </summary>
    public void RenameMailbox(string newName) {
      try {
        obj.ai(ipw61s.e(newName));
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void ResetMessageFlags() {
      try {
        obj.e7();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void SearchMailbox() {
      try {
        obj.el();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void SelectMailbox() {
      try {
        obj.fs();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Converts user and then rights inside the try block, so an ipw61bn from either conversion or
    /// from ho becomes BribeNexImapException.
    /// </summary>
    public void SetMailboxACL(string user, string rights) {
      try {
        obj.ho(ipw61s.e(user), ipw61s.e(rights));
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void SubscribeMailbox() {
      try {
        obj.e5();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    public void UnsetMessageFlags() {
      try {
        obj.ew();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }

    /// <summary>
    /// Like the other parameterless mailbox calls, it depends only on obj's state.
    /// </summary>
    public void UnsubscribeMailbox() {
      try {
        obj.fd();
      }
      catch (ipw61bn ex) {
        throw new BribeNexImapException(ex);
      }
    }
    #endregion.
  }
  #endregion.
}

/*
 * Exposes an XMPP messaging client as a Component by wrapping one core object, obj, which holds
 * all connection, roster and message state and does the work. Properties and methods forward to
 * obj, passing strings through ipw61s.e on the way in and ipw61s.c on the way out, and turn
 * ipw61bn into BribeNexXmppException. In the other direction, obj calls the explicitly implemented
 * ipw61e9 members, which copy their arguments into event-args objects and raise the matching
 * public events. Five nested indexer classes share that same obj so list-valued data can be read
 * by position. The constructor must create obj before any member is used, and Dispose releases it.
 */
using System;
using System.ComponentModel;

using System.Windows.Forms;

namespace nsoftware.BribeNex {
/// <summary>
/// ipw61e9 is implemented explicitly, so its callback members can't be called through a plain Xmpp
/// reference, only through that interface type, which obj can reach because this instance is handed
/// to it at construction.
/// </summary>
public class Xmpp : System.ComponentModel.Component, nsoftware.core.ipw61e9 {
/// <summary>
/// Always yields null because nothing is assigned to ret.
/// </summary>
static private object GetHttpContextBase() {
  object ret = null;
  return ret;
}

/// <summary>
/// Returns null in every case: the base returns null, and any exception from it is also mapped to
/// null.
/// </summary>
static private object GetHttpContext() {
  try {
    return GetHttpContextBase();
  } catch (Exception e) {
    return null;
  }
}

/// <summary>
/// Always yields false because nothing is assigned to ret.
/// </summary>
static private bool FromLocalHostBase() {
  bool ret = false;
  return ret;
}

/// <summary>
/// Returns false in every case: the base returns false, and any exception is also mapped to false.
/// </summary>
static private bool FromLocalHost() {
  try {
    return FromLocalHostBase();
  } catch (Exception e) {
    return false;
  }
}

static readonly private object licenseManagerLock = new object();

/// <summary>
/// The single core object behind every property, method, indexer and event here; created in the
/// constructor, shared with all five indexers, and released in Dispose.
/// </summary>
internal nsoftware.core.ipw61eh obj;
/// <summary>
/// Each shorter constructor forwards to the two-argument one, filling in null for the missing
/// container or initialization string.
/// </summary>
public Xmpp() : this((System.ComponentModel.IContainer) null, null) {
}

public Xmpp(System.ComponentModel.IContainer container) : this(container, null) {
}

public Xmpp(String initstr) : this((System.ComponentModel.IContainer) null, initstr) {
}

public Xmpp(System.ComponentModel.IContainer container, String initstr) {
  // Adding this to a container lets the container dispose this component together with itself.
  if (container != null) container.Add(this);
  String internalKey = initstr;
  try {
    

    // This component is passed in both argument positions; since it implements ipw61e9, obj holds
    // a reference through which it can invoke the bd, be, bf and bg members below.
    obj = new nsoftware.core.ipw61eh(this, this);
    // The indexers are built only after obj exists, because each copies the obj reference at
    // construction; building them earlier would give them null.
    BuddyGroup = new BuddyGroupIndexer(obj);
    BuddyId = new BuddyIdIndexer(obj);
    BuddySubscription = new BuddySubscriptionIndexer(obj);
    UserInfoFields = new UserInfoFieldsIndexer(obj);
    UserInfoValues = new UserInfoValuesIndexer(obj);
    // These calls push starting values through the same obj setters the properties use, e.g.
    // c6(5222) is the member IMPort's setter calls and a2(60) is the one Timeout's setter calls,
    // so the initial values agree with the DefaultValue attributes 5222 and 60.
    obj.br(nsoftware.core.j2cs.ipw61s.e(""));
    obj.bn(nsoftware.core.j2cs.ipw61s.e(""));
    obj.dr((int)(0));
    obj.dt((int)(0));
    obj.bm(nsoftware.core.j2cs.ipw61s.e(""));
    obj.c6((int)(5222));
    obj.au(nsoftware.core.j2cs.ipw61s.e(""));
    obj.ap(nsoftware.core.j2cs.ipw61s.e(""));
    obj.@as(nsoftware.core.j2cs.ipw61s.e(""));
    // Resource is the only string given a non-empty starting value here; the other strings set in
    // this block start empty.
    obj.ai(nsoftware.core.j2cs.ipw61s.e("IP*Works! XMPP Agent"));
    obj.a2((int)(60));
    obj.ah(nsoftware.core.j2cs.ipw61s.e(""));
  } catch(nsoftware.core.ipw61bn e) {
  }

  // A null initialization string becomes an empty one, so checkLicense always receives a non-null
  // key; it runs after the try block, so it still runs when an ipw61bn raised during setup was
  // caught above.
  if (internalKey != null) {
    nsoftware.core.ipw61c8.checkLicense(70, typeof(Xmpp), internalKey);
  } else {
    nsoftware.core.ipw61c8.checkLicense(70, typeof(Xmpp), "");
  }
}

  private void MyDispose() {
    obj.Dispose();
  }

  /// <summary>
  /// The finally block makes base.Dispose run even when releasing obj throws, so the component is
  /// still removed from its container and the Disposed event is still raised.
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
  /// Reads always return an empty string and any value assigned is discarded.
  /// </summary>
  public String About {
    get {
      return "";
    }
    set {
    }
  }

  /// <summary>
  /// Read-only and uncached: each read asks obj again, so the value follows obj's current state.
  /// </summary>
  [System.ComponentModel.DefaultValue(0)]
  public int BuddyCount {
    get {
      return obj.e8();
    }
  }

  /// <summary>
  /// The setter can swap in any instance; only the one built in the constructor is known to be
  /// bound to this component's obj.
  /// </summary>
  public BuddyGroupIndexer BuddyGroup {
    get {
      return _BuddyGroup;
    }
    set {
      _BuddyGroup = value;
    }
  }

  public BuddyIdIndexer BuddyId {
    get {
      return _BuddyId;
    }
    set {
      _BuddyId = value;
    }
  }

  public BuddySubscriptionIndexer BuddySubscription {
    get {
      return _BuddySubscription;
    }
    set {
      _BuddySubscription = value;
    }
  }

  /// <summary>
  /// Read-only with no try/catch, so whatever f5 throws reaches the caller as is.
  /// </summary>
  [System.ComponentModel.DefaultValue(false)]
  public bool Connected {
    get {
      return obj.f5();
    }
  }

  /// <summary>
  /// Every property setter below follows the same pattern. Only ipw61bn is caught and rethrown as
  /// BribeNexXmppException; any other exception type passes through unchanged. Strings are passed
  /// through ipw61s.e on the way in and ipw61s.c on the way out.
  /// </summary>
  [System.ComponentModel.DefaultValue("")]
  public String FirewallHost {
    // Getters have no try/catch, so anything obj throws while reading, ipw61bn included, reaches
    // the caller unconverted.
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.gz());
    }
    set {
      try {
        obj.br(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        // The caught ipw61bn is passed into the new exception, so callers see
        // BribeNexXmppException while the core exception stays reachable from it.
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String FirewallPassword {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.g6());
    }
    set {
      try {
        obj.bn(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue(0)]
  public int FirewallPort {
    get {
      return obj.g3();
    }
    set {
      try {
        obj.dr(value);
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue(0)]
  public XmppFirewallTypes FirewallType {
    get {
      // The stored int is cast to the enum without checking, so a number with no named member
      // comes back as that bare number.
      return (XmppFirewallTypes) (obj.g9());
    }
    set {
      try {
        // The enum is sent as its underlying int; no range check happens on this side.
        obj.dt((int)(value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String FirewallUser {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.gp());
    }
    set {
      try {
        obj.bm(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  /// <summary>
  /// Starts at 5222 because the constructor passes that to c6, the same member this setter calls.
  /// </summary>
  [System.ComponentModel.DefaultValue(5222)]
  public int IMPort {
    get {
      return obj.es();
    }
    set {
      try {
        obj.c6(value);
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String IMServer {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.e4());
    }
    set {
      try {
        obj.au(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String MessageHTML {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.e5());
    }
    set {
      try {
        obj.ao(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String MessageSubject {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.en());
    }
    set {
      try {
        obj.z(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String MessageText {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.fb());
    }
    set {
      try {
        obj.y(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String MessageThread {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.ew());
    }
    set {
      try {
        obj.aq(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  /// <summary>
  /// Like FirewallType, the getter casts whatever int obj holds, and the setter sends the enum's
  /// number unchecked.
  /// </summary>
  [System.ComponentModel.DefaultValue(0)]
  public XmppMessageTypes MessageType {
    get {
      return (XmppMessageTypes) (obj.fd());
    }
    set {
      try {
        obj.cy((int)(value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String OtherData {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.e1());
    }
    set {
      try {
        obj.ap(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String Password {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.fa());
    }
    set {
      try {
        obj.@as(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  /// <summary>
  /// Read and written as an int through fh and c0, with the same unchecked enum cast in both
  /// directions.
  /// </summary>
  [System.ComponentModel.DefaultValue(0)]
  public XmppPresences Presence {
    get {
      return (XmppPresences) (obj.fh());
    }
    set {
      try {
        obj.c0((int)(value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("IP*Works! XMPP Agent")]
  public String Resource {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.er());
    }
    set {
      try {
        obj.ai(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("Available for chat")]
  public String Status {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.fi());
    }
    set {
      try {
        obj.ac(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  /// <summary>
  /// Starts at 60 because the constructor passes that to a2, the same member this setter uses; no
  /// range is enforced here, so zero or negative values go straight to obj.
  /// </summary>
  [System.ComponentModel.DefaultValue(60)]
  public int Timeout {
    get {
      return obj.ab();
    }
    set {
      try {
        obj.a2(value);
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  [System.ComponentModel.DefaultValue("")]
  public String User {
    get {
      return nsoftware.core.j2cs.ipw61s.c(obj.ff());
    }
    set {
      try {
        obj.ah(nsoftware.core.j2cs.ipw61s.e( value));
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  /// <summary>
  /// Unlike BuddyCount, this count is writable: the setter hands the new number to obj through c4
  /// with no bounds check here.
  /// </summary>
  [System.ComponentModel.DefaultValue(0)]
  public int UserInfoCount {
    get {
      return obj.eo();
    }
    set {
      try {
        obj.c4(value);
      }
      catch (nsoftware.core.ipw61bn e) {
        BribeNexException ex = new BribeNexXmppException(e);
        throw ex;
      }
    }
  }

  public UserInfoFieldsIndexer UserInfoFields {
    get {
      return _UserInfoFields;
    }
    set {
      _UserInfoFields = value;
    }
  }

  public UserInfoValuesIndexer UserInfoValues {
    get {
      return _UserInfoValues;
    }
    set {
      _UserInfoValues = value;
    }
  }

  /// <summary>
  /// Config both takes and returns a string. Any ipw61bn it raises is reported as
  /// BribeNexXmppException, like the properties.
  /// </summary>
  public String Config(String configurationString) {
    try {
      // Both the argument and the result go through the string converters; apart from that, the
      // result of obj.bt is returned unchanged.
      return nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e( configurationString)));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// Every action method below follows the setters' pattern: convert each string argument with
  /// ipw61s.e, make one obj call, and turn ipw61bn into BribeNexXmppException. No argument is
  /// checked here, so null or empty values reach ipw61s.e and obj as given.
  /// </summary>
  public void Add(String jabberId,
  String name,
  String groups) {
    try {
      // The three converted strings are passed to ju in the same order they were received.
      obj.ju(nsoftware.core.j2cs.ipw61s.e( jabberId), nsoftware.core.j2cs.ipw61s.e( name), nsoftware.core.j2cs.ipw61s.e( groups));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  public void Cancel(String jabberId) {
    try {
      obj.al(nsoftware.core.j2cs.ipw61s.e( jabberId));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// presenceCode is a plain int passed unchanged; it is not checked against XmppPresences here.
  /// </summary>
  public void ChangePresence(int presenceCode,
  String status) {
    try {
      obj.h9(presenceCode, nsoftware.core.j2cs.ipw61s.e( status));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// The user and password arguments go straight to hp; this method does not assign them to the
  /// User or Password properties.
  /// </summary>
  public void Connect(String user,
  String password) {
    try {
      obj.hp(nsoftware.core.j2cs.ipw61s.e( user), nsoftware.core.j2cs.ipw61s.e( password));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// Takes no arguments; any ipw61bn from e2 is converted like the others.
  /// </summary>
  public void Disconnect() {
    try {
      obj.e2();
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// Calls obj.ha with no arguments; exceptions are converted in the same way.
  /// </summary>
  public void DoEvents() {
    try {
      obj.ha();
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  public void ProbePresence(String jabberId) {
    try {
      obj.u(nsoftware.core.j2cs.ipw61s.e( jabberId));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// QueryRegister and Register pass the same kind of server string to different obj members, ag
  /// and w.
  /// </summary>
  public void QueryRegister(String XMPPServer) {
    try {
      obj.ag(nsoftware.core.j2cs.ipw61s.e( XMPPServer));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  public void Register(String XMPPServer) {
    try {
      obj.w(nsoftware.core.j2cs.ipw61s.e( XMPPServer));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// Mirrors Add's argument order, forwarding jabberId, name and group to js.
  /// </summary>
  public void Remove(String jabberId,
  String name,
  String group) {
    try {
      obj.js(nsoftware.core.j2cs.ipw61s.e( jabberId), nsoftware.core.j2cs.ipw61s.e( name), nsoftware.core.j2cs.ipw61s.e( group));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// Takes no arguments and forwards to obj.e3.
  /// </summary>
  public void RetrieveRoster() {
    try {
      obj.e3();
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// The command string goes to obj.an after conversion, with no checks of its own.
  /// </summary>
  public void SendCommand(String command) {
    try {
      obj.an(nsoftware.core.j2cs.ipw61s.e( command));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  public void SendMessage(String jabberId) {
    try {
      obj.ae(nsoftware.core.j2cs.ipw61s.e( jabberId));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// Passes one field and its value to hq as a pair; the user-info indexers below read and write
  /// entries by position instead.
  /// </summary>
  public void SetUserInfoField(String field,
  String value) {
    try {
      obj.hq(nsoftware.core.j2cs.ipw61s.e( field), nsoftware.core.j2cs.ipw61s.e( value));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// SubscribeTo and UnsubscribeTo both take only a jabberId and forward it to aa and x
  /// respectively.
  /// </summary>
  public void SubscribeTo(String jabberId) {
    try {
      obj.aa(nsoftware.core.j2cs.ipw61s.e( jabberId));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  /// <summary>
  /// Takes no arguments and forwards to obj.fc.
  /// </summary>
  public void Unregister() {
    try {
      obj.fc();
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }

  public void UnsubscribeTo(String jabberId) {
    try {
      obj.x(nsoftware.core.j2cs.ipw61s.e( jabberId));
    }
    catch (nsoftware.core.ipw61bn e) {
      BribeNexException ex = new BribeNexXmppException(e);
      throw ex;
    }
  }


  /// <summary>
  /// Each event below follows one pattern: a public delegate type, a private backing field, an
  /// event whose add and remove are synchronized, and an ipw61e9 callback that raises it.
  /// </summary>
  public delegate void OnBuddyUpdateHandler(object sender, XmppBuddyUpdateEventArgs e);
  private OnBuddyUpdateHandler buddyUpdateEvent;



  /// <summary>
  /// MethodImplOptions.Synchronized locks on this instance for add and remove, so concurrent
  /// subscriptions do not overwrite each other; raising the event reads the field without that
  /// lock.
  /// </summary>
  public event OnBuddyUpdateHandler OnBuddyUpdate
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { buddyUpdateEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { buddyUpdateEvent -= value; }
  } 

  /// <summary>
  /// Called by obj through ipw61e9; with no subscribers no args object is built. The buddy index is
  /// copied into the args unchanged.
  /// </summary>
  void nsoftware.core.ipw61e9.bd(int buddyIdx
) {
    if (buddyUpdateEvent != null) {
      XmppBuddyUpdateEventArgs e = new XmppBuddyUpdateEventArgs();
      e._BuddyIdx = buddyIdx;
      // A handler exception is wrapped in ipw61bn and thrown back to obj only when obj.hh()
      // returns false; otherwise it is dropped and the callback returns normally. The same rule
      // holds for every event below.
      try{ buddyUpdateEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnConnectedHandler(object sender, XmppConnectedEventArgs e);
  private OnConnectedHandler connectedEvent;



  public event OnConnectedHandler OnConnected
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { connectedEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { connectedEvent -= value; }
  } 

  /// <summary>
  /// ipw61e9 overloads bd by parameter list, so obj's choice of argument types decides which event
  /// fires: (int) is buddy update, (int, ipw61s) is connected, (ipw61s, int, ipw61s) is connection
  /// status.
  /// </summary>
  void nsoftware.core.ipw61e9.bd(int statusCode, nsoftware.core.j2cs.ipw61s description
) {
    if (connectedEvent != null) {
      XmppConnectedEventArgs e = new XmppConnectedEventArgs();
      e._StatusCode = statusCode;
      e._Description = nsoftware.core.j2cs.ipw61s.c( description);
      try{ connectedEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnConnectionStatusHandler(object sender, XmppConnectionStatusEventArgs e);
  private OnConnectionStatusHandler connectionStatusEvent;



  public event OnConnectionStatusHandler OnConnectionStatus
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { connectionStatusEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { connectionStatusEvent -= value; }
  } 

  /// <summary>
  /// The connection event text and description both pass through ipw61s.c, while the status code is
  /// copied as an int.
  /// </summary>
  void nsoftware.core.ipw61e9.bd(nsoftware.core.j2cs.ipw61s connectionEvent, int statusCode, nsoftware.core.j2cs.ipw61s description
) {
    if (connectionStatusEvent != null) {
      XmppConnectionStatusEventArgs e = new XmppConnectionStatusEventArgs();
      e._ConnectionEvent = nsoftware.core.j2cs.ipw61s.c( connectionEvent);
      e._StatusCode = statusCode;
      e._Description = nsoftware.core.j2cs.ipw61s.c( description);
      try{ connectionStatusEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnDisconnectedHandler(object sender, XmppDisconnectedEventArgs e);
  private OnDisconnectedHandler disconnectedEvent;



  public event OnDisconnectedHandler OnDisconnected
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { disconnectedEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { disconnectedEvent -= value; }
  } 

  /// <summary>
  /// Disconnection arrives through be rather than bd, with the same status code and description
  /// shape as the connected callback.
  /// </summary>
  void nsoftware.core.ipw61e9.be(int statusCode, nsoftware.core.j2cs.ipw61s description
) {
    if (disconnectedEvent != null) {
      XmppDisconnectedEventArgs e = new XmppDisconnectedEventArgs();
      e._StatusCode = statusCode;
      e._Description = nsoftware.core.j2cs.ipw61s.c( description);
      try{ disconnectedEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnErrorHandler(object sender, XmppErrorEventArgs e);
  private OnErrorHandler errorEvent;



  public event OnErrorHandler OnError
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { errorEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { errorEvent -= value; }
  } 

  /// <summary>
  /// Errors arrive through bf; the code is copied as an int and the description converted to a
  /// String.
  /// </summary>
  void nsoftware.core.ipw61e9.bf(int errorCode, nsoftware.core.j2cs.ipw61s description
) {
    if (errorEvent != null) {
      XmppErrorEventArgs e = new XmppErrorEventArgs();
      e._ErrorCode = errorCode;
      e._Description = nsoftware.core.j2cs.ipw61s.c( description);
      try{ errorEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnIQHandler(object sender, XmppIQEventArgs e);
  private OnIQHandler iqEvent;



  public event OnIQHandler OnIQ
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { iqEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { iqEvent -= value; }
  } 

  /// <summary>
  /// The single-ipw61s overload of bd; the text is converted and placed in the args' _Iq field.
  /// </summary>
  void nsoftware.core.ipw61e9.bd(nsoftware.core.j2cs.ipw61s iq
) {
    if (iqEvent != null) {
      XmppIQEventArgs e = new XmppIQEventArgs();
      e._Iq = nsoftware.core.j2cs.ipw61s.c( iq);
      try{ iqEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnMessageInHandler(object sender, XmppMessageInEventArgs e);
  private OnMessageInHandler messageInEvent;



  public event OnMessageInHandler OnMessageIn
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { messageInEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { messageInEvent -= value; }
  } 

  /// <summary>
  /// Five ipw61s arguments are each converted separately; an empty text or HTML part is passed
  /// through like any other value.
  /// </summary>
  void nsoftware.core.ipw61e9.bd(nsoftware.core.j2cs.ipw61s from, nsoftware.core.j2cs.ipw61s domain, nsoftware.core.j2cs.ipw61s resource, nsoftware.core.j2cs.ipw61s messageText, nsoftware.core.j2cs.ipw61s messageHTML
) {
    if (messageInEvent != null) {
      XmppMessageInEventArgs e = new XmppMessageInEventArgs();
      e._From = nsoftware.core.j2cs.ipw61s.c( from);
      e._Domain = nsoftware.core.j2cs.ipw61s.c( domain);
      e._Resource = nsoftware.core.j2cs.ipw61s.c( resource);
      e._MessageText = nsoftware.core.j2cs.ipw61s.c( messageText);
      e._MessageHTML = nsoftware.core.j2cs.ipw61s.c( messageHTML);
      try{ messageInEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnPITrailHandler(object sender, XmppPITrailEventArgs e);
  private OnPITrailHandler piTrailEvent;



  public event OnPITrailHandler OnPITrail
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { piTrailEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { piTrailEvent -= value; }
  } 

  /// <summary>
  /// Arrives through bg; direction is copied as a raw int with no mapping here.
  /// </summary>
  void nsoftware.core.ipw61e9.bg(int direction, nsoftware.core.j2cs.ipw61s pi
) {
    if (piTrailEvent != null) {
      XmppPITrailEventArgs e = new XmppPITrailEventArgs();
      e._Direction = direction;
      e._Pi = nsoftware.core.j2cs.ipw61s.c( pi);
      try{ piTrailEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnPresenceHandler(object sender, XmppPresenceEventArgs e);
  private OnPresenceHandler presenceEvent;



  public event OnPresenceHandler OnPresence
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { presenceEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { presenceEvent -= value; }
  } 

  /// <summary>
  /// Four strings are converted and availability is copied as a raw int, in the order the args
  /// fields are set.
  /// </summary>
  void nsoftware.core.ipw61e9.bd(nsoftware.core.j2cs.ipw61s user, nsoftware.core.j2cs.ipw61s domain, nsoftware.core.j2cs.ipw61s resource, int availability, nsoftware.core.j2cs.ipw61s status
) {
    if (presenceEvent != null) {
      XmppPresenceEventArgs e = new XmppPresenceEventArgs();
      e._User = nsoftware.core.j2cs.ipw61s.c( user);
      e._Domain = nsoftware.core.j2cs.ipw61s.c( domain);
      e._Resource = nsoftware.core.j2cs.ipw61s.c( resource);
      e._Availability = availability;
      e._Status = nsoftware.core.j2cs.ipw61s.c( status);
      try{ presenceEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }



  public delegate void OnSubscriptionRequestHandler(object sender, XmppSubscriptionRequestEventArgs e);
  private OnSubscriptionRequestHandler subscriptionRequestEvent;



  public event OnSubscriptionRequestHandler OnSubscriptionRequest
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { subscriptionRequestEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { subscriptionRequestEvent -= value; }
  } 

  /// <summary>
  /// accept is a one-element array used as an in-out slot that carries the handlers' decision back
  /// to obj.
  /// </summary>
  void nsoftware.core.ipw61e9.bd(nsoftware.core.j2cs.ipw61s from, nsoftware.core.j2cs.ipw61s domain, Boolean[] accept
) {
    if (subscriptionRequestEvent != null) {
      XmppSubscriptionRequestEventArgs e = new XmppSubscriptionRequestEventArgs();
      e._From = nsoftware.core.j2cs.ipw61s.c( from);
      e._Domain = nsoftware.core.j2cs.ipw61s.c( domain);
      // The incoming value seeds e._Accept, e.g. if obj passes true and a handler sets the flag to
      // false, false is written back below; with no subscribers, accept[0] is left untouched.
      e._Accept = accept[0];
      try{ subscriptionRequestEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
      // Reached when handlers return normally or when their exception was dropped because obj.hh()
      // was true; if the wrapped exception is thrown, accept[0] keeps its incoming value.
      accept[0] = e._Accept;
    }
  }



  public delegate void OnSyncHandler(object sender, XmppSyncEventArgs e);
  private OnSyncHandler syncEvent;



  public event OnSyncHandler OnSync
  {
     [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
     add { syncEvent += value; }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    remove { syncEvent -= value; }
  } 

  /// <summary>
  /// The parameterless bd overload; the args object carries no data.
  /// </summary>
  void nsoftware.core.ipw61e9.bd() {
    if (syncEvent != null) {
      XmppSyncEventArgs e = new XmppSyncEventArgs();
      try{ syncEvent(this, e); }
      catch(System.Exception ex__) { nsoftware.core.ipw61bn __ex = new nsoftware.core.ipw61bn(ex__); if(!(obj.hh())) throw __ex; }
    }
  }

//end Events

  public class BuddyGroupIndexer {
    /// <summary>
    /// Each indexer keeps its own copy of the reference to the parent's obj, so it reads the same
    /// live state as the component.
    /// </summary>
    nsoftware.core.ipw61eh obj;

    /// <summary>
    /// The parameter is typed object and cast to ipw61eh, so a different type fails here with
    /// InvalidCastException, while null passes the cast.
    /// </summary>
    internal BuddyGroupIndexer(object obj) {
      this.obj = (nsoftware.core.ipw61eh) obj;
    }

    /// <summary>
    /// The index goes straight to obj with no range check in this class. An out-of-range index only
    /// surfaces if obj throws ipw61bn, which then arrives as BribeNexXmppException.
    /// </summary>
    public String this[int index] {
      get {
        try {
          return nsoftware.core.j2cs.ipw61s.c(obj.c3(index));
        }
        catch (nsoftware.core.ipw61bn e) {
          BribeNexException ex = new BribeNexXmppException(e);
          throw ex;
        }
      }
      // Writes one entry through h8; the value is converted with ipw61s.e like the property
      // setters.
      set {
        try {
          obj.h8(index, nsoftware.core.j2cs.ipw61s.e( value));
        }
        catch (nsoftware.core.ipw61bn e) {
          BribeNexException ex = new BribeNexXmppException(e);
          throw ex;
        }
      }
    }

  }
  /// <summary>
  /// Read-only: there is no setter, so entries can only be read, through c2.
  /// </summary>
  public class BuddyIdIndexer {
    nsoftware.core.ipw61eh obj;

    internal BuddyIdIndexer(object obj) {
      this.obj = (nsoftware.core.ipw61eh) obj;
    }

    public String this[int index] {
      get {
        try {
          return nsoftware.core.j2cs.ipw61s.c(obj.c2(index));
        }
        catch (nsoftware.core.ipw61bn e) {
          BribeNexException ex = new BribeNexXmppException(e);
          throw ex;
        }
      }
    }

  }
  public class BuddySubscriptionIndexer {
    nsoftware.core.ipw61eh obj;

    internal BuddySubscriptionIndexer(object obj) {
      this.obj = (nsoftware.core.ipw61eh) obj;
    }

    /// <summary>
    /// The int from cw is cast to the enum without validation, like the enum properties; there is
    /// no setter.
    /// </summary>
    public XmppBuddySubscriptions this[int index] {
      get {
        try {
          return (XmppBuddySubscriptions) (obj.cw(index));
        }
        catch (nsoftware.core.ipw61bn e) {
          BribeNexException ex = new BribeNexXmppException(e);
          throw ex;
        }
      }
    }

  }
  /// <summary>
  /// Read and write by position through cx and ib, with ipw61bn converted in both directions.
  /// </summary>
  public class UserInfoFieldsIndexer {
    nsoftware.core.ipw61eh obj;

    internal UserInfoFieldsIndexer(object obj) {
      this.obj = (nsoftware.core.ipw61eh) obj;
    }

    public String this[int index] {
      get {
        try {
          return nsoftware.core.j2cs.ipw61s.c(obj.cx(index));
        }
        catch (nsoftware.core.ipw61bn e) {
          BribeNexException ex = new BribeNexXmppException(e);
          throw ex;
        }
      }
      // No bounds check here; the index and converted value go straight to ib.
      set {
        try {
          obj.ib(index, nsoftware.core.j2cs.ipw61s.e( value));
        }
        catch (nsoftware.core.ipw61bn e) {
          BribeNexException ex = new BribeNexXmppException(e);
          throw ex;
        }
      }
    }

  }
  /// <summary>
  /// Same shape as UserInfoFieldsIndexer, but it reads through c5 and writes through ic.
  /// </summary>
  public class UserInfoValuesIndexer {
    nsoftware.core.ipw61eh obj;

    internal UserInfoValuesIndexer(object obj) {
      this.obj = (nsoftware.core.ipw61eh) obj;
    }

    public String this[int index] {
      get {
        try {
          return nsoftware.core.j2cs.ipw61s.c(obj.c5(index));
        }
        catch (nsoftware.core.ipw61bn e) {
          BribeNexException ex = new BribeNexXmppException(e);
          throw ex;
        }
      }
      // No bounds check here; the index and converted value go straight to ic.
      set {
        try {
          obj.ic(index, nsoftware.core.j2cs.ipw61s.e( value));
        }
        catch (nsoftware.core.ipw61bn e) {
          BribeNexException ex = new BribeNexXmppException(e);
          throw ex;
        }
      }
    }

  }
  /// <summary>
  /// These backing fields stay null until the constructor assigns them, and stay null if the
  /// ipw61eh constructor threw the ipw61bn that the constructor catches.
  /// </summary>
  private BuddyGroupIndexer _BuddyGroup = null;

  private BuddyIdIndexer _BuddyId = null;

  private BuddySubscriptionIndexer _BuddySubscription = null;

  private UserInfoFieldsIndexer _UserInfoFields = null;

  private UserInfoValuesIndexer _UserInfoValues = null;


}

}

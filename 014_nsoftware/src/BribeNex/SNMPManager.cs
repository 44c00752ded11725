namespace nsoftware.BribeNex {
using System;
using nsoftware.core;
using j2cs = nsoftware.core.j2cs;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Runtime.ExceptionServices;
using System.Resources;
#pragma warning disable 1591

public class Snmpmgr : Component, ipw61y  {
  internal ipw61ae obj;

  #region Properties
  
  // Gets information about this component.
  public String About {
    // The getter always returns an empty string, and the setter ignores its value.
    get {
      string s = "";
      return s;
    }
    set {}
  }

  // Whether incoming data is accepted.
  [DefaultValue(true)]
  public bool AcceptData {
    get {
      bool retVal = obj.fl();
      return retVal;
    }
    set {
      try {
        obj.ck(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // Whether the component is active.
  [DefaultValue(false)]
  public bool Active {
    get {
      bool retVal = obj.c2();
      return retVal;
    }
    set {
      try {
        obj.cg(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The desired authentication protocol.
  [DefaultValue(1)]
  public SnmpmgrAuthenticationProtocols AuthenticationProtocol {
    get {
      SnmpmgrAuthenticationProtocols retVal = (SnmpmgrAuthenticationProtocols) obj.en();
      return retVal;
    }
    set {
      try {
        obj.c7((int) value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The community name to be used.
  [DefaultValue("public")]
  public String Community {
    get {
      String s = j2cs.ipw61s.c(obj.ej());
      return s;
    }
    set {
      try {
        obj.p(j2cs.ipw61s.e(value));
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // Additional information about SNMPManager error.
  [DefaultValue("0")]
  public String ErrorDescription {
    get {
      String s = j2cs.ipw61s.c(obj.eh());
      return s;
    }
  }

  // The SNMP error index.
  [DefaultValue(0)]
  public int ErrorIndex {
    get {
      int retVal = obj.ef();
      return retVal;
    }
  }

  // The SNMP error status.
  [DefaultValue(0)]
  public int ErrorStatus {
    get {
      int retVal = obj.em();
      return retVal;
    }
  }

  // The local engine ID, as a byte stream.
  public byte[] LocalEngineIdB {
    get {
      byte[] retVal = obj.eg();
      return retVal;
    }
    set {
      try {
        obj.d4(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }
  // The local engine ID, as a base64-encoded string.
  public String LocalEngineId {
    // Both the string form and the byte form read and write the same engine value. The string form
    // is only a base64 view of the byte form, so setting either one replaces the other.
    get {
      String s = j2cs.ipw61p.b(obj.eg());
      return s;
    }
    set {
      try {
        obj.d4(j2cs.ipw61p.a(value));
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The local engine ID, as a byte stream.
  public void SetLocalEngineId(byte[] value, int offset, int length) {
    try {
      obj.bv(value, offset, length);
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }

  // The name of the local host or user-assigned IP interface through which connections are initiated or accepted.
  [DefaultValue("")]
  public String LocalHost {
    // LocalHost passes its value to the engine and back without converting it, unlike most string
    // properties here.
    get {
      String s = obj.e7();
      return s;
    }
    set {
      try {
        obj.b2(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The local UDP port.
  [DefaultValue(162)]
  public int LocalPort {
    get {
      int retVal = obj.fc();
      return retVal;
    }
    set {
      try {
        obj.dq(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The number of entries in ObjId, ObjType, ObjValue, and ObjValueB.
  [DefaultValue(0)]
  public int ObjCount {
    get {
      int retVal = obj.e3();
      return retVal;
    }
    set {
      try {
        obj.dj(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }
  
  /// <summary>
  /// Each indexer holds the same inner object as the component, so reading or writing an entry goes
  /// straight to the engine, and its valid index range follows ObjCount.
  /// </summary>
  public class ObjIdIndexer {
    private ipw61ae obj;

    internal ObjIdIndexer(object obj) {
      this.obj = (ipw61ae) obj;
    }

    // The object identifier in dot notation.
    public String this[ int index ] {
      get {
        try {
          return j2cs.ipw61s.c(obj.dh(index));
        }
        catch(ipw61bn e) {
          throw new BribeNexSnmpmgrException(e);
        }
      }
      set {
        try {
          obj.h8(index, j2cs.ipw61s.e(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSnmpmgrException(e);
        }
      }
    }
  }

  public class ObjTypeIndexer {
    private ipw61ae obj;

    internal ObjTypeIndexer(object obj) {
      this.obj = (ipw61ae) obj;
    }

    // The type of the object declared to have a value.
    public SnmpmgrObjTypes this[ int index ] {
      get {
        try {
          return (SnmpmgrObjTypes) obj.di(index);
        }
        catch(ipw61bn e) {
          throw new BribeNexSnmpmgrException(e);
        }
      }
      set {
        try {
          obj.hm(index, (int) value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSnmpmgrException(e);
        }
      }
    }
  }

  public class ObjValueBIndexer {
    private ipw61ae obj;

    internal ObjValueBIndexer(object obj) {
      this.obj = (ipw61ae) obj;
    }

    // The object's value, as byte stream.
    public byte[] this[ int index ] {
      get {
        try {
          return obj.dd(index);
        }
        catch(ipw61bn e) {
          throw new BribeNexSnmpmgrException(e);
        }
      }
      set {
        try {
          obj.h5(index, value);
        }
        catch(ipw61bn e) {
          throw new BribeNexSnmpmgrException(e);
        }
      }
    }
  }

  /// <summary>
  /// This indexer uses the same storage as ObjValueBIndexer, so writing an entry here changes what
  /// ObjValueB returns at that index.
  /// </summary>
  public class ObjValueIndexer {
    private ipw61ae obj;

    internal ObjValueIndexer(object obj) {
      this.obj = (ipw61ae) obj;
    }

    // The object's value, as base64-encoded string.
    public String this[ int index ] {
      get {
        try {
          return j2cs.ipw61p.b(obj.dd(index));
        }
        catch(ipw61bn e) {
          throw new BribeNexSnmpmgrException(e);
        }
      }
      set {
        try {
          obj.h5(index, j2cs.ipw61p.a(value));
        }
        catch(ipw61bn e) {
          throw new BribeNexSnmpmgrException(e);
        }
      }
    }
  }

  // An array of ObjId structures.
  public ObjIdIndexer ObjId {
    // The setter replaces only the wrapper reference. An indexer built over another object would
    // route reads and writes to that object instead of this component's engine.
    get {
      ObjIdIndexer retVal = _ObjId;
      return retVal;
    }
    set {
      _ObjId = value;
    }
  }
  private ObjIdIndexer _ObjId;

  // An array of ObjType structures.
  public ObjTypeIndexer ObjType {
    get {
      ObjTypeIndexer retVal = _ObjType;
      return retVal;
    }
    set {
      _ObjType = value;
    }
  }
  private ObjTypeIndexer _ObjType;

  // An array of ObjValueB structures.
  public ObjValueBIndexer ObjValueB {
    get {
      ObjValueBIndexer retVal = _ObjValueB;
      return retVal;
    }
    set {
      _ObjValueB = value;
    }
  }
  private ObjValueBIndexer _ObjValueB;

  // An array of ObjValue structures.
  public ObjValueIndexer ObjValue {
    get {
      ObjValueIndexer retVal = _ObjValue;
      return retVal;
    }
    set {
      _ObjValue = value;
    }
  }
  private ObjValueIndexer _ObjValue;

  // The password used when authenticating the local user.
  [DefaultValue("")]
  public String Password {
    get {
      String s = j2cs.ipw61s.c(obj.ei());
      return s;
    }
    set {
      try {
        obj.u(j2cs.ipw61s.e(value));
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The number of times the remote engine has rebooted.
  [DefaultValue(0)]
  public int RemoteEngineBoots {
    get {
      int retVal = obj.el();
      return retVal;
    }
    set {
      try {
        obj.de(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The remote engine ID, as a byte value.
  public byte[] RemoteEngineIdB {
    get {
      byte[] retVal = obj.er();
      return retVal;
    }
    set {
      try {
        obj.d2(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }
  // The remote engine ID, as a base64-encoded string.
  public String RemoteEngineId {
    // This is the same base64 view over the byte value that RemoteEngineIdB reads and writes.
    get {
      String s = j2cs.ipw61p.b(obj.er());
      return s;
    }
    set {
      try {
        obj.d2(j2cs.ipw61p.a(value));
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The remote engine ID, as a byte value.
  public void SetRemoteEngineId(byte[] value, int offset, int length) {
    try {
      obj.bu(value, offset, length);
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }

  // The time elapsed since the last time the remote engine rebooted.
  [DefaultValue(0)]
  public int RemoteEngineTime {
    get {
      int retVal = obj.e5();
      return retVal;
    }
    set {
      try {
        obj.dg(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The name of the remote host or user-assigned IP interface.
  [DefaultValue("")]
  public String RemoteHost {
    // The getter returns the engine value without converting it, while the setter converts the
    // value first, unlike LocalHost, which passes its value through in both directions.
    get {
      String s = obj.fi();
      return s;
    }
    set {
      try {
        obj.t(j2cs.ipw61s.e(value));
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The remote UDP port.
  [DefaultValue(161)]
  public int RemotePort {
    get {
      int retVal = obj.e9();
      return retVal;
    }
    set {
      try {
        obj.dn(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The request ID.
  [DefaultValue(1)]
  public int RequestId {
    get {
      int retVal = obj.ew();
      return retVal;
    }
    set {
      try {
        obj.c5(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The SNMP protocol version to be used.
  [DefaultValue(2)]
  public SnmpmgrSNMPVersions SNMPVersion {
    get {
      SnmpmgrSNMPVersions retVal = (SnmpmgrSNMPVersions) obj.es();
      return retVal;
    }
    set {
      try {
        obj.dk((int) value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // A timeout for the component.
  [DefaultValue(60)]
  public int Timeout {
    get {
      int retVal = obj.ab();
      return retVal;
    }
    set {
      try {
        obj.a2(value);
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  // The username to be authenticated.
  [DefaultValue("")]
  public String User {
    get {
      String s = j2cs.ipw61s.c(obj.eu());
      return s;
    }
    set {
      try {
        obj.q(j2cs.ipw61s.e(value));
      }
      catch(ipw61bn e) {
        throw new BribeNexSnmpmgrException(e);
      }
    }
  }

  #endregion

  #region Methods

  // Sets or retrieves a configuration setting.
  public String Config(String configurationString) {
    try {
      return j2cs.ipw61s.c(obj.bt(j2cs.ipw61s.e(configurationString)));
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // This method will discover all users on the agent.
  public void Discover() {
    try {
      obj.e1();
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // If forms are being used, then this method will allow pending events to be processed.
  public void DoEvents() {
    try {
      obj.ha();
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // Interrupts the current method.
  public void Interrupt() {
    try {
      obj.eo();
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // This method will clear all object identifiers and return the SNMPManager to its default state.
  public void Reset() {
    try {
      obj.eq();
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // This method will send a GETBULK request to the remote agent.
  public void SendGetBulkRequest(int nonRepeaters, int maxRepetitions) {
    try {
      obj.hl(nonRepeaters, maxRepetitions);
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // This method will send a GETNEXT request to the remote agent.
  public void SendGetNextRequest() {
    try {
      obj.ek();
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // This method sends a GET request to the remote agent.
  public void SendGetRequest() {
    try {
      obj.ec();
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // This method sends an INFORM request to the remote agent.
  public void SendInformRequest() {
    try {
      obj.ex();
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // This method sends a SET request to the remote agent.
  public void SendSetRequest() {
    try {
      obj.e4();
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }


  // This method is a simple interface for sending a GET request for an object.
  public String Value(String OID) {
    try {
      return j2cs.ipw61s.c(obj.s(j2cs.ipw61s.e(OID)));
    }
    catch(ipw61bn e) {
      throw new BribeNexSnmpmgrException(e);
    }
  }

  #endregion

  #region Events
  public delegate void OnBadPacketHandler(Object sender, SnmpmgrBadPacketEventArgs e);
  public delegate void OnDiscoveryRequestHandler(Object sender, SnmpmgrDiscoveryRequestEventArgs e);
  public delegate void OnDiscoveryResponseHandler(Object sender, SnmpmgrDiscoveryResponseEventArgs e);
  public delegate void OnErrorHandler(Object sender, SnmpmgrErrorEventArgs e);
  public delegate void OnInformRequestHandler(Object sender, SnmpmgrInformRequestEventArgs e);
  public delegate void OnPacketTraceHandler(Object sender, SnmpmgrPacketTraceEventArgs e);
  public delegate void OnReportHandler(Object sender, SnmpmgrReportEventArgs e);
  public delegate void OnResponseHandler(Object sender, SnmpmgrResponseEventArgs e);
  public delegate void OnTrapHandler(Object sender, SnmpmgrTrapEventArgs e);

  // Information about a packet that could not be parsed.
  public event OnBadPacketHandler OnBadPacket;
  // This event fires when a discovery request is received.
  public event OnDiscoveryRequestHandler OnDiscoveryRequest;
  // This event fires when a discovery response is received.
  public event OnDiscoveryResponseHandler OnDiscoveryResponse;
  // This event is fired in case of runtime errors inside the control.
  public event OnErrorHandler OnError;
  // This event fires when an INFORM request is received.
  public event OnInformRequestHandler OnInformRequest;
  // This event shows the contents of sent and received packets.
  public event OnPacketTraceHandler OnPacketTrace;
  // This event fires when a REPORT response is received.
  public event OnReportHandler OnReport;
  // This event fires when a response is received from the remote SNMP device.
  public event OnResponseHandler OnResponse;
  // This event fires for incoming TRAP requests.
  public event OnTrapHandler OnTrap;

  
  /// <summary>
  /// This callback fills the event arguments from the engine's values, raises OnBadPacket, and then
  /// copies Report back into report[0] so that the handler's choice reaches the engine through the
  /// one-element array.
  /// </summary>
  void ipw61y.bk(byte[] packet, j2cs.ipw61s sourceAddress, int sourcePort, int errorCode, j2cs.ipw61s errorDescription, bool[] report) {
    // When no handler is attached, report[0] is left unchanged, so the engine keeps its own
    // default. Each callback builds its arguments only when its event has a subscriber.
    if (OnBadPacket != null) {
      SnmpmgrBadPacketEventArgs args = new SnmpmgrBadPacketEventArgs();
      args._PacketB = packet;
      args._SourceAddress = j2cs.ipw61s.c(sourceAddress);
      args._SourcePort = sourcePort;
      args._ErrorCode = errorCode;
      args._ErrorDescription = j2cs.ipw61s.c(errorDescription);
      args._Report = report[0];
      // An exception thrown by a handler is wrapped and rethrown only when obj.hh() returns false;
      // otherwise it is dropped and the out values are still copied back. Every event callback
      // below follows the same rule.
      try {
        OnBadPacket(this, args);
      }
      catch(System.Exception e) {
        ipw61bn ex = new ipw61bn(e);
        if (!obj.hh()) {
          throw ex;
        }
      }
      report[0] = args._Report;

    }
  }

  /// <summary>
  /// Respond travels both ways in respond[0]: its value at entry is the default the handler sees,
  /// and after the handler returns that slot holds the handler's decision.
  /// </summary>
  void ipw61y.bk(byte[] engineId, int engineBoots, int engineTime, j2cs.ipw61s user, int securityLevel, j2cs.ipw61s sourceAddress, int sourcePort, bool[] respond) {
    if (OnDiscoveryRequest != null) {
      SnmpmgrDiscoveryRequestEventArgs args = new SnmpmgrDiscoveryRequestEventArgs();
      args._EngineIdB = engineId;
      args._EngineBoots = engineBoots;
      args._EngineTime = engineTime;
      args._User = j2cs.ipw61s.c(user);
      args._SecurityLevel = securityLevel;
      args._SourceAddress = j2cs.ipw61s.c(sourceAddress);
      args._SourcePort = sourcePort;
      args._Respond = respond[0];
      try {
        OnDiscoveryRequest(this, args);
      }
      catch(System.Exception e) {
        ipw61bn ex = new ipw61bn(e);
        if (!obj.hh()) {
          throw ex;
        }
      }
      respond[0] = args._Respond;

    }
  }

  void ipw61y.bk(byte[] engineId, int engineBoots, int engineTime, j2cs.ipw61s user, int securityLevel, j2cs.ipw61s sourceAddress, int sourcePort) {
    if (OnDiscoveryResponse != null) {
      SnmpmgrDiscoveryResponseEventArgs args = new SnmpmgrDiscoveryResponseEventArgs();
      args._EngineIdB = engineId;
      args._EngineBoots = engineBoots;
      args._EngineTime = engineTime;
      args._User = j2cs.ipw61s.c(user);
      args._SecurityLevel = securityLevel;
      args._SourceAddress = j2cs.ipw61s.c(sourceAddress);
      args._SourcePort = sourcePort;
      try {
        OnDiscoveryResponse(this, args);
      }
      catch(System.Exception e) {
        ipw61bn ex = new ipw61bn(e);
        if (!obj.hh()) {
          throw ex;
        }
      }
    }
  }

  void ipw61y.bk(int errorCode, j2cs.ipw61s description) {
    if (OnError != null) {
      SnmpmgrErrorEventArgs args = new SnmpmgrErrorEventArgs();
      args._ErrorCode = errorCode;
      args._Description = j2cs.ipw61s.c(description);
      try {
        OnError(this, args);
      }
      catch(System.Exception e) {
        ipw61bn ex = new ipw61bn(e);
        if (!obj.hh()) {
          throw ex;
        }
      }
    }
  }

  /// <summary>
  /// The error index and error status arrive in one-element arrays so that an OnInformRequest
  /// handler can set them. Only these two values are written back; a changed ErrorDescription is
  /// not copied back.
  /// </summary>
  void ipw61y.bk(int requestId, int SNMPVersion, j2cs.ipw61s community, j2cs.ipw61s user, int securityLevel, j2cs.ipw61s sourceAddress, int sourcePort, int[] errorIndex, int[] errorStatus, j2cs.ipw61s errorDescription) {
    if (OnInformRequest != null) {
      SnmpmgrInformRequestEventArgs args = new SnmpmgrInformRequestEventArgs();
      args._RequestId = requestId;
      args._SNMPVersion = SNMPVersion;
      args._Community = j2cs.ipw61s.c(community);
      args._User = j2cs.ipw61s.c(user);
      args._SecurityLevel = securityLevel;
      args._SourceAddress = j2cs.ipw61s.c(sourceAddress);
      args._SourcePort = sourcePort;
      args._ErrorIndex = errorIndex[0];
      args._ErrorStatus = errorStatus[0];
      args._ErrorDescription = j2cs.ipw61s.c(errorDescription);
      try {
        OnInformRequest(this, args);
      }
      catch(System.Exception e) {
        ipw61bn ex = new ipw61bn(e);
        if (!obj.hh()) {
          throw ex;
        }
      }
      errorIndex[0] = args._ErrorIndex;
      errorStatus[0] = args._ErrorStatus;

    }
  }

  void ipw61y.bk(byte[] packet, int direction, j2cs.ipw61s packetAddress, int packetPort) {
    if (OnPacketTrace != null) {
      SnmpmgrPacketTraceEventArgs args = new SnmpmgrPacketTraceEventArgs();
      args._PacketB = packet;
      args._Direction = direction;
      args._PacketAddress = j2cs.ipw61s.c(packetAddress);
      args._PacketPort = packetPort;
      try {
        OnPacketTrace(this, args);
      }
      catch(System.Exception e) {
        ipw61bn ex = new ipw61bn(e);
        if (!obj.hh()) {
          throw ex;
        }
      }
    }
  }

  /// <summary>
  /// Unlike the INFORM callback, errorIndex and errorStatus are plain values here, so changing them
  /// inside an OnResponse handler has no effect on the engine.
  /// </summary>
  void ipw61y.bk(int requestId, int SNMPVersion, j2cs.ipw61s community, j2cs.ipw61s user, int securityLevel, j2cs.ipw61s sourceAddress, int sourcePort, int errorIndex, int errorStatus, j2cs.ipw61s errorDescription) {
    if (OnResponse != null) {
      SnmpmgrResponseEventArgs args = new SnmpmgrResponseEventArgs();
      args._RequestId = requestId;
      args._SNMPVersion = SNMPVersion;
      args._Community = j2cs.ipw61s.c(community);
      args._User = j2cs.ipw61s.c(user);
      args._SecurityLevel = securityLevel;
      args._SourceAddress = j2cs.ipw61s.c(sourceAddress);
      args._SourcePort = sourcePort;
      args._ErrorIndex = errorIndex;
      args._ErrorStatus = errorStatus;
      args._ErrorDescription = j2cs.ipw61s.c(errorDescription);
      try {
        OnResponse(this, args);
      }
      catch(System.Exception e) {
        ipw61bn ex = new ipw61bn(e);
        if (!obj.hh()) {
          throw ex;
        }
      }
    }
  }

  void ipw61y.bk(int requestId, int SNMPVersion, j2cs.ipw61s community, j2cs.ipw61s user, int securityLevel, j2cs.ipw61s trapOID, int timeStamp, j2cs.ipw61s sourceAddress, int sourcePort) {
    if (OnTrap != null) {
      SnmpmgrTrapEventArgs args = new SnmpmgrTrapEventArgs();
      args._RequestId = requestId;
      args._SNMPVersion = SNMPVersion;
      args._Community = j2cs.ipw61s.c(community);
      args._User = j2cs.ipw61s.c(user);
      args._SecurityLevel = securityLevel;
      args._TrapOID = j2cs.ipw61s.c(trapOID);
      args._TimeStamp = timeStamp;
      args._SourceAddress = j2cs.ipw61s.c(sourceAddress);
      args._SourcePort = sourcePort;
      try {
        OnTrap(this, args);
      }
      catch(System.Exception e) {
        ipw61bn ex = new ipw61bn(e);
        if (!obj.hh()) {
          throw ex;
        }
      }
    }
  }

  #endregion

  #region Constructors and Destructors
  public Snmpmgr() : this(null, null) {}

  public Snmpmgr(System.ComponentModel.IContainer container) : this(container, null) {}

  public Snmpmgr(string initstr) : this(null, initstr) {}

  /// <summary>
  /// The main constructor creates the inner object first, then the four indexers that share it, and
  /// then writes each default directly so that the engine starts with the values the DefaultValue
  /// attributes declare: community "public", local port 162, remote port 161, version 2 and a
  /// 60-second timeout.
  /// </summary>
  public Snmpmgr(System.ComponentModel.IContainer container, string initstr) {
    if (container != null) container.Add(this);
    string t_initstr = initstr;
    try  {
      obj = new ipw61ae(this, this);
      ObjId = new ObjIdIndexer(obj);
      ObjType = new ObjTypeIndexer(obj);
      ObjValue = new ObjValueIndexer(obj);
      ObjValueB = new ObjValueBIndexer(obj);
      obj.p(j2cs.ipw61s.e("public"));
      obj.d4( new byte[0]);
      obj.dq(162);
      obj.u(j2cs.ipw61s.e(""));
      obj.de( 0);
      obj.d2( new byte[0]);
      obj.dg( 0);
      obj.t(j2cs.ipw61s.e(""));
      obj.dn(161);
      obj.dk(2);
      obj.a2(60);
      obj.q(j2cs.ipw61s.e(""));

    }
    catch(ipw61bn) {}
    // A null init string is passed on as an empty string, so the call that follows always receives
    // a non-null string.
    if (t_initstr != null ) {
      ipw61c8.checkLicense(64,typeof(Snmpmgr),t_initstr);
    }
    else {
      ipw61c8.checkLicense(64,typeof(Snmpmgr),"");
    }
  }

 /// <summary>
 /// This has no null check, so it relies on the constructor having assigned obj.
 /// </summary>
 private void MyDispose() {
    obj.Dispose();
  }
  
  /// <summary>
  /// The inner object is disposed before the base component. The finally block makes sure
  /// base.Dispose still runs if that fails.
  /// </summary>
  protected override void Dispose(bool disposing) {
    try  {
      MyDispose();
    }
    finally  {
      base.Dispose(disposing);
    }
  }
  #endregion
}



/// <summary>
/// This exception type wraps ipw61bn the same way BribeNexSnmpmgrException does. The internal
/// constructor lets only this assembly create it from engine errors.
/// </summary>
public class BribeNexSnppException: BribeNexException  {
  #region Constructors

  public BribeNexSnppException() {}

  public BribeNexSnppException(String msg) : base(msg) {}
  
  public BribeNexSnppException(String msg, Exception e) : base(msg, e) {}

  internal BribeNexSnppException(ipw61bn e) : base(e) {}

  #endregion

}

#pragma warning restore 1591

}

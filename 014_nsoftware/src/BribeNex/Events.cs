/*
 * Event-argument classes carry data for an SNMP agent's events: get and set requests, reports,
 * user-password lookups and packet traces. Every backing field is internal, so code in the same
 * assembly fills it in before raising the event, and handlers mostly see read-only getters. A
 * handler answers only through the few public setters: ErrorIndex and ErrorStatus on get and set
 * requests, and Password on the password lookup. The args object is passed by reference, so
 * whatever a handler writes there can be read back by the raiser once the handlers return.
 */
using System;
using nsoftware.BribeNex;

namespace nsoftware.BribeNex {
  /// <summary>
  /// Describes one incoming get request: which request it is, its SNMP version, its credentials
  /// (community or user with a security level) and its source endpoint. It also carries error
  /// fields that the handler may set.
  /// </summary>
  public class SnmpagentGetRequestEventArgs : EventArgs {
    internal int _RequestId;
    internal int _SNMPVersion;
    internal string _Community;
    internal string _User;
    internal int _SecurityLevel;
    internal string _SourceAddress;
    internal int _SourcePort;
    internal int _ErrorIndex;
    internal int _ErrorStatus;
    internal string _ErrorDescription;
    public int RequestId {
      get { int retVal = _RequestId; return retVal; }
    }
    public int SNMPVersion {
      get { int retVal = _SNMPVersion; return retVal; }
    }
    public string Community {
      get { string retVal = _Community; return retVal; }
    }
    public string User {
      get { string retVal = _User; return retVal; }
    }
    public int SecurityLevel {
      get { int retVal = _SecurityLevel; return retVal; }
    }
    public string SourceAddress {
      get { string retVal = _SourceAddress; return retVal; }
    }
    public int SourcePort {
      get { int retVal = _SourcePort; return retVal; }
    }
    /// <summary>
    /// ErrorIndex and ErrorStatus are writable, unlike the rest of this class, so a handler can
    /// report a failure for the request. Their values are stored as given, with no range check
    /// here.
    /// </summary>
    public int ErrorIndex
    {
      get { return _ErrorIndex; }
      set { _ErrorIndex = value; }
    }
    public int ErrorStatus
    {
      get { return _ErrorStatus; }
      set { _ErrorStatus = value; }
    }
    /// <summary>
    /// ErrorDescription has no setter, so a handler cannot change it even though it can change the
    /// error index and status.
    /// </summary>
    public string ErrorDescription {
      get { string retVal = _ErrorDescription; return retVal; }
    }

    
    public SnmpagentGetRequestEventArgs() {
    }
  }

  /// <summary>
  /// Asks the handler for a password for User, with PasswordType telling which kind is wanted. The
  /// handler replies by setting Password.
  /// </summary>
  public class SnmpagentGetUserPasswordEventArgs : EventArgs {
    internal int _PasswordType;
    internal string _User;
    internal string _Password;
    public int PasswordType {
      get { int retVal = _PasswordType; return retVal; }
    }
    public string User {
      get { string retVal = _User; return retVal; }
    }
    /// <summary>
    /// Starts with whatever the raiser put in _Password and is overwritten by the handler. If no
    /// handler assigns it, the original value stays.
    /// </summary>
    public string Password
    {
      get { return _Password; }
      set { _Password = value; }
    }

    
    public SnmpagentGetUserPasswordEventArgs() {
    }
  }

  /// <summary>
  /// Reports one traced packet: its raw bytes, a direction code and the remote address and port.
  /// </summary>
  public class SnmpagentPacketTraceEventArgs : EventArgs {
    internal byte[] _PacketB;
    internal int _Direction;
    internal string _PacketAddress;
    internal int _PacketPort;
    public byte[] PacketB {
      get { byte[] retVal = _PacketB; return retVal; }
    }
    /// <summary>
    /// Packet is not stored; each read converts PacketB again through a helper. Callers that need
    /// the text many times can keep the result instead of reading the property repeatedly.
    /// </summary>
    public string Packet {
      get { string retVal = nsoftware.core.j2cs.ipw61p.b(PacketB); return retVal; }
    }
    public int Direction {
      get { int retVal = _Direction; return retVal; }
    }
    public string PacketAddress {
      get { string retVal = _PacketAddress; return retVal; }
    }
    public int PacketPort {
      get { int retVal = _PacketPort; return retVal; }
    }

    
    public SnmpagentPacketTraceEventArgs() {
    }
  }

  /// <summary>
  /// Has the same fields as the request events, but every property is read-only, including the
  /// three error fields, so a handler can inspect a report but not answer it.
  /// </summary>
  public class SnmpagentReportEventArgs : EventArgs {
    internal int _RequestId;
    internal int _SNMPVersion;
    internal string _Community;
    internal string _User;
    internal int _SecurityLevel;
    internal string _SourceAddress;
    internal int _SourcePort;
    internal int _ErrorIndex;
    internal int _ErrorStatus;
    internal string _ErrorDescription;
    public int RequestId {
      get { int retVal = _RequestId; return retVal; }
    }
    public int SNMPVersion {
      get { int retVal = _SNMPVersion; return retVal; }
    }
    public string Community {
      get { string retVal = _Community; return retVal; }
    }
    public string User {
      get { string retVal = _User; return retVal; }
    }
    public int SecurityLevel {
      get { int retVal = _SecurityLevel; return retVal; }
    }
    public string SourceAddress {
      get { string retVal = _SourceAddress; return retVal; }
    }
    public int SourcePort {
      get { int retVal = _SourcePort; return retVal; }
    }
    public int ErrorIndex {
      get { int retVal = _ErrorIndex; return retVal; }
    }
    public int ErrorStatus {
      get { int retVal = _ErrorStatus; return retVal; }
    }
    public string ErrorDescription {
      get { string retVal = _ErrorDescription; return retVal; }
    }

    
    public SnmpagentReportEventArgs() {
    }
  }

  /// <summary>
  /// Same shape as the get-request args. Only ErrorIndex and ErrorStatus are writable, which lets a
  /// handler reject a set request.
  /// </summary>
  public class SnmpagentSetRequestEventArgs : EventArgs {
    internal int _RequestId;
    internal int _SNMPVersion;
    internal string _Community;
    internal string _User;
    internal int _SecurityLevel;
    internal string _SourceAddress;
    internal int _SourcePort;
    internal int _ErrorIndex;
    internal int _ErrorStatus;
    internal string _ErrorDescription;
    public int RequestId {
      get { int retVal = _RequestId; return retVal; }
    }
    public int SNMPVersion {
      get { int retVal = _SNMPVersion; return retVal; }
    }
    public string Community {
      get { string retVal = _Community; return retVal; }
    }
    public string User {
      get { string retVal = _User; return retVal; }
    }
    public int SecurityLevel {
      get { int retVal = _SecurityLevel; return retVal; }
    }
    public string SourceAddress {
      get { string retVal = _SourceAddress; return retVal; }
    }
    public int SourcePort {
      get { int retVal = _SourcePort; return retVal; }
    }
    /// <summary>
    /// A handler writes this to flag a failure; the raiser reads it back from the same object after
    /// the handlers return.
    /// </summary>
    public int ErrorIndex
    {
      get { return _ErrorIndex; }
      set { _ErrorIndex = value; }
    }
    public int ErrorStatus
    {
      get { return _ErrorStatus; }
      set { _ErrorStatus = value; }
    }
    public string ErrorDescription {
      get { string retVal = _ErrorDescription; return retVal; }
    }

      
    public SnmpagentSetRequestEventArgs() {
    }
  }
}

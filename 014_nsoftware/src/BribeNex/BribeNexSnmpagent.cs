/*
 * Defines the exception type raised for the SNMP agent and the event-argument objects that carry
 * each agent event's data to handlers. Each argument class keeps its values in internal fields,
 * which code in this assembly fills before the object is handed out, and exposes them through
 * get-only properties. Four properties (Report, Respond, ErrorIndex, ErrorStatus) also have
 * setters, so a handler can change those values on the same object it received. The byte-array
 * properties have string twins that convert the array on every read instead of keeping a second
 * copy.
 */
namespace nsoftware.BribeNex {
  using System;

  public class BribeNexSnmpagentException : BribeNexException {
    /// <summary>
    /// Provides an empty constructor.
    /// </summary>
    public BribeNexSnmpagentException() {}
    /// <summary>
    /// Provides a constructor for an BribeNexSnmpagentException instance.
    /// </summary>
    /// <param name="msg">A description detailing the cause of the exception.</param>
    public BribeNexSnmpagentException(string msg) : base(msg){}
    /// <summary>
    /// Provides a constructor for an BribeNexSnmpagentException instance.
    /// </summary>
    /// <param name="msg">A description detailing the cause of the exception.</param>
    /// <param name="e">The exception that caused the BribeNexSnmpagentException to be thrown.</param>
    public BribeNexSnmpagentException(string msg, Exception e) : base(msg, e){}
    /// <summary>
    /// Internal only, so code outside this assembly cannot build the exception from an engine
    /// ipw61bn; inside it, this constructor lets engine errors surface as the public exception
    /// type.
    /// </summary>
    internal BribeNexSnmpagentException(nsoftware.core.ipw61bn e) : base(e) {}
  }

  // Event Arg Classes
  public class SnmpagentBadPacketEventArgs : EventArgs {
    /// <summary>
    /// The getter hands back this same array, not a copy, so a handler that edits its bytes changes
    /// the stored packet and what Packet returns next.
    /// </summary>
    internal byte[] _PacketB;
    public byte[] PacketB {
      get { return _PacketB; }
    }
    /// <summary>
    /// Nothing is cached: each read converts PacketB again, so two reads give equal strings only
    /// while the array is unchanged.
    /// </summary>
    public string Packet {
      get { return nsoftware.core.j2cs.ipw61p.b(PacketB); }
    }
    internal string _SourceAddress;
    public string SourceAddress {
      get { return _SourceAddress; }
    }
    internal int _SourcePort;
    public int SourcePort {
      get { return _SourcePort; }
    }
    internal int _ErrorCode;
    public int ErrorCode {
      get { return _ErrorCode; }
    }
    internal string _ErrorDescription;
    public string ErrorDescription {
      get { return _ErrorDescription; }
    }
    /// <summary>
    /// The one writable member of this class; whatever a handler assigns stays on this object after
    /// the handler returns.
    /// </summary>
    internal bool _Report;
    public bool Report {
      get { return _Report; }
      set { _Report = value; }
    }
  }

  /// <summary>
  /// Bundles the engine's identity, boot count and time with the requesting user, security level
  /// and source endpoint.
  /// </summary>
  public class SnmpagentDiscoveryRequestEventArgs : EventArgs {
    internal byte[] _EngineIdB;
    public byte[] EngineIdB {
      get { return _EngineIdB; }
    }
    /// <summary>
    /// Converted from EngineIdB on every read, in the same way Packet is derived from PacketB.
    /// </summary>
    public string EngineId {
      get { return nsoftware.core.j2cs.ipw61p.b(EngineIdB); }
    }
    internal int _EngineBoots;
    public int EngineBoots {
      get { return _EngineBoots; }
    }
    internal int _EngineTime;
    public int EngineTime {
      get { return _EngineTime; }
    }
    internal string _User;
    public string User {
      get { return _User; }
    }
    internal int _SecurityLevel;
    public int SecurityLevel {
      get { return _SecurityLevel; }
    }
    internal string _SourceAddress;
    public string SourceAddress {
      get { return _SourceAddress; }
    }
    internal int _SourcePort;
    public int SourcePort {
      get { return _SourcePort; }
    }
    /// <summary>
    /// Writable by the handler, like Report above; every other member of this class is read-only
    /// outside the assembly.
    /// </summary>
    internal bool _Respond;
    public bool Respond {
      get { return _Respond; }
      set { _Respond = value; }
    }
  }

  public class SnmpagentErrorEventArgs : EventArgs {
    internal int _ErrorCode;
    public int ErrorCode {
      get { return _ErrorCode; }
    }
    internal string _Description;
    public string Description {
      get { return _Description; }
    }
  }

  public class SnmpagentGetBulkRequestEventArgs : EventArgs {
    internal int _RequestId;
    public int RequestId {
      get { return _RequestId; }
    }
    internal int _SNMPVersion;
    public int SNMPVersion {
      get { return _SNMPVersion; }
    }
    internal string _Community;
    public string Community {
      get { return _Community; }
    }
    internal string _User;
    public string User {
      get { return _User; }
    }
    internal int _SecurityLevel;
    public int SecurityLevel {
      get { return _SecurityLevel; }
    }
    internal string _SourceAddress;
    public string SourceAddress {
      get { return _SourceAddress; }
    }
    internal int _SourcePort;
    public int SourcePort {
      get { return _SourcePort; }
    }
    /// <summary>
    /// NonRepeaters and MaxRepetitions exist only in this bulk variant; apart from them the class
    /// matches SnmpagentGetNextRequestEventArgs member for member.
    /// </summary>
    internal int _NonRepeaters;
    public int NonRepeaters {
      get { return _NonRepeaters; }
    }
    internal int _MaxRepetitions;
    public int MaxRepetitions {
      get { return _MaxRepetitions; }
    }
    /// <summary>
    /// ErrorIndex and ErrorStatus are read-write, while ErrorDescription stays read-only even
    /// though it describes the same error.
    /// </summary>
    internal int _ErrorIndex;
    public int ErrorIndex {
      get { return _ErrorIndex; }
      set { _ErrorIndex = value; }
    }
    internal int _ErrorStatus;
    public int ErrorStatus {
      get { return _ErrorStatus; }
      set { _ErrorStatus = value; }
    }
    internal string _ErrorDescription;
    public string ErrorDescription {
      get { return _ErrorDescription; }
    }
  }

  public class SnmpagentGetNextRequestEventArgs : EventArgs {
    internal int _RequestId;
    public int RequestId {
      get { return _RequestId; }
    }
    internal int _SNMPVersion;
    public int SNMPVersion {
      get { return _SNMPVersion; }
    }
    internal string _Community;
    public string Community {
      get { return _Community; }
    }
    internal string _User;
    public string User {
      get { return _User; }
    }
    internal int _SecurityLevel;
    public int SecurityLevel {
      get { return _SecurityLevel; }
    }
    internal string _SourceAddress;
    public string SourceAddress {
      get { return _SourceAddress; }
    }
    internal int _SourcePort;
    public int SourcePort {
      get { return _SourcePort; }
    }
    /// <summary>
    /// Same pair of writable error fields as in the bulk request arguments, with the same meaning
    /// of a handler-set value persisting on the object.
    /// </summary>
    internal int _ErrorIndex;
    public int ErrorIndex {
      get { return _ErrorIndex; }
      set { _ErrorIndex = value; }
    }
    internal int _ErrorStatus;
    public int ErrorStatus {
      get { return _ErrorStatus; }
      set { _ErrorStatus = value; }
    }
    internal string _ErrorDescription;
    public string ErrorDescription {
      get { return _ErrorDescription; }
    }
  }
}

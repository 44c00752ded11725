namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  
  /// <summary>
  /// The event args class for Syslog.
  /// </summary>
  public class SyslogPacketInEventArgs : EventArgs
  {
    /// <summary>
    /// Raw numeric facility as passed by the core; Facility carries its text form.
    /// </summary>
    internal int _FacilityCode;
    /// <summary>
    ///  The code indicating the facility of the incoming log message.
    /// </summary>
    public int FacilityCode{get{return _FacilityCode;}}
    
    internal string _Facility;
    
    /// <summary>
    ///  The string identifier of the facility.
    /// </summary>
    public string Facility{get{return _Facility;}}

    /// <summary>
    /// Expected range is 0 to 7, matching the severity table below.
    /// </summary>
    internal int _SeverityCode;
    
    /// <summary>
    ///  The code indicating the severity of the incoming log message.
    /// </summary>
    /// <remarks>
    ///     Value   Severity       Description   Keyword
    ///     0       Emergency      System is unusable.   emergency, panic
    ///     1       Alert          Action must be taken immediately (e.g. corrupted system database).   alert
    ///     2       Critical       Critical conditions (e.g. hard device errors).   crit, critical
    ///     3       Error          Error conditions.   err, error
    ///     4       Warning        Warning conditions.   warn, warning
    ///     5       Notice         Normal but significant conditions.   notice
    ///     6       Informational  Informational conditions (e.g. ftp started, ftp finished, etc).   info, informational
    ///     7       Debug          Debug-level messages (e.g print all sent and received FTP commands and responses).   debug
    /// </remarks>
    public int SeverityCode{get{return _SeverityCode;}}
    
    internal string _Severity;
    /// <summary>
    ///  The string identifier of the severity.
    /// </summary>
    /// <remarks>
    ///     Code    Severity
    ///     0       Emergency
    ///     1       Alert
    ///     2       Critical
    ///     3       Error
    ///     4       Warning
    ///     5       Notice
    ///     6       Informational
    ///     7       Debug
    /// </remarks>
    public string Severity{get{return _Severity;}}

    internal string _Timestamp;
    /// <summary>
    ///  The timestamp of the log message.
    /// </summary>
    public string Timestamp{get{return _Timestamp;}}

    internal string _Hostname;
    /// <summary>
    ///  The hostname of the sender.
    /// </summary>
    public string Hostname{get{return _Hostname;}}
    
    internal string _Message;
    /// <summary>
    ///  The content of the log entry.
    /// </summary>
    public string Message{get{return _Message;}}
    
    /// <summary>
    /// False means the fields above were filled from a packet that did not follow the expected
    /// format.
    /// </summary>
    internal bool _Conforms;
    /// <summary>
    ///  Indicates whether or not packet conforms to RFC 3164.
    /// </summary>
    public bool Conforms{get{return _Conforms;}}
    
    /// <summary>
    /// The same array received from the core is handed out, so a handler that changes it changes
    /// what other handlers see.
    /// </summary>
    internal byte[] _PacketB;
    /// <summary>
    ///  Contains all of the data in the packet.
    /// </summary>
    public byte[] PacketB{get{return _PacketB;}}
    /// <summary>
    ///  Contains all of the data in the packet.
    /// </summary>
    public string Packet{get{return core.j2cs.ipw61p.b(PacketB);}}
    
    /// <summary>
    /// Converted from the core string type when the event is raised.
    /// </summary>
    internal string _SourceAddress;
    /// <summary>
    ///  A string identifying the source of the packet.
    /// </summary>
    public string SourceAddress{get{return _SourceAddress;}}
    
    /// <summary>
    /// Sender's port, distinct from LocalPort on which the packet arrived.
    /// </summary>
    internal int _SourcePort;
    /// <summary>
    ///  The UDP port that the packet was sent from.
    /// </summary>
    public int SourcePort{get{return _SourcePort;}}

    /// <summary>
    /// Fields are filled by the Syslog component before OnPacketIn is raised.
    /// </summary>
    public SyslogPacketInEventArgs(){}
  }
}

namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  
  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetSubOptionEventArgs : EventArgs
  {
    /// <summary>
    /// Raw suboption bytes; SubOption gives the converted string on each read.
    /// </summary>
    internal byte[] _SubOptionB;
    /// <summary>
    ///  The data for the suboption.
    /// </summary>
    public byte[] SubOptionB{get{return _SubOptionB;}}
    /// <summary>
    ///  The data for the suboption.
    /// </summary>
    public string SubOption{get{return core.j2cs.ipw61p.b(SubOptionB);}}

    public TelnetSubOptionEventArgs(){}
  }
}

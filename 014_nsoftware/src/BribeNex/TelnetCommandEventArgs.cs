namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  
  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetCommandEventArgs : EventArgs
  {
    /// <summary>
    /// Raw code passed through unchanged; no meaning is assigned here.
    /// </summary>
    internal int _CommandCode;
    /// <summary>
    ///  The command code received.
    /// </summary>
    public int CommandCode{get{return _CommandCode;}}

    public TelnetCommandEventArgs(){}
  }
}

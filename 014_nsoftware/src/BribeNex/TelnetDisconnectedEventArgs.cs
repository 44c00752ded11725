namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  
  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetDisconnectedEventArgs : EventArgs
  {
    /// <summary>
    /// Zero means a normal disconnect; any other value means an error.
    /// </summary>
    internal int _StatusCode;
    /// <summary>
    ///  Indicates the reason for disconnection.
    /// </summary>
    /// <remarks>
    ///  This parameter indicates the reason for disconnection. A value of 0 indicates a normal disconnect,
    ///  while any other value indicates an error.
    /// </remarks>
    public int StatusCode{get{return _StatusCode;}}
    
    /// <summary>
    /// Filled together with StatusCode and worth checking when that value is nonzero.
    /// </summary>
    internal string _Description;
    /// <summary>
    ///  A description of the disconnect status.
    /// </summary>
    public string Description{get{return _Description;}}

    public TelnetDisconnectedEventArgs(){}
  }
}

namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  
  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetErrorEventArgs : EventArgs
  {
    /// <summary>
    /// Component-specific code, paired with Description for display.
    /// </summary>
    internal int _ErrorCode;
    /// <summary>
    ///  Contains the error code.
    /// </summary>
    public int ErrorCode{get{return _ErrorCode;}}
    
    /// <summary>
    /// Converted text, set before the event is raised.
    /// </summary>
    internal string _Description;
    /// <summary>
    ///  A description of the error.
    /// </summary>
    public string Description{get{return _Description;}}

    public TelnetErrorEventArgs(){}
  }
}

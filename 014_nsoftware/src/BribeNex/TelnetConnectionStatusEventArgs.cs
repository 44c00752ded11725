namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;

  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetConnectionStatusEventArgs : EventArgs
  {
    /// <summary>
    /// Free text; use StatusCode rather than parsing this string.
    /// </summary>
    internal string _ConnectionEvent;
    /// <summary>
    ///  A text description of the current socket status.
    /// </summary>
    public string ConnectionEvent{get{return _ConnectionEvent;}}
    
    /// <summary>
    /// Meaning depends on ConnectionEvent; the two are read together.
    /// </summary>
    internal int _StatusCode;
    /// <summary>
    ///  The status code associated with the status event.
    /// </summary>
    /// <remarks>
    ///  This parameter indicates the code for the status event.
    /// </remarks>
    public int StatusCode{get{return _StatusCode;}}
    
    internal string _Description;
    /// <summary>
    ///  The description associated with the status event.
    /// </summary>
    public string Description{get{return _Description;}}

    public TelnetConnectionStatusEventArgs(){}
  }
}

namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;

  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetConnectedEventArgs : EventArgs
  {
    /// <summary>
    /// Zero means the connection succeeded; any other value means it failed and Description
    /// explains why.
    /// </summary>
    internal int _StatusCode;
    /// <summary>
    ///  Indicates whether the connection was successful.
    /// </summary>
    /// <remarks>
    ///   This parameter indicates whether the connection was successful. A nonzero value indicates an error.
    /// </remarks>
    public int StatusCode{get{return _StatusCode;}}
    
    internal string _Description;
    /// <summary>
    ///  Contains a description of the error if any.
    /// </summary>
    public string Description{get{return _Description;}}

    public TelnetConnectedEventArgs(){}
  }
}

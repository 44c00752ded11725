namespace nsoftware.BribeNex{
  using System;
  
  /// <summary>
  /// The event args class for Syslog.
  /// </summary>
  public class SyslogErrorEventArgs : EventArgs
  {
    /// <summary>
    /// Set only by the component before the event is raised; the public getter is read-only.
    /// </summary>
    internal int _ErrorCode;
    /// <summary>
    ///  Contains the Syslog error code.
    /// </summary>
    public int ErrorCode{get{return _ErrorCode;}}
    
    /// <summary>
    /// Converted from the core string type before the handler runs.
    /// </summary>
    internal string _Description;
    /// <summary>
    ///  Contains a description of the error.
    /// </summary>
    public string Description{get{return _Description;}}

    /// <summary>
    /// Public so the type can be constructed, but fields are filled only through internal access.
    /// </summary>
    public SyslogErrorEventArgs(){}
  }
}

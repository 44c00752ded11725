namespace nsoftware.BribeNex{
  using System;
  /// <summary>The exception that is thrown when a Syslog error occurs.</summary>
  public class BribeNexSyslogException : BribeNexException
  {
    public BribeNexSyslogException() {}
    public BribeNexSyslogException(string msg) : base(msg) {}
    public BribeNexSyslogException(string msg, Exception e) : base(msg, e) {}
  
    /// <summary>
    /// Wraps a core-layer exception so callers only ever see the public BribeNex exception types.
    /// </summary>
    internal BribeNexSyslogException(nsoftware.core.ipw61bn e) : base(e) {}
  }
}

namespace nsoftware.BribeNex{
  using System;
  /// <summary>The exception that is thrown when a Telnet error occurs.</summary>
  public class BribeNexTelnetException : BribeNexException
  {
    public BribeNexTelnetException() {}
    public BribeNexTelnetException(string msg) : base(msg) {}
    public BribeNexTelnetException(string msg, Exception e) : base(msg, e) {}
  
    /// <summary>
    /// Wraps a core-layer exception so callers only see the public Telnet exception type.
    /// </summary>
    internal BribeNexTelnetException(nsoftware.core.ipw61bn e) : base(e) {}
  }
}

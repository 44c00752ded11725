/*
 * Exception derived from BribeNexException whose constructors only forward their arguments to the
 * base class.
 */
using System;
namespace nsoftware.BribeNex {
  public class BribeNexMcastException : BribeNexException {
    public BribeNexMcastException() : base() {}
    public BribeNexMcastException(string msg) : base(msg) {}
    public BribeNexMcastException(string msg, System.Exception e) : base(msg, e) {}
    
    /// <summary>
    /// Being internal, this overload lets library code wrap a core error without exposing the core
    /// type to callers.
    /// </summary>
    internal BribeNexMcastException(nsoftware.core.ipw61bn e) : base(e) { }
    
  }
}

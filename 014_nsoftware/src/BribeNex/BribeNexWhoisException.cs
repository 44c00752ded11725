/*
 * Exception thrown by Whois; its internal constructor wraps a caught core.ipw61bn, and the public
 * constructors forward to BribeNexException.
 */
namespace nsoftware.BribeNex {
  using System;
  
  public class BribeNexWhoisException : BribeNexException {
    public BribeNexWhoisException() : base() {
    }
    public BribeNexWhoisException(string msg) : base(msg) {
    }
    public BribeNexWhoisException(string msg, Exception e) : base(msg, e) {
    }
    internal BribeNexWhoisException(core.ipw61bn e) : base(e) {
    }
  }
}

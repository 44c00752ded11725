/*
 * Exception type derived from BribeNexException whose constructors all forward to the base, the
 * internal one passing along a core.ipw61bn.
 */
namespace nsoftware.BribeNex {
  using System;
  
  public class BribeNexXmlpException : BribeNexException {
    public BribeNexXmlpException() : base() {
    }
    public BribeNexXmlpException(string msg) : base(msg) {
    }
    public BribeNexXmlpException(string msg, Exception e) : base(msg, e) {
    }
    internal BribeNexXmlpException(core.ipw61bn e) : base(e) {
    }
  }
}

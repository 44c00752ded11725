/*
 * Exception type for NNTP errors; each constructor just forwards its arguments to the matching
 * BribeNexException constructor.
 */
using System;
using nsoftware.core;

namespace nsoftware.BribeNex {
  public class BribeNexNntpException : BribeNexException {
    
    public BribeNexNntpException() : base() {}
    public BribeNexNntpException(string msg) : base(msg) {}
    public BribeNexNntpException(string msg, Exception e) : base(msg, e) {}
    internal BribeNexNntpException(ipw61bn e) : base(e) {}
  }
}

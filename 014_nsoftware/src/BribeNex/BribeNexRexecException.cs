/*
 * Exception type for Rexec errors, with the usual public constructors plus an internal one that
 * wraps an engine ipw61bn error.
 */
using System;
using nsoftware.core;

namespace nsoftware.BribeNex {
 public class BribeNexRexecException : BribeNexException {
  public BribeNexRexecException() : base() {}
  
  public BribeNexRexecException(string msg) : base(msg) {}

  public BribeNexRexecException(string msg, System.Exception e) : base(msg, e) {}

  internal BribeNexRexecException(ipw61bn e) : base(e) {
  }
 }
}

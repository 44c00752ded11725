/*
 * Exception type derived from BribeNexException; each constructor passes a message, inner
 * exception or internal core error to the base.
 */
using System;

namespace nsoftware.BribeNex {
public class BribeNexXmppException : BribeNexException {
    public BribeNexXmppException() {}
    public BribeNexXmppException(string msg) : base(msg) {}
    public BribeNexXmppException(string msg, Exception e) : base(msg, e) {}
    internal BribeNexXmppException(nsoftware.core.ipw61bn e) : base(e) {}
}
}

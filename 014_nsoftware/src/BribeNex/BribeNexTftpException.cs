/*
 * Exception type for the Tftp side, whose constructors each pass their arguments straight to
 * BribeNexException, including an internal one taking an ipw61bn.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
public class BribeNexTftpException : BribeNexException {
    public BribeNexTftpException() : base() {
    }

    public BribeNexTftpException(string msg) : base(msg) {
    }

    public BribeNexTftpException(string msg, System.Exception e) : base(msg, e) {
    }

    internal BribeNexTftpException(ipw61bn e) : base(e) {
    }
}
}

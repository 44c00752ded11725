/*
 * Exception type for the FTP side of the library; each constructor passes straight to
 * BribeNexException, and one of them wraps an inner ipw61bn error.
 */
using System;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
	public class BribeNexFtpException : BribeNexException {
	public BribeNexFtpException() : base() {}

	public BribeNexFtpException(String msg) : base(msg) {}

	public BribeNexFtpException(String msg, Exception e) : base(msg, e) {}

	internal BribeNexFtpException(ipw61bn e) : base(e) {}
}
}

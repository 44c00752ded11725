/*
 * Empty event data for FTP end-of-transfer handlers; it carries no values.
 */
using System;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
public class FtpEndTransferEventArgs : EventArgs {
	}
}

/*
 * Event-args type with no members of its own, carrying nothing beyond EventArgs.
 */
using System;
using System.Runtime.InteropServices.ComTypes;
using System.Security;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
public class TftpEndTransferEventArgs : EventArgs {
	













}
}

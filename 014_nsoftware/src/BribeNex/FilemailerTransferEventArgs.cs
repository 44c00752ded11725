/*
 * Carries the byte count from Filemailer's transfer callback to OnTransfer handlers, who can only
 * read it.
 */
using System;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
public class FilemailerTransferEventArgs : EventArgs {

	internal long _BytesTransferred;
	public long BytesTransferred { get { return _BytesTransferred; } }

}

}

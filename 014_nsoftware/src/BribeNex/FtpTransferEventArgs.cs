/*
 * Carries a transfer's byte count and a byte array, TextB, to FTP transfer handlers.
 */
using System;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
public class FtpTransferEventArgs : EventArgs {

	internal long _BytesTransferred;
	public long BytesTransferred { get { return _BytesTransferred; } }

	internal byte[] _TextB;
	public byte[] TextB { get { return _TextB; } }

	/// <summary>
	/// Computed from TextB on every read through ipw61p.b; no string is stored.
	/// </summary>
	public String Text { get { return ipw61p.b(TextB); } }

}

}

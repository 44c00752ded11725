/*
 * Carries a running byte count and raw bytes for a Tftp transfer event, set through internal
 * fields and exposed read-only.
 */
using System;
using System.Runtime.InteropServices.ComTypes;
using System.Security;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
public class TftpTransferEventArgs : EventArgs {
	
	#region "Properties"

	internal long _BytesTransferred;
	public long BytesTransferred {
		get {
			return _BytesTransferred;
		}
	}

	internal byte[] _TextB;
	public byte[] TextB {
		get {
			return _TextB;
		}
	}

	/// <summary>
	/// Recomputed from TextB through ipw61p.b on every read, so no string is cached.
	/// </summary>
	public String Text {
		get {
			return ipw61p.b(TextB);
		}
	}

	#endregion
}
}

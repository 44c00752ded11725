/*
 * Read-only error details for a Tftp error event: the internal fields are set by code in this
 * assembly and exposed only through getters.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices.ComTypes;
using System.Security;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
public class TftpErrorEventArgs : EventArgs {
	
	#region "Properties"

	internal int _ErrorCode;
	public int ErrorCode {
		get {
			return _ErrorCode;
		}
	}

	internal String _Description;
	public String Description {
		get {
			return _Description;
		}
	}

	#endregion
}
}

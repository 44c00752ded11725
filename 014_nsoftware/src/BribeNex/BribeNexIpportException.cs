/*
 * Subclass of BribeNexException whose internal constructor wraps an ipw61bn, letting library code
 * rethrow internal errors under this public type.
 */
using System;





using nsoftware.core;
using nsoftware.core.j2cs;
using nsoftware.BribeNex;

namespace nsoftware.BribeNex {
	#region Exception classes
	
	
	public class BribeNexIpportException : BribeNexException {
		public BribeNexIpportException() {}
		public BribeNexIpportException(string msg) : base(msg) { }
		public BribeNexIpportException(string msg, Exception e) : base(msg, e) { }
		internal BribeNexIpportException(ipw61bn e) : base(e) { }
	}
	#endregion
}

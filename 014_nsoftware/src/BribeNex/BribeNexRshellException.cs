/*
 * Exception type for Rshell errors. The internal constructor lets a core ipw61bn surface as this
 * public type.
 */
using System;
namespace nsoftware.BribeNex {
	public class BribeNexRshellException : BribeNexException {
		
		public BribeNexRshellException() : base() { }

		public BribeNexRshellException(string msg) : base(msg) { }

		public BribeNexRshellException(string msg, Exception e) : base(msg, e) { }
		
		internal BribeNexRshellException(nsoftware.core.ipw61bn e) : base(e) { }
	}
}

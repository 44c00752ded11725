using System;
using nsoftware.core;

namespace nsoftware.BribeNex {
	/// <summary>
	/// The exception that is thrown when a Rcp error occurs.
	///
	/// </summary>
	/// <remarks>
	/// The BribeNexRcpException is thrown when a Rcp error occurs.
	/// </remarks>
	[Serializable]
	public class BribeNexRcpException : BribeNexException {
		/// <summary>
		/// Thrown by the remote-copy component in the same way as BribeNexPopException.
		/// </summary>
		public BribeNexRcpException() : base() {
			
		}

		public BribeNexRcpException(string msg) : base(msg) {
			
		}

		public BribeNexRcpException(string msg, Exception e) : base(msg, e) {
			
		}

		/// <summary>
		/// Internal so that only the library can wrap an engine error.
		/// </summary>
		internal BribeNexRcpException(ipw61bn e) : base(e) {
		}
	}
}

/*
 * Mirrors the RAS API RAS_STATS structure as fifteen int fields. Keep their order, because the
 * struct's sequential layout must match the native structure.
 */
using System.ComponentModel;
using nsoftware.Sys.Internal.Private.SecureStringUtils;

namespace nsoftware.Sys.Internal.Private {
	/**
	 * <p>Convenience structure matching the <B>RAS_STATS</B> structure in the RAS API.</p>
	 **/
	[EditorBrowsableAttribute(EditorBrowsableState.Never)]
	public struct RasStats {
		/// <summary>
		/// Callers set this to the struct's size before a statistics call, as the RAS API requires:
		/// 15 fields × 4 bytes = 60.
		/// </summary>
		public int dwSize;
		public int dwBytesXmited;
		public int dwBytesRcved;
		public int dwFramesXmited;
		public int dwFramesRcved;
		public int dwCrcErr;
		public int dwTimeoutErr;
		public int dwAlignmentErr;
		public int dwHardwareOverrunErr;
		public int dwFramingErr;
		public int dwBufferOverrunErr;
		public int dwCompressionRatioIn;
		public int dwCompressionRatioOut;
		public int dwBps;
		public int dwConnectDuration;
	}
}

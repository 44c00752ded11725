/*
 * Declares two void overloads of k, one beginning with a byte array.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61bz {
		void k(byte[] data, nsoftware.core.j2cs.ipw61s text, int code);
		void k(int code, nsoftware.core.j2cs.ipw61s text);
	}
}

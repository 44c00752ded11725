/*
 * Declares three void methods; b2 repeats b1's (int, ipw61s) list, so only the name separates
 * them.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61bd {
		void b1(int code, nsoftware.core.j2cs.ipw61s text);
		void b1(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void b2(int code, nsoftware.core.j2cs.ipw61s text);
	}
}

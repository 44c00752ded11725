/*
 * Declares three void methods: two u overloads, and v, which repeats u's (int, ipw61s) list.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61ab {
		void u(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void u(int code, nsoftware.core.j2cs.ipw61s text);
		void v(int code, nsoftware.core.j2cs.ipw61s text);
	}
}

/*
 * Declares four void methods; f and g repeat e's (int, ipw61s) list, so only the name
 * distinguishes them.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61d5 {
		void e(int code, nsoftware.core.j2cs.ipw61s text);
		void e(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void f(int code, nsoftware.core.j2cs.ipw61s text);
		void g(int code, nsoftware.core.j2cs.ipw61s text);
	}
}

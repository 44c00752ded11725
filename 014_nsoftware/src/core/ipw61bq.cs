/*
 * Declares six void methods. b and c repeat a's (int, ipw61s) list and b repeats its (byte[],
 * bool) list, so callers select by name.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61bq {
		void a(int code, nsoftware.core.j2cs.ipw61s text);
		void a(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void b(int code, nsoftware.core.j2cs.ipw61s text);
		void c(int code, nsoftware.core.j2cs.ipw61s text);
		void a(byte[] data, bool flag);
		void b(byte[] data, bool flag);
	}
}

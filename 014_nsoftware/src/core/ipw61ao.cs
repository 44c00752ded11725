/*
 * Declares eight void methods: six cf overloads and two cg. Each name has a parameterless form,
 * and one cf takes a long, a byte array and a bool.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61ao {
		void cf(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void cf();
		void cf(int code, nsoftware.core.j2cs.ipw61s text);
		void cf(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2);
		/// <summary>
		/// Shares the (int, ipw61s) list with a cf overload, so only the name separates them.
		/// </summary>
		void cg(int code, nsoftware.core.j2cs.ipw61s text);
		void cg();
		void cf(long amount, byte[] data, bool flag);
		void cf(int code1, nsoftware.core.j2cs.ipw61s text, int code2);
	}
}

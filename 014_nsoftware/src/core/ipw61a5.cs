/*
 * Declares nine void methods that implementers must all supply. There are five a0 overloads, two
 * a1, one a2 and one a3, taking int codes, ipw61s values, and in some forms a bool array or a byte
 * array.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61a5 {
		void a0(int code, nsoftware.core.j2cs.ipw61s text);
		void a0(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		/// <summary>
		/// a1, a2 and a3 each have a form with the same (int, ipw61s) list as the first a0, so only
		/// the name selects among them.
		/// </summary>
		void a1(int code, nsoftware.core.j2cs.ipw61s text);
		void a2(int code, nsoftware.core.j2cs.ipw61s text);
		void a0(int code1, nsoftware.core.j2cs.ipw61s text1, int code2, nsoftware.core.j2cs.ipw61s text2);
		void a1(int code1, nsoftware.core.j2cs.ipw61s text1, int code2, nsoftware.core.j2cs.ipw61s text2);
		void a0(int code1, nsoftware.core.j2cs.ipw61s text1, int code2, nsoftware.core.j2cs.ipw61s text2, bool[] flags);
		void a3(int code, nsoftware.core.j2cs.ipw61s text);
		void a0(int code1, nsoftware.core.j2cs.ipw61s text1, int code2, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, byte[] data);
	}
}

/*
 * Declares ten void methods: seven overloads of x, two of y and one z. Parameterless x and y sit
 * beside forms taking ints, ipw61s values and a bool, and one x takes a long with a byte array.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61b0 {
		void x(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void x();
		void x(int code, nsoftware.core.j2cs.ipw61s text);
		void x(nsoftware.core.j2cs.ipw61s text, int code1, int code2, bool flag);
		void x(int code1, nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, nsoftware.core.j2cs.ipw61s text4, nsoftware.core.j2cs.ipw61s text5, int code2, int code3, nsoftware.core.j2cs.ipw61s text6);
		/// <summary>
		/// y and z repeat the (int, ipw61s) list of one x overload, so only the name selects among
		/// them.
		/// </summary>
		void y(int code, nsoftware.core.j2cs.ipw61s text);
		void x(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2);
		void z(int code, nsoftware.core.j2cs.ipw61s text);
		void y();
		void x(long amount, byte[] data, bool flag);
	}
}

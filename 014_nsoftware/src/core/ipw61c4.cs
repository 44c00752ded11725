/*
 * Declares two void bz overloads: one with an int and an ipw61s value, and one with eight
 * parameters.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61c4 {
		void bz(int code, nsoftware.core.j2cs.ipw61s text);
		void bz(int code1, nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, int code2, int code3, int code4, nsoftware.core.j2cs.ipw61s text3, bool flag);
	}
}

/*
 * Declares one void method, bi, with eleven parameters: three ints, six ipw61s values, a bool and
 * a byte array.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61ac {
		void bi(int code1, nsoftware.core.j2cs.ipw61s text1, int code2, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, nsoftware.core.j2cs.ipw61s text4, nsoftware.core.j2cs.ipw61s text5, bool flag, byte[] data, nsoftware.core.j2cs.ipw61s text6, int code3);
	}
}

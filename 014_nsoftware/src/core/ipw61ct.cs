/*
 * Declares one void method, i, taking an int code and an ipw61s value.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61ct {
		void i(int code, nsoftware.core.j2cs.ipw61s text);
	}
}

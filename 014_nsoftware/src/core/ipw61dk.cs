/*
 * Declares three void ah overloads: (int, ipw61s), then two forms adding a second int, placed last
 * or second.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61dk {
		void ah(int code, nsoftware.core.j2cs.ipw61s text);
		void ah(int code1, nsoftware.core.j2cs.ipw61s text, int code2);
		void ah(int code1, int code2, nsoftware.core.j2cs.ipw61s text);
	}
}

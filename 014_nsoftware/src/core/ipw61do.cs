/*
 * Declares two void cp overloads; the longer one adds an int, a second ipw61s and a bool.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61do {
		void cp(int code, nsoftware.core.j2cs.ipw61s text);
		void cp(int code1, nsoftware.core.j2cs.ipw61s text1, int code2, nsoftware.core.j2cs.ipw61s text2, bool flag);
	}
}

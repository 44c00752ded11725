/*
 * Declares six void methods: five cx overloads, and cy, which repeats the first cx's (int, int,
 * ipw61s) list.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61b9 {
		void cx(int code1, int code2, nsoftware.core.j2cs.ipw61s text);
		void cx(bool[] flags);
		void cx(int code, byte[] data, bool flag);
		void cy(int code1, int code2, nsoftware.core.j2cs.ipw61s text);
		void cx(int code, nsoftware.core.j2cs.ipw61s text);
		void cx(int code);
	}
}

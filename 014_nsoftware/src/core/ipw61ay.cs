/*
 * Declares one void method, bm, taking a single int code.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61ay {
		void bm(int code);
	}
}

/*
 * Declares one void method, au, taking a single int code.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61cf {
		void au(int code);
	}
}

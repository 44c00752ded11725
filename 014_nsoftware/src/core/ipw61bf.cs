/*
 * Declares three ab overloads and a parameterless ac, all void.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61bf {
		void ab();
		void ab(int code, nsoftware.core.j2cs.ipw61s text);
		void ac();
		void ab(long amount, byte[] data);
	}
}

/*
 * Declares six void methods: four cm overloads, one of them taking a long, and two cn overloads.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61b1 {
		void cm(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void cm();
		void cm(int code, nsoftware.core.j2cs.ipw61s text);
		void cn(int code, nsoftware.core.j2cs.ipw61s text);
		void cn();
		void cm(long amount);
	}
}

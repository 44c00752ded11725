/*
 * Declares six void methods: four bw overloads, one taking a long, and two bx mirroring bw's (int,
 * ipw61s) and empty forms.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61dl {
		void bw(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void bw();
		void bw(int code, nsoftware.core.j2cs.ipw61s text);
		void bx(int code, nsoftware.core.j2cs.ipw61s text);
		void bx();
		void bw(long amount);
	}
}

/*
 * Declares seven void methods: five an overloads, from parameterless to long-taking, and two ao
 * mirroring an's (int, ipw61s) and empty forms.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61cc {
		void an(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void an();
		void an(int code, nsoftware.core.j2cs.ipw61s text);
		void an(nsoftware.core.j2cs.ipw61s text);
		void ao(int code, nsoftware.core.j2cs.ipw61s text);
		void ao();
		void an(long amount);
	}
}

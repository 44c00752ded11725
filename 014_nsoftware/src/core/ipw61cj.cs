/*
 * Declares ten void methods: seven aj overloads and three ak. Each ak repeats one of aj's (int,
 * ipw61s), empty or (ipw61s, int, ipw61s) lists.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61cj {
		void aj(int code, nsoftware.core.j2cs.ipw61s text);
		void aj(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void ak(int code, nsoftware.core.j2cs.ipw61s text);
		void aj();
		void aj(long amount, byte[] data);
		void ak();
		void aj(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2);
		void aj(nsoftware.core.j2cs.ipw61s text, bool[] flags);
		/// <summary>
		/// The only overload with five ipw61s values; it ends with a single bool instead of a bool
		/// array.
		/// </summary>
		void aj(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, nsoftware.core.j2cs.ipw61s text4, nsoftware.core.j2cs.ipw61s text5, bool flag);
		void ak(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
	}
}

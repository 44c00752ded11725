/*
 * Declares twelve void methods, each with its own name and no overloads, taking mostly ipw61s
 * values and, in one case, a byte array.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61c7 {
		void cb(byte[] data);
		void cj(nsoftware.core.j2cs.ipw61s text);
		void ch(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, bool flag);
		/// <summary>
		/// cj, cd, ce, cl and ci all take a single ipw61s, so a call is bound only by its name.
		/// </summary>
		void cd(nsoftware.core.j2cs.ipw61s text);
		void ca(int code, nsoftware.core.j2cs.ipw61s text);
		void cf(nsoftware.core.j2cs.ipw61s text, nsoftware.core.j2cs.ipw61s[] texts);
		void ce(nsoftware.core.j2cs.ipw61s text);
		void cl(nsoftware.core.j2cs.ipw61s text);
		void ci(nsoftware.core.j2cs.ipw61s text);
		void ck(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2);
		/// <summary>
		/// Has the same parameter list as ch; likewise ck and cc share a two-ipw61s list.
		/// </summary>
		void cg(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, bool flag);
		void cc(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2);
	}
}

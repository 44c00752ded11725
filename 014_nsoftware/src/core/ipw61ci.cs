/*
 * Declares ten void methods: seven ci overloads and three cj. Each cj repeats a ci signature
 * (three ipw61s values, (int, ipw61s), or the empty list), so only the name separates these pairs.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61ci {
		void ci(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void ci();
		void ci(int code, nsoftware.core.j2cs.ipw61s text);
		void ci(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3);
		void cj(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3);
		/// <summary>
		/// This six-parameter form ends with its int; the next form puts its int second and takes
		/// six ipw61s values.
		/// </summary>
		void ci(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, nsoftware.core.j2cs.ipw61s text4, nsoftware.core.j2cs.ipw61s text5, int code);
		void ci(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, nsoftware.core.j2cs.ipw61s text4, nsoftware.core.j2cs.ipw61s text5, nsoftware.core.j2cs.ipw61s text6);
		void cj(int code, nsoftware.core.j2cs.ipw61s text);
		void cj();
		/// <summary>
		/// The only overload taking a long, paired with one ipw61s value.
		/// </summary>
		void ci(long amount, nsoftware.core.j2cs.ipw61s text);
	}
}

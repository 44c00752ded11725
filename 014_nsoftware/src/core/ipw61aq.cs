/*
 * Declares ten void methods: eight overloads of bo, plus bp and bq. They take long mixed lists of
 * int codes, ipw61s values, int arrays, byte arrays and bool arrays, and the overloads differ only
 * by parameter order and count.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61aq {
		/// <summary>
		/// Of the three bo forms that start with a byte array, this one and the next end in a bool
		/// array, while the four-parameter form does not.
		/// </summary>
		void bo(byte[] data, nsoftware.core.j2cs.ipw61s text1, int code1, int code2, nsoftware.core.j2cs.ipw61s text2, bool[] flags);
		void bo(byte[] data, int code1, int code2, nsoftware.core.j2cs.ipw61s text1, int code3, nsoftware.core.j2cs.ipw61s text2, int code4, bool[] flags);
		void bo(int code, nsoftware.core.j2cs.ipw61s text);
		void bo(int code1, int code2, nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, int code3, nsoftware.core.j2cs.ipw61s text3, int code4, int code5, int code6, int[] values1, int[] values2, nsoftware.core.j2cs.ipw61s text4);
		/// <summary>
		/// Same as the twelve-parameter bo without its fifth and sixth ints, so a call must match
		/// the parameter count exactly.
		/// </summary>
		void bo(int code1, int code2, nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, int code3, nsoftware.core.j2cs.ipw61s text3, int code4, int[] values1, int[] values2, nsoftware.core.j2cs.ipw61s text4);
		/// <summary>
		/// Same as the twelve-parameter bo with its two int arrays removed.
		/// </summary>
		void bo(int code1, int code2, nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, int code3, nsoftware.core.j2cs.ipw61s text3, int code4, int code5, int code6, nsoftware.core.j2cs.ipw61s text4);
		/// <summary>
		/// bp, bq and the ten-parameter bo with arrays share one parameter list, so only the name
		/// selects among them.
		/// </summary>
		void bp(int code1, int code2, nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, int code3, nsoftware.core.j2cs.ipw61s text3, int code4, int[] values1, int[] values2, nsoftware.core.j2cs.ipw61s text4);
		/// <summary>
		/// Differs from bo(int, ipw61s) only by the trailing ipw61s array.
		/// </summary>
		void bo(int code, nsoftware.core.j2cs.ipw61s text, nsoftware.core.j2cs.ipw61s[] texts);
		void bo(byte[] data, int code1, nsoftware.core.j2cs.ipw61s text, int code2);
		void bq(int code1, int code2, nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, int code3, nsoftware.core.j2cs.ipw61s text3, int code4, int[] values1, int[] values2, nsoftware.core.j2cs.ipw61s text4);
	}
}

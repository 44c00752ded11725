/*
 * Declares six void methods named aq, ar and as; ar mirrors aq's (int, ipw61s) and (byte[], bool)
 * forms.
 */
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61bl {
		void aq(int code, nsoftware.core.j2cs.ipw61s text);
		void aq(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void ar(int code, nsoftware.core.j2cs.ipw61s text);
		/// <summary>
		/// The @ prefix is needed because as is a C# keyword.
		/// </summary>
		void @as(int code, nsoftware.core.j2cs.ipw61s text);
		void aq(byte[] data, bool flag);
		void ar(byte[] data, bool flag);
	}
}

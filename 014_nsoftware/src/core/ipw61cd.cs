using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	/// <summary>
	/// aw has seven overloads and ax three. The first aw, ax and ay share (int, text), and the
	/// second aw and ax share (text, int, text), so only the name separates them.
	/// </summary>
	internal interface ipw61cd {
		void aw(int code, nsoftware.core.j2cs.ipw61s text);
		void aw(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void ax(int code, nsoftware.core.j2cs.ipw61s text);
		void ax(nsoftware.core.j2cs.ipw61s text1, int code, nsoftware.core.j2cs.ipw61s text2);
		void aw();
		void ay(int code, nsoftware.core.j2cs.ipw61s text);
		void aw(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2);
		void aw(nsoftware.core.j2cs.ipw61s text, bool[] flags);
		void aw(nsoftware.core.j2cs.ipw61s text1, nsoftware.core.j2cs.ipw61s text2, nsoftware.core.j2cs.ipw61s text3, nsoftware.core.j2cs.ipw61s text4, nsoftware.core.j2cs.ipw61s text5, bool flag);
		void ax();
		void aw(long amount);
	}
}

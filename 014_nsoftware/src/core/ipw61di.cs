using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.core {
internal class ipw61di {

	/// <summary>
	/// Represents the entire <code>text</code>.
	/// </summary>
	private ipw61s text;

	/// <summary>
	/// Represents the end-of-line sequence.
	/// </summary>
	private ipw61s separator;

	/// <summary>
	/// Represents the index at which the current line starts.
	/// </summary>
	private int start;

	/// <summary>
	/// Represents the index of the linebreak sequence.
	/// </summary>
	private int end=(-1);

	internal ipw61s a()
	 {
		// Each call starts right after the previous separator.
		start=next();
		ipw61s line;
		if (start<text.s()) {
			end=text.n(ipw61s.c(separator),start);
			// Without another separator, the line runs to the end of the text; past the end, every
			// call returns an empty string.
			if (end==(-1)) end=text.s();
			line=ipw61s.e(text.d(start,end));
		}
		else line=ipw61s.e("");
		return line;
	}

	internal ipw61s b()
	 {
		ipw61s rest;
		// Returns the text after the last line read, or an empty string.
		if (next()<text.s()) rest=ipw61s.e(text.o(next()));
		else rest=ipw61s.e("");
		return rest;
	}

	private int next()
	 {
		if (end<0) return 0;
		return end+(separator.s()>0 ? separator.s() : 1);
	}

	internal ipw61di(ipw61s value, ipw61s lineBreak) { 
		text=value!=null ? value : zy;
		separator=lineBreak!=null ? lineBreak : zy;
	}

	public static ipw61s zy=ipw61s.e("");
}

}

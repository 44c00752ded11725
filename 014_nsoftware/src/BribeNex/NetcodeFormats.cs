/*
 * Encoding formats, including two one-way hash formats, numbered 0–8.
 */
namespace nsoftware.BribeNex {
	public enum NetcodeFormats {
		fmtUUEncode = 0,
		fmtBase64 = 1,
		fmtQP = 2,
		fmtURL = 3,
		fmtJIS = 4,
		fmtYEncode = 5,
		fmtMD5Hash = 6,
		fmtSHA1Hash = 7,
		fmtHex = 8
	}
}

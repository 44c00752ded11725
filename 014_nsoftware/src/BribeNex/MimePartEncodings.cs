/*
 * MIME part transfer encodings; zero, the default, is 7-bit.
 */
namespace nsoftware.BribeNex {
	public enum MimePartEncodings {
		pe7Bit = 0,
		peQuotedPrintable = 1,
		peBase64 = 2,
		pe8Bit = 3,
		peBinary = 4
	}
}

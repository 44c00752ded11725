/*
 * Web form body encodings; zero, the default, is URL encoding.
 */
namespace nsoftware.BribeNex {
	public enum WebformEncodings {
		encURLEncoding = 0,
		encMultipartFormData = 1,
		encQueryString = 2
	}
}

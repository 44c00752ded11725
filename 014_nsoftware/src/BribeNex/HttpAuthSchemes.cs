/*
 * HTTP authentication schemes; zero, the default, is Basic.
 */
namespace nsoftware.BribeNex {
	public enum HttpAuthSchemes {
		authBasic = 0,
		authDigest = 1
	}
}

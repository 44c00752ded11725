/*
 * SOAP authentication schemes; zero, the default, is Basic.
 */
namespace nsoftware.BribeNex {
	public enum SoapAuthSchemes {
		authBasic = 0,
		authDigest = 1
	}
}

/*
 * SOAP redirect handling; zero, the default, follows no redirect.
 */
namespace nsoftware.BribeNex {
	public enum SoapFollowRedirects {
		frNever = 0,
		frAlways = 1,
		frSameScheme = 2
	}
}

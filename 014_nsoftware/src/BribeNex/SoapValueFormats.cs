/*
 * SOAP value formats; zero, the default, is plain text.
 */
namespace nsoftware.BribeNex {
	public enum SoapValueFormats {
		vfText = 0,
		vfXML = 1,
		vfFullXML = 2
	}
}

/*
 * SMTP importance levels; zero, the default, is unspecified.
 */
namespace nsoftware.BribeNex {
	public enum SmtpImportances {
		miUnspecified = 0,
		miHigh = 1,
		miNormal = 2,
		miLow = 3
	}
}

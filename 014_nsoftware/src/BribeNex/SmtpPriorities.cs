/*
 * SMTP priority values; zero, the default, is unspecified.
 */
namespace nsoftware.BribeNex {
	public enum SmtpPriorities {
		epUnspecified = 0,
		epNormal = 1,
		epUrgent = 2,
		epNonUrgent = 3
	}
}

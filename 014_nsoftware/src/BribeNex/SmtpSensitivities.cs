/*
 * SMTP sensitivity labels; zero, the default, is unspecified.
 */
namespace nsoftware.BribeNex {
	public enum SmtpSensitivities {
		esUnspecified = 0,
		esPersonal = 1,
		esPrivate = 2,
		esCompanyConfidential = 3
	}
}

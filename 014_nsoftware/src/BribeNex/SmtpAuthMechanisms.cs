/*
 * SMTP login mechanisms; zero, the default, is user and password.
 */
namespace nsoftware.BribeNex {
	public enum SmtpAuthMechanisms {
		amUserPassword = 0,
		amCRAMMD5 = 1
	}
}

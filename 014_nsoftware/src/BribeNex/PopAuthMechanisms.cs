/*
 * POP3 login mechanisms; zero, the default, is user and password.
 */
namespace nsoftware.BribeNex {
	public enum PopAuthMechanisms {
		amUserPassword = 0,
		amCRAMMD5 = 1,
		amAPOP = 2
	}
}

/*
 * SMPP protocol versions; zero is the newest listed, and older versions count upward.
 */
namespace nsoftware.BribeNex {
	public enum SmppSMPPVersions {
		smppVersion50 = 0,
		smppVersion34 = 1,
		smppVersion33 = 2
	}
}

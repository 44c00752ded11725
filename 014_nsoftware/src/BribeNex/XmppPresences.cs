/*
 * XMPP presence states; zero, the default, is offline.
 */
namespace nsoftware.BribeNex {
	public enum XmppPresences {
		pcOffline = 0,
		pcChat = 1,
		pcAway = 2,
		pcXA = 3,
		pcDND = 4
	}
}

/*
 * XMPP message kinds; zero, the default, is a normal message.
 */
namespace nsoftware.BribeNex {
	public enum XmppMessageTypes {
		mtNormal = 0,
		mtChat = 1,
		mtGroupChat = 2,
		mtHeadline = 3,
		mtError = 4
	}
}

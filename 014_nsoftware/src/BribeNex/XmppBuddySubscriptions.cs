/*
 * XMPP roster subscription states, with stRemove (4) after the four states.
 */
namespace nsoftware.BribeNex {
	public enum XmppBuddySubscriptions {
		stNone = 0,
		stTo = 1,
		stFrom = 2,
		stBoth = 3,
		stRemove = 4
	}
}

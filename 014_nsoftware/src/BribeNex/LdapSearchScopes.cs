/*
 * LDAP search scopes, numbered 0–2 as in the protocol.
 */
namespace nsoftware.BribeNex {
	public enum LdapSearchScopes {
		ssBaseObject = 0,
		ssSingleLevel = 1,
		ssWholeSubtree = 2
	}
}

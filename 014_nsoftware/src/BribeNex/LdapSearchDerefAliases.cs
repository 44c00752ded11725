/*
 * LDAP alias dereferencing modes, numbered 0–3 as in the protocol.
 */
namespace nsoftware.BribeNex {
	public enum LdapSearchDerefAliases {
		sdaNever = 0,
		sdaInSearching = 1,
		sdaFindingBaseObject = 2,
		sdaAlways = 3
	}
}

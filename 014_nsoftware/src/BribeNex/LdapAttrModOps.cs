/*
 * LDAP modify operations; 0, 1 and 2 match the protocol's add, delete and replace codes.
 */
namespace nsoftware.BribeNex {
	public enum LdapAttrModOps {
		amoAdd = 0,
		amoDelete = 1,
		amoReplace = 2
	}
}

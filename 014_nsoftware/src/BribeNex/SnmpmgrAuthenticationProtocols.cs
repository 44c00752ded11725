/*
 * SNMP manager authentication protocols; values start at 1, so zero has no member.
 */
namespace nsoftware.BribeNex {
	public enum SnmpmgrAuthenticationProtocols {
		authpHMACMD596 = 1,
		authpHMACSHA96 = 2
	}
}

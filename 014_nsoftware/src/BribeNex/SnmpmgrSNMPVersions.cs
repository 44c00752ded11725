/*
 * SNMP versions for the manager; values start at 1, so zero has no member.
 */
namespace nsoftware.BribeNex {
	public enum SnmpmgrSNMPVersions {
		snmpverV1 = 1,
		snmpverV2c = 2,
		snmpverV3 = 3
	}
}

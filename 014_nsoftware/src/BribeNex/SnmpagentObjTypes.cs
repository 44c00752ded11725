/*
 * SNMP agent value types using the SNMP type tag numbers: 2–6 are universal types, 64–71 are
 * application types, and 128–130 are exception markers.
 */
namespace nsoftware.BribeNex {
	public enum SnmpagentObjTypes {
		otInteger = 2,
		otOctetString = 4,
		otNull = 5,
		otObjectId = 6,
		otIPAddress = 64,
		otCounter32 = 65,
		otGauge32 = 66,
		otTimeTicks = 67,
		otOpaque = 68,
		otNSAP = 69,
		otCounter64 = 70,
		otUnsignedInteger32 = 71,
		otNoSuchObject = 128,
		otNoSuchInstance = 129,
		otEndOfMibView = 130
	}
}

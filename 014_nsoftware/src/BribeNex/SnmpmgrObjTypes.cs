/*
 * SNMP manager value types with the same tag numbers as the agent enum: universal 2–6, application
 * 64–71, exceptions 128–130.
 */
namespace nsoftware.BribeNex {
	public enum SnmpmgrObjTypes {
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

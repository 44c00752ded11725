/*
 * DNS record types using the same standard numeric codes as the query types, so a value can be
 * cast between the two enums.
 */
namespace nsoftware.BribeNex {
	public enum DnsRecordTypes {
		rtAddress = 1,
		rtNS = 2,
		rtMD = 3,
		rtMF = 4,
		rtCName = 5,
		rtSOA = 6,
		rtMailBox = 7,
		rtMailGroup = 8,
		rtMR = 9,
		rtNULL = 10,
		rtWKS = 11,
		rtPointer = 12,
		rtHostInfo = 13,
		rtMailInfo = 14,
		rtMX = 15,
		rtText = 16,
		rtRP = 17,
		rtAFSDB = 18,
		rtX25 = 19,
		rtISDN = 20,
		rtRT = 21,
		rtAAAA = 28,
		rtSRV = 33
	}
}

/*
 * DNS query types whose values equal the standard DNS type codes, e.g. AAAA is 28 and SRV is 33;
 * codes 22–27 and 29–32 have no member.
 */
namespace nsoftware.BribeNex {
	public enum DnsQueryTypes {
		qtAddress = 1,
		qtNS = 2,
		qtMD = 3,
		qtMF = 4,
		qtCName = 5,
		qtSOA = 6,
		qtMailBox = 7,
		qtMailGroup = 8,
		qtMR = 9,
		qtNULL = 10,
		qtWKS = 11,
		qtPointer = 12,
		qtHostInfo = 13,
		qtMailInfo = 14,
		qtMX = 15,
		qtText = 16,
		qtRP = 17,
		qtAFSDB = 18,
		qtX25 = 19,
		qtISDN = 20,
		qtRT = 21,
		qtAAAA = 28,
		qtSRV = 33
	}
}

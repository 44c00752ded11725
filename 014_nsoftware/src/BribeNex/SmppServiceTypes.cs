/*
 * SMPP service type choices; zero, the C# default, is the default service.
 */
namespace nsoftware.BribeNex {
	public enum SmppServiceTypes {
		smppServiceDefault = 0,
		smppServiceCMT = 1,
		smppServiceCPT = 2,
		smppServiceVMN = 3,
		smppServiceVMA = 4,
		smppServiceWAP = 5,
		smppServiceUSSD = 6,
		smppServiceCBS = 7
	}
}

/*
 * Proxy choices for FTP connections; zero, the default, means no proxy.
 */
namespace nsoftware.BribeNex {
	public enum FtpFirewallTypes {
		fwNone = 0,
		fwTunnel = 1,
		fwSOCKS4 = 2,
		fwSOCKS5 = 3
	}
}

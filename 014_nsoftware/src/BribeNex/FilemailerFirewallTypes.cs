/*
 * Proxy choices for mail connections; zero, the default, means no proxy.
 */
namespace nsoftware.BribeNex {
	public enum FilemailerFirewallTypes {
		fwNone = 0,
		fwTunnel = 1,
		fwSOCKS4 = 2,
		fwSOCKS5 = 3
	}
}

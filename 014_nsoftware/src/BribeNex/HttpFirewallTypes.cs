/*
 * Proxy choices for HTTP connections; zero, the default, means no proxy.
 */
namespace nsoftware.BribeNex {
	public enum HttpFirewallTypes {
		fwNone = 0,
		fwTunnel = 1,
		fwSOCKS4 = 2,
		fwSOCKS5 = 3
	}
}

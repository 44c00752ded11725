/*
 * Remote-copy transport protocols; zero, the default, is rexec.
 */
namespace nsoftware.BribeNex {
	public enum RcpProtocols {
		protRexec = 0,
		protRshell = 1
	}
}

/*
 * Exception type for the Udpport component; each constructor forwards its arguments unchanged to
 * BribeNexException.
 */
namespace nsoftware.BribeNex {
using System;
using System.Security.Permissions;

public class BribeNexUdpportException : BribeNexException {
	public BribeNexUdpportException() : base() {}
	public BribeNexUdpportException(String msg) : base(msg) {}
	public BribeNexUdpportException(String msg, Exception e) : base(msg, e) {}
	/// <summary>
	/// Wraps a core ipw61bn failure, as Traceroute's exception does.
	/// </summary>
	internal BribeNexUdpportException(nsoftware.core.ipw61bn e) : base(e) {}
	}
	}

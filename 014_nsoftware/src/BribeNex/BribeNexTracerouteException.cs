/*
 * Exception type that Traceroute throws when a core call fails; each constructor passes its
 * arguments straight to BribeNexException.
 */
namespace nsoftware.BribeNex {
using System;
using System.Security.Permissions;

public class BribeNexTracerouteException : BribeNexException {
	public BribeNexTracerouteException() : base() {}
	public BribeNexTracerouteException(String msg) : base(msg) {}
	public BribeNexTracerouteException(String msg, Exception e) : base(msg, e) {}
	/// <summary>
	/// Traceroute wraps each core ipw61bn failure through this constructor.
	/// </summary>
	internal BribeNexTracerouteException(nsoftware.core.ipw61bn e) : base(e) {}
	}
	}

namespace nsoftware.BribeNex {
using System;
using System.Security.Permissions;

/// <summary>
/// Raised once per hop resolution; StatusCode 0 marks success, so HopHostName should only be relied
/// on then.
/// </summary>
public class TracerouteHopResolvedEventArgs : System.EventArgs
{
//base constructor
public TracerouteHopResolvedEventArgs() { }

	/// <summary>The numeric value of the current hop.</summary>
	///
	/// <remarks>
	/// <para> HopNumber identifies which of the current hop this resolution was for.</para>
	/// </remarks>
	internal int _HopNumber;
	public int HopNumber
	{
		get {
			int val = _HopNumber;
			return val;
		}
	}

	/// <summary>The DNS status code for the hostname resolution.</summary>
	///
	/// <remarks>
	/// StatusCode contains the status code associated with the current host's resolution.
	/// A status code of 0 indicates a successful resolution.
	/// </remarks>
	internal int _StatusCode;
	/// <summary>
	/// Nonzero when the reverse lookup failed for this hop.
	/// </summary>
	public int StatusCode
	{
		get {
			int val = _StatusCode;
			return val;
		}
	}

	/// <summary>The resolved hostname for the current hop.</summary>
	///
	/// <remarks>
	/// If the host resolution was successful HopHostName will contain the hostname which was
	/// resolved for the current hop.
	/// </remarks>
	internal String _HopHostName;
	public String HopHostName
	{
		get {
			String val = _HopHostName;
			return val;
		}
	}
}

}

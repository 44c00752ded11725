namespace nsoftware.BribeNex {
using System;
using System.Security.Permissions;

/// <summary>
/// One instance is built for each reported hop, with every field set before OnHop runs.
/// </summary>
public class TracerouteHopEventArgs : System.EventArgs
{
//base constructor
public TracerouteHopEventArgs() { }

	/// <summary>The numeric value of the current hop.</summary>
	///
	/// <remarks>
	/// <para> HopNumber identifies which of the (HopCount) routers was just discovered.</para>
	/// </remarks>
	internal int _HopNumber;
	public int HopNumber
	{
		get {
			int val = _HopNumber;
			return val;
		}
	}

	/// <summary>The IP for the current hop.</summary>
	///
	/// <remarks>
	/// HostAddress is the network (IP) address of the most
	/// recently discovered hop.
	/// </remarks>
	internal String _HostAddress;
	public String HostAddress
	{
		get {
			String val = _HostAddress;
			return val;
		}
	}

	/// <summary>The number of milliseconds it took to reach the current hop.</summary>
	///
	/// <remarks>
	/// Duration indicates the amount of time required for a reply from
	/// the current hop. It is measured in milliseconds (thousands of a second).
	/// </remarks>
	internal int _Duration;
	/// <summary>
	/// Duration is in milliseconds, so 1500 means one and a half seconds.
	/// </summary>
	public int Duration
	{
		get {
			int val = _Duration;
			return val;
		}
	}
}

}

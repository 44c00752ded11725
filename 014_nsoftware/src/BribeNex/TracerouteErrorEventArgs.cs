namespace nsoftware.BribeNex {
using System;
using System.Security.Permissions;

/// <summary>
/// Filled in by Traceroute before OnError fires; both values are fixed once the handler sees them.
/// </summary>
public class TracerouteErrorEventArgs : System.EventArgs
{
//base constructor
public TracerouteErrorEventArgs() { }

	/// <summary>The numeric error code.</summary>
	///
	/// <remarks>
	/// <para> ErrorCode contains a number that identifies the error that occurred.</para>
	/// </remarks>
	internal int _ErrorCode;
	public int ErrorCode
	{
		get {
			// Read-only to handlers; only the internal field is written.
			int val = _ErrorCode;
			return val;
		}
	}

	/// <summary>A textual description of the error.</summary>
	///
	/// <remarks>
	/// <para> The Description parameter contains a description of the error that occurred.</para>
	/// </remarks>
	internal String _Description;
	public String Description
	{
		get {
			String val = _Description;
			return val;
		}
	}
}

}

namespace nsoftware.BribeNex {
using System;
using System.Security.Permissions;

/// <summary>
/// Filled internally before the error event is raised; read-only to handlers.
/// </summary>
public class UdpportErrorEventArgs : System.EventArgs
{
//base constructor
public UdpportErrorEventArgs() { }

	/// <summary>The error code of the error.</summary>
	///
	/// <remarks>
	/// <para> An error code describing the error that occurred.</para>
	/// </remarks>
	internal int _ErrorCode;
	public int ErrorCode
	{
		get {
			// Only the internal field sets this value.
			int val = _ErrorCode;
			return val;
		}
	}

	/// <summary>Description of the error that has occurred.</summary>
	///
	/// <remarks>
	/// <para> A description of the error that occurred.</para>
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

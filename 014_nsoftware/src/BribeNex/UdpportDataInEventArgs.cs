namespace nsoftware.BribeNex {
using System;
using System.Security.Permissions;

/// <summary>
/// The byte array is the stored form; the string view is rebuilt from it on every read.
/// </summary>
public class UdpportDataInEventArgs : System.EventArgs
{
//base constructor
public UdpportDataInEventArgs() { }

	/// <summary>The datagram received from the remote host.</summary>
	///
	/// <remarks>
	/// <para> The Datagram parameter contains the data being sent to the socket implementation from the remote host.</para>
	/// </remarks>
	internal byte[] _DatagramB;
	public String Datagram
	{
		get {
			// Converted on each access, so handlers that need the raw bytes should read DatagramB.
			String val = nsoftware.core.j2cs.ipw61p.b(DatagramB);
			return val;
		}
	}
	public byte[] DatagramB
	{
		get {
			// Returns the stored array itself, so changes made through it are seen by later
			// readers.
			byte[] val = _DatagramB;
			return val;
		}
	}

	/// <summary>The IP Address of the remote host.</summary>
	///
	/// <remarks>
	/// <para> SourceAddress identifies the IP Address of the remote host.</para>
	/// </remarks>
	internal String _SourceAddress;
	public String SourceAddress
	{
		get {
			String val = _SourceAddress;
			return val;
		}
	}

	/// <summary>The port on the remote computer.</summary>
	///
	/// <remarks>
	/// <para> SourcePort indicates the port that the remote host is on.</para>
	/// </remarks>
	internal int _SourcePort;
	public int SourcePort
	{
		get {
			int val = _SourcePort;
			return val;
		}
	}
}

}

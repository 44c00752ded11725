using System;
using System.ComponentModel;
using nsoftware.Sys.Internal.Private.SecureStringUtils;

namespace nsoftware.Sys.Internal.Private {
	/**
	 * <p>Represents the <B>icmp_echo_reply</B> structure from the Platform SDK.</p>
	 * <p>This structure contains the data received in response to an echo request.</p>
	 **/
	[EditorBrowsable(EditorBrowsableState.Never)]
	public struct icmp_echo_reply{
		/// <summary>
		/// <P>The source IP address of the reply.</P>
		/// <P>This field is in IP address format, binary, in network order.</P>
		/// </summary>
		public uint Address;
		/// <summary>
		/// <P>The IP status of the reply (see in the Constants section).</P>
		/// </summary>
		public uint Status;
		/// <summary>
		/// <P>The round trip time, in milliseconds, for the reply.</P>
		/// </summary>
		public uint RoundTripTime;
		/// <summary>
		/// <P>The size, in bytes, of any reply data, which may point to the field 
		/// <B>Data</B>. Any data returned by the remote host will be a copy of that 
		/// passed in the echo request with the <B>DataSize</B> and <B>DataBuffer</B> 
		/// parameters of the <B>IcmpSendEcho2</B> or <B>IcmpSendEcho2Ex</B> functions.</P>
		/// </summary>
		public ushort DataSize;
		/// <summary>
		/// <P>Internal use. This is a reserved field and cannot be used.</P>
		/// </summary>
		public ushort Reserved;
		/// <summary>
		/// <P>A pointer to any reply data.
		/// Any data returned by the remote host will be a copy of that 
		/// passed in the echo request with the <B>DataSize</B> and <B>DataBuffer</B> 
		/// parameters of the <B>IcmpSendEcho2</B> or <B>IcmpSendEcho2Ex</B> functions.</P>
		/// </summary>
		public IntPtr Data;
		/// <summary>
		/// <P>The Ip_Option_Information structure that contains all the IP options 
		/// in the response to an echo request.</P>
		/// </summary>
		public ip_option_information Options;
	};
}

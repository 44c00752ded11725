using System;

namespace nsoftware.BribeNex {

	/// <summary>
	/// Trap packet data, with TrapOID and TimeStamp in place of the error fields that the other
	/// packet events carry.
	/// </summary>
	public class SnmpmgrTrapEventArgs : EventArgs {
		
		internal int _RequestId;
		/**
		 * <summary>
		 * <para>field of the received packet.</para>
		 * </summary>
		 * <remarks>
		 * <para>This parameter may be used by the component to provide additional information about the packet received.</para>
		 * </remarks>
		 */
		public int RequestId {
			get {
				int value = _RequestId;
				return(value);
			}
		}
		internal int _SNMPVersion;
		/**
		 * <summary>
		 * <para>Gives information about the various fields of the received packet.</para>
		 * </summary>
		 * <remarks>
		 * <para>This parameter may be used by the component to provide additional information about the packet received.</para>
		 * </remarks>
		 */
		public int SNMPVersion {
			get {
				int value = _SNMPVersion;
				return(value);
			}
		}
		internal string _Community;
		/**
		 * <summary>
		 * <para>Community field of the received packet.</para>
		 * </summary>
		 * <remarks>
		 * <para>Community field of the received packet.</para>
		 * </remarks>
		 */
		public string Community {
			get {
				string value = _Community;
				return(value);
			}
		}
		internal string _User;
		/**
		 * <summary>
		 * <para>Contains the value of the SNMP user field.</para>
		 * </summary>
		 * <remarks>
		 * <para>Contains the value of the SNMP user field for the current packet.</para>
		 * </remarks>
		 */
		public string User {
			get {
				string value = _User;
				return(value);
			}
		}
		internal int _SecurityLevel;
		/**
		 * <summary>
		 * <para>Contains the security level.</para>
		 * </summary>
		 * <remarks>
		 * <para>Contains the SNMP v3 security level. This field may be used by the component to provide additional information about the request.</para>
		 * </remarks>
		 */
		public int SecurityLevel {
			get {
				int value = _SecurityLevel;
				return(value);
			}
		}
		internal string _TrapOID;
		/**
		 * <summary>
		 * <para>Indicates the SNMP OID for the Trap message.</para>
		 * </summary>
		 * <remarks>
		 * <para>Indicates the SNMP OID for the Trap message.</para>
		 * </remarks>
		 */
		public string TrapOID {
			get {
				string value = _TrapOID;
				return(value);
			}
		}
		/// <summary>
		/// Held as an int as received, with no conversion done here.
		/// </summary>
		internal int _TimeStamp;
		/**
		 * <summary>
		 * <para>The agent's uptime when the trap was triggered.</para>
		 * </summary>
		 * <remarks>
		 * <para>The agent's uptime when the trap was triggered.</para>
		 * </remarks>
		 */
		public int TimeStamp {
			get {
				int value = _TimeStamp;
				return(value);
			}
		}
		/// <summary>
		/// Set from the sender of the trap, which may differ from the address the component sent
		/// its requests to.
		/// </summary>
		internal string _SourceAddress;
		/**
		 * <summary>
		 * <para>Indicates the IP address of the SNMP agent that sent the trap.</para>
		 * </summary>
		 * <remarks>
		 * </remarks>
		 */
		public string SourceAddress {
			get {
				string value = _SourceAddress;
				return(value);
			}
		}
		internal int _SourcePort;
		/**
		 * <summary>
		 * <para>Indicates the port number on which the trap was received.</para>
		 * </summary>
		 * <remarks>
		 * </remarks>
		 */
		public int SourcePort {
			get {
				int value = _SourcePort;
				return(value);
			}
		}
	}
}

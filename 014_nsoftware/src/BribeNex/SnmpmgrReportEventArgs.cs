using System;

namespace nsoftware.BribeNex {

	/// <summary>
	/// Report packet data with every field read-only; unlike the inform request, the error fields
	/// here only describe what was received.
	/// </summary>
	public class SnmpmgrReportEventArgs : EventArgs {
		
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
		 * <para>Contains the SNMP v3 security level. This field may be used to determine the information provided in the error description.</para>
		 * </remarks>
		 */
		public int SecurityLevel {
			get {
				int value = _SecurityLevel;
				return(value);
			}
		}
		internal string _SourceAddress;
		/**
		 * <summary>
		 * <para>Address of the sender.</para>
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
		 * <para>Port from which the packet was received.</para>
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
		/// <summary>
		/// Has no setter, unlike the inform request, so a handler cannot change this value.
		/// </summary>
		internal int _ErrorIndex;
		/**
		 * <summary>
		 * <para>Return an error index.</para>
		 * </summary>
		 * <remarks>
		 * <para>Return an error index. This can be partial error status containing the index of the varbind where the error occurred.</para>
		 * </remarks>
		 */
		public int ErrorIndex {
			get {
				int value = _ErrorIndex;
				return(value);
			}
		}
		/// <summary>
		/// Has no setter either, so the received error status is only reported to the handler and
		/// never changed by it.
		/// </summary>
		internal int _ErrorStatus;
		/**
		 * <summary>
		 * <para>Return an error status.</para>
		 * </summary>
		 * <remarks>
		 * <para>Return an error status. This can be an error code or the partial error status.</para>
		 * </remarks>
		 */
		public int ErrorStatus {
			get {
				int value = _ErrorStatus;
				return(value);
			}
		}
		internal string _ErrorDescription;
		/**
		 * <summary>
		 * <para>Provides more information for an error code.</para>
		 * </summary>
		 * <remarks>
		 * <para>Provides more information for an error code.</para>
		 * </remarks>
		 */
		public string ErrorDescription {
			get {
				string value = _ErrorDescription;
				return(value);
			}
		}
	}
}

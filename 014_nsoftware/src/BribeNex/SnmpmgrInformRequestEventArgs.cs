using System;

namespace nsoftware.BribeNex {

	/// <summary>
	/// Inform request data, where most fields are read-only but ErrorIndex and ErrorStatus have
	/// setters, so a handler can choose what goes back in the reply to the agent.
	/// </summary>
	public class SnmpmgrInformRequestEventArgs : EventArgs {
		
		internal int _RequestId;
		/**
		 * <summary>
		 * <para>Gives information about the various fields of the received packet.</para>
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
		internal string _SourceAddress;
		/**
		 * <summary>
		 * <para>Contains the IP address of the SNMP agent that sent the request.</para>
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
		 * <para>Contains the port number of the UDP packet that contains the message.</para>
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
		/// Internal fields are written by the component before the event is raised; only the two
		/// error fields below are meant to be changed by the handler.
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
			// Whatever the handler stores here is the value left in the field once the handler
			// returns; the getter gives back the last value set.
			set {
				_ErrorIndex=value;
			}
		}
		internal int _ErrorStatus;
		/**
		 * <summary>
		 * <para>Return an error status.</para>
		 * </summary>
		 * <remarks>
		 * <para>Return an error status. This can be an error code for an SNMPv3 message or a partial error status code to be sent as a response to the agent.
		 * </para>
		 * </remarks>
		 */
		public int ErrorStatus {
			get {
				int value = _ErrorStatus;
				return(value);
			}
			// The error status the handler sets here stays in the field after the handler returns,
			// and the getter gives back the last value set, as with ErrorIndex.
			set {
				_ErrorStatus=value;
			}
		}
		/// <summary>
		/// Read-only, unlike ErrorStatus and ErrorIndex, so the handler cannot change the text sent
		/// with the reply.
		/// </summary>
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

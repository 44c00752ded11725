using System;

namespace nsoftware.BribeNex {

	/// <summary>
	/// Trace of one packet sent or received, with the raw bytes and a string form built from them.
	/// </summary>
	public class SnmpmgrPacketTraceEventArgs : EventArgs {
		
		/// <summary>
		/// Holds the raw bytes of the packet, and Packet is derived from them on every read.
		/// </summary>
		internal byte[] _PacketB;
		/// <summary>
		/// Returns the stored array itself, not a copy, so changes made through it are also seen by
		/// Packet.
		/// </summary>
		public byte[] PacketB {
			get {
				byte[] value = _PacketB;
				return(value);
			}
		}

		/**
		 * <summary>
		 * <para>A packet that was received or sent.</para>
		 * </summary>
		 * <remarks>
		 * <para>The packet received or sent.</para>
		 * </remarks>
		 */
		public string Packet {
			// Converted anew on each access, so repeated reads repeat the work and always reflect
			// the current bytes in PacketB.
			get {
				string value = nsoftware.core.j2cs.BitConverter.b(PacketB);
				return(value);
			}
		}
		internal int _Direction;
		/**
		 * <summary>
		 * <para>Direction of the Packet.</para>
		 * </summary>
		 * <remarks>
		 * <para>Gives a value to identify whether the packet was sent or received.</para>
		 * </remarks>
		 */
		public int Direction {
			get {
				int value = _Direction;
				return(value);
			}
		}
		internal string _PacketAddress;
		/**
		 * <summary>
		 * <para>Address the contents of the packet were sent to.</para>
		 * </summary>
		 * <remarks>
		 * <para>The address the contents of the packet were sent to.</para>
		 * </remarks>
		 */
		public string PacketAddress {
			get {
				string value = _PacketAddress;
				return(value);
			}
		}
		internal int _PacketPort;
		/**
		 * <summary>
		 * <para>Port the contents of the packet were sent to.</para>
		 * </summary>
		 * <remarks>
		 * <para>The port the contents of the packet were sent to.</para>
		 * </remarks>
		 */
		public int PacketPort {
			get {
				int value = _PacketPort;
				return(value);
			}
		}
	}
}

using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.BribeNex {
	using System;
	
	

	/// <summary><p>Fired once for every command or response exchanged.</p></summary>
	public class SmppPITrailEventArgs : EventArgs {
	

/// <summary>
/// 0 means sent by the client and 1 means received from the server.
/// </summary>
internal int		_Direction;
/// <summary>
/// Holds the array handed in by the component as is, so the bytes and the PDU string describe the
/// same unit.
/// </summary>
internal byte[]	_PDUB;
		
	public SmppPITrailEventArgs(){}
	
		/// <summary> The value is 0 (the default) if the command or response was sent by the client. If the data is inbound,
		///   the value will be 1 indicating the command or response was received from the server.</summary>
		public int Direction{
			get{
			
				return _Direction;
			
			}
		}
		/// <summary> The SMPP command or ACK message.  </summary>
		public byte[] PDUB{
			get{
			
			byte[] retval = _PDUB;
			return retval;
			
			}
			
		}
		/// <summary> The SMPP command or ACK message.  </summary>
		public string PDU{
			get{
			
			// Converted on every read, so repeated reads of PDU each produce a new string from the
			// same bytes.
			string retval = ipw61p.b(_PDUB);
			return retval;
			
			}
			
		}
	}
}

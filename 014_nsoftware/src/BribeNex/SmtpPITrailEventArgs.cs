using nsoftware.core;
namespace nsoftware.BribeNex {
	using System;
	
	

	/// <summary><p>Fired once for every command or response exchanged.</p></summary>
	public class SmtpPITrailEventArgs : EventArgs {
	

/// <summary>
/// 0 means sent by the client and 1 means received from the server.
/// </summary>
internal int		_Direction;
/// <summary>
/// Kept as text, unlike the SMPP trail, which carries raw bytes.
/// </summary>
internal string	_Message;
		
	public SmtpPITrailEventArgs(){}
	
		/// <summary> The value is 0 (the default) if the command or response was sent by the client. If the data is inbound,
		///   the value will be 1 indicating the command or response was received from the server.</summary>
		public int Direction{
			get{
			
				return _Direction;
			
			}
		}
		/// <summary> The SMTP command or response.  </summary>
		public string Message{
			get{
			
			string retval = _Message;
			return retval;
			
			}
			
		}
			
		
	}
}

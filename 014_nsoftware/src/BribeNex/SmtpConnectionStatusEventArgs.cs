namespace nsoftware.BribeNex {
	using System;
	
	using System.ComponentModel;
	

	/// <summary><p>Reports the progress of the connection.</p></summary>
	public class SmtpConnectionStatusEventArgs : EventArgs {
	

/// <summary>
/// Filled by the mail component before the handler runs; consumers read through the getters.
/// </summary>
internal string	_ConnectionEvent;
internal int	_StatusCode;
internal string	_Description;
		
	/// <summary>
	/// An instance made here directly has ConnectionEvent and Description null and StatusCode 0.
	/// </summary>
	public SmtpConnectionStatusEventArgs(){}
	
		/// <summary> The connection event being reported.  </summary>
		public string ConnectionEvent{
			get{
			
			string retval = _ConnectionEvent;
			return retval;
			
			}
			
		}
		/// <summary> An error code if the authentication failed.  </summary>
		public int StatusCode{
			get{
			
			int retval = _StatusCode;
			return retval;
			
			}
			
		}
		/// <summary> A description of the authentication failure.  </summary>
		public string Description{
			get{
			
			string retval = _Description;
			return retval;
			
			}
			
		}
			
		
	}
}

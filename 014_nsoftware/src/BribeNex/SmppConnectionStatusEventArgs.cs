namespace nsoftware.BribeNex {
	using System;
	
	using System.ComponentModel;
	

	/// <summary><p>Shows the progress of the connection.</p></summary>
	public class SmppConnectionStatusEventArgs : EventArgs {
	

/// <summary>
/// Filled by the component before the handler runs; a fresh instance is made per event, so handlers
/// may keep it.
/// </summary>
internal string	_ConnectionEvent;
internal int	_StatusCode;
internal string	_Description;
		
	/// <summary>
	/// A handler sees the default values (null, 0) only if the component left a field unset.
	/// </summary>
	public SmppConnectionStatusEventArgs(){}
	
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

namespace nsoftware.BribeNex {
	using System;
	
	using System.ComponentModel;
	

	/// <summary><p>Fired when the host system is disconnected from the service.</p></summary>
	public class SmppDisconnectedEventArgs : EventArgs {
	

/// <summary>
/// Set once per disconnect notification before the handler is called.
/// </summary>
internal int	_StatusCode;
internal string	_Description;
		
	/// <summary>
	/// Default instance carries StatusCode 0 and a null Description.
	/// </summary>
	public SmppDisconnectedEventArgs(){}
	
		/// <summary> The status code reported by the host system logoff call.  </summary>
		public int StatusCode{
			get{
			
			int retval = _StatusCode;
			return retval;
			
			}
			
		}
		/// <summary> The description reported by the host system logoff call.  </summary>
		public string Description{
			get{
			
			string retval = _Description;
			return retval;
			
			}
			
		}
			
		
	}
}

namespace nsoftware.BribeNex {
	using System;
	
	using System.ComponentModel;
	

	/// <summary><p>Fired immediately after a connection completes (either successfully or not).</p></summary>
	public class SmppConnectedEventArgs : EventArgs {
	

/// <summary>
/// Written only by the owning component while raising the event; consumers read through the
/// getters.
/// </summary>
internal int	_StatusCode;
internal string	_Description;
		
	/// <summary>
	/// Public so the type can be constructed, but values stay at defaults unless the component
	/// fills the internal fields.
	/// </summary>
	public SmppConnectedEventArgs(){}
	
		/// <summary> The status code returned by the host system logon call.  </summary>
		public int StatusCode{
			get{
			
			int retval = _StatusCode;
			return retval;
			
			}
			
		}
		/// <summary> The description returned by the host system logon call.  </summary>
		public string Description{
			get{
			
			string retval = _Description;
			return retval;
			
			}
			
		}
			
		
	}
}

namespace nsoftware.BribeNex {
	using System;
	
	using System.ComponentModel;
	

	/// <summary><p>Fired when information is available about errors during data delivery.</p></summary>
	public class SmppErrorEventArgs : EventArgs {
	

/// <summary>
/// Populated per error by the component's error raiser.
/// </summary>
internal int	_ErrorCode;
internal string	_Description;
		
	/// <summary>
	/// An instance made here directly has ErrorCode 0 and a null Description.
	/// </summary>
	public SmppErrorEventArgs(){}
	
		/// <summary> The error code.  </summary>
		public int ErrorCode{
			get{
			
			int retval = _ErrorCode;
			return retval;
			
			}
			
		}
		/// <summary> The error description.  </summary>
		public string Description{
			get{
			
			string retval = _Description;
			return retval;
			
			}
			
		}
			
		
	}
}

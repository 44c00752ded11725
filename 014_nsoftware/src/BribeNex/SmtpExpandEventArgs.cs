namespace nsoftware.BribeNex {
	using System;
	
	

	/// <summary><p>Fired once for every recipient mail address when the Expand property is set to True.</p></summary>
	public class SmtpExpandEventArgs : EventArgs {
	

/// <summary>
/// One address is reported per event, so a full list takes many events.
/// </summary>
internal string	_Address;
		
	public SmtpExpandEventArgs(){}
	
		/// <summary> The recipient message being expanded.  </summary>
		public string Address{
			get{
			
			string retval = _Address;
			return retval;
			
			}
			
		}
			
		
	}
}

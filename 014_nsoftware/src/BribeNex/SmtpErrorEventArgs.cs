namespace nsoftware.BribeNex {
	using System;
	
	using System.ComponentModel;
	

	/// <summary><p>Fired when information is available about errors during data delivery.</p></summary>
	public class SmtpErrorEventArgs : EventArgs {
	

/// <summary>
/// Holds the SMTP response code that reported the error.
/// </summary>
internal int	_ErrorCode;
internal string	_Description;
		
	/// <summary>
	/// An instance made here directly has ErrorCode 0 and a null Description.
	/// </summary>
	public SmtpErrorEventArgs(){}
	
		/// <summary> The error code,which is an SMTP response code.  </summary>
		public int ErrorCode{
			get{
			
			int retval = _ErrorCode;
			return retval;
			
			}
			
		}
		/// <summary> The error description. This is a text version of the SMTP server response.  </summary>
		public string Description{
			get{
			
			string retval = _Description;
			return retval;
			
			}
			
		}
			
		
	}
}

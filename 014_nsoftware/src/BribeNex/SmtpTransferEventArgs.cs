namespace nsoftware.BribeNex {
	using System;
	
	

	/// <summary><p>Fired while a document is being delivered.</p></summary>
	public class SmtpTransferEventArgs : EventArgs {
	

/// <summary>
/// Running total for the current delivery, not the size of the last chunk.
/// </summary>
internal long	_BytesTransferred;
		
	public SmtpTransferEventArgs(){}
	
		/// <summary> The total number of bytes transferred so far.  </summary>
		public long BytesTransferred{
			get{
			
			long retval = _BytesTransferred;
			return retval;
			
			}
			
		}
			
		
	}
}

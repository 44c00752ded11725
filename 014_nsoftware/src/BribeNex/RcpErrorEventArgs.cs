using System;
using nsoftware.core;

namespace nsoftware.BribeNex {
	/// <summary>
	/// The arguments passed to the OnError event.
	///
	/// </summary>
	/// <remarks>
	/// The OnError event is fired when a runtime error occurs.
	/// <p>
	/// Its arguments are:<br/><ul><li>ErrorCode: The runtime error code.</li><li>Description: A text description of the error.</li></ul></p>
	/// </remarks>
	public class RcpErrorEventArgs : System.EventArgs {
		
		/// <summary>
		/// Set by the library before the event fires; handlers can only read it.
		/// </summary>
		internal int _ErrorCode;
		
		
		/// <summary>
		/// Can be null if it is not set before the event fires.
		/// </summary>
		internal String _Description;
		
		
		/// <summary>
		/// The code associated with the error.
		///
		/// </summary>
		public int ErrorCode {
			get {
				int retval = (Int32)_ErrorCode;
				return retval;
			}
		}
		
		
		/// <summary>
		/// A description of the error.
		///
		/// </summary>
		public String Description {
			get {
				String retval = (string)_Description;
				return retval;
			}
		}
		
		
		/// <summary>
		/// Creates an instance of RcpErrorEventArgs.
		/// </summary>
		public RcpErrorEventArgs() {
		}
	}
}

using System;
using nsoftware.core;

namespace nsoftware.BribeNex {
	/// <summary>
	/// The arguments passed to the OnProgress event.
	///
	/// </summary>
	/// <remarks>
	/// The OnProgress event is fired as the remote file transfer proceeds.
	/// Its arguments are:<br/><ul><li>PercentDone: The percent of the file which has been transferred.</li></ul>
	/// </remarks>
	public class RcpProgressEventArgs : System.EventArgs {
		
		/// <summary>
		/// Set by the library before the event fires; the value is a percentage of the file,
		/// normally from 0 to 100.
		/// </summary>
		internal int _PercentDone;
		
		
		/// <summary>
		/// The percent of the file which has been transferred.
		///
		/// </summary>
		public int PercentDone {
			get {
				int retval = (Int32)_PercentDone;
				return retval;
			}
		}
		
		
		/// <summary>
		/// Creates an instance of RcpProgressEventArgs.
		/// </summary>
		public RcpProgressEventArgs() {
		}
	}
}

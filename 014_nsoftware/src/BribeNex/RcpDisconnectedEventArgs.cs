using System;
using nsoftware.core;

namespace nsoftware.BribeNex {
	/// <summary>
	/// The arguments passed to the OnDisconnected event.
	///
	/// </summary>
	/// <remarks>
	/// The OnDisconnected event is fired when the control disconnects from the
	/// remote host.
	/// Its arguments are:<br/><ul><li>StatusCode: A numerical status code indicating the reason for disconnection.</li><li>Description: A text description of the status.</li></ul>
	/// </remarks>
	public class RcpDisconnectedEventArgs : System.EventArgs {
		
		/// <summary>
		/// Set by the library before the event fires; it gives the reason for the disconnect.
		/// </summary>
		internal int _StatusCode;
		
		
		/// <summary>
		/// Can be null if it is not set before the event fires.
		/// </summary>
		internal String _Description;
		
		
		/// <summary>
		/// A numerical status code indicating the reason for disconnection.
		///
		/// </summary>
		public int StatusCode {
			get {
				int retval = (Int32)_StatusCode;
				return retval;
			}
		}
		
		
		/// <summary>
		/// A text description of the status.
		///
		/// </summary>
		public String Description {
			get {
				String retval = (string)_Description;
				return retval;
			}
		}
		
		
		/// <summary>
		/// Creates an instance of RcpDisconnectedEventArgs.
		/// </summary>
		public RcpDisconnectedEventArgs() {
		}
	}
}

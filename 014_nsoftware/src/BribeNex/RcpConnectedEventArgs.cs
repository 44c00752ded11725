using System;
using nsoftware.core;

namespace nsoftware.BribeNex {
	/// <summary>
	/// The arguments passed to the OnConnected event.
	///
	/// </summary>
	/// <remarks>
	/// The OnConnected event is fired when the control becomes connected to the remote host.
	/// Its arguments are:<br/><ul><li>StatusCode: The status code.</li><li>Description: A text description of the status.</li></ul>
	/// </remarks>
	public class RcpConnectedEventArgs : System.EventArgs {
		
		/// <summary>
		/// Filled by the library before the event is raised; the event arguments are read-only for
		/// handlers.
		/// </summary>
		internal int _StatusCode;
		
		
		/// <summary>
		/// Can be null if the library does not set it.
		/// </summary>
		internal String _Description;
		
		
		/// <summary>
		/// The status code related to the event.
		///
		/// </summary>
		public int StatusCode {
			get {
				int retval = (Int32)_StatusCode;
				return retval;
			}
		}
		
		
		/// <summary>
		/// A description of the event.
		///
		/// </summary>
		public String Description {
			get {
				String retval = (string)_Description;
				return retval;
			}
		}
		
		
		/// <summary>
		/// Creates an instance of RcpConnectedEventArgs.
		/// </summary>
		public RcpConnectedEventArgs() {
		}
	}
}

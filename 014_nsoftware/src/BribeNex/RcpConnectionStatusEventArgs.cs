using System;
using nsoftware.core;

namespace nsoftware.BribeNex {
	/// <summary>
	/// The arguments passed to the OnConnectionStatus event.
	///
	/// </summary>
	/// <remarks>
	/// The OnConnectionStatus event is fired when the connection status changes.
	/// Its arguments are:<br/><ul><li>ConnectionEvent: A text description of the connection event</li><li>StatusCode: A numerical connection status code</li><li>Description: A text description of the connection status.</li></ul>
	/// </remarks>
	public class RcpConnectionStatusEventArgs : System.EventArgs {
		
		/// <summary>
		/// Set by the library before the event fires; handlers can only read these values.
		/// </summary>
		internal String _ConnectionEvent;
		
		
		/// <summary>
		/// Numeric code that goes with ConnectionEvent; its meaning is defined by the engine.
		/// </summary>
		internal int _StatusCode;
		
		
		/// <summary>
		/// Can be null if it is not set before the event fires.
		/// </summary>
		internal String _Description;
		
		
		/// <summary>
		/// The type of connection event which occurred.
		///
		/// </summary>
		public String ConnectionEvent {
			get {
				String retval = (string)_ConnectionEvent;
				return retval;
			}
		}
		
		
		/// <summary>
		/// The status code related to the current connection status.
		///
		/// </summary>
		public int StatusCode {
			get {
				int retval = (Int32)_StatusCode;
				return retval;
			}
		}
		
		
		/// <summary>
		/// A description of the current connection status.
		///
		/// </summary>
		public String Description {
			get {
				String retval = (string)_Description;
				return retval;
			}
		}
		
		
		/// <summary>
		/// Creates an instance of RcpConnectionStatusEventArgs.
		/// </summary>
		public RcpConnectionStatusEventArgs() {
		}
	}
}

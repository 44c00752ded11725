using System;

namespace nsoftware.BribeNex {

	/// <summary>
	/// Carries the error raised by the manager component; both values are read-only to the handler
	/// and are filled through the internal fields before the event is raised.
	/// </summary>
	public class SnmpmgrErrorEventArgs : EventArgs {
		
		internal int _ErrorCode;
		/**
		 * <summary>
		 * <para>Contains the native code of the thrown error.</para>
		 * </summary>
		 * <remarks>
		 * <para>The ErrorCode parameter is an integer that gives information about the error that occurred.</para>
		 * </remarks>
		 */
		public int ErrorCode {
			get {
				int value = _ErrorCode;
				return(value);
			}
		}
		internal string _Description;
		/**
		 * <summary>
		 * <para>Contains the textual description of the thrown error.</para>
		 * </summary>
		 * <remarks>
		 * <para>The Description parameter is a textual description of the error that occurred.</para>
		 * </remarks>
		 */
		public string Description {
			get {
				string value = _Description;
				return(value);
			}
		}
	}
}

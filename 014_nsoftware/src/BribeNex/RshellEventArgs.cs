/*
 * Defines read-only argument classes for six Rshell events: connection completion, connection
 * status changes, disconnection, errors, and chunks of stderr and stdout output. Each class keeps
 * its data in internal fields, which code in the same assembly fills in after construction.
 * Handlers can only read these values through getters, so they cannot change what they receive.
 */
using System;
namespace nsoftware.BribeNex {
	public class RshellConnectedEventArgs : EventArgs {
		/// <summary>
		/// Only this assembly can set this field. The parameterless constructor leaves it 0 and
		/// Description null until they are assigned.
		/// </summary>
		internal int _StatusCode;
		internal string _Description;

		public int StatusCode {
			get {
				int val = _StatusCode;
				return val;
			}
		}

		public string Description {
			get {
				string val = _Description;
				return val;
			}
		}

		public RshellConnectedEventArgs() { }
	}

	public class RshellConnectionStatusEventArgs : EventArgs {
		internal string _ConnectionEvent;
		internal int _StatusCode;
		internal string _Description;

		public string ConnectionEvent {
			get {
				string val = _ConnectionEvent;
				return val;
			}
		}

		public int StatusCode {
			get {
				int val = _StatusCode;
				return val;
			}
		}

		public string Description {
			get {
				string val = _Description;
				return val;
			}
		}

		public RshellConnectionStatusEventArgs() { }
	}

	public class RshellDisconnectedEventArgs : EventArgs {
		internal int _StatusCode;
		internal string _Description;

		public int StatusCode {
			get {
				int val = _StatusCode;
				return val;
			}
		}

		public string Description {
			get {
				string val = _Description;
				return val;
			}
		}

		public RshellDisconnectedEventArgs() { }
	}

	public class RshellErrorEventArgs : EventArgs {
		internal int _ErrorCode;
		internal string _Description;

		public int ErrorCode {
			get {
				int val = _ErrorCode;
				return val;
			}
		}

		public string Description {
			get {
				string val = _Description;
				return val;
			}
		}

		public RshellErrorEventArgs() { }
	}

	public class RshellStderrEventArgs : EventArgs {
		internal byte[] _TextB;
		internal bool _EOL;

		public byte[] TextB {
			get {
				byte[] val = _TextB;
				return val;
			}
		}

		/// <summary>
		/// This is converted from TextB through ipw61p.b on every read and is not cached. TextB
		/// returns the same array reference stored in _TextB.
		/// </summary>
		public string Text {
			get {
				string val = nsoftware.core.j2cs.ipw61p.b(TextB);
				return val;
			}
		}

		public bool EOL {
			get {
				bool val = _EOL;
				return val;
			}
		}

		public RshellStderrEventArgs() { }
	}

	public class RshellStdoutEventArgs : EventArgs {
		internal byte[] _TextB;
		internal bool _EOL;

		public byte[] TextB {
			get {
				byte[] val = _TextB;
				return val;
			}
		}

		/// <summary>
		/// This uses the same per-read conversion as the stderr class. A handler that needs the raw
		/// bytes can read TextB and skip the conversion.
		/// </summary>
		public string Text {
			get {
				string val = nsoftware.core.j2cs.ipw61p.b(TextB);
				return val;
			}
		}

		public bool EOL {
			get {
				bool val = _EOL;
				return val;
			}
		}

		public RshellStdoutEventArgs() { }
	}

}

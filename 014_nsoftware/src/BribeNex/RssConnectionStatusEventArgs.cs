using System;

namespace nsoftware.BribeNex {
    /// <summary>
    /// Handlers get read-only values filled inside this assembly. When unset, ConnectionEvent and
    /// Description read null and StatusCode reads 0.
    /// </summary>
    public class RssConnectionStatusEventArgs : System.EventArgs {
        internal string _ConnectionEvent;
        internal int _StatusCode;
        internal string _Description;

        /// <summary> The connection event.<summary>
        public string ConnectionEvent {
            get {
                String value = _ConnectionEvent;
                return value;
            }
        }
        /// <summary> The TCP status code, returned by the server.<summary>
        public int StatusCode {
            get {
                Int32 value = _StatusCode;
                return value;
            }
        }
        /// <summary> Text describing the status code.<summary>
        public string Description {
            get {
                String value = _Description;
                return value;
            }
        }

        public RssConnectionStatusEventArgs() {
        }

    }

}

using System;

namespace nsoftware.BribeNex {
    /// <summary>
    /// The values are read-only for handlers. When unset, HTTPVersion and Description read null and
    /// StatusCode reads 0.
    /// </summary>
    public class RssStatusEventArgs : System.EventArgs {
        internal string _HTTPVersion;
        internal int _StatusCode;
        internal string _Description;

        /// <summary> The HTTP version.<summary>
        public string HTTPVersion {
            get {
                String value = _HTTPVersion;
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

        public RssStatusEventArgs() {
        }

    }

}

using System;

namespace nsoftware.BribeNex {
    /// <summary>
    /// Only this assembly fills these fields. When unset, StatusCode reads 0 and Description reads
    /// null.
    /// </summary>
    public class RssConnectedEventArgs : System.EventArgs {
        internal int _StatusCode;
        internal string _Description;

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

        public RssConnectedEventArgs() {
        }

    }

}

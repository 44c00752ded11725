/*
 * Read-only event data: ErrorCode and Description return the internal _ErrorCode and _Description
 * fields. Only code in this assembly can set those fields, so handlers can read but not change
 * them.
 */
using System;

namespace nsoftware.BribeNex {
    public class RssErrorEventArgs : System.EventArgs {
        internal int _ErrorCode;
        internal string _Description;

        /// <summary> The error code.<summary>
        public int ErrorCode {
            get {
                Int32 value = _ErrorCode;
                return value;
            }
        }
        /// <summary> A description of the error.<summary>
        public string Description {
            get {
                String value = _Description;
                return value;
            }
        }

        public RssErrorEventArgs() {
        }

    }

}

/*
 * Read-only header Field and Value strings, backed by internal fields that code in this assembly
 * fills in; a handler can read both but assign neither.
 */
using System;

namespace nsoftware.BribeNex {
    public class RssHeaderEventArgs : System.EventArgs {
        internal string _Field;
        internal string _Value;

        /// <summary> The header field.<summary>
        public string Field {
            get {
                String value = _Field;
                return value;
            }
        }
        /// <summary> The header value.<summary>
        public string Value {
            get {
                String value = _Value;
                return value;
            }
        }

        public RssHeaderEventArgs() {
        }

    }

}

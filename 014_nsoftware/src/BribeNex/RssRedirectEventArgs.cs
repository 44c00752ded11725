/*
 * Location is read-only to handlers, but Accept has a public setter that writes _Accept. A
 * handler's choice therefore stays in the same object that assembly-internal code filled in before
 * raising the event.
 */
using System;

namespace nsoftware.BribeNex {
    public class RssRedirectEventArgs : System.EventArgs {
        internal string _Location;
        internal bool _Accept;

        /// <summary> The redirect URL.<summary>
        public string Location {
            get {
                String value = _Location;
                return value;
            }
        }
        /// <summary> Whether to allow the redirect.<summary>
        public bool Accept {
            get {
                Boolean value = _Accept;
                return value;
            }

            set {
                _Accept = value;
            }
        }

        public RssRedirectEventArgs() {
        }

    }

}

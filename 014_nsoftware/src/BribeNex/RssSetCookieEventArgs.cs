using System;

namespace nsoftware.BribeNex {
    /// <summary>
    /// All six values are set inside this assembly and are read-only for handlers. When unset, the
    /// strings read null and Secure reads false.
    /// </summary>
    public class RssSetCookieEventArgs : System.EventArgs {
        internal string _Name;
        internal string _Value;
        internal string _Expires;
        internal string _Domain;
        internal string _Path;
        internal bool _Secure;

        /// <summary> The cookie name.<summary>
        public string Name {
            get {
                String value = _Name;
                return value;
            }
        }
        /// <summary> The cookie value.<summary>
        public string Value {
            get {
                String value = _Value;
                return value;
            }
        }
        /// <summary> The expiration date of the cookie (GMT format).<summary>
        public string Expires {
            get {
                String value = _Expires;
                return value;
            }
        }
        /// <summary> The domain where the cookie is valid.<summary>
        public string Domain {
            get {
                String value = _Domain;
                return value;
            }
        }
        /// <summary> The path in the domain where the cookie is valid.<summary>
        public string Path {
            get {
                String value = _Path;
                return value;
            }
        }
        /// <summary> Whether the cookie should be sent only over a secure connection.<summary>
        public bool Secure {
            get {
                Boolean value = _Secure;
                return value;
            }
        }

        public RssSetCookieEventArgs() {
        }

    }

}

/*
 * Carries the parts of one cookie to handlers as read-only properties, filled through internal
 * fields by code in this assembly.
 */
using System;

namespace nsoftware.BribeNex {
    public class HttpSetCookieEventArgs : System.EventArgs
    {
        internal String _Name;
        public String Name { get { return _Name; } }

        internal String _Value;
        public String Value { get { return _Value; } }

        /// <summary>
        /// The expiry is kept as a plain string and is not parsed into a date here.
        /// </summary>
        internal String _Expires;
        public String Expires { get { return _Expires; } }

        internal String _Domain;
        public String Domain { get { return _Domain; } }

        internal String _Path;
        public String Path { get { return _Path; } }

        /// <summary>
        /// Secure is held as a bool rather than as text like the other cookie parts.
        /// </summary>
        internal bool _Secure;
        public bool Secure { get { return _Secure; } }
    }
}

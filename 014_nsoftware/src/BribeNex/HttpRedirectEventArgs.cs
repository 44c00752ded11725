/*
 * Passes a redirect location to handlers, along with an Accept flag they may change.
 */
using System;

namespace nsoftware.BribeNex {
    public class HttpRedirectEventArgs : System.EventArgs
    {
        internal String _Location;
        public String Location { get { return _Location; } }

        internal bool _Accept;
        /// <summary>
        /// Accept is the only member here with a public setter, so it is the one value a handler
        /// can write.
        /// </summary>
        public bool Accept { get { return _Accept; } set { _Accept = value; } }
    }
}

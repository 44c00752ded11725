/*
 * Passes a response status split into version, numeric code and description to handlers.
 */
using System;

namespace nsoftware.BribeNex {
    public class HttpStatusEventArgs : System.EventArgs
    {
        internal String _HTTPVersion;
        public String HTTPVersion { get { return _HTTPVersion; } }

        /// <summary>
        /// Only the status code is numeric; the version and description stay strings.
        /// </summary>
        internal int _StatusCode;
        public int StatusCode { get { return _StatusCode; } }

        internal String _Description;
        public String Description { get { return _Description; } }
    }
}

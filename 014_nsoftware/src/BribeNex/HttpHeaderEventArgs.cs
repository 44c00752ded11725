/*
 * Carries one header field and its value to handlers; only code in this assembly can set either.
 */
using System;

namespace nsoftware.BribeNex {
    public class HttpHeaderEventArgs : System.EventArgs
    {
        internal String _Field;
        public String Field { get { return _Field; } }

        internal String _Value;
        public String Value { get { return _Value; } }
    }
}

/*
 * Gives handlers a transfer direction as an integer whose values are not defined in this class.
 */
using System;

namespace nsoftware.BribeNex {
    public class HttpStartTransferEventArgs : System.EventArgs
    {
        internal int _Direction;
        public int Direction { get { return _Direction; } }
    }
}

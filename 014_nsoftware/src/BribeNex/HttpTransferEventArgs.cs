/*
 * Reports a transfer to handlers as a direction, a byte count and a block of raw bytes.
 */
using System;

namespace nsoftware.BribeNex {
    public class HttpTransferEventArgs : System.EventArgs
    {
        internal int _Direction;
        public int Direction { get { return _Direction; } }

        internal long _BytesTransferred;
        public long BytesTransferred { get { return _BytesTransferred; } }

        internal byte[] _TextB;
        public byte[] TextB { get { return _TextB; } }

        /// <summary>
        /// Text has no field of its own; each read builds a new value from TextB by calling
        /// ipw61p.b.
        /// </summary>
        public String Text { get { return nsoftware.core.j2cs.ipw61p.b(TextB); } }
    }
}

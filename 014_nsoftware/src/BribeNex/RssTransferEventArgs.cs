using System;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
    public class RssTransferEventArgs : System.EventArgs {
        /// <summary>
        /// The type is long so that totals above 2,147,483,647 bytes do not overflow an int.
        /// </summary>
        internal long _BytesTransferred;
        internal byte[] _TextB;

        /// <summary> The total number of data bytes transferred.<summary>
        public long BytesTransferred {
            get {
                Int64 value = _BytesTransferred;
                return value;
            }
        }
        /// <summary> The contents of the last data block received.<summary>
        public byte[] TextB {
            get {
                Byte[] value = _TextB;
                return value;
            }
        }

        /// <summary>
        /// TextB is decoded again through ipw61p on every read, the same conversion Rshell uses for
        /// EOL, so read it once if you need it often.
        /// </summary>
        public string Text {
            get {
                String value = ipw61p.b(TextB);
                return value;
            }
        }

        public RssTransferEventArgs() {
        }

    }

}

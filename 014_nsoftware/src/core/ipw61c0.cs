namespace nsoftware.core {
    /// <summary>
    /// Running CRC-32 (IEEE 802.3, reflected, as yEnc's pcrc32/crc32 trailers use it): a adds one
    /// byte, ay returns the value so far.
    /// </summary>
    internal class ipw61c0 {
        private static readonly uint[] table = MakeTable();
        private uint crc = 0xFFFFFFFFu;

        private static uint[] MakeTable() {
            uint[] t = new uint[256];
            for (uint n = 0; n < 256; n++) {
                uint c = n;
                for (int k = 0; k < 8; k++) c = (c & 1) != 0 ? 0xEDB88320u ^ (c >> 1) : c >> 1;
                t[n] = c;
            }
            return t;
        }

        internal void a(int value) {
            crc = table[(crc ^ (uint)value) & 0xFF] ^ (crc >> 8);
        }

        internal long ay() {
            return (long)(crc ^ 0xFFFFFFFFu);
        }
    }
}

namespace nsoftware.core {
    /// <summary>Helpers of the runtime-key check in ipw61a.cs.</summary>
    internal partial class ipw61b3 {
        /// <summary>
        /// TEA-based MAC of data followed by salt under key: the bytes are folded into an 8-byte
        /// block that is enciphered after every 8 bytes (and once more after a partial block). The
        /// result has room for encodeBase32's padding; the first 8 bytes are the MAC.
        /// </summary>
        internal static byte[] l(byte[] data, byte[] salt, byte[] key) {
            byte[] block = new byte[16];
            int k = 0;
            foreach (byte[] part in new byte[][] { data, salt }) {
                foreach (byte b in part) {
                    block[k % 8] ^= b;
                    if (k % 8 == 7) encryptBlock(block, 0, key);
                    k++;
                }
            }
            if (k % 8 != 0 || k == 0) encryptBlock(block, 0, key);
            for (int i = 8; i < 16; i++) block[i] = 0;
            return block;
        }

        /// <summary>The first length bytes of data (zero-filled if shorter) with a terminating zero.</summary>
        internal static byte[] n(byte[] data, int length) {
            byte[] result = new byte[length + 1];
            System.Array.Copy(data, result, System.Math.Min(length, data.Length));
            return result;
        }

        /// <summary>
        /// Spreads the first bitCount bits of data (most significant bit first) over one 5-bit
        /// value per byte, in place: byte i becomes bits 5i..5i+4.
        /// </summary>
        internal static void q(byte[] data, int bitCount) {
            byte[] source = (byte[])data.Clone();
            int groups = bitCount / 5;
            for (int g = 0; g < groups; g++) {
                int value = 0;
                for (int bit = g * 5; bit < g * 5 + 5; bit++)
                    value = (value << 1) | ((source[bit >> 3] >> (7 - (bit & 7))) & 1);
                data[g] = (byte)value;
            }
        }
    }
}

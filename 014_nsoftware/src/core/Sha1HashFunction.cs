
/*
 * Each call compresses one 64-byte block. The buffer is read as sixteen big-endian words and
 * expanded to eighty. Eighty rounds then mix those words into copies of the five state words,
 * which are added back into state modulo 2^32. Finally the buffer is marked empty for the next
 * block.
 */
namespace nsoftware.core {
    /// <summary>The SHA-1 block step (FIPS 180): compresses the 64-byte buffer into state.</summary>
    internal partial class Sha1HashFunction {
        private void c() {
            uint[] w = new uint[80];
            for (int t = 0; t < 16; t++)
                w[t] = ((uint)buffer[4 * t] << 24) | ((uint)buffer[4 * t + 1] << 16) | ((uint)buffer[4 * t + 2] << 8) | buffer[4 * t + 3];
            for (int t = 16; t < 80; t++) {
                uint x = w[t - 3] ^ w[t - 8] ^ w[t - 14] ^ w[t - 16];
                w[t] = (x << 1) | (x >> 31);
            }
            uint a = state[0], b = state[1], cc = state[2], d = state[3], e = state[4];
            for (int t = 0; t < 80; t++) {
                uint f;
                // Rounds 0-19 use the choice function, 40-59 the majority function, and 20-39 and
                // 60-79 a plain XOR.
                if (t < 20) f = (b & cc) | (~b & d);
                else if (t < 40 || t >= 60) f = b ^ cc ^ d;
                else f = (b & cc) | (b & d) | (cc & d);
                uint temp = ((a << 5) | (a >> 27)) + f + e + w[t] + roundConstants[t / 20];
                e = d; d = cc; cc = (b << 30) | (b >> 2); b = a; a = temp;
            }
            state[0] += a; state[1] += b; state[2] += cc; state[3] += d; state[4] += e;
            bufferLength = 0;
        }
    }
}

/*
 * Runs the DES block functions over whole 8-byte blocks: i goes through c and h through b, both
 * with key.Schedule. Each block is loaded as two little-endian 32-bit words and stored back the
 * same way. Outside ECB mode, key.IV is overwritten with the last ciphertext block, so consecutive
 * calls with the same key continue one chain.
 */
namespace nsoftware.core {
    /// <summary>
    /// The DES transforms' block loops (DesEncryptingTransform / DesDecryptingTransform): whole
    /// 8-byte blocks through the block functions c (encipher) and b (decipher), chained through
    /// the key's IV in CBC mode and independent in ECB mode.
    /// </summary>
    internal partial class ipw61df {
        private static void Load(byte[] src, int offset, uint[] data) {
            // Little-endian: bytes 01 02 03 04 load as 0x04030201.
            data[0] = (uint)(src[offset] | src[offset + 1] << 8 | src[offset + 2] << 16 | src[offset + 3] << 24);
            data[1] = (uint)(src[offset + 4] | src[offset + 5] << 8 | src[offset + 6] << 16 | src[offset + 7] << 24);
        }

        private static void Store(uint[] data, byte[] dst, int offset) {
            for (int k = 0; k < 4; k++) {
                dst[offset + k] = (byte)(data[0] >> (8 * k));
                dst[offset + 4 + k] = (byte)(data[1] >> (8 * k));
            }
        }

        internal static void i(byte[] input, int inputOffset, int count, byte[] output, int outputOffset, DesKeyInfo key) {
            uint[] data = new uint[2];
            // Bytes past the last multiple of 8 in count are not processed: count 20 handles 16
            // bytes.
            for (int pos = 0; pos + 8 <= count; pos += 8) {
                if (key.Mode != CipherMode.ECB)
                    for (int k = 0; k < 8; k++) output[outputOffset + pos + k] = (byte)(input[inputOffset + pos + k] ^ key.IV[k]);
                else
                    System.Array.Copy(input, inputOffset + pos, output, outputOffset + pos, 8);
                Load(output, outputOffset + pos, data);
                c(data, key.Schedule);
                Store(data, output, outputOffset + pos);
                if (key.Mode != CipherMode.ECB) System.Array.Copy(output, outputOffset + pos, key.IV, 0, 8);
            }
        }

        internal static void h(byte[] input, int inputOffset, int count, byte[] output, int outputOffset, DesKeyInfo key) {
            uint[] data = new uint[2];
            byte[] saved = new byte[8];
            for (int pos = 0; pos + 8 <= count; pos += 8) {
                // The ciphertext is kept in saved before the output is written. If output and
                // input are the same array, the next IV is still the original ciphertext.
                System.Array.Copy(input, inputOffset + pos, saved, 0, 8);
                Load(saved, 0, data);
                b(data, key.Schedule);
                Store(data, output, outputOffset + pos);
                if (key.Mode != CipherMode.ECB) {
                    for (int k = 0; k < 8; k++) output[outputOffset + pos + k] ^= key.IV[k];
                    System.Array.Copy(saved, 0, key.IV, 0, 8);
                }
            }
        }
    }
}

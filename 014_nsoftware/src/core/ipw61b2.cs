/*
 * An instance carries a charset mode and separate read and write charsets. l decodes incoming
 * bytes with the read charset, z encodes outgoing text with the write charset, and ar uses the
 * write charset for encoded header words. Every charset name goes through EncodingOf, where an
 * empty name means Encoding.Default and an unknown one raises ipw61bn. The static members need no
 * instance.
 */
using System;
using System.Text;
using nsoftware.core.j2cs;

namespace nsoftware.core {
    /// <summary>
    /// Text and byte conversions of the library. An instance holds a component's charset (the
    /// "charset" and "charsetmode" settings); the static members convert between strings, bytes,
    /// numbers and the encodings used by the components (1 base64, 8 hex, as in NetcodeFormats).
    /// Strings without a charset go through Encoding.Default, as the string class does.
    /// </summary>
    internal class ipw61b2 {
        /// <summary>
        /// Code page 28591 maps bytes 0-255 one to one onto characters U+0000-U+00FF, so g after s
        /// returns the text when all its characters are below 256.
        /// </summary>
        private static readonly Encoding latin1 = Encoding.GetEncoding(28591);
        /// <summary>
        /// Only stored by q and returned by ag; no conversion in this class reads it.
        /// </summary>
        private int charsetMode;
        private ipw61s readCharset = ipw61s.e("");
        private ipw61s writeCharset = ipw61s.e("");

        internal ipw61b2(bool unused) {
        }

        internal void q(int mode) { charsetMode = mode; }
        internal int ag() { return charsetMode; }

        /// <summary>Sets the charset for both directions.</summary>
        internal void ac(ipw61s charset) { aa(charset); ad(charset); }
        internal ipw61s ah() { return readCharset; }
        /// <summary>Charset of incoming data (l).</summary>
        internal void aa(ipw61s charset) { readCharset = charset ?? ipw61s.e(""); }
        /// <summary>Charset of outgoing data (z).</summary>
        internal void ad(ipw61s charset) { writeCharset = charset ?? ipw61s.e(""); }
        internal ipw61s ai() { return writeCharset; }

        /// <summary>
        /// The name is trimmed before lookup, so " utf-8 " finds UTF-8. Any failure of GetEncoding,
        /// such as an unknown name, is reported as ipw61bn carrying the untrimmed name.
        /// </summary>
        private static Encoding EncodingOf(ipw61s charset) {
            string name = ipw61s.getString(charset);
            if (string.IsNullOrEmpty(name)) return Encoding.Default;
            try {
                return Encoding.GetEncoding(name.Trim());
            } catch (Exception) {
                throw new ipw61bn(ipw61s.e("Unsupported charset: " + name));
            }
        }

        internal ipw61s l(byte[] data) { return ipw61s.e(EncodingOf(readCharset).GetString(k(data))); }
        internal byte[] z(ipw61s text) { return EncodingOf(writeCharset).GetBytes(ipw61s.getString(text) ?? ""); }

        /// <summary>
        /// A header line for output: words of non-ASCII text become RFC 2047 encoded words in the
        /// outgoing charset, and the line is folded before maxLength where it has blanks.
        /// </summary>
        internal ipw61s ar(ipw61s header, int maxLength) {
            string text = ipw61s.getString(header) ?? "";
            Encoding enc = EncodingOf(writeCharset);
            // Splitting on single blanks keeps empty words for runs of blanks, so the join below
            // restores the original spacing.
            string[] words = text.Split(' ');
            for (int i = 0; i < words.Length; i++) {
                bool ascii = true;
                // Only characters above 126 mark a word for encoding; tabs and other control
                // characters leave it as is.
                foreach (char ch in words[i]) if (ch > 126) { ascii = false; break; }
                // The whole word is encoded, not just its non-ASCII part: under UTF-8 the word "é"
                // (bytes C3 A9) becomes "=?utf-8?B?w6k=?=".
                if (!ascii) words[i] = "=?" + enc.WebName + "?B?" + Convert.ToBase64String(enc.GetBytes(words[i])) + "?=";
            }
            StringBuilder result = new StringBuilder();
            int lineLength = 0;
            for (int i = 0; i < words.Length; i++) {
                if (i > 0) {
                    // Folds when the blank plus the next word would pass maxLength, but never on
                    // an empty line, so an overlong word stays whole. With maxLength 10 and words
                    // abcd, efgh, ij: 4+1+4=9 keeps efgh, then 9+1+2=12 folds before ij.
                    if (lineLength + 1 + words[i].Length > maxLength && lineLength > 0) {
                        result.Append("\r\n ");
                        lineLength = 1;
                    } else {
                        result.Append(' ');
                        lineLength++;
                    }
                }
                result.Append(words[i]);
                lineLength += words[i].Length;
            }
            return ipw61s.e(result.ToString());
        }

        // ---- strings and bytes ----
        internal static byte[] t(ipw61s text) { return text == null ? ipw61bp.b : Encoding.Default.GetBytes(ipw61s.getString(text)); }
        internal static ipw61s h(byte[] data) { return ipw61s.e(Encoding.Default.GetString(k(data))); }
        /// <summary>One byte per character (ISO-8859-1), for protocol text.</summary>
        internal static byte[] s(ipw61s text) { return text == null ? ipw61bp.b : latin1.GetBytes(ipw61s.getString(text)); }
        internal static ipw61s g(byte[] data) { return ipw61s.e(latin1.GetString(k(data))); }
        /// <summary>
        /// f and i are the same ISO-8859-1 decoding as g.
        /// </summary>
        internal static ipw61s f(byte[] data) { return g(data); }
        internal static ipw61s i(byte[] data) { return g(data); }
        /// <summary>
        /// Unlike h, the slice readers ay, aj and ax have no null guard and decode only the given
        /// range.
        /// </summary>
        internal static ipw61s ay(byte[] data, int offset, int length) { return ipw61s.e(Encoding.Default.GetString(data, offset, length)); }
        internal static ipw61s aj(byte[] data, int offset, int length, ipw61s charset) { return ipw61s.e(EncodingOf(charset).GetString(data, offset, length)); }
        internal static ipw61s ax(byte[] data, int offset, int length) { return ipw61s.e(latin1.GetString(data, offset, length)); }
        internal static byte[] w(ipw61s text) { return t(text); }
        internal static ipw61s am(byte[] data, ipw61s charset) { return ipw61s.e(EncodingOf(charset).GetString(k(data))); }
        internal static byte[] m(string text, string charset) { return EncodingOf(ipw61s.e(charset)).GetBytes(text ?? ""); }
        /// <summary>
        /// end is exclusive: ao("header", 1, 4) gives "ead".
        /// </summary>
        internal static string ao(string text, int start, int end) { return text.Substring(start, end - start); }
        /// <summary>A host name as given, without surrounding blanks.</summary>
        internal static ipw61s x(ipw61s host) { return ipw61s.e((ipw61s.getString(host) ?? "").Trim()); }

        // ---- byte arrays ----
        /// <summary>Never null: null becomes an empty array.</summary>
        internal static byte[] k(byte[] data) { return data ?? ipw61bp.b; }
        internal static byte[] j(byte[] data) { return data == null ? ipw61bp.b : (byte[])data.Clone(); }
        internal static byte[] a2(byte[] data, int offset, int length) {
            byte[] result = new byte[length];
            Array.Copy(data, offset, result, 0, length);
            return result;
        }

        // ---- numbers ----
        internal static ipw61s n(int value) { return ipw61s.e(value.ToString("X2")); }
        /// <summary>
        /// Reads the byte as unsigned: 255 gives "255", not -1.
        /// </summary>
        internal static ipw61s o(byte value) { return ipw61s.e(((int)value).ToString()); }
        internal static long ap(string text) { return long.Parse(text.Trim()); }
        internal static int u(ipw61s text) { return int.Parse((ipw61s.getString(text) ?? "").Trim()); }
        /// <summary>Big-endian four bytes of value.</summary>
        internal static byte[] p(int value) { return new byte[] { (byte)(value >> 24), (byte)(value >> 16), (byte)(value >> 8), (byte)value }; }
        /// <summary>Big-endian unsigned number in length bytes.</summary>
        internal static long az(byte[] data, int offset, int length) {
            long value = 0;
            // Each step shifts in one byte: {0x01, 0x02} gives 0x0102 = 258. A long holds at most
            // eight such bytes.
            for (int i = 0; i < length; i++) value = (value << 8) | data[offset + i];
            return value;
        }
        /// <summary>Big-endian signed number in length bytes (as ASN.1 INTEGER contents).</summary>
        internal static int a1(byte[] data, int offset, int length) {
            if (length == 0) return 0;
            // Only the first byte carries the sign, through the sbyte cast: {0xFF, 0x7F} gives
            // -256 | 0x7F = -129.
            int value = (sbyte)data[offset];
            for (int i = 1; i < length; i++) value = (value << 8) | data[offset + i];
            return value;
        }

        // ---- encodings: 1 base64, 8 hex ----
        internal static byte[] a(int format, byte[] data, int offset, int length) { return ak(format, a2(data, offset, length)); }
        internal static byte[] ak(int format, byte[] data) {
            data = k(data);
            if (format == 1) return latin1.GetBytes(Convert.ToBase64String(data));
            if (format == 8) {
                StringBuilder hex = new StringBuilder(data.Length * 2);
                // Hex digits are upper case: {0x0A, 0xFF} gives the bytes of "0AFF".
                foreach (byte b in data) hex.Append(b.ToString("X2"));
                return latin1.GetBytes(hex.ToString());
            }
            throw new ipw61bn(ipw61s.e("Unsupported format " + format + "."));
        }
        internal static byte[] al(int format, byte[] data) {
            // The encoded text is read as ISO-8859-1 and trimmed, so surrounding blanks and line
            // ends are ignored.
            string text = latin1.GetString(k(data)).Trim();
            if (format == 1) return Convert.FromBase64String(text);
            if (format == 8) {
                // An odd hex length drops the last digit: "1A2" gives {0x1A}. Convert.ToByte also
                // accepts lower-case digits.
                byte[] result = new byte[text.Length / 2];
                for (int i = 0; i < result.Length; i++) result[i] = Convert.ToByte(text.Substring(2 * i, 2), 16);
                return result;
            }
            throw new ipw61bn(ipw61s.e("Unsupported format " + format + "."));
        }
        /// <summary>
        /// Text becomes bytes through Encoding.Default, and the ASCII output of ak is returned as
        /// text. au reverses it, so au(f, at(f, x)) gives back x when Encoding.Default can
        /// represent x.
        /// </summary>
        internal static ipw61s at(int format, ipw61s text) { return g(ak(format, t(text))); }
        internal static ipw61s au(int format, ipw61s text) { return h(al(format, s(text))); }
    }
}

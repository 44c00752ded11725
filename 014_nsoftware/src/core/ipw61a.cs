/*
 * Holds a roster entry, an address type that splits user@domain/resource text, a stream parser
 * that tracks element depth, and license checking. ipw61cp copies each parsed character into a
 * buffer and, when elements open or close at certain depths, hands the buffered text to its
 * handler. ipw61b3 validates a license byte string: validateLicense copies fixed fields out,
 * verifyCode compares a 12-symbol base-32 code computed from them, and type letters then select a
 * machine-id, version or date check. ipw61c8 builds the product key, runs that validation and
 * shows a message box when the result is nonzero.
 */
namespace nsoftware.core {
    using System;
    using System.Text;
    using nsoftware.core.j2cs;

    internal class ipw61ba {
        /// <summary>
        /// Ids are compared ignoring case, both against another entry's id and against a bare
        /// ipw61s. Any other object is unequal.
        /// </summary>
        public override bool Equals(object item) {
            if (item is ipw61ba) {
                return id.equalsIgnoreCase(ipw61s.getString(((ipw61ba)item).id));
            }
            else if (item is ipw61s) {
                return id.equalsIgnoreCase(ipw61s.getString((ipw61s)item));
            }
            else return false;
        }
        public override int GetHashCode() {
            int retval = base.GetHashCode();
            return retval;
        }
        internal ipw61s id = ipw61s.make("");
        internal ipw61s name = ipw61s.make("");
        internal int subscription = 0;
        internal ipw61s group = ipw61s.make("");
        internal ipw61s realName = ipw61s.make("");
        internal int presence = 0;
        internal ipw61s status = ipw61s.make("Available.");
        public ipw61ba() {
        }
    }

    internal class ipw61by {
        internal ipw61s jid = ipw61s.make("");
        internal ipw61s user = ipw61s.make("");
        internal ipw61s domain = ipw61s.make("");
        internal ipw61s resource = ipw61s.make("");
        /// <summary>
        /// With no defaults, an id without '@' leaves domain empty and an id without '/' leaves
        /// resource empty.
        /// </summary>
        internal ipw61by(ipw61s id) {
            parse(id, ipw61s.make(""), ipw61s.make(""));
        }
        internal ipw61by(ipw61s id, ipw61s domain) {
            parse(id, domain, ipw61s.make(""));
        }
        internal ipw61by(ipw61s id, ipw61s domain, ipw61s resource) {
            parse(id, domain, resource);
        }
        /// <summary>
        /// All four fields are set to one shared empty instance.
        /// </summary>
        public void clear() {
            jid = user = domain = resource = ipw61s.make("");
        }
        /// <summary>
        /// Splits at the first '/' and then at the first '@' before it, so a '/' or '@' later in
        /// the resource is kept. For example "u@host/res/x" gives user "u", domain "host", resource
        /// "res/x". "u" with defaultDomain "d" and an empty defaultResource gives jid "u@d".
        /// </summary>
        public void parse(ipw61s id, ipw61s defaultDomain, ipw61s defaultResource) {
            int index = id.indexOf("/");
            if (index >= 0) {
                resource = ipw61s.make(id.substring(index + 1));
                user = ipw61s.make(id.substring(0, index));
            }
            else {
                // The default argument objects are stored directly, not rebuilt.
                resource = defaultResource;
                user = id;
            }
            index = user.indexOf("@");
            if (index >= 0) {
                domain = ipw61s.make(user.substring(index + 1));
                user = ipw61s.make(user.substring(0, index));
            }
            else {
                domain = defaultDomain;
            }
            // jid is rebuilt from the parts: "@domain" is added only when the domain is nonempty
            // and "/resource" only when the resource is nonempty.
            jid = ipw61s.plus(ipw61s.plus(user, domain.length() > 0 ?
                ipw61s.plus(ipw61s.make("@"), domain) : ipw61s.make("")), resource.length() > 0 ?
                ipw61s.plus(ipw61s.make("/"), resource) : ipw61s.make(""));
        }
    }

    /// <summary>
    /// depth counts elements that are open. Depth 0 is outside the root element, and depth 1 is
    /// directly inside it.
    /// </summary>
    internal class ipw61cp : ipw61d4 {
        private ipw61eh handler;
        internal j2cs.ipw61r buffer;
        private int depth = 0;
        private static ipw61s streamNamespace = ipw61s.make("http://etherx.jabber.org/streams");
        /// <summary>
        /// The buffer exists only when there is a handler. Without a handler the b3 and b4
        /// overrides do nothing, and they do not call the base versions.
        /// </summary>
        public ipw61cp(ipw61eh handler, object context)
            : base(null, context) {
            this.handler = handler;
            if (handler != null) {
                this.buffer = new j2cs.ipw61r();
            }
        }
        /// <summary>
        /// The character is appended before base processing, so the buffer already holds it when
        /// callbacks run. After base.b2 returns, any exception stored in c is thrown from here,
        /// including the ipw61ez(606) that b3 and b4 store.
        /// </summary>
        protected internal override void b2(char ch) {
            if (buffer != null) buffer.a(ch);
            base.b2(ch);
            if (base.c != null) throw base.c;
        }
        /// <summary>
        /// Clears depth so that the next document is checked again for a root element.
        /// </summary>
        public override void a6() {
            depth = 0;
            base.a6();
        }
        /// <summary>
        /// The first element must be "stream" in the streams namespace; the text buffered so far
        /// goes to handler.v and d(0) is called on the buffer. Any other root stores error 606.
        /// depth is incremented in both cases.
        /// </summary>
        public override void b3(ipw61s uri, ipw61s localName, ipw61s qName, bool isEmpty) {
            if (handler != null) {
                if (depth == 0) {
                    if (localName.equalsIgnoreCase("stream") && uri.equalsIgnoreCase(ipw61s.getString(streamNamespace))) {
                        handler.v(buffer.g());
                        buffer.d(0);
                    }
                    else {
                        base.c = new ipw61ez(606);
                    }
                }
                depth++;
            }
        }
        /// <summary>
        /// depth is decremented first, so it is the level after the close. Returning to 0 must
        /// close the stream root, and the text goes to handler.ak. Returning to 1 means a direct
        /// child of the root finished, and its buffered text goes to handler.at. Deeper closes keep
        /// accumulating, so a nested element is delivered whole. For example, in
        /// &lt;stream&gt;&lt;a&gt;&lt;b/&gt;&lt;/a&gt;, closing b takes depth from 3 to 2 with
        /// nothing delivered, and closing a takes it to 1 and delivers.
        /// </summary>
        public override void b4(ipw61s uri, ipw61s localName, ipw61s qName, bool isEmpty) {
            if (handler != null) {
                depth--;
                if (depth == 0) {
                    if (localName.equalsIgnoreCase("stream") && uri.equalsIgnoreCase(ipw61s.getString(streamNamespace))) {
                        handler.ak(buffer.g());
                        buffer.d(0);
                    }
                    else {
                        base.c = new ipw61ez(606);
                    }
                }
                else if (depth == 1) {
                    handler.at(buffer.g());
                    buffer.d(0);
                }
            }
        }
    }

    internal partial class ipw61b3 {
        /// <summary>
        /// There are 32 symbols. toBase32Char indexes this table, and fromBase32Char looks values
        /// up in it in reverse.
        /// </summary>
        internal static byte[] base32Map = {
            (byte)'0', (byte)'1', (byte)'2', (byte)'3', (byte)'4', (byte)'5', (byte)'6', (byte)'7', (byte)'8', (byte)'9', (byte)'A', (byte)'B',
            (byte)'C', (byte)'D', (byte)'E', (byte)'F', (byte)'G', (byte)'H', (byte)'J', (byte)'K', (byte)'M', (byte)'N', (byte)'P', (byte)'R', (byte)'S',
            (byte)'T', (byte)'U', (byte)'V', (byte)'W', (byte)'X', (byte)'Y', (byte)'Z'
        };

        /// <summary>
        /// Only these seven type letters are accepted. The caller passes the letter already
        /// uppercased.
        /// </summary>
        public static bool isKnownLicenseType(byte value) {
            bool retval;
            switch ((char)value) {
                case 'A': retval = true; break;
                case 'B': retval = true; break;
                case 'C': retval = true; break;
                case 'X': retval = true; break;
                case 'S': retval = true; break;
                case 'T': retval = true; break;
                case 'P': retval = true; break;
                default: retval = false; break;
            }
            return retval;
        }
        public static bool isExpiringType(byte value) {
            bool retval = value == 'X';
            return retval;
        }
        public static bool isTypeP(byte value) {
            bool retval = value == 'P';
            return retval;
        }
        /// <summary>
        /// In validateLicense, portable types skip the machine-id and date checks.
        /// </summary>
        public static bool isPortableType(byte value) {
            bool retval;
            switch ((char)value) {
                case 'A': retval = true; break;
                case 'B': retval = true; break;
                case 'C': retval = true; break;
                default: retval = false; break;
            }
            return retval;
        }
        /// <summary>
        /// In validateLicense this is consulted only for portable types, so there only 'C' reaches
        /// the version comparison.
        /// </summary>
        public static bool isVersionBoundType(byte value) {
            bool retval = value == 'C' || value == 'T';
            return retval;
        }

        /// <summary>
        /// Runs 32 rounds of shift, add and xor mixing on the two-word block in place, relying on
        /// uint wraparound. Each half is updated using the other half's new value.
        /// </summary>
        internal static void encipher(uint[] block, uint[] key) {
            uint v0 = block[0];
            uint v1 = block[1];
            uint sum = 0;
            uint delta = 0x9E3779B9;
            uint rounds = 32;
            while (rounds-- > 0) {
                sum += delta;
                v0 += ((v1 << 4) + key[0]) ^ (v1 + sum) ^ ((v1 >> 5) + key[1]);
                v1 += ((v0 << 4) + key[2]) ^ (v0 + sum) ^ ((v0 >> 5) + key[3]);
            }
            block[0] = v0;
            block[1] = v1;
        }
        /// <summary>
        /// Reads a little-endian word. For example, bytes 01 02 03 04 give 0x04030201.
        /// </summary>
        internal static uint readUInt32(byte[] data, int offset) {
            uint value = data[offset + 3] & 255u;
            value = value * 256u + (data[offset + 2] & 255u);
            value = value * 256u + (data[offset + 1] & 255u);
            value = value * 256u + (data[offset] & 255u);
            return value;
        }
        /// <summary>
        /// This is the inverse of readUInt32: the low byte goes first.
        /// </summary>
        internal static void writeUInt32(uint value, byte[] data, int offset) {
            data[offset++] = (byte)value;
            data[offset++] = (byte)(value >> 8 & 255u);
            data[offset++] = (byte)(value >> 16 & 255u);
            data[offset++] = (byte)(value >> 24 & 255u);
        }
        /// <summary>
        /// Loads two words from data and four from key as little-endian words, enciphers them, and
        /// writes the two result words to the start of data.
        /// </summary>
        internal static void encryptBlock(byte[] data, int offset, byte[] key) {
            uint[] block = new uint[2];
            uint[] keyWords = new uint[4];
            for (int i = 0; i < 2; i++)
                block[i] = readUInt32(data, offset + i * 4);
            for (int i = 0; i < 4; i++)
                keyWords[i] = readUInt32(key, offset + i * 4);
            encipher(block, keyWords);
            for (int i = 0; i < 2; i++)
                writeUInt32(block[i], data, i * 4);
        }

        /// <summary>
        /// Only the low 5 bits select the symbol. For example, 37 % 32 = 5.
        /// </summary>
        internal static byte toBase32Char(byte c) {
            byte base32c = (byte)(c % 32);
            return base32Map[base32c];
        }
        /// <summary>
        /// Folds ASCII a–z to upper case, maps 'I' and 'L' to ASCII '1' and 'O' to ASCII '0', then
        /// returns the table index. It returns -1 for anything not in the table.
        /// </summary>
        internal static sbyte fromBase32Char(byte c) {
            if (c >= 97 && c <= 122) c -= 32;
            if (c == 'I') c = 49;
            if (c == 'L') c = 49;
            if (c == 'O') c = 48;
            for (sbyte i = 0; i < 32; i++) {
                if (c == base32Map[i]) {
                    return i;
                }
            }
            return -1;
        }
        internal static byte toUpper(byte c) {
            if (c >= 97 && c <= 122) c -= 32;
            return c;
        }
        /// <summary>
        /// Compacts a zero-terminated buffer in place: valid symbols are rewritten in canonical
        /// form and invalid ones are dropped. The buffer must contain a 0 byte, or indexing runs
        /// past its end. For example, "ab-c\0" becomes "ABC\0" and the method returns 3.
        /// </summary>
        internal static int normalizeBase32(byte[] dest, int inputPointer) {
            int i = inputPointer;
            int outputPointer = inputPointer;
            while (dest[i] != 0) {
                sbyte temp = fromBase32Char(dest[i]);
                if (-1 != temp) {
                    dest[outputPointer++] = toBase32Char((byte)temp);
                }
                else
                    dest[i] = 0;
                i++;
            }
            // Clears the tail left over after dropped characters, so the result stays
            // zero-terminated.
            for (int j = outputPointer; j < i; j++)
                dest[j] = 0;
            int decodedLength = outputPointer - inputPointer;
            return decodedLength;
        }
        /// <summary>
        /// Zero-pads the input in the caller's array to a multiple of 5 bytes, which needs room for
        /// the padding plus a terminator. Each 5 bytes become 8 symbols once q has been called with
        /// the bit count. For example, length 8 is padded to 10 and gives 16 symbols plus a 0
        /// terminator.
        /// </summary>
        internal static byte[] encodeBase32(byte[] array, int length) {
            while (length % 5 != 0)
                array[length++] = 0;
            array[length] = 0;
            int b32length = (length / 5) * 8;
            byte[] b32out = new byte[b32length + 1];
            int i;
            for (i = 0; i < length; i++)
                b32out[i] = array[i];
            q(b32out, length * 8);
            for (i = 0; i < b32length; i++)
                b32out[i] = toBase32Char(b32out[i]);
            b32out[b32length] = 0;
            return b32out;
        }

        /// <summary>
        /// Adds (first - 48) + (second - 48) to each of the first 16 bytes, wrapping modulo 256.
        /// With 78 and 88 that is 30 + 40 = 70.
        /// </summary>
        protected internal static void shiftBytes(byte[] data, byte first, byte second) {
            for (int i = 0; i < 16; i++)
                data[i] = (byte)(data[i] + (first - 48) + (second - 48));
        }

        /// <summary>
        /// Encodes 8 bytes of l's result, which gives 16 symbols. Writing 0 at index 12 keeps only
        /// the first 12 symbols.
        /// </summary>
        internal static byte[] computeCode(byte[] data, byte[] salt, byte[] key) {
            byte[] t = l(data, salt, key);
            t = encodeBase32(t, 8);
            t[12] = 0;
            return t;
        }

        /// <summary>
        /// The expected code is copied up to its first 0 and normalized, so lower case, look-alike
        /// letters and separators compare the same as the canonical form. It returns 1 if the code
        /// is shorter than 12 symbols, 2 on the first mismatch, 3 if it is longer than 12, and 0 if
        /// it matches.
        /// </summary>
        public static int verifyCode(byte[] data, byte[] productId, byte[] expectedCode, byte[] key) {
            byte[] expected = new byte[31];
            int ii = 0;
            while (ii < expectedCode.Length && expectedCode[ii] != 0) {
                expected[ii] = expectedCode[ii];
                ii++;
            }
            expected[ii] = 0;
            normalizeBase32(expected, 0);
            byte[] computed = computeCode(data, productId, key);
            bool allEmpty = true;
            ii = 0;
            while (ii < 12) {
                if (expected[ii] != 0)
                    allEmpty = false;
                if (expected[ii] == 0)
                    return 1;
                if (expected[ii] != computed[ii])
                    return 2;
                ii++;
            }
            if (expected[12] != 0)
                return 3;
            if (allEmpty)
                return 4;
            else return 0;
        }

        /// <summary>
        /// The hostname, cut to 15 characters, is placed after an 'A' marker in a zero-filled
        /// 100-byte buffer. The first 8 symbols of its code with an empty salt are returned. If
        /// name lookup fails, the fixed text "00000000" is returned instead.
        /// </summary>
        public static ipw61s getSystemId() {
            byte[] hardware = new byte[100];
            byte[] hostname;
            ipw61s ss;
            try {
                ss = ipw61s.make(System.Net.Dns.GetHostName());
                if (ss.length() > 15)
                    ss = ipw61s.make(ss.substring(0, 15));
                hostname = ss.getBytes();
            }
            catch (Exception) {
                return ipw61s.make("00000000");
            }
            ipw61v.arraycopy(hostname, 0, hardware, 1, hostname.Length);
            hardware[0] = (byte)'A';
            byte[] systemKey = Encoding.ASCII.GetBytes("PLACEHOLDER_KEY!");
            byte[] h = computeCode(hardware, new byte[0], systemKey);
            return new ipw61s(h, 0, 8);
        }

        /// <summary>
        /// Returns 17 for a null key or one with fewer than 128 bytes before its last byte, and 18
        /// if the first byte is 0. Byte 64 is zeroed after n is applied.
        /// </summary>
        public static int validateLicense(byte[] license, byte[] productCode, int version) {
            if (license == null) return 17;
            int licenseSize = license.Length - 1;
            if (licenseSize < 128) return 17;
            license = n(license, 128);
            license[64] = 0;
            if (license[0] == 0) return 18;
            byte[] licenseData = new byte[40];
            byte[] productId = new byte[9];
            byte[] expectedCode = new byte[16];
            int i;
            // Field layout: bytes 0–39 are the checked data, 40–48 the product id, and 50–61 the
            // 12-symbol code.
            for (i = 0; i < 40; i++)
                licenseData[i] = license[i];
            for (i = 40; i < 49; i++)
                productId[i - 40] = license[i];
            for (i = 50; i < 62; i++)
                expectedCode[i - 50] = license[i];
            int result = verifyCode(licenseData, productId, expectedCode, productCode);
            if (result != 0)
                return result;
            // Byte 5 is the type letter. Unknown types give 10.
            byte licenseType = toUpper(license[5]);
            if (!isKnownLicenseType(licenseType))
                return 10;
            // Non-portable keys must carry this machine's 8-symbol id in bytes 40–47, otherwise
            // the result is 20; they then go through the date check.
            if (!isPortableType(licenseType)) {
                byte[] systemId = getSystemId().getBytes();
                for (i = 0; i < 8; i++)
                    if (systemId[i] != license[40 + i])
                        return 20;
                return checkValidity(license);
            }
            else if (isVersionBoundType(licenseType)) {
                // Bytes 6 and 7 are two ASCII digits. For example, '0' and '6' give 6, which must
                // equal version, otherwise the result is 11.
                if (version != 10 * (license[6] - 48) + license[7] - 48)
                    return 11;
                else return 0;
            }
            return 0;
        }
        /// <summary>
        /// Modifies the caller's array: the last byte is set to 0 and the buffer is normalized in
        /// place, so the positions below refer to the normalized text. Dates are counted in
        /// approximate days (365 per year, 30 per month). For example, month 03, day 15 and year 24
        /// give 8760 + 90 + 15 = 8865. With a validity of 30, the result is 9 once today's count
        /// exceeds 8895 and 12 while it is below 8835.
        /// </summary>
        public static int checkValidity(byte[] license) {
            license[license.Length - 1] = 0;
            normalizeBase32(license, 0);
            if (isExpiringType(license[5])) {
                int validity = 10 * (license[12] - 48) + (license[13] - 48);
                DateTime cal = DateTime.Now;
                int cur = 365 * (cal.Year - 2000) + 30 * cal.Month + cal.Day;
                int gen = 365 * (10 * (license[10] - 48) + (license[11] - 48)) + 30 * (10 * (license[6] - 48) + (license[7] - 48)) + (10 * (license[8] - 48) + (license[9] - 48));
                if (cur > gen + validity) return 9;
                else if (cur < gen - validity) return 12;
            }
            return 0;
        }
    }

    internal class ipw61c8 : ipw61b3 {
        /// <summary>
        /// Copies a fixed 16-byte ASCII constant into key. A nonzero shift adds 70 to each byte
        /// through shiftBytes.
        /// </summary>
        private static void writeProductCode(byte[] key, int shift) {
            byte[] code = Encoding.ASCII.GetBytes("PRODUCT_CODE_KEY");
            for (int ii = 0; ii < 16; ii++)
                key[ii] = code[ii];
            if (shift != 0)
                ipw61b3.shiftBytes(key, 78, 88);
        }
        private static void getProductCode(byte[] key) {
            writeProductCode(key, 1);
        }

        internal static void checkLicense(int version, Type c, string userkey) {
            // A NUL is appended before conversion, because the byte-level checks stop at the first
            // 0.
            checkLicense(version, c, ipw61b2.t(ipw61s.make(userkey + "\0")));
        }
        internal static void checkLicense(int version, Type c, byte[] userkey) {
            // Starts at 18, so a null key is reported the same way as a key whose first byte is 0.
            int res = 18;
            if (userkey != null) {
                // The key has 17 bytes; only 16 are filled, so the last stays 0.
                byte[] key = new byte[17];
                getProductCode(key);
                res = ipw61b3.validateLicense(userkey, key, version);
            }
            string ss = "IP*Works! V6 (" + c + " component). Could not find a valid license.";
            // Any nonzero result shows a modal Windows Forms message box. The method returns
            // normally in both cases and throws nothing of its own.
            if (res != 0) {
                ss = ss + "\r\nThis application uses an evaluation version of IP*Works!. ";
                ss = ss + "You may test it for a period of 30 days as specified in the Licensing ";
                ss = ss + "Agreement.  Further use requires a license.  For more information, ";
                ss = ss + "please visit www.vendor.example.";
                System.Windows.Forms.MessageBox.Show(ss);
            }
        }
    }
}

/*
 * Percent-encodes every character except ASCII letters, digits included, as two uppercase hex
 * digits of (byte)ch. For example, "a b1" becomes "a%20b%31", and only the low byte of a character
 * above 0xFF is written.
 */
namespace nsoftware.core.j2cs{
    class ipw61i {
        internal static string a(string s) {
            string result = "";
            int i;
            for (i = 0; i < s.Length; i++) {
                char ch = s[i];
                if (((ushort)ch >= 0x61 && (ushort)ch <= 0x7AL) || ((ushort)ch >= 0x41 && (ushort)ch <= 0x5AL)) {
                    result = result + ch;
                } else {
                    result = result + '%';
                    result = result + ((byte)ch).ToString("X2");
                }
            }
            string databag = result;
            return databag;
        }
    }
}

/*
 * String and byte conversions through ipw61b2. The Dns text indexers use b to decode record bytes.
 */
namespace nsoftware.core.j2cs {
    class ipw61p {
        public static byte[] a(string _s) {
            byte[] databag = ipw61b2.t(ipw61s.e(_s));
            return databag;
        }
        public static string b(byte[] _b) {
            string databag = ipw61s.c(ipw61b2.h(_b));
            return databag;
        }
    }
}

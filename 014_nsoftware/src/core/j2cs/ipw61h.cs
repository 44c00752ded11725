/*
 * Resolves host strings to IPAddress values: an IP literal is parsed directly, a name is resolved,
 * and an empty string falls back to the local host name. It can also turn an address into four
 * bytes.
 */
using System;
using System.Net;


namespace nsoftware.core.j2cs {
    internal class ipw61h {
        internal static IPAddress b(ipw61s _s) {
            ipw61s s;

            // An empty string means the local machine, so c() below asks for the address of this
            // host's own name.
            if (_s.s() > 0) s = _s; else s = ipw61s.e(System.Net.Dns.GetHostName());

            IPAddress databag = a(s);

            return databag;
        }


        private static IPAddress a(ipw61s _s) {
            IPHostEntry y;
            IPAddress z;
            try {
                z = IPAddress.Parse(ipw61s.c(_s));
            } catch (Exception) {
                // Reached only when Parse fails. The first resolved address wins, and an empty
                // list throws ipw61b.
                y = Dns.Resolve(ipw61s.c(_s));
                if (y.AddressList.Length > 0) {
                    z = y.AddressList[0];
                } else {
                    throw new ipw61b();
                }
            }

            return z;
        }

        internal static IPAddress c() {
            IPAddress databag = b(ipw61s.e(""));
            return databag;
        }

        internal static byte[] d(IPAddress _addr) {
            byte [] addr = new byte[4];
            uint a = (uint) _addr.Address;
            int i;
            for (i = 0; i < 4; i++) {
                addr[i] = (byte) (a & 0xFF);
                a >>= 8;
            }
            byte[] databag = addr;
            return databag;
        }
    }
}

using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {
    /// <summary>
    /// Base of the DNS client (ipw61n): the UDP port aimed at a DNS server and port, with the
    /// running request id (c). The server defaults to the first "nameserver" of /etc/resolv.conf
    /// (the device took it from its network settings).
    /// </summary>
    internal class ipw61d8 : ipw61r {
        protected internal int c = 1;
        private ipw61s dnsServer = ipw61s.e("");
        private int dnsPort = 53;

        internal ipw61d8(object parent, object context) : base(parent, context) {
            try {
                dn(dnsPort);
                foreach (string line in System.IO.File.ReadAllLines("/etc/resolv.conf")) {
                    string[] words = line.Trim().Split(new char[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                    if (words.Length > 1 && words[0] == "nameserver") {
                        o(ipw61s.e(words[1]));
                        break;
                    }
                }
            } catch (Exception) {
            }
        }

        /// <summary>DNS server address.</summary>
        internal ipw61s ej() { return dnsServer; }
        public void o(ipw61s host) {
            t(host);
            dnsServer = host ?? ipw61s.e("");
        }

        /// <summary>DNS server port.</summary>
        internal int em() { return dnsPort; }
        internal void c6(int port) {
            dn(port);
            dnsPort = port;
        }

        /// <summary>Id of the next request.</summary>
        internal int en() { return c; }
        internal void c7(int id) { c = id & 32767; }

        /// <summary>True while no query is open.</summary>
        internal bool eo() { return !c2(); }
    }
}

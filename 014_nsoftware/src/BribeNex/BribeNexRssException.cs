/*
 * Exception type that adds nothing to BribeNexException; each of its four constructors, including
 * the internal one taking an ipw61bn, hands its arguments to the base.
 */
using System;

namespace nsoftware.BribeNex {

    public class BribeNexRssException : BribeNexException {

        public BribeNexRssException() : base() {
        }

        public BribeNexRssException(string msg) : base(msg) {
        }

        public BribeNexRssException(string msg, Exception e) : base(msg, e) {
        }

        internal BribeNexRssException(nsoftware.core.ipw61bn e) : base(e) {
        }

    }

}

/*
 * Subclasses BribeNexException with no state of its own, so the constructors only forward their
 * message, inner exception or ipw61bn to the base constructors.
 */
using System;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex{
    public class BribeNexFilemailerException: BribeNexException {
        public BribeNexFilemailerException() {}
        public BribeNexFilemailerException(string msg) : base(msg) {}
        public BribeNexFilemailerException(string msg, System.Exception e) : base(msg, e) {}

        internal BribeNexFilemailerException(ipw61bn e) : base(e) {}
    }
}

/*
 * Exception type derived from BribeNexException; its three public constructors pass their
 * arguments unchanged to the base, and an internal one accepts an ipw61bn.
 */
namespace nsoftware.BribeNex
{
    using System;
    using nsoftware.core;
    using nsoftware.core.j2cs;
    
    public class BribeNexSnmpmgrException : BribeNexException
    {
        public BribeNexSnmpmgrException() : base()
        {}
        
        public BribeNexSnmpmgrException(String msg) : base(msg)
        {}

        
        public BribeNexSnmpmgrException(String msg, Exception e) : base(msg, e)
        {}

        internal BribeNexSnmpmgrException(ipw61bn e) : base(e)
        {}
    }
}

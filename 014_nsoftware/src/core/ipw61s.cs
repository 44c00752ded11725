/*
 * Exception type for the tag-length-value decoder and encoder, built from a numeric code and an
 * optional message; when no message was given, da fills one in from the code on first request and
 * keeps it.
 */
namespace nsoftware.core
{
    // Error raised while encoding or decoding tag-length-value data. (Named apart from the string
    // class j2cs.ipw61s, whose short name the core files use.)
    internal class BerException : ipw61bn
    {
        internal BerException(int code, j2cs.ipw61s message) : base(code, message)
        {
        }

        internal BerException(int code) : base(code, (j2cs.ipw61s)null)
        {
        }

        public override j2cs.ipw61s da()
        {
            if (om == null)
            {
                // Codes 445, 446, 447 and 305 get fixed texts; any other code defers to the base
                // class's da.
                switch (ol)
                {
                    case 445:
                        om = j2cs.ipw61s.e("Error encoding.");
                        break;
                    case 446:
                        om = j2cs.ipw61s.e("Error decoding.");
                        break;
                    case 447:
                        om = j2cs.ipw61s.e("No more data.");
                        break;
                    case 305:
                        om = j2cs.ipw61s.e("Unsupported version.");
                        break;
                    default:
                        base.da();
                        break;
                }
            }
            return om;
        }
    }
}

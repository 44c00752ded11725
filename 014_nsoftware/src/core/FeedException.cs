/*
 * Carries a numeric feed error code and an optional message on top of ipw61bn, and supplies
 * default texts for codes 230 to 234. The section ToXml methods throw code 234 with their own
 * message naming the missing field.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    internal class FeedException : ipw61bn
    {
        internal FeedException(int code)
            : base(code, (ipw61s)null)
        {
        }

        internal FeedException(int code, ipw61s message)
            : base(code, message)
        {
        }

        public override ipw61s da()
        {
            // om is filled only while it is still null, and then om is returned. ol picks one of
            // the five texts, and any code outside 230 to 234 goes to base.da() instead.
            if (null == this.om)
            {
                switch (this.ol)
                {
                    case 230:
                        this.om = ipw61s.e("Invalid RSS version.");
                        break;
                    case 231:
                        this.om = ipw61s.e("Array size cannot be negative.");
                        break;
                    case 232:
                        this.om = ipw61s.e("Invalid array index.");
                        break;
                    case 233:
                        this.om = ipw61s.e("Invalid property name.");
                        break;
                    case 234:
                        this.om = ipw61s.e("A field required by the current feed version is missing.");
                        break;
                    default:
                        base.da();
                        break;
                }
            }

            ipw61s message = this.om;
            return message;
        }
    }
}

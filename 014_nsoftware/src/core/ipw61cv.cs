/*
 * Exception carrying an integer code, thrown with 335 by the filter parser; da() maps known codes
 * to fixed message texts and builds the text only when it is first requested.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core {

    internal class ipw61cv : ipw61bn {
        internal ipw61cv(int A_0) : base(A_0, null) {
        }

        public override ipw61s da() {
            // Builds the text only while om is null, so later calls reuse it; codes 331 to 336 and
            // 7301 have texts here, any other code goes to base.da(), and om is returned with
            // whatever that call left in it.
            if (om == null) {
                switch (ol) {
                    case 331: {
                        om = ipw61s.e("Bad attribute index.");
                        break;
                    }
                    case 332: {
                        om = ipw61s.e("Attribute count too large.");
                        break;
                    }
                    case 333: {
                        om = ipw61s.e("Invalid action code.");
                        break;
                    }
                    case 334: {
                        om = ipw61s.e("Busy performing current action.");
                        break;
                    }
                    case 335: {
                        om = ipw61s.e("Error in filter.");
                        break;
                    }
                    case 336: {
                        om = ipw61s.e("Protocol error.");
                        break;
                    }
                    case 7301: {
                        om = ipw61s.e("Index out of range.");
                        break;
                    }
                    default: {
                        base.da();
                        break;
                    }
                }
            }
            return om;
        }
    }

}

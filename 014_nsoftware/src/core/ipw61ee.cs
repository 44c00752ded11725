/*
 * Exception for parser and tree errors that fills in its message text only when da is first
 * called. The constructor passes a null message, and da picks the text by code ol for 10201 and
 * 202 to 210, leaving other codes to ipw61bn's own da.
 */
namespace nsoftware.core {
    using nsoftware.core.j2cs;

    internal class ipw61ee : ipw61bn {
        internal ipw61ee(int A_0) : base(A_0, (ipw61s)null) {
        }

        /// <summary>
        /// Works only while om is null, so a message that is already set is returned as it is and
        /// the code is not remapped again.
        /// </summary>
        public override ipw61s da() {
            if (om == null) {
                switch (ol) {
                // 10201 gets the text for unbalanced tags and ol is rewritten to 201, so it reads
                // 201 from then on.
                case 10201:
                    om = nsoftware.core.j2cs.ipw61s.e("Unbalanced element tag.");
                    ol = 201;
                    break;
                case 202:
                    om = nsoftware.core.j2cs.ipw61s.e("Unknown element prefix (can't find namespace).");
                    break;
                case 203:
                    om = nsoftware.core.j2cs.ipw61s.e("Unknown attribute prefix (can't find namespace).");
                    break;
                case 204:
                    om = nsoftware.core.j2cs.ipw61s.e("Invalid XML markup.");
                    break;
                case 205:
                    om = nsoftware.core.j2cs.ipw61s.e("Invalid end state for parser..");
                    break;
                case 206:
                    om = nsoftware.core.j2cs.ipw61s.e("Document contains unbalanced elements.");
                    break;
                case 207:
                    om = nsoftware.core.j2cs.ipw61s.e("Invalid XPath.");
                    break;
                case 208:
                    om = nsoftware.core.j2cs.ipw61s.e("No such child.");
                    break;
                case 209:
                    om = nsoftware.core.j2cs.ipw61s.e("Top element does not match start of path.");
                    break;
                case 210:
                    om = nsoftware.core.j2cs.ipw61s.e("DOM tree unavailable (set BuildDOM to true and reparse).");
                    break;
                // Code 201 itself also lands here, since only 10201 has its own case; the base
                // call's return value is dropped and om is returned as the base call left it.
                default:
                    base.da();
                    break;
                }
            }
            return om;
        }
    }
}

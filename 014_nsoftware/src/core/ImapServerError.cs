/*
 * Passes its code and description straight to the ipw61bn base and adds nothing.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core {
   internal class ImapServerError : ipw61bn {

      internal ImapServerError(int code, ipw61s description) : base(code, description) {
      }	
   }

}

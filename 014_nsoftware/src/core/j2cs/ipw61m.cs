/*
 * Exception with the fixed message "Socket IO interrupted.", thrown when ipw61n's accept poll
 * times out.
 */
using System;

namespace nsoftware.core.j2cs{
    class ipw61m : System.Exception {
        internal ipw61m() : base("Socket IO interrupted."){
            return;
        }
    }
}

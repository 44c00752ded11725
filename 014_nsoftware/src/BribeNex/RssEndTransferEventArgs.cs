/*
 * Event-args class with no fields or properties beyond System.EventArgs.
 */
using System;

namespace nsoftware.BribeNex {
    public class RssEndTransferEventArgs : System.EventArgs {

        public RssEndTransferEventArgs() {
        }

    }

}

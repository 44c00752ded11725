/*
 * Empty event arguments: only the firing of the event carries meaning.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  public class NntpStartTransferEventArgs : EventArgs {
  }
}

using System;
using nsoftware;
using nsoftware.core;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnReadyToSend</b> event of Mcast component.</summary>
  public   class McastReadyToSendEventArgs : EventArgs {
    /// <summary>
    /// Carries no data; the event itself is the signal.
    /// </summary>
    public McastReadyToSendEventArgs() {
    }

  }
}

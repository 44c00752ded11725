namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  
  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetReadyToSendEventArgs : EventArgs
  {
    /// <summary>
    /// Carries no data; the event itself is the signal to send again.
    /// </summary>
    public TelnetReadyToSendEventArgs(){}
  }
}

using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  /// Protocol trace data; Direction is 0 for a sent line and 1 for a received one.
  /// </summary>
  public class NntpPITrailEventArgs : EventArgs {

    internal int _Direction;
    internal string _Message;

    /// <summary>
    ///   Indicates whether the message was sent (0) or received (1)
    /// </summary>
    public int Direction {
      get {
        return _Direction;
      }
    }

    public string Message {
      get {
        return _Message;
      }
    }

  }
}

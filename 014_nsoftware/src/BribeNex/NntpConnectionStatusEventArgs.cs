using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  /// Data for each connection event; the fields are filled by the assembly before the event fires.
  /// </summary>
  public class NntpConnectionStatusEventArgs : EventArgs {

    internal string _ConnectionEvent;
    internal int _StatusCode;
    internal string _Description;

    /// <summary>
    ///   The connection event that occurred.
    ///
    ///  <para> This parameter indicates the connection event that fired this event.</para>
    /// </summary>
    public string ConnectionEvent {
      get {
        return _ConnectionEvent;
      }
    }

    /// <summary>
    ///   The status code returned by the NNTP Server.
    ///
    ///  <para> This parameter contains the status code returned by the NNTP Server during the connection process.</para>
    /// </summary>
    public int StatusCode {
      get {
        return _StatusCode;
      }
    }

    /// <summary>
    ///   The text description of the operation being attempted.
    ///
    ///  <para> This parameter contains the text description of the status code.</para>
    /// </summary>
    public string Description {
      get {
        return _Description;
      }
    }

  }
}

using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  /// ErrorCode holds either a server status code or a special code for problems such as a failed
  /// connection.
  /// </summary>
  public class NntpErrorEventArgs : EventArgs {

    internal int _ErrorCode;
    internal string _Description;

    /// <summary>
    ///   The error code that was returned from the NNTP Server.
    ///
    ///  <para> This parameter contains the status code that was returned from the NNTP Server that caused the error. It can also be
    ///  a special code used to indicate other errors such as connection problems. Refer to the description field for additional information.</para>
    /// </summary>
    public int ErrorCode {
      get {
        return _ErrorCode;
      }
    }

    /// <summary>
    ///   The error message that was returned from the NNTP Server.
    ///
    ///  <para> This parameter contains the error message that was returned from the NNTP Server.</para>
    /// </summary>
    public string Description {
      get {
        return _Description;
      }
    }

  }
}

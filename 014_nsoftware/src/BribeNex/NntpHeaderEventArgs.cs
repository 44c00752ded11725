using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  /// One header field and its value; Field is the only way to tell headers apart when every header
  /// is requested.
  /// </summary>
  public class NntpHeaderEventArgs : EventArgs {

    internal string _Field;
    internal string _Value;

    /// <summary>
    ///   The header field.
    ///
    ///  <para> This parameter contains the name of the header field that was just retrieved from the server. This value is important
    ///  because it is used when SearchHeader is set to All, since it's the only way you can be sure of a header's field and value.</para>
    /// </summary>
    public string Field {
      get {
        return _Field;
      }
    }

    /// <summary>
    ///   The value of the header.
    ///
    ///  <para> This parameter contains the value of the header field that was just retrieved.</para>
    /// </summary>
    public string Value {
      get {
        return _Value;
      }
    }

  }
}

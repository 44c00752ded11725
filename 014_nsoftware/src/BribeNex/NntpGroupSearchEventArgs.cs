using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  /// One search match: the article number and the header value that matched the pattern.
  /// </summary>
  public class NntpGroupSearchEventArgs : EventArgs {

    internal int _ArticleNumber;
    internal string _Header;

    /// <summary>
    ///   The article number of the found headers.
    ///
    ///  <para> This parameter contains the article number for which headers were found, as requested by the SearchPattern and SearchHeader
    ///  arguments. To retrieve the full headers for this entry, the current headers can be cleared with GetHeader("") method, and then the
    ///  full headers retrieved using that method overload and ArticleNumber.</para>
    /// </summary>
    public int ArticleNumber {
      get {
        return _ArticleNumber;
      }
    }

    /// <summary>
    ///   The value of the header which matched the SearchPattern value in the GroupSearch method call.
    ///
    ///  <para> This parameter contains the value of the header which matched the SearchPattern value in the GroupSearch method call.</para>
    /// </summary>
    public string Header {
      get {
        return _Header;
      }
    }

  }
}

using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  /// One piece of article text, plus a running byte total counted from the start of the transfer.
  /// </summary>
  public class NntpTransferEventArgs : EventArgs {

    /// <summary>
    /// The total includes line endings and the end-of-article marker.
    /// </summary>
    internal long _BytesTransferred;
    internal byte[] _TextB;
    /// <summary>
    /// False when a line longer than 1000 characters was split across several events.
    /// </summary>
    internal bool _EOL;

    /// <summary>
    ///   The number of bytes transferred from the beginning of the operation.
    ///
    ///  <para> This parameter contains the total number of bytes transferred since the beginning of the article send or retrieval. This
    ///  includes line termination characters and the terminating end-of-article stream in stream data.</para>
    /// </summary>
    public long BytesTransferred {
      get {
        return _BytesTransferred;
      }
    }

    /// <summary>
    ///   The line of article text being sent or received.
    ///
    ///  <para> This parameter contains the text being sent or received. Each line contains at most 998 characters (excluding the CRLF). The
    ///  number of characters on a complete line (including the CRLF) is bounded by 1000 characters. According to the NNTP RFC 977, any line
    ///  which exceeds 998 characters is considered a protocol error. In such cases, the text will be divided into several
    ///  TRANSFER event firings.</para>
    /// </summary>
    public byte[] TextB {
      get {
        return _TextB;
      }
    }

    /// <summary>
    /// Decodes TextB again on each read; use TextB when the raw bytes matter.
    /// </summary>
    public string Text {
      get {
        return ipw61p.b(TextB);
      }
    }

    /// <summary>
    ///   True if the current line is completed, otherwise false.
    ///
    ///  <para> This parameter indicates whether the last character in the transferred data is the EOL character. As before, according
    ///  to RFC 977, no line (including termination character) may be longer than 1000 characters. In the cases where this maximum length
    ///  is exceeded, for example in huge articles, the EOL will be false.</para>
    /// </summary>
    public bool EOL {
      get {
        return _EOL;
      }
    }

  }
}

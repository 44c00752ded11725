using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  /// Overview data for one article; a missing text header gives the empty string, and a missing
  /// size or line count gives 0.
  /// </summary>
  public class NntpGroupOverviewEventArgs : EventArgs {

    internal int _ArticleNumber;
    internal string _Subject;
    internal string _From;
    /// <summary>
    /// Servers may leave this empty in overview data.
    /// </summary>
    internal string _ArticleDate;
    internal string _MessageId;
    internal string _References;
    /// <summary>
    /// Byte count taken from the :bytes item, or 0 if absent.
    /// </summary>
    internal int _ArticleSize;
    internal int _ArticleLines;
    /// <summary>
    /// A comma-separated list; its contents depend on the server.
    /// </summary>
    internal string _OtherHeaders;

    /// <summary>
    ///   The article number of the current article.
    ///
    ///  <para> This article number is the same value that was passed in as the ArticleNumber parameter of the GetHeaders method.</para>
    /// </summary>
    public int ArticleNumber {
      get {
        return _ArticleNumber;
      }
    }

    /// <summary>
    ///   The subject found in the Subject header of the current article.
    ///
    ///  <para> This article subject is the text found in the Subject header of the article. Since this header is required by RFC 2980, this
    ///  should be present in all articles. If not found, this will return the empty string.</para>
    /// </summary>
    public string Subject {
      get {
        return _Subject;
      }
    }

    /// <summary>
    ///   The poster of the article, as found in the From header of the current article.
    ///
    ///  <para> This article poster is the text found in the From header of the article. Since this header is required by RFC 2980, this
    ///  should be present in all articles. If not found, this will return the empty string.</para>
    /// </summary>
    public string From {
      get {
        return _From;
      }
    }

    /// <summary>
    ///   The date when the article was posted, as found in the DATE header of the current article.
    ///
    ///  <para> This date is currently not returned by the NNTP Server. However, some servers may return the required headers in individual
    ///  GetHeaders method calls.</para>
    /// </summary>
    public string ArticleDate {
      get {
        return _ArticleDate;
      }
    }

    /// <summary>
    ///   The Message Id of the current article.
    ///
    ///  <para> This article MessageID is a unique article identifier as found in the Message-ID header. Since this header is required by
    ///  RFC 2980, this should be present in all articles. If not found, this will return the empty string.</para>
    /// </summary>
    public string MessageId {
      get {
        return _MessageId;
      }
    }

    /// <summary>
    ///   The references to this article as found in the REFERENCES header.
    ///
    ///  <para> This article reference is should be the Message-ID of the article which this article is a reply to. If not found, this
    ///  will return the empty string.</para>
    /// </summary>
    public string References {
      get {
        return _References;
      }
    }

    /// <summary>
    ///   The size of the article in bytes.
    ///
    ///  <para> This parameter contains the size of the article in bytes as specified in the :bytes metadata item. Since this header is
    /// required by RFC 2980, this should be present in all articles. If not found, this will return 0.</para>
    /// </summary>
    public int ArticleSize {
      get {
        return _ArticleSize;
      }
    }

    /// <summary>
    ///   The number of lines of the article.
    ///
    ///  <para> This parameter contains the size the number of lines of the article as specified in the :lines metadata item. Since this
    /// header is required by RFC 2980, this should be present in all articles. If not found, this will return 0.</para>
    /// </summary>
    public int ArticleLines {
      get {
        return _ArticleLines;
      }
    }

    /// <summary>
    ///   This parameter contains additional headers found in the news article.
    ///
    ///  <para> This is a comma-separated list of additional headers that have been found in the article and sent by the NNTP Server. These
    ///  headers will be dependant on the newsgroup's capabilities.</para>
    /// </summary>
    public string OtherHeaders {
      get {
        return _OtherHeaders;
      }
    }

  }
}

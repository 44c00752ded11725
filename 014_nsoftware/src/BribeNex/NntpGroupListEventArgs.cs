using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {

  /// <summary>
  /// One listed newsgroup; FirstArticle and LastArticle give the range of article numbers for
  /// Group.
  /// </summary>
  public class NntpGroupListEventArgs : EventArgs {

    internal string _Group;
    internal int _FirstArticle;
    internal int _LastArticle;
    /// <summary>
    /// False means the server does not accept posts to this group.
    /// </summary>
    internal bool _CanPost;

    /// <summary>
    ///   The newsgroup name.
    ///
    ///  <para> This parameter contains the news group name which the GroupLIST event is firing for. This value will be part of the listing
    ///  returned by the ListGroups method, along with the FirstArticle, and LastArticle numbers.</para>
    /// </summary>
    public string Group {
      get {
        return _Group;
      }
    }

    /// <summary>
    ///   The number of the first article in the newsgroup.
    ///
    ///  <para> This parameter contains the first article number in the newsgroup, FirstArticle will always be lower than LastArticle. This
    ///  value will be part of the listing returned by the ListGroups method, along with the Group name and LastArticle number.</para>
    /// </summary>
    public int FirstArticle {
      get {
        return _FirstArticle;
      }
    }

    /// <summary>
    ///   The number of the last article in the newsgroup.
    ///
    ///  <para> This parameter contains the last article number in the newsgroup, LastArticle will always be larger than FirstArticle. This
    ///  value will be part of the listing returned by the ListGroups method, along with the Group name and FirstArticle number.</para>
    /// </summary>
    public int LastArticle {
      get {
        return _LastArticle;
      }
    }

    /// <summary>
    ///   True if posting of new news articles to this newsgroup is available, otherwise false.
    ///
    ///  <para> This parameter indicates whether posting new news articles to this newsgroup is possible or not. Some groups will mark the
    ///  posting flag as false, which means that posting to the newsgroup is not possible.</para>
    /// </summary>
    public bool CanPost {
      get {
        return _CanPost;
      }
    }

  }
}

namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the Comment event.
  /// </summary>
  public class XmlpCommentEventArgs : System.EventArgs {
    /// <summary>
    /// Set by the component before the Comment event is raised; callers only get read access.
    /// </summary>
    internal string _Text;
    
    /// <summary>
    ///   The contents of the comment.
    /// </summary>
    public string Text {
      get {
        string retVal = this._Text;
        return retVal;
      }
    }
  }
}

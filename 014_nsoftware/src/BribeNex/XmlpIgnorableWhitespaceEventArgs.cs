namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the IgnorableWhitespace event.
  /// </summary>
  public class XmlpIgnorableWhitespaceEventArgs : System.EventArgs {
    /// <summary>
    /// Set before IgnorableWhitespace is raised; callers only get read access.
    /// </summary>
    internal string _Text;
    
    /// <summary>
    ///   A chunk of whitespace identified as ignorable.
    /// </summary>
    public string Text {
      get {
        string retVal = this._Text;
        return retVal;
      }
    }
  }
}

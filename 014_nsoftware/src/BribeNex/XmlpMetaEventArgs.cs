namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the Meta event.
  /// </summary>
  public class XmlpMetaEventArgs : System.EventArgs {
    /// <summary>
    /// Set before the Meta event is raised; it usually holds "!DOCTYPE".
    /// </summary>
    internal string _Text;
    
    /// <summary>
    ///   The name of the metanotation; mostly will return "!DOCTYPE".
    /// </summary>
    public string Text {
      get {
        string retVal = this._Text;
        return retVal;
      }
    }
  }
}

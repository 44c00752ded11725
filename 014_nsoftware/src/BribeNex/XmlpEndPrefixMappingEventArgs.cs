namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the EndPrefixMapping event.
  /// </summary>
  public class XmlpEndPrefixMappingEventArgs : System.EventArgs {
    /// <summary>
    /// Set before EndPrefixMapping is raised; the prefix it names goes out of scope at this point.
    /// </summary>
    internal string _Prefix;
    
    /// <summary>
    ///   The prefix just ending.
    /// </summary>
    public string Prefix {
      get {
        string retVal = this._Prefix;
        return retVal;
      }
    }
  }
}

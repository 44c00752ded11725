namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the StartPrefixMapping event.
  /// </summary>
  public class XmlpStartPrefixMappingEventArgs : System.EventArgs {
    /// <summary>
    /// Both fields are set before StartPrefixMapping is raised. The prefix stays mapped to URI
    /// until the matching EndPrefixMapping.
    /// </summary>
    internal string _Prefix;
    
    /// <summary>
    ///   The prefix just being mapped.
    /// </summary>
    public string Prefix {
      get {
        string retVal = this._Prefix;
        return retVal;
      }
    }
      internal string _URI;
    
    /// <summary>
    ///   The associated Uniform Resource Identifier.
    /// </summary>
    public string URI {
      get {
        string retVal = this._URI;
        return retVal;
      }
    }
  }
}

namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the Error event.
  /// </summary>
  public class XmlpErrorEventArgs : System.EventArgs {
    /// <summary>
    /// Both fields are set by the component before the Error event is raised; handlers can only
    /// read them.
    /// </summary>
    internal int _ErrorCode;
    
    /// <summary>
    ///   Error code from error.
    /// </summary>
    public int ErrorCode {
      get {
        int retVal = this._ErrorCode;
        return retVal;
      }
    }
      internal string _Description;
    
    /// <summary>
    ///   Error description from error.
    /// </summary>
    public string Description {
      get {
        string retVal = this._Description;
        return retVal;
      }
    }
  }
}

namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the OnError event.
  /// </summary>
  public class WhoisErrorEventArgs : System.EventArgs {
    /// <summary>
    /// Set by the component before OnError is raised; handlers can read it but cannot change it.
    /// </summary>
    internal int _ErrorCode;
    
    /// <summary>
    ///   The error code.
    /// </summary>
    public int ErrorCode {
      get {
        int retVal = this._ErrorCode;
        return retVal;
      }
    }
      /// <summary>
      /// Converted from the core string type when the event is dispatched.
      /// </summary>
      internal string _Description;
    
    /// <summary>
    ///   A description of the error.
    /// </summary>
    public string Description {
      get {
        string retVal = this._Description;
        return retVal;
      }
    }
  }
}

namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the OnDisconnected event.
  /// </summary>
  public class WhoisDisconnectedEventArgs : System.EventArgs {
    /// <summary>
    /// Set by the component before OnDisconnected is raised; there is no public setter.
    /// </summary>
    internal int _StatusCode;
    
    /// <summary>
    ///   The status code returned from the server.
    /// </summary>
    public int StatusCode {
      get {
        int retVal = this._StatusCode;
        return retVal;
      }
    }
      /// <summary>
      /// Converted from the core string type when the event is dispatched.
      /// </summary>
      internal string _Description;
    
    /// <summary>
    ///   The description of the event.
    /// </summary>
    public string Description {
      get {
        string retVal = this._Description;
        return retVal;
      }
    }
  }
}

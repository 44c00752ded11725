namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the OnConnectionStatus event.
  /// </summary>
  public class WhoisConnectionStatusEventArgs : System.EventArgs {
    /// <summary>
    /// All three fields are set by the component before OnConnectionStatus is raised, and callers
    /// only get read access to them.
    /// </summary>
    internal string _ConnectionEvent;
    
    /// <summary>
    ///   The connection status or event.
    /// </summary>
    public string ConnectionEvent {
      get {
        string retVal = this._ConnectionEvent;
        return retVal;
      }
    }
      /// <summary>
      /// Its meaning depends on ConnectionEvent; it may describe either the connection or the
      /// proxy.
      /// </summary>
      internal int _StatusCode;
    
    /// <summary>
    ///   An informational integer describing the connection or proxy status.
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
    ///   An informational string describing the connection or proxy status.
    /// </summary>
    public string Description {
      get {
        string retVal = this._Description;
        return retVal;
      }
    }
  }
}

namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the PI event.
  /// </summary>
  public class XmlpPIEventArgs : System.EventArgs {
    /// <summary>
    /// Set before the PI event is raised; callers only get read access.
    /// </summary>
    internal string _Text;
    
    /// <summary>
    ///   The contents of the PI.
    /// </summary>
    public string Text {
      get {
        string retVal = this._Text;
        return retVal;
      }
    }
  }
}

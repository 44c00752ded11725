namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the EvalEntity event.
  /// </summary>
  public class XmlpEvalEntityEventArgs : System.EventArgs {
    /// <summary>
    /// Holds the entity or character reference that was met in the document.
    /// </summary>
    internal string _Entity;
    
    /// <summary>
    ///   The entity (or character reference) that was referenced.
    /// </summary>
    public string Entity {
      get {
        string retVal = this._Entity;
        return retVal;
      }
    }
      /// <summary>
      /// The only writable member across these args, so a handler can supply a replacement value
      /// for the entity.
      /// </summary>
      internal string _Value;
    
    /// <summary>
    ///   Returns the value of the entity.
    /// </summary>
    public string Value {
      get {
        string retVal = this._Value;
        return retVal;
      }
      set {
        this._Value = value;
      }
    }
  }
}

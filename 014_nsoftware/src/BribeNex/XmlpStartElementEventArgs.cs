namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the StartElement event.
  /// </summary>
  public class XmlpStartElementEventArgs : System.EventArgs {
    /// <summary>
    /// All fields are set by the component before StartElement is raised and have no public
    /// setters.
    /// </summary>
    internal string _Namespace;
    
    /// <summary>
    ///   The namespace.
    /// </summary>
    public string Namespace {
      get {
        string retVal = this._Namespace;
        return retVal;
      }
    }
      internal string _Element;
    
    /// <summary>
    ///   The element's name without prefix or namespace.
    /// </summary>
    public string Element {
      get {
        string retVal = this._Element;
        return retVal;
      }
    }
      /// <summary>
      /// Holds the prefixed form, while Element holds the bare local name.
      /// </summary>
      internal string _QName;
    
    /// <summary>
    ///   The element's qualified (prefixed) name.
    /// </summary>
    public string QName {
      get {
        string retVal = this._QName;
        return retVal;
      }
    }
      /// <summary>
      /// True for a self-closing element, which has no separate closing tag.
      /// </summary>
      internal bool _IsEmpty;
    
    /// <summary>
    ///   True if this is an empty element.
    /// </summary>
    public bool IsEmpty {
      get {
        bool retVal = this._IsEmpty;
        return retVal;
      }
    }
  }
}

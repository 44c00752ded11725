namespace nsoftware.BribeNex {
  using System;
  
  /// <summary>
  ///   The event arguments for the SpecialSection event.
  /// </summary>
  public class XmlpSpecialSectionEventArgs : System.EventArgs {
    /// <summary>
    /// Both fields are set before SpecialSection is raised. A single section may arrive as several
    /// chunks.
    /// </summary>
    internal string _SectionId;
    
    /// <summary>
    ///   The name of the section type, e.g. "CDATA".
    /// </summary>
    public string SectionId {
      get {
        string retVal = this._SectionId;
        return retVal;
      }
    }
      internal string _Text;
    
    /// <summary>
    ///   A chunk of contents from the section.
    /// </summary>
    public string Text {
      get {
        string retVal = this._Text;
        return retVal;
      }
    }
  }
}

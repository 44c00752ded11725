namespace nsoftware.BribeNex {
  using System;
  using nsoftware.core.j2cs;
  
  /// <summary>
  ///   The event arguments for the Characters event.
  /// </summary>
  public class XmlpCharactersEventArgs : System.EventArgs {
    /// <summary>
    /// Raw bytes of the chunk. Text is decoded from these bytes on each read.
    /// </summary>
    internal byte[] _TextB;
    
    /// <summary>
    ///   A chunk of text. Includes any leading whitespace.
    /// </summary>
    public byte[] TextB {
      get {
        byte[] retVal = this._TextB;
        return retVal;
      }
    }
      /// <summary>
    ///   A chunk of text. Includes any leading whitespace.
    /// </summary>
    public string Text {
      get {
        string retVal;
        // Decoded again on every call, so a caller that reads it repeatedly should cache the
        // result.
        retVal = ipw61p.b(this.TextB);
        return retVal;
      }
    }
  }
}

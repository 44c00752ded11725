namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  
  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetDataInEventArgs : EventArgs
  {
    /// <summary>
    /// Raw bytes as received; Text converts them each time it is read.
    /// </summary>
    internal byte[] _TextB;
    /// <summary>
    ///  The text received.
    /// </summary>
    /// <remarks>
    ///   This parameter contains the data received from the remote host.
    /// </remarks>
    public byte[] TextB{get{return _TextB;}}
    /// <summary>
    ///  The text received.
    /// </summary>
    public string Text{get{return core.j2cs.ipw61p.b(TextB);}}

    public TelnetDataInEventArgs(){}
  }
}

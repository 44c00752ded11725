namespace nsoftware.BribeNex{
  using nsoftware.core;
  using nsoftware.core.j2cs;
  using System;
  
  /// <summary>
  /// The event args class for Telnet.
  /// </summary>
  public class TelnetDontEventArgs : EventArgs
  {
    /// <summary>
    /// The remote side asks this side to disable this option.
    /// </summary>
    internal int _OptionCode;
    /// <summary>
    ///  The code of the Telnet option that the remote site is telling this site not to use.
    /// </summary>
    public int OptionCode{get{return _OptionCode;}}

    public TelnetDontEventArgs(){}
  }
}

/*
 * Defines read-only event-argument types for Rexec events, whose internal fields are filled in
 * inside this assembly before handlers run. The Stderr and Stdout types carry raw bytes plus an
 * EOL flag and compute Text from those bytes.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex {
  //event classes
  public class RexecConnectedEventArgs : EventArgs {
    internal int _StatusCode;
    public int StatusCode {      get { int retVal = _StatusCode;
return retVal; }    }
    internal string _Description;
    public string Description {      get { string retVal = _Description;
return retVal; }    }
  }

  public class RexecConnectionStatusEventArgs : EventArgs {
    internal string _ConnectionEvent;
    public string ConnectionEvent {      get { string retVal = _ConnectionEvent;
return retVal; }    }
    internal int _StatusCode;
    public int StatusCode {      get { int retVal = _StatusCode;
return retVal; }    }
    internal string _Description;
    public string Description {      get { string retVal = _Description;
return retVal; }    }
  }

  public class RexecDisconnectedEventArgs : EventArgs {
    internal int _StatusCode;
    public int StatusCode {      get { int retVal = _StatusCode;
return retVal; }    }
    internal string _Description;
    public string Description {      get { string retVal = _Description;
return retVal; }    }
  }

  public class RexecErrorEventArgs : EventArgs {
    internal int _ErrorCode;
    public int ErrorCode {      get { int retVal = _ErrorCode;
return retVal; }    }
    internal string _Description;
    public string Description {      get { string retVal = _Description;
return retVal; }    }
  }

  public class RexecStderrEventArgs : EventArgs {
    /// <summary>
    /// TextB returns the stored array itself, not a copy, so a handler that changes it changes what
    /// later reads see.
    /// </summary>
    internal byte[] _TextB;
    public byte[] TextB {      get { byte[] retVal = _TextB;
return retVal; }    }
    internal bool _EOL;
    public bool EOL {      get { bool retVal = _EOL;
return retVal; }    }
    /// <summary>
    /// Text is recomputed through ipw61p.b on every read, with nothing cached.
    /// </summary>
    public string Text {      get { string retVal = ipw61p.b(TextB);
return retVal; }    }
  }

  public class RexecStdoutEventArgs : EventArgs {
    internal byte[] _TextB;
    public byte[] TextB {      get { byte[] retVal = _TextB;
return retVal; }    }
    internal bool _EOL;
    public bool EOL {      get { bool retVal = _EOL;
return retVal; }    }
    /// <summary>
    /// Computed the same way as RexecStderrEventArgs.Text.
    /// </summary>
    public string Text {      get { string retVal = ipw61p.b(TextB);
return retVal; }    }
  }


}

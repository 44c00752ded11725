/*
 * Declares the Htmlmailer exception type and the argument classes that its events carry.
 */
namespace nsoftware.BribeNex;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using nsoftware.core;
using nsoftware.core.j2cs;

public class BribeNexHtmlmailerException : BribeNexException {
  public BribeNexHtmlmailerException() : base() {
  }
  public BribeNexHtmlmailerException(string msg) : base(msg) {
  }
  public BribeNexHtmlmailerException(string msg, Exception e) : base(msg, e) {
  }
  /// <summary>
  /// Internal, so only code in this assembly can wrap an ipw61bn; the wrapped exception goes to the
  /// BribeNexException constructor.
  /// </summary>
  internal BribeNexHtmlmailerException(ipw61bn e) : base(e) {
  }
}

/// <summary>
/// Each value sits in an internal field behind a get-only property, so handlers can read it but
/// only same-assembly code can fill it.
/// </summary>
public class HtmlmailerConnectionStatusEventArgs : EventArgs {
  internal string _ConnectionEvent;
  public string ConnectionEvent { get { return _ConnectionEvent; } }

  internal int _StatusCode;
  public int StatusCode { get { return _StatusCode; } }

  internal string _Description;
  public string Description { get { return _Description; } }

}

/// <summary>
/// Carries no data; the event itself is the signal.
/// </summary>
public class HtmlmailerEndTransferEventArgs : EventArgs {
}

public class HtmlmailerErrorEventArgs : EventArgs {
  internal int _ErrorCode;
  public int ErrorCode { get { return _ErrorCode; } }

  internal string _Description;
  public string Description { get { return _Description; } }

}

public class HtmlmailerPITrailEventArgs : EventArgs {
  internal int _Direction;
  public int Direction { get { return _Direction; } }

  internal string _Message;
  public string Message { get { return _Message; } }

}

public class HtmlmailerStartTransferEventArgs : EventArgs {
}

/// <summary>
/// Holds only the running byte count, with no data buffer.
/// </summary>
public class HtmlmailerTransferEventArgs : EventArgs {
  internal long _BytesTransferred;
  public long BytesTransferred { get { return _BytesTransferred; } }

}

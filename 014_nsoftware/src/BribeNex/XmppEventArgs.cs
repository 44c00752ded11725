/*
 * Event-argument classes that carry data for the Xmpp events, one class per event. Every value is
 * held in an internal field and exposed through a property, so only code in this assembly can fill
 * it before the event is raised. All properties are read-only except
 * XmppSubscriptionRequestEventArgs.Accept, which a handler can set. Each class has only a public
 * parameterless constructor, so any field left unset keeps its default: 0 for int, null for string
 * and false for bool.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using nsoftware.BribeNex;

namespace nsoftware.BribeNex {
public class XmppBuddyUpdateEventArgs : EventArgs {
  /// <summary>
  /// Left at 0 unless filled before the event is raised, so a handler cannot tell an unset value
  /// from a real index of 0.
  /// </summary>
  internal int _BuddyIdx;

  public int BuddyIdx {
    get {
      int retval = _BuddyIdx;
      return retval;
    }
  }

  public XmppBuddyUpdateEventArgs() {}
}

public class XmppConnectedEventArgs : EventArgs {
  internal int _StatusCode;
  /// <summary>
  /// Null, not empty, when no description was filled in.
  /// </summary>
  internal string _Description;

  public int StatusCode {
    get {
      int retval = _StatusCode;
      return retval;
    }
  }

  public string Description {
    get {
      string retval = _Description;
      return retval;
    }
  }

  public XmppConnectedEventArgs() {}
}

public class XmppConnectionStatusEventArgs : EventArgs {
  /// <summary>
  /// Text naming the connection event, passed through as given; the type defines no fixed set of
  /// values for it.
  /// </summary>
  internal string _ConnectionEvent;
  internal int _StatusCode;
  internal string _Description;

  public string ConnectionEvent {
    get {
      string retval = _ConnectionEvent;
      return retval;
    }
  }

  public int StatusCode {
    get {
      int retval = _StatusCode;
      return retval;
    }
  }

  public string Description {
    get {
      string retval = _Description;
      return retval;
    }
  }

  public XmppConnectionStatusEventArgs() {}
}

public class XmppDisconnectedEventArgs : EventArgs {
  internal int _StatusCode;
  internal string _Description;

  public int StatusCode {
    get {
      int retval = _StatusCode;
      return retval;
    }
  }

  public string Description {
    get {
      string retval = _Description;
      return retval;
    }
  }

  public XmppDisconnectedEventArgs() {}
}

public class XmppErrorEventArgs : EventArgs {
  internal int _ErrorCode;
  internal string _Description;

  public int ErrorCode {
    get {
      int retval = _ErrorCode;
      return retval;
    }
  }

  public string Description {
    get {
      string retval = _Description;
      return retval;
    }
  }

  public XmppErrorEventArgs() {}
}

public class XmppIQEventArgs : EventArgs {
  internal string _Iq;

  public string Iq {
    get {
      string retval = _Iq;
      return retval;
    }
  }

  public XmppIQEventArgs() {}
}

public class XmppMessageInEventArgs : EventArgs {
  internal string _From;
  internal string _Domain;
  internal string _Resource;
  internal string _MessageText;
  /// <summary>
  /// Both MessageText and MessageHTML are filled independently, so a handler should allow for
  /// either one being null or empty.
  /// </summary>
  internal string _MessageHTML;

  public string From {
    get {
      string retval = _From;
      return retval;
    }
  }

  public string Domain {
    get {
      string retval = _Domain;
      return retval;
    }
  }

  public string Resource {
    get {
      string retval = _Resource;
      return retval;
    }
  }

  public string MessageText {
    get {
      string retval = _MessageText;
      return retval;
    }
  }

  public string MessageHTML {
    get {
      string retval = _MessageHTML;
      return retval;
    }
  }

  public XmppMessageInEventArgs() {}
}

public class XmppPITrailEventArgs : EventArgs {
  /// <summary>
  /// Passed through as a plain int; this type gives no meaning to its values.
  /// </summary>
  internal int _Direction;
  internal string _Pi;

  public int Direction {
    get {
      int retval = _Direction;
      return retval;
    }
  }

  public string Pi {
    get {
      string retval = _Pi;
      return retval;
    }
  }

  public XmppPITrailEventArgs() {}
}

public class XmppPresenceEventArgs : EventArgs {
  internal string _User;
  internal string _Domain;
  internal string _Resource;
  /// <summary>
  /// Raw int copied as given; no range is checked here.
  /// </summary>
  internal int _Availability;
  internal string _Status;

  public string User {
    get {
      string retval = _User;
      return retval;
    }
  }

  public string Domain {
    get {
      string retval = _Domain;
      return retval;
    }
  }

  public string Resource {
    get {
      string retval = _Resource;
      return retval;
    }
  }

  public int Availability {
    get {
      int retval = _Availability;
      return retval;
    }
  }

  public string Status {
    get {
      string retval = _Status;
      return retval;
    }
  }

  public XmppPresenceEventArgs() {}
}

public class XmppSubscriptionRequestEventArgs : EventArgs {
  internal string _From;
  internal string _Domain;
  /// <summary>
  /// Starts as false, so a subscription request counts as not accepted unless a handler or the
  /// raising code sets it.
  /// </summary>
  internal bool _Accept;

  public string From {
    get {
      string retval = _From;
      return retval;
    }
  }

  public string Domain {
    get {
      string retval = _Domain;
      return retval;
    }
  }

  public bool Accept {
    get {
      bool retval = _Accept;
      return retval;
    }
    // The only setter among these classes, so a handler can write its decision here after the
    // event is raised.
    set { _Accept = value; }
  }

  public XmppSubscriptionRequestEventArgs() {}
}

/// <summary>
/// Carries no data; the event itself is the signal, and handlers receive an empty EventArgs
/// subclass.
/// </summary>
public class XmppSyncEventArgs : EventArgs {
  public XmppSyncEventArgs() {}
}
}

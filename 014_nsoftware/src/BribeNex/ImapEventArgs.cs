/*
 * Defines the argument objects that Imap passes to its event handlers, one class per event. Each
 * class pairs internal fields with public read-only getters. Imap's callback code creates an
 * instance, writes the fields directly, and then invokes the subscribed delegate. Code outside the
 * assembly can read the values but cannot create or change the objects. The start and end transfer
 * classes carry no data at all.
 */
namespace nsoftware.BribeNex {
  using System;
  using System.ComponentModel;
  using System.ComponentModel.Design;
  using System.Runtime.CompilerServices;
  using System.Windows.Forms;
  using nsoftware.core;
  using nsoftware.core.j2cs;

  #region Event Arg classes.
  /// <summary>
  /// Created only in Imap's connection-status callback. There the three fields are filled from
  /// obj's arguments, in declaration order, before any handler sees the object.
  /// </summary>
  public class ImapConnectionStatusEventArgs
  {
    /// <summary>
    /// Internal rather than private so the Imap callback can assign it after construction. Code
    /// outside the assembly can reach the value only through the getter.
    /// </summary>
    internal string _ConnectionEvent;
    public string ConnectionEvent {
      get {
        return _ConnectionEvent;
      }
    }

    internal int _StatusCode;
    public int StatusCode {
      get {
        return _StatusCode;
      }
    }

    internal string _Description;
    public string Description {
      get {
        return _Description;
      }
    }

    /// <summary>
    /// Because the constructor is internal, code outside the assembly cannot build these arguments.
    /// A handler only ever receives an object that Imap has filled.
    /// </summary>
    internal ImapConnectionStatusEventArgs() {}
  }

  /// <summary>
  /// Has no fields, so a handler learns nothing beyond the fact that the event fired.
  /// </summary>
  public class ImapEndTransferEventArgs
  {
    internal ImapEndTransferEventArgs() {}
  }

  /// <summary>
  /// StatusCode in the connection arguments and ErrorCode here are both handed over as the raw int
  /// from obj. No enum or lookup maps them in this code.
  /// </summary>
  public class ImapErrorEventArgs
  {
    internal int _ErrorCode;
    public int ErrorCode {
      get {
        return _ErrorCode;
      }
    }

    internal string _Description;
    public string Description {
      get {
        return _Description;
      }
    }

    internal ImapErrorEventArgs() {}
  }

  public class ImapMailboxACLEventArgs
  {
    internal string _Mailbox;
    public string Mailbox {
      get {
        return _Mailbox;
      }
    }

    internal string _User;
    public string User {
      get {
        return _User;
      }
    }

    internal string _Rights;
    public string Rights {
      get {
        return _Rights;
      }
    }

    internal ImapMailboxACLEventArgs() {}
  }

  public class ImapMailboxListEventArgs
  {
    internal string _Mailbox;
    public string Mailbox {
      get {
        return _Mailbox;
      }
    }

    internal string _Separator;
    public string Separator {
      get {
        return _Separator;
      }
    }

    internal string _Flags;
    public string Flags {
      get {
        return _Flags;
      }
    }

    internal ImapMailboxListEventArgs() {}
  }

  public class ImapMessageInfoEventArgs
  {
    /// <summary>
    /// Every string in these classes comes from ipw61s.c applied to obj's argument in the callback.
    /// Nothing here trims or checks it.
    /// </summary>
    internal string _MessageId;
    public string MessageId {
      get {
        return _MessageId;
      }
    }

    internal string _Subject;
    public string Subject {
      get {
        return _Subject;
      }
    }

    internal string _MessageDate;
    public string MessageDate {
      get {
        return _MessageDate;
      }
    }

    internal string _From;
    public string From {
      get {
        return _From;
      }
    }

    internal string _Flags;
    public string Flags {
      get {
        return _Flags;
      }
    }

    /// <summary>
    /// Size is an int here and in the message-part arguments. Transfer's byte count below is a
    /// long.
    /// </summary>
    internal int _Size;
    public int Size {
      get {
        return _Size;
      }
    }

    internal ImapMessageInfoEventArgs() {}
  }

  public class ImapMessagePartEventArgs
  {
    internal string _PartId;
    public string PartId {
      get {
        return _PartId;
      }
    }

    internal int _Size;
    public int Size {
      get {
        return _Size;
      }
    }

    internal string _ContentType;
    public string ContentType {
      get {
        return _ContentType;
      }
    }

    internal string _Filename;
    public string Filename {
      get {
        return _Filename;
      }
    }

    internal string _ContentEncoding;
    public string ContentEncoding {
      get {
        return _ContentEncoding;
      }
    }

    internal string _Parameters;
    public string Parameters {
      get {
        return _Parameters;
      }
    }

    internal string _MultipartMode;
    public string MultipartMode {
      get {
        return _MultipartMode;
      }
    }

    internal ImapMessagePartEventArgs() {}
  }

  public class ImapPITrailEventArgs
  {
    /// <summary>
    /// Kept as the plain int obj supplies. No enum or range check constrains it here.
    /// </summary>
    internal int _Direction;
    public int Direction {
      get {
        return _Direction;
      }
    }

    internal string _Message;
    public string Message {
      get {
        return _Message;
      }
    }

    internal ImapPITrailEventArgs() {}
  }

  /// <summary>
  /// Like the end-transfer arguments, this class carries no data.
  /// </summary>
  public class ImapStartTransferEventArgs
  {
    internal ImapStartTransferEventArgs() {}
  }

  public class ImapTransferEventArgs
  {
    /// <summary>
    /// A long, so the count is not capped at int's 2,147,483,647 the way the Size fields are.
    /// </summary>
    internal long _BytesTransferred;
    public long BytesTransferred {
      get {
        return _BytesTransferred;
      }
    }

    internal string _Text;
    public string Text {
      get {
        return _Text;
      }
    }

    internal ImapTransferEventArgs() {}
  }
  #endregion.
}

/*
 * Defines the HTTP exception type and five EventArgs classes that carry status codes,
 * descriptions, a connection-event name, a transfer direction and an error code. Each argument
 * class keeps its values in internal fields and exposes them only through getters, so code outside
 * the assembly can read them but not change them. An instance made with the public constructor
 * holds 0 for its ints and null for its strings.
 */
namespace nsoftware.BribeNex {

  using System;

	/// <summary>
	/// HTTP-specific exception type. The internal constructor wraps a core exception in the same
	/// way BribeNexHtmlmailerException does for the mailer.
	/// </summary>
	public class BribeNexHttpException : BribeNexException {

    public BribeNexHttpException() { }
    public BribeNexHttpException(string msg) : base(msg) { }
    public BribeNexHttpException(string msg, System.Exception e) : base(msg, e) { }
		/// <summary>
		/// Internal, so only code in this assembly can build the exception from a core error;
		/// outside callers have the three public constructors.
		/// </summary>
		internal BribeNexHttpException(nsoftware.core.ipw61bn e) : base(e) { }

  }

  #region HttpConnectedEventArgs Class
  public class HttpConnectedEventArgs : System.EventArgs {

    /// <summary>
    /// Internal so code in this assembly can fill it in directly; the StatusCode property below has
    /// no setter.
    /// </summary>
    internal int _StatusCode;
    internal string _Description;
    public HttpConnectedEventArgs() { }

    public int StatusCode {
      get {
        int ret = this._StatusCode;
        return ret;
      }
    }
    public string Description {
      get {
        string ret = this._Description;
        return ret;
      }
    }
  }
  #endregion


  #region HttpConnectionStatusEventArgs Class
  public class HttpConnectionStatusEventArgs : System.EventArgs {

    internal string _ConnectionEvent;
    internal int _StatusCode;
    internal string _Description;
    public HttpConnectionStatusEventArgs() { }

    public string ConnectionEvent {
      get {
        string ret = this._ConnectionEvent;
        return ret;
      }
    }
    public int StatusCode {
      get {
        int ret = this._StatusCode;
        return ret;
      }
    }
    public string Description {
      get {
        string ret = this._Description;
        return ret;
      }
    }
  }
  #endregion


  #region HttpDisconnectedEventArgs Class
  public class HttpDisconnectedEventArgs : System.EventArgs {

    internal int _StatusCode;
    internal string _Description;
    public HttpDisconnectedEventArgs() { }

    public int StatusCode {
      get {
        int ret = this._StatusCode;
        return ret;
      }
    }
    public string Description {
      get {
        string ret = this._Description;
        return ret;
      }
    }
  }
  #endregion


  #region HttpEndTransferEventArgs Class
  public class HttpEndTransferEventArgs : System.EventArgs {

    /// <summary>
    /// Kept as a plain int; the class gives no names for its values.
    /// </summary>
    internal int _Direction;
    public HttpEndTransferEventArgs() { }

    public int Direction {
      get {
        int ret = this._Direction;
        return ret;
      }
    }
  }
  #endregion


  #region HttpErrorEventArgs Class
  public class HttpErrorEventArgs : System.EventArgs {

    internal int _ErrorCode;
    internal string _Description;
    public HttpErrorEventArgs() { }

    public int ErrorCode {
      get {
        int ret = this._ErrorCode;
        return ret;
      }
    }
    public string Description {
      get {
        string ret = this._Description;
        return ret;
      }
    }
  }
  #endregion

}

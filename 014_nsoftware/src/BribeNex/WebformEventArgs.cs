/*
 * Holds the exception type and the event-argument classes that a web-form component passes to its
 * event handlers. These carry status codes, descriptions, header fields, cookie attributes,
 * redirect locations and transferred bytes. Each data class keeps internal fields that code in the
 * same assembly fills before raising an event, and exposes them through getters.
 * WebformRedirectEventArgs is the one class with a property setter, so a handler can write a value
 * back.
 */
#region Using Directives

using System;
using System.IO;

using nsoftware.BribeNex;

#endregion

namespace nsoftware.BribeNex {
#region BribeNexWebformException

public class BribeNexWebformException : BribeNexException {
	public BribeNexWebformException() : base() { }
	public BribeNexWebformException(string msg) : base(msg) { }
	public BribeNexWebformException(string msg, System.Exception e) : base(msg, e) { }

	/// <summary>
	/// Internal, so only code inside this assembly can build the exception from an ipw61bn value;
	/// callers outside use the string-based constructors.
	/// </summary>
	internal BribeNexWebformException(nsoftware.core.ipw61bn err) : base(err) { }
}

#endregion

#region WebformConnectedEventArgs

public class WebformConnectedEventArgs : System.EventArgs {
	internal int _StatusCode;
	internal string _Description;

	public int StatusCode { get { return _StatusCode; } }
	public string Description { get { return _Description; } }
}

#endregion

#region WebformConnectionStatusEventArgs

/// <summary>
/// Adds a ConnectionEvent string to the status code and description pair that the connected and
/// disconnected arguments also carry.
/// </summary>
public class WebformConnectionStatusEventArgs : System.EventArgs {
	internal string _ConnectionEvent;
	internal int _StatusCode;
	internal string _Description;

	public string ConnectionEvent { get { return _ConnectionEvent; } }
	public int StatusCode { get { return _StatusCode; } }
	public string Description { get { return _Description; } }
}

#endregion

#region WebformDisconnectedEventArgs

public class WebformDisconnectedEventArgs : System.EventArgs {
	internal int _StatusCode;
	internal string _Description;

	public int StatusCode { get { return _StatusCode; } }
	public string Description { get { return _Description; } }
}

#endregion

#region WebformEndTransferEventArgs

/// <summary>
/// Carries no fields, so raising the event is itself the whole signal.
/// </summary>
public class WebformEndTransferEventArgs : System.EventArgs {
}

#endregion

#region WebformErrorEventArgs

public class WebformErrorEventArgs : System.EventArgs {
	internal int _ErrorCode;
	internal string _Description;

	public int ErrorCode { get { return _ErrorCode; } }
	public string Description { get { return _Description; } }
}

#endregion

#region WebformHeaderEventArgs

public class WebformHeaderEventArgs : System.EventArgs {
	internal string _Field;
	internal string _Value;

	public string Field { get { return _Field; } }
	public string Value { get { return _Value; } }
}

#endregion

#region WebformRedirectEventArgs

public class WebformRedirectEventArgs : System.EventArgs {
	internal string _Location;
	/// <summary>
	/// Holds whatever the assembly's code assigns before raising the event, unless a handler
	/// overwrites it through Accept.
	/// </summary>
	internal bool _Accept;

	public string Location { get { return _Location; } }
	public bool Accept { get { return _Accept; } set { _Accept = value; } }
}

#endregion

#region WebformSetCookieEventArgs

public class WebformSetCookieEventArgs : System.EventArgs {
	internal string _Name;
	internal string _Value;
	internal string _Expires;
	internal string _Domain;
	internal string _Path;
	internal bool _Secure;

	public string Name { get { return _Name; } }
	public string Value { get { return _Value; } }
	public string Expires { get { return _Expires; } }
	public string Domain { get { return _Domain; } }
	public string Path { get { return _Path; } }
	public bool Secure { get { return _Secure; } }
}

#endregion

#region WebformStartTransferEventArgs

/// <summary>
/// Like the end-transfer arguments, this carries no data beyond the event itself.
/// </summary>
public class WebformStartTransferEventArgs : System.EventArgs {
}

#endregion

#region WebformStatusEventArgs

public class WebformStatusEventArgs : System.EventArgs {
	internal string _HTTPVersion;
	internal int _StatusCode;
	internal string _Description;

	public string HTTPVersion { get { return _HTTPVersion; } }
	public int StatusCode { get { return _StatusCode; } }
	public string Description { get { return _Description; } }
}

#endregion

#region WebformTransferEventArgs

public class WebformTransferEventArgs : System.EventArgs {
	internal long _BytesTransferred;
	/// <summary>
	/// Keeps the payload as raw bytes, so data that is not text still reaches the handler
	/// unchanged.
	/// </summary>
	internal byte[] _TextB;

	public long BytesTransferred { get { return _BytesTransferred; } }
	/// <summary>
	/// Converts TextB again through ByteConverter on every read, so a handler that reads it
	/// repeatedly repeats the conversion each time.
	/// </summary>
	public string Text { get { return nsoftware.core.j2cs.ByteConverter.BytesToString(TextB); } }
	public byte[] TextB { get { return _TextB; } }
}

#endregion

} // nsoftware.BribeNex

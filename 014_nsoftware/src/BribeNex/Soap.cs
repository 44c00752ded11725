namespace nsoftware.BribeNex {

/// <summary>The event arguments for the Connected event.</summary>
public class SoapConnectedEventArgs : System.EventArgs
{
	internal int _StatusCode;
	/// <summary>
	/// An identifying code for the connection status, or the server response to the connection status. Numerical positive values mean success, and numerical negative values mean error.
	/// </summary>
	public int StatusCode { get {
		int toReturn = _StatusCode;
		return toReturn;
	} }
	internal string _Description;
	/// <summary>
	/// A text description of the status code.
	/// </summary>
	public string Description { get {
		string toReturn = _Description;
		return toReturn;
	} }
}

/// <summary>The event arguments for the ConnectionStatus event.</summary>
public class SoapConnectionStatusEventArgs : System.EventArgs
{
	internal string _ConnectionEvent;
	/// <summary>
	/// A text description of the current status.
	/// </summary>
	public string ConnectionEvent { get {
		string toReturn = _ConnectionEvent;
		return toReturn;
	} }
	internal int _StatusCode;
	/// <summary>
	/// An identifying code for the connection status, or the server response to the connection status. Numerical positive values mean success, and numerical negative values mean error.
	/// </summary>
	public int StatusCode { get {
		int toReturn = _StatusCode;
		return toReturn;
	} }
	internal string _Description;
	/// <summary>
	/// A text description of the connection status, or the server response to the connection request.
	/// </summary>
	public string Description { get {
		string toReturn = _Description;
		return toReturn;
	} }
}

/// <summary>The event arguments for the Disconnected event.</summary>
public class SoapDisconnectedEventArgs : System.EventArgs
{
	internal int _StatusCode;
	/// <summary>
	/// An identifying code for the connection status. Numerical positive values mean success, and numerical negative values mean error.
	/// </summary>
	public int StatusCode { get {
		int toReturn = _StatusCode;
		return toReturn;
	} }
	internal string _Description;
	/// <summary>
	/// A text description of the status code.
	/// </summary>
	public string Description { get {
		string toReturn = _Description;
		return toReturn;
	} }
}

/// <summary>The event arguments for the EndTransfer event.</summary>
public class SoapEndTransferEventArgs : System.EventArgs
{

}

/// <summary>The event arguments for the Error event.</summary>
public class SoapErrorEventArgs : System.EventArgs
{
	internal int _ErrorCode;
	/// <summary>
	/// A code indicating the kind of error.
	/// </summary>
	public int ErrorCode { get {
		int toReturn = _ErrorCode;
		return toReturn;
	} }
	internal string _Description;
	/// <summary>
	/// A description of the error that has occurred.
	/// </summary>
	public string Description { get {
		string toReturn = _Description;
		return toReturn;
	} }
}

/// <summary>The event arguments for the Header event.</summary>
public class SoapHeaderEventArgs : System.EventArgs
{
	internal string _Field;
	/// <summary>
	/// The name of the header field.
	/// </summary>
	public string Field { get {
		string toReturn = _Field;
		return toReturn;
	} }
	internal string _Value;
	/// <summary>
	/// The complete header, including the field name and all associated data.
	/// </summary>
	public string Value { get {
		string toReturn = _Value;
		return toReturn;
	} }
}

/// <summary>The event arguments for the Redirect event.</summary>
public class SoapRedirectEventArgs : System.EventArgs
{
	internal string _Location;
	/// <summary>
	/// The URL the remote host redirected the request to.
	/// </summary>
	public string Location { get {
		string toReturn = _Location;
		return toReturn;
	} }
	internal bool _Accept;
	/// <summary>
	/// Whether or not to accept the redirect.
	/// </summary>
	public bool Accept {
		get {
			bool toReturn = _Accept;
			return toReturn;
		}
		set {
			_Accept = value;
		}
	}
}

/// <summary>The event arguments for the SetCookie event.</summary>
public class SoapSetCookieEventArgs : System.EventArgs
{
	internal string _Name;
	/// <summary>
	/// The name of the cookie.
	/// </summary>
	public string Name { get {
		string toReturn = _Name;
		return toReturn;
	} }
	internal string _Value;
	/// <summary>
	/// The cookie value.
	/// </summary>
	public string Value { get {
		string toReturn = _Value;
		return toReturn;
	} }
	internal string _Expires;
	/// <summary>
	/// The expiration date of the cookie.
	/// </summary>
	public string Expires { get {
		string toReturn = _Expires;
		return toReturn;
	} }
	internal string _Domain;
	/// <summary>
	/// The cookie domain.
	/// </summary>
	public string Domain { get {
		string toReturn = _Domain;
		return toReturn;
	} }
	internal string _Path;
	/// <summary>
	/// The path portion of the URL to which the cookie refers.
	/// </summary>
	public string Path { get {
		string toReturn = _Path;
		return toReturn;
	} }
	internal bool _Secure;
	/// <summary>
	/// The secure flag of the cookie.
	/// </summary>
	public bool Secure { get {
		bool toReturn = _Secure;
		return toReturn;
	} }
}

/// <summary>The event arguments for the StartTransfer event.</summary>
public class SoapStartTransferEventArgs : System.EventArgs
{

}

/// <summary>The event arguments for the Status event.</summary>
public class SoapStatusEventArgs : System.EventArgs
{
	internal string _HTTPVersion;
	/// <summary>
	/// The HTTP version that the remote host replied with.
	/// </summary>
	public string HTTPVersion { get {
		string toReturn = _HTTPVersion;
		return toReturn;
	} }
	internal int _StatusCode;
	/// <summary>
	/// The class reflects the server code received.
	/// </summary>
	public int StatusCode { get {
		int toReturn = _StatusCode;
		return toReturn;
	} }
	internal string _Description;
	/// <summary>
	/// A description of the status.
	/// </summary>
	public string Description { get {
		string toReturn = _Description;
		return toReturn;
	} }
}

/// <summary>The event arguments for the Transfer event.</summary>
public class SoapTransferEventArgs : System.EventArgs
{
	internal long _BytesTransferred;
	/// <summary>
	/// The total number of bytes transferred to any direction.
	/// </summary>
	public long BytesTransferred { get {
		long toReturn = _BytesTransferred;
		return toReturn;
	} }
}

}

namespace nsoftware.BribeNex {
using System;
using System.ComponentModel;
using nsoftware;
using nsoftware.core;

/// <summary>The exception that is thrown when an error occurs in IP*Works!Compact Framework.</summary>
public class BribeNexWebuploadException : BribeNexException {
    public BribeNexWebuploadException() {}
    public BribeNexWebuploadException(string msg) : base(msg) {}
    public BribeNexWebuploadException(string msg, Exception e) : base(msg, e) {}

    //internal
    internal BribeNexWebuploadException(nsoftware.core.ipw61bn e) : base(e) {}
}

/// <summary>Provides data for the Connected event.</summary>
public class WebuploadConnectedEventArgs : EventArgs {

    /// <summary>
    /// The fields are internal so the component can fill them before raising the event while
    /// handlers see read-only properties; a handler cannot change what later handlers receive.
    /// </summary>
    internal int _StatusCode;
    internal string _Description;

    /// <summary>The status code reported by the server.</summary>
    public int StatusCode { get { return _StatusCode;}}
    /// <summary>The description of the status code.</summary>
    public string Description { get { return _Description;}}
}

/// <summary>Provides data for the ConnectionStatus event.</summary>
public class WebuploadConnectionStatusEventArgs : EventArgs {

    internal string _ConnectionEvent;
    internal int _StatusCode;
    internal string _Description;

    /// <summary>The type of status or event that occurred.</summary>
    public string ConnectionEvent { get { return _ConnectionEvent;}}
    /// <summary>The status code that has been issued.</summary>
    public int StatusCode { get { return _StatusCode;}}
    /// <summary>The description of the event or status code.</summary>
    public string Description { get { return _Description;}}
}

/// <summary>Provides data for the Disconnected event.</summary>
public class WebuploadDisconnectedEventArgs : EventArgs {

    internal int _StatusCode;
    internal string _Description;

    /// <summary>The status code reported by the server.</summary>
    public int StatusCode { get { return _StatusCode;}}
    /// <summary>The description of the status code.</summary>
    public string Description { get { return _Description;}}
}

/// <summary>Provides data for the EndTransfer event.</summary>
public class WebuploadEndTransferEventArgs : EventArgs {
}

/// <summary>Provides data for the Error event.</summary>
public class WebuploadErrorEventArgs : EventArgs {

    internal int _ErrorCode;
    internal string _Description;

    /// <summary>The error code reported by the server.</summary>
    public int ErrorCode { get { return _ErrorCode;}}
    /// <summary>The description of the error code.</summary>
    public string Description { get { return _Description;}}
}

/// <summary>Provides data for the Header event.</summary>
public class WebuploadHeaderEventArgs : EventArgs {

    /// <summary>
    /// Field and Value are set as separate strings for each header, so a handler sees one event per
    /// header.
    /// </summary>
    internal string _Field;
    internal string _Value;

    /// <summary>A name/value pair corresponding to the header as it appeared in the original HTTP response.</summary>
    public string Field { get { return _Field;}}
    /// <summary>A name/value pair corresponding to the header as it appeared in the original HTTP response.</summary>
    public string Value { get { return _Value;}}
}

/// <summary>Provides data for the Redirect event.</summary>
public class WebuploadRedirectEventArgs : EventArgs {

    internal string _Location;
    /// <summary>
    /// Holds whatever value the component stores before raising Redirect; a handler that leaves
    /// Accept unset passes that value back unchanged.
    /// </summary>
    internal bool _Accept;

    /// <summary>The URL specified in the Location header.</summary>
    public string Location { get { return _Location;}}
    /// <summary>Set this parameter to decide whether the component will redirect to the specified URL.</summary>
    public bool Accept {
        // Accept is the only settable field in these event args; the handler's choice is read back
        // from this object after the event returns, so set it inside the handler, not later.
        get { return _Accept; } 
        set { _Accept = value; } 
    }
}

/// <summary>Provides data for the SetCookie event.</summary>
public class WebuploadSetCookieEventArgs : EventArgs {

    internal string _Name;
    internal string _Value;
    /// <summary>
    /// Kept as the raw string, not parsed into a date, so a malformed value cannot throw while the
    /// event data is being built.
    /// </summary>
    internal string _Expires;
    internal string _Domain;
    internal string _Path;
    /// <summary>
    /// A bool rather than a string, unlike the other cookie fields.
    /// </summary>
    internal bool _Secure;

    /// <summary>The name of the cookie.</summary>
    public string Name { get { return _Name;}}
    /// <summary>The value of the cookie.</summary>
    public string Value { get { return _Value;}}
    /// <summary>The expiration date of the cookie.</summary>
    public string Expires { get { return _Expires;}}
    /// <summary>The domain of the cookie.</summary>
    public string Domain { get { return _Domain;}}
    /// <summary>The path of the cookie.</summary>
    public string Path { get { return _Path;}}
    /// <summary>Whether the cookie requires a secure channel.</summary>
    public bool Secure { get { return _Secure;}}
}

/// <summary>Provides data for the StartTransfer event.</summary>
public class WebuploadStartTransferEventArgs : EventArgs {
}

/// <summary>Provides data for the Status event.</summary>
public class WebuploadStatusEventArgs : EventArgs {

    /// <summary>
    /// Kept as text, as the server sent it, not parsed into a number.
    /// </summary>
    internal string _HTTPVersion;
    internal int _StatusCode;
    internal string _Description;

    /// <summary>HTTP Version reported by the server.</summary>
    public string HTTPVersion { get { return _HTTPVersion;}}
    /// <summary>The status code reported by the server.</summary>
    public int StatusCode { get { return _StatusCode;}}
    /// <summary>The description of the status code.</summary>
    public string Description { get { return _Description;}}
}

/// <summary>Provides data for the Transfer event.</summary>
public class WebuploadTransferEventArgs : EventArgs {

    /// <summary>
    /// A long, so counts past two gigabytes cannot overflow.
    /// </summary>
    internal long _BytesTransferred;
    /// <summary>
    /// Handed out as is by TextB, not copied, so a handler that changes the array changes what Text
    /// returns to every later reader of the same event.
    /// </summary>
    internal byte[] _TextB;

    /// <summary>Number of bytes that have been received since the HTTP connection was established.</summary>
    public long BytesTransferred { get { return _BytesTransferred;}}
    /// <summary>The text response from the server.</summary>
        public byte[] TextB { get { return _TextB;}}

    /// <summary>
    /// Decodes TextB on every read, so each access allocates a new string; the byte array is what
    /// the component supplies, and this is only a view of it.
    /// </summary>
    public string Text { get { return nsoftware.core.j2cs.StringHelper.BytesToString(TextB); } }
}

/// <summary>Provides data for the UploadProgress event.</summary>
public class WebuploadUploadProgressEventArgs : EventArgs {

    /// <summary>
    /// An int percentage; no range check is made here, so the value is exactly what the component
    /// stored.
    /// </summary>
    internal int _PercentDone;

    /// <summary>Percentage of the file that has been uploaded.</summary>
    public int PercentDone { get { return _PercentDone;}}
}

}

/*
 * Declares the public error and event argument types used by Ipinfo. BribeNexIpinfoException wraps
 * the internal ipw61bn through its internal constructor, and each EventArgs class exposes internal
 * fields that only this assembly can fill as read-only properties.
 */
namespace nsoftware.BribeNex {
    using System;
    using Microsoft.Win32;
    using System.ComponentModel;
    using nsoftware.core;
    #pragma warning disable 1591
    /// <summary>
    /// Raised by Ipinfo members in place of the internal ipw61bn error, mirroring
    /// BribeNexIpdaemonException.
    /// </summary>
    public class BribeNexIpinfoException : BribeNexException {
		public BribeNexIpinfoException() { }
				
		public BribeNexIpinfoException(string msg) : base(msg) { }
		public BribeNexIpinfoException(string msg, Exception e) : base(msg, e) { }
		internal BribeNexIpinfoException(ipw61bn e) : base(e) { }
	}

	public class IpinfoErrorEventArgs : EventArgs {
		
		internal int _ErrorCode;
		internal string _Description;

		public int ErrorCode { get { return _ErrorCode; } }
		public string Description { get { return _Description; } }
	}

	/// <summary>
	/// Carries a request id with its status code and description, filled from internal fields
	/// before the event is raised.
	/// </summary>
	public class IpinfoRequestCompleteEventArgs : EventArgs {
		
		internal int _RequestId;
		internal int _StatusCode;
		internal string _Description;

		public int RequestId { get { return _RequestId; } }
		public int StatusCode { get { return _StatusCode; } }
		public string Description { get { return _Description; } }
	}
	

	#pragma warning restore 1591
}

/*
 * Event data for the Ipinfo component's Error and RequestComplete events. In the ipw61l.n
 * callbacks, Ipinfo builds these objects, writes the internal fields directly, and passes each
 * description through ipw61s.c before calling the handlers. Handlers outside the assembly can only
 * read the values, through get-only properties.
 */
using System;
using System.Runtime.CompilerServices;





using nsoftware.core;
using nsoftware.core.j2cs;
using nsoftware.BribeNex;

namespace nsoftware.BribeNex {
	#region EventArgs classes
	public class IpinfoErrorEventArgs : EventArgs {
		
		/// <summary>
		/// Copied unchanged from the errorCode argument of the error callback.
		/// </summary>
		internal int    _ErrorCode;
		internal string _Description;
		
		///<include file='IpinfoPropDocs.xml' path='ipwcf_docs/ErrorCodeEventArg/*'/>
		public int ErrorCode { get {return _ErrorCode;} }
		
		///<include file='IpinfoPropDocs.xml' path='ipwcf_docs/DescriptionEventArg/*'/>
		public string Description { get {return _Description;} }
	}
	
	public class IpinfoRequestCompleteEventArgs : EventArgs {
		
		/// <summary>
		/// Copied from the callback's requestId, so handlers can match a completion to the request
		/// it belongs to.
		/// </summary>
		internal int    _RequestId;
		internal int    _StatusCode;
		internal string _Description;
		
		///<include file='IpinfoPropDocs.xml' path='ipwcf_docs/RequestIdEventArg/*'/>
		public int RequestId { get {return _RequestId;} }
		
		///<include file='IpinfoPropDocs.xml' path='ipwcf_docs/StatusCodeEventArg/*'/>
		public int StatusCode { get {return _StatusCode;} }
		
		///<include file='IpinfoPropDocs.xml' path='ipwcf_docs/DescriptionEventArg/*'/>
		public string Description { get {return _Description;} }
	}
	#endregion
}

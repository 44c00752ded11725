/*
 * Event-argument types for the Ipport events: connection, connection status, incoming data,
 * disconnection, error and ready-to-send. Each keeps its values in internal fields, which only
 * code in this assembly can assign. Each exposes those values through get-only properties, so a
 * handler can read the data but cannot change it.
 */
using System;
using System.Runtime.CompilerServices;



using nsoftware.core;
using nsoftware.core.j2cs;
using nsoftware.BribeNex;

namespace nsoftware.BribeNex {
	#region EventArgs classes
	public class IpportConnectedEventArgs : EventArgs {
		
		internal int    _StatusCode;
		internal string _Description;
		
		public int StatusCode { get {return _StatusCode;} }
		
		public string Description { get {return _Description;} }
	}
	
	public class IpportConnectionStatusEventArgs : EventArgs {
		
		internal string _ConnectionEvent;
		internal int    _StatusCode;
		internal string _Description;
		
		public string ConnectionEvent { get {return _ConnectionEvent;} }
		
		public int StatusCode { get {return _StatusCode;} }
		
		public string Description { get {return _Description;} }
	}
	
	public class IpportDataInEventArgs : EventArgs {
		
		/// <summary>
		/// The received data as raw bytes. Text decodes this same array with ipw61p.b on every get
		/// and does not cache the result, so reading TextB avoids a conversion when the data is
		/// binary.
		/// </summary>
		internal byte[] _TextB;
		internal bool   _EOL;
		
		///<include file='IpportPropDocs.xml' path='ipwcf_docs/TextBEventArg/*'/>
		public byte[] TextB { get {return _TextB;} }
		
		///<include file='IpportPropDocs.xml' path='ipwcf_docs/TextEventArg/*'/>
		public string Text { get {return ipw61p.b(TextB);} }
		
		///<include file='IpportPropDocs.xml' path='ipwcf_docs/EOLEventArg/*'/>
		public bool EOL { get {return _EOL;} }
	}
	
	public class IpportDisconnectedEventArgs : EventArgs {
		
		internal int    _StatusCode;
		internal string _Description;
		
		public int StatusCode { get {return _StatusCode;} }
		
		public string Description { get {return _Description;} }
	}
	
	public class IpportErrorEventArgs : EventArgs {
		internal int    _ErrorCode;
		internal string _Description;
		
		public int ErrorCode { get {return _ErrorCode;} }
		
		public string Description { get {return _Description;} }
	}
	
	/// <summary>
	/// Carries no fields or properties; the event is raised only as a signal.
	/// </summary>
	public class IpportReadyToSendEventArgs : EventArgs {
	}
	#endregion
}

using System;
using System.ComponentModel;
using System.Resources;
using System.Security.Cryptography;
using System.Windows.Forms;
using nsoftware.core;
using nsoftware.core.j2cg;
using nsoftware.core.j2cs;
using nsoftware.BribeNex;
using Microsoft.WindowsCE.Forms;
using System.Net.Sockets;


namespace nsoftware.BribeNex
{
	/// <summary>
	/// The Udpport component is used to send and receive UDP datagrams over the network.
	/// </summary>
	/// <remarks>
	///   The Udpport component has a very simple interface. To use it, simply set the
	///   <see cref="Udpport.LocalPort">LocalPort</see> property to the port which the component
	///   should be bound to. This determines which port the component will send and receive
	///   datagrams on. Then simply set the <see cref="Udpport.RemoteHost">RemoteHost</see> property
	///   to address of the remote host, set the <see cref="Udpport.Active">Active</see>
	///   property to true and call the <see cref="Udpport.Send">Send</see> method. To receive datagrams, simply
	///   set the <see cref="Udpport.Active">Active</see> property to true and the component
	///   will automatically start receiving datagrams via the
	///   <see cref="Udpport.OnDataIn">OnDataIn</see> event.
	/// </remarks>
	public class Udpport : System.ComponentModel.Component, ipw61bz
	{
		/// <summary>
		/// Always returns null. GetHttpContext's catch can therefore only be reached if this body
		/// changes.
		/// </summary>
		static private object GetHttpContextBase()
		{
			Object null_object = null;
			return null_object;
		}
		static private object GetHttpContext()
		{
			try
			{
			return GetHttpContextBase();
			}
			catch
			{
				return null;
			} // try
		}
		/// <summary>
		/// Always returns false, so FromLocalHost also always yields false.
		/// </summary>
		static private bool FromLocalHostBase()
		{
			bool k = false;
			return k;
		}
		static private bool FromLocalHost()
		{
			try
			{
			return FromLocalHostBase();
			}
			catch
			{
				return false;
			} // try
		}

		/// <summary>
		/// Not referenced by any code shown in this class.
		/// </summary>
		static private readonly object licenseManagerLock = new object();

	
		internal ipw61r obj;

		/// <summary>
		/// Initializes a new instance of Udpport.
		/// </summary>
		public Udpport() : this(null, null) { }
		/// <summary>
		/// Initializes a new instance of Udpport.
		/// </summary>
		public Udpport(System.ComponentModel.IContainer container)
			: this(container, null) { }
		/// <summary>
		/// Initializes a new instance of Udpport.
		/// </summary>
		public Udpport(String initstr)
			: this(null, initstr) { }
		/// <summary>
		/// Initializes a new instance of Udpport.
		/// </summary>
		public Udpport(System.ComponentModel.IContainer container, String initstr)
		{
			if (container != null) container.Add(this);
			String config_initstr = initstr;
			try
			{
			// The engine gets this instance twice: once as the component and once as the ipw61bz
			// callback sink whose k overloads raise OnDataIn and OnError.
			this.obj = new ipw61r(this, this);
			// Each engine property is seeded to its declared default. LocalPort 0 leaves port
			// choice to the network stack, RemoteHost is empty, and RemotePort and TimeToLive are
			// 0. These match the DefaultValueAttribute values on the properties, so the designer
			// does not serialize them.
			obj.dq(0);
			obj.t(ipw61s.e(""));
			obj.dn(0);
			obj.ao(0);
			}
			catch (ipw61bn)
			{
			}


			
			
			// ipw61c8.y runs with code 13 and this type whether or not an init string is given. A
			// null initstr is passed on as an empty string, so the call never gets null.
			if (config_initstr != null)
			{
				ipw61c8.checkLicense(13, typeof(Udpport), config_initstr);
			}
			else
			{
				ipw61c8.checkLicense(13, typeof(Udpport), "");
			} // if (config_initstr != null)
		}

		/// <summary>
		/// Disposes the engine before the base component. This releases the socket that the engine
		/// holds.
		/// </summary>
		private void MyDispose()
		{
				obj.Dispose();
		}

		/// <summary>
		/// Dispose the component and all resources it is using.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// The finally block makes base.Dispose run even if disposing the engine throws.
			// Container removal and the Disposed event therefore still happen.
			try
			{
				MyDispose();
			}
			finally
			{
				base.Dispose(disposing);
			} // try
		}

		/// <summary>
		/// This shows the About Box.
		/// </summary>
		public String About
		{
			// Always returns an empty string, and the setter ignores its value. The property
			// exists only so the About entry can appear in the designer.
			get { String _retval = "";
					return _retval; }
			set {  }
		}


		public delegate void OnDataInHandler(object sender, UdpportDataInEventArgs e);
		/// <summary>
		/// Fired when a datagram is received, for connectionless components.
		/// </summary>
		/// <remarks>
		///   This event will fire whenever a new datagram is received.
		/// 
		/// The parameters returned by the component are as follows: <i>DatagramB</i>
		/// will contain the datagram bytes; <i>SourceAddress</i> and <i>SourcePort</i>
		/// will contain the source address and source port of the datagram.
		/// </remarks>
		public event OnDataInHandler OnDataIn;


		public delegate void OnErrorHandler(object sender, UdpportErrorEventArgs e);
		/// <summary>
		/// Information about errors during datagram delivery.
		/// </summary>
		/// <remarks>
		///   The OnError event is fired in case of exceptions. The ErrorCode and 
		/// Description parameters contain information about the error that occurred, and can be
		/// used to identify the cause of the error.
		/// 
		/// If an event handler is not implemented to handle OnError events, then the component
		/// will throw an exception whenever it encounters an error. This behavior allows
		/// for a simple but powerful error handling mechanism. In situations which are more
		/// critical, implementing the OnError event allows an application to handle the
		/// error in a more localized manner.
		/// </remarks>
		public event OnErrorHandler OnError;


		public delegate void OnReadyToSendHandler(object sender, UdpportReadyToSendEventArgs e);
		/// <summary>
		/// Fires when the system is ready to accept outgoing data and there is room in its buffer for data to send.
		/// </summary>
		/// <remarks>
		///   The OnReadyToSend event indicates that the UDP port is in a state where it can send data and the 
		///   transmit buffer is able to accept some amount of data. UDP is a connectionless transport, therefore 
		///   this event will fire when the <see cref='Udpport.Active'>Active</see> property is set on a port 
		///   bound to a local port.
		/// </remarks>
		public event OnReadyToSendHandler OnReadyToSend;

		/// <summary>
		/// Called back by the engine when a datagram arrives. A missing OnDataIn handler drops the
		/// datagram silently. The source address is converted to a String before the handler sees
		/// it, so handlers never get the engine's own string type.
		/// </summary>
		void ipw61bz.k(byte[] datagram, ipw61s sourceAddress, int sourcePort)
		{
			if (OnDataIn != null) {
				UdpportDataInEventArgs e = new UdpportDataInEventArgs();
				e._DatagramB = datagram;
				e._SourceAddress = ipw61s.c(sourceAddress);
				e._SourcePort = sourcePort;
				// Any exception from the user handler is wrapped in ipw61bn. It is rethrown into
				// the engine only when obj.hh() is false, so a true hh() swallows handler failures
				// and delivery goes on.
				try {
					OnDataIn(this, e);
				}
				catch (Exception _ex) {
					ipw61bn _ex2 = new ipw61bn(_ex);
					if (!obj.hh()) throw _ex2;
				}
			}
		}
		/// <summary>
		/// Error callback from the engine. When no OnError handler is attached this method does
		/// nothing. The component documentation says errors are then thrown as exceptions, which is
		/// left to the engine.
		/// </summary>
		void ipw61bz.k(int errorCode, ipw61s description)
		{
			if (OnError != null) {
				UdpportErrorEventArgs e = new UdpportErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);
				// Wrapping works as in the data callback. A handler that throws is rethrown as
				// ipw61bn unless obj.hh() is true.
				try {
					OnError(this, e);
				}
				catch (Exception _ex) {
					ipw61bn _ex2 = new ipw61bn(_ex);
					if (!obj.hh()) throw _ex2;
				}
			}
		}
		/// <summary>
		/// Unlike the other two callbacks this is private and not part of ipw61bz, so only code
		/// inside this class can raise OnReadyToSend.
		/// </summary>
		private void FireReadyToSend() {
			if (OnReadyToSend != null) {
				UdpportReadyToSendEventArgs e = new UdpportReadyToSendEventArgs();
				try {
					OnReadyToSend(this, e);
				}
				catch (Exception _ex) {
					ipw61bn _ex2 = new ipw61bn(_ex);
					if (!obj.hh()) throw _ex2;
				}
			}
		}

		/// <summary>
		/// Instructs the component to only accept datagram data from the datagram source address.
		/// </summary>
		/// <remarks>
		///   Note that setting AcceptData to true will not automatically activate the component.
		/// You will need to set <see cref="Udpport.Active">Active</see> to enable data reception. 
		/// </remarks>
		[DefaultValueAttribute(true)]
		public bool AcceptData
		{
			get
			{
				bool _retval = obj.fl();
				return _retval;
			}
			set
			{
				// Every property setter and method follows one pattern. Only the engine's ipw61bn
				// is translated into BribeNexUdpportException, and any other exception type passes
				// through unchanged.
				try
				{
				obj.ck((bool)(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// Whether the component is active.
		/// </summary>
		/// <remarks>
		///   This property controls the state of the component. Set its value to 
		/// true to start the component processing incoming data, or false
		/// to stop it.
		/// </remarks>
		[DefaultValueAttribute(false)]
		public bool Active
		{
			get
			{
				bool _retval = obj.c2();
				return _retval;
			}
			set
			{
				try
				{
				// Setting true activates the port so datagrams can be received. Setting false
				// stops processing.
				obj.cg((bool)(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// An array of bytes representing the data to be sent.
		/// </summary>
		/// <remarks>
		///   This property sets the outgoing message text to be sent.
		/// </remarks>
		public byte[] DataToSendB
		{
			// Write-only. The engine keeps no copy that can be read back through this property.
			set
			{
				try
				{
				obj.dy(value);
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// The data to be sent.
		/// </summary>
		/// <remarks>
		///   This property sets the outgoing message text to be sent.
		/// </remarks>
		public String DataToSend
		{
			set
			{
				try
				{
				// The string is converted to bytes by ipw61p.a before reaching the same engine
				// call as DataToSendB. String and byte data therefore go through one send path.
				obj.dy(ipw61p.a(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// Sends only the slice value[offset .. offset+length). For example, offset 2 and length 3
		/// take bytes 2, 3 and 4. Range checking is left to the engine.
		/// </summary>
		public void SetDataToSend(byte[] value, int offset, int length)
		{
			try
			{
			obj.bw(value, offset, length);
		}
		catch (ipw61bn oe)
		{
			throw new BribeNexUdpportException(oe);
		} // try
		}

		/// <summary>
		/// This feature allows a message to bypass the gateway router facilities.
		/// </summary>
		/// <remarks>
		///   Set this property to true to specify that messages should not be sent through
		/// the gateway router.
		/// </remarks>
		[DefaultValueAttribute(false)]
		public bool DontRoute
		{
			get
			{
				bool _retval = obj.fe();
				return _retval;
			}
			set
			{
				try
				{
				obj.ci((bool)(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// The local host name or IP address.
		/// </summary>
		/// <remarks>
		///   This property includes the name or the dotted IP address of the current host.
		/// If empty, the default IP address will be used.
		/// </remarks>
		[DefaultValueAttribute("")]
		public String LocalHost
		{
			get
			{
				String _retval = obj.e7();
				return _retval;
			}
			set
			{
				try
				{
				obj.b2((String)(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// The port for incoming connections in TCP and UDP communications.
		/// </summary>
		/// <remarks>
		///   This property includes the port number to listen on. It is used with
		///   the <see cref="Udpport.LocalHost">LocalHost</see> property to complete the
		///   local communications channel identifier. If it is unspecified, 0, the network
		///   stack will automatically assign it.
		/// </remarks>
		[DefaultValueAttribute(0)]
		public int LocalPort
		{
			get
			{
				int _retval = obj.fc();
				return _retval;
			}
			set
			{
				try
				{
				obj.dq((int)(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// The remote host name or IP address.
		/// </summary>
		/// <remarks>
		///   Either a domain name or an IP address in dotted form of the remote host.
		/// </remarks>
		[DefaultValueAttribute("")]
		public String RemoteHost
		{
			get
			{
				String _retval = obj.fi();
				return _retval;
			}
			set
			{
				try
				{
				// The host is converted to the engine string type on the way in. The getter
				// returns obj.fi() directly as a String.
				obj.t(ipw61s.e(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// The TCP or UDP port for a given Internet service.
		/// </summary>
		/// <remarks>
		///   This property contains a number indicating the remote port for the Internet
		/// service you wish the component to use. Each Internet service uses a
		/// different port. For example FTP servers usually reside on port 21,
		/// telnet servers on port 23, SMTP servers on port 25, finger servers
		/// on port 79, and HTTP servers on port 80.
		/// </remarks>
		[DefaultValueAttribute(0)]
		public int RemotePort
		{
			get
			{
				int _retval = obj.e9();
				return _retval;
			}
			set
			{
				try
				{
				obj.dn((int)(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// The time to live value for a datagram.
		/// </summary>
		/// <remarks>
		///   This property specifies the time to live (TTL) value for an individual datagram.
		/// The actual semantics of this value are implemenation specific - on some platforms,
		/// this value represents the number of seconds that a datagram will live, and on
		/// most platforms this value represents the number of router hops that a 
		/// datagram may travel. Possible values range from 0-255, with 0 being the default 
		/// for most platforms. This functionality is not supported on all platforms.
		/// </remarks>
		[DefaultValueAttribute(0)]
		public int TimeToLive
		{
			get
			{
				int _retval = obj.an();
				return _retval;
			}
			set
			{
				try
				{
				// The documented range is 0 to 255, and 0 uses the platform default. This setter
				// does not clamp values outside that range.
				obj.ao((int)(value));
				}
				catch (ipw61bn oe)
				{
					throw new BribeNexUdpportException(oe);
				} // try
			}
		}

		/// <summary>
		/// Processes a single configuration setting.
		/// </summary>
		public String Config(String configurationString)
		{
			try
			{
			// Takes one setting string and returns the engine's reply converted back to String.
			// The reply is typically the current value when the string is a query rather than an
			// assignment.
			return(ipw61s.c(obj.bt(ipw61s.e(configurationString))));
		}
		catch (ipw61bn oe)
		{
			throw new BribeNexUdpportException(oe);
		} // try
		}
		/// <summary>
		/// Processes events from the internal message queue.
		/// </summary>
		public void DoEvents()
		{
			try
			{
			// Pumps the engine's queued messages so that events can be raised on the calling
			// thread.
			obj.ha();
		}
		catch (ipw61bn oe)
		{
			throw new BribeNexUdpportException(oe);
		} // try
		}
		/// <summary>
		/// Sends a datagram to the remote host.
		/// </summary>
		public void Send(byte[] text)
		{
			try
			{
			// Sends the given bytes as one datagram to RemoteHost:RemotePort, independently of
			// DataToSend.
			obj.d5(text);
		}
		catch (ipw61bn oe)
		{
			throw new BribeNexUdpportException(oe);
		} // try
		}
	}





	/// <summary>
	///   Exception thrown by any component in response to an error.
	/// </summary>
	public class BribeNexWebdavException : BribeNexException
	{
		/// <summary>
		///   Initializes a new instance of the BribeNexWebdavException class.
		/// </summary>
		public BribeNexWebdavException() : base() { }

		/// <summary>
		///   Initializes a new instance of the BribeNexWebdavException class with the specified message.
		/// </summary>
		/// <param name="msg">The exception message.</param>
		public BribeNexWebdavException(String msg) : base(msg) { }

		/// <summary>
		///   Initializes a new instance of the BribeNexWebdavException class with the specified message and Exception.
		/// </summary>
		/// <param name="msg">The exception message.</param>
		/// <param name="e">A reference to the inner Exception that caused this exception to be thrown.</param>
		public BribeNexWebdavException(String msg, Exception e) : base(msg, e) { }

		/// <summary>
		/// Internal, so only library code can wrap engine exceptions into this type.
		/// </summary>
		internal BribeNexWebdavException(ipw61bn e) : base(e) { }
	}
	///<summary>Arguments for the OnConnected event.</summary>
	public class WebdavConnectedEventArgs : EventArgs
	{
	
		internal int _StatusCode;

		internal String _Description;

		/// <summary>
		///   The code indicating the result of the request.
		/// </summary>
		public int StatusCode
		{
			get
			{
				int _retval = _StatusCode;
				return _retval;
			}
		}

		/// <summary>
		///   A description of the status code.
		/// </summary>
		public String Description
		{
			get
			{
				String _retval = _Description;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnConnectionStatus event.</summary>
	public class WebdavConnectionStatusEventArgs : EventArgs
	{
	
		internal String _ConnectionEvent;

		internal int _StatusCode;

		internal String _Description;

		/// <summary>
		///   The connection event just occurred.
		/// </summary>
		public String ConnectionEvent
		{
			get
			{
				String _retval = _ConnectionEvent;
				return _retval;
			}
		}

		/// <summary>
		///   Reports the last status code from the server.
		/// </summary>
		public int StatusCode
		{
			get
			{
				int _retval = _StatusCode;
				return _retval;
			}
		}

		/// <summary>
		///   Reports the textual description corresponding to the StatusCode.
		/// </summary>
		public String Description
		{
			get
			{
				String _retval = _Description;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnDirList event.</summary>
	public class WebdavDirListEventArgs : EventArgs
	{
	
		internal String _ResourceURI;

		internal String _DisplayName;

		internal String _ContentLanguage;

		internal String _ContentLength;

		internal String _ContentType;

		internal String _LastModified;

		/// <summary>
		///   The URI of the current collection/resource.
		/// </summary>
		public String ResourceURI
		{
			get
			{
				String _retval = _ResourceURI;
				return _retval;
			}
		}

		/// <summary>
		///   The display name of the current collection/resource.
		/// </summary>
		public String DisplayName
		{
			get
			{
				String _retval = _DisplayName;
				return _retval;
			}
		}

		/// <summary>
		///   The content-language of the current collection/resource.
		/// </summary>
		public String ContentLanguage
		{
			get
			{
				String _retval = _ContentLanguage;
				return _retval;
			}
		}

		/// <summary>
		///   The content-length of the current resource.
		/// </summary>
		public String ContentLength
		{
			get
			{
				String _retval = _ContentLength;
				return _retval;
			}
		}

		/// <summary>
		///   The content-type of the current resource.
		/// </summary>
		public String ContentType
		{
			get
			{
				String _retval = _ContentType;
				return _retval;
			}
		}

		/// <summary>
		///   The getlastmodified attribute of the current resource.
		/// </summary>
		public String LastModified
		{
			get
			{
				String _retval = _LastModified;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnDisconnected event.</summary>
	public class WebdavDisconnectedEventArgs : EventArgs
	{
	
		internal int _StatusCode;

		internal String _Description;

		/// <summary>
		///   The code indicating the result of the request.
		/// </summary>
		public int StatusCode
		{
			get
			{
				int _retval = _StatusCode;
				return _retval;
			}
		}

		/// <summary>
		///   A description of the status code.
		/// </summary>
		public String Description
		{
			get
			{
				String _retval = _Description;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnEndTransfer event.</summary>
	public class WebdavEndTransferEventArgs : EventArgs
	{
	
	}
	///<summary>Arguments for the OnError event.</summary>
	public class WebdavErrorEventArgs : EventArgs
	{
	
		internal int _ErrorCode;

		internal String _Description;

		/// <summary>
		///   Code indicating the error that occurred.
		/// </summary>
		public int ErrorCode
		{
			get
			{
				int _retval = _ErrorCode;
				return _retval;
			}
		}

		/// <summary>
		///   Text description of the error that occurred.
		/// </summary>
		public String Description
		{
			get
			{
				String _retval = _Description;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnHeader event.</summary>
	public class WebdavHeaderEventArgs : EventArgs
	{
	
		internal String _Field;

		internal String _Value;

		/// <summary>
		///   The header field.
		/// </summary>
		public String Field
		{
			get
			{
				String _retval = _Field;
				return _retval;
			}
		}

		/// <summary>
		///   The assigned value to the header field.
		/// </summary>
		public String Value
		{
			get
			{
				String _retval = _Value;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnRedirect event.</summary>
	public class WebdavRedirectEventArgs : EventArgs
	{
	
		internal String _Location;

		/// <summary>
		/// Written by the handler and read back by the client after the event returns. Setting it
		/// to false refuses the redirect.
		/// </summary>
		internal bool _Accept;

		/// <summary>
		///   The target location of the redirect.
		/// </summary>
		public String Location
		{
			get
			{
				String _retval = _Location;
				return _retval;
			}
		}

		/// <summary>
		///   Set to false to deny redirection.
		/// </summary>
		public bool Accept
		{
			get
			{
				bool _retval = _Accept;
				return _retval;
			}
			set
			{
				_Accept = value;
			}
		}

	}
	///<summary>Arguments for the OnResourceProperties event.</summary>
	public class WebdavResourcePropertiesEventArgs : EventArgs
	{
	
		internal String _ResourceURI;

		internal String _ResourceProperties;

		/// <summary>
		///   The URI of the current collection/resource.
		/// </summary>
		public String ResourceURI
		{
			get
			{
				String _retval = _ResourceURI;
				return _retval;
			}
		}

		/// <summary>
		///   A CRLF delimited list of well-formed XML tags and values.
		/// </summary>
		public String ResourceProperties
		{
			get
			{
				String _retval = _ResourceProperties;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnSetCookie event.</summary>
	public class WebdavSetCookieEventArgs : EventArgs
	{
	
		internal String _Name;

		internal String _Value;

		internal String _Expires;

		internal String _Domain;

		internal String _Path;

		internal bool _Secure;

		/// <summary>
		///   The name of the cookie.
		/// </summary>
		public String Name
		{
			get
			{
				String _retval = _Name;
				return _retval;
			}
		}

		/// <summary>
		///   The value of the cookie.
		/// </summary>
		public String Value
		{
			get
			{
				String _retval = _Value;
				return _retval;
			}
		}

		/// <summary>
		///   The expiration time of the cookie.
		/// </summary>
		public String Expires
		{
			get
			{
				String _retval = _Expires;
				return _retval;
			}
		}

		/// <summary>
		///   The domains in which the cookie is valid.
		/// </summary>
		public String Domain
		{
			get
			{
				String _retval = _Domain;
				return _retval;
			}
		}

		/// <summary>
		///   The web path in which the cookie is valid.
		/// </summary>
		public String Path
		{
			get
			{
				String _retval = _Path;
				return _retval;
			}
		}

		/// <summary>
		///   Specifies whether the cookie can only sent over SSL.
		/// </summary>
		public bool Secure
		{
			get
			{
				bool _retval = _Secure;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnStartTransfer event.</summary>
	public class WebdavStartTransferEventArgs : EventArgs
	{
	
	}
	///<summary>Arguments for the OnStatus event.</summary>
	public class WebdavStatusEventArgs : EventArgs
	{
	
		internal String _HTTPVersion;

		internal int _StatusCode;

		internal String _Description;

		/// <summary>
		///   The version reported by the server.
		/// </summary>
		public String HTTPVersion
		{
			get
			{
				String _retval = _HTTPVersion;
				return _retval;
			}
		}

		/// <summary>
		///   Code indicating the status of the request.
		/// </summary>
		public int StatusCode
		{
			get
			{
				int _retval = _StatusCode;
				return _retval;
			}
		}

		/// <summary>
		///   Text description of the status code.
		/// </summary>
		public String Description
		{
			get
			{
				String _retval = _Description;
				return _retval;
			}
		}

	}
	///<summary>Arguments for the OnTransfer event.</summary>
	public class WebdavTransferEventArgs : EventArgs
	{
	
		/// <summary>
		/// A long, so counts above 2 GB do not overflow.
		/// </summary>
		internal long _BytesTransferred;

		internal byte[] _TextB;

		/// <summary>
		///   The number of bytes that have been transferred.
		/// </summary>
		public long BytesTransferred
		{
			get
			{
				long _retval = _BytesTransferred;
				return _retval;
			}
		}

		/// <summary>
		///   A chunk of the entity body.
		/// </summary>
		public byte[] TextB
		{
			get
			{
				byte[] _retval = _TextB;
				return _retval;
			}
		}

		/// <summary>
		///   A chunk of the entity body.
		/// </summary>
		public String Text
		{
			get
			{
				// Decoded from TextB on every read. A handler that needs the text several times
				// should store it once.
				String _retval = ipw61p.b(TextB);
				return _retval;
			}
		}

	}
}

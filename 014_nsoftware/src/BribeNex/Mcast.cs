using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.BribeNex
{
    /// <summary>
    ///  The Mcast component allows communication to other machines via multicast transmission.
    /// </summary>
    ///<remarks>
    ///  Mcast is similar to a UDP socket, one can use Mcast to send and receive datagrams with little overhead.
    ///  However, when using Mcast, since datagrams are sent by multicast packets, a whole group of
    ///  programs can receive the information with one send.
    ///  <para/>
    ///  Like a UDP socket, Mcast does not guarantee delivery.
    ///  <para/>
    ///  Mcast may be thought of as an UDPSocket on multicast.
    ///  <para/>
    ///  The Mcast component handles all the low-level details of the protocol. Data is transmitted
    ///  with the Send method or the DataToSend property, and TimeToLive limits how far datagrams travel.
    /// </remarks>
    public class Mcast : System.ComponentModel.Component, ipw61dw
    {
        /// <summary>
        /// Every property and method forwards to this one instance, so it must be created before
        /// any member is used; if its construction throws, the constructor swallows the error and
        /// the other members will fail on null.
        /// </summary>
        internal ipw61cu obj;

        /// <summary>
        /// This lock is never used in this class.
        /// </summary>
        private static readonly object licenseManagerLock = new object();

        public delegate void OnDataInHandler(object sender, McastDataInEventArgs e);
        /// <summary>
        /// Events are stored in private delegates so that the synchronized add and remove accessors
        /// can guard them; each raise reads the field and calls it only when it is non-null.
        /// </summary>
        private OnDataInHandler dataInHandler;
        public delegate void OnErrorHandler(object sender, McastErrorEventArgs e);
        private OnErrorHandler errorHandler;
        public delegate void OnReadyToSendHandler(object sender, McastReadyToSendEventArgs e);
        private OnReadyToSendHandler readyToSendHandler;

        /// <summary>
        /// Always returns null on this platform; the wrapper only exists so that a failure inside
        /// it is contained.
        /// </summary>
        private static object GetHttpContextBase()
        {
            object x = null;
            return x;
        }

        /// <summary>
        /// Any exception from the base lookup turns into null, so a caller never has to handle a
        /// throw from here.
        /// </summary>
        private static object GetHttpContext()
        {
            try
            {
                return GetHttpContextBase();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Always false here; it follows the same pattern as the context lookup.
        /// </summary>
        private static bool FromLocalHostBase()
        {
            bool x = false;
            return x;
        }

        /// <summary>
        /// Any exception turns into false, so a failure never reads as a local request.
        /// </summary>
        private static bool FromLocalHost()
        {
            try
            {
                return FromLocalHostBase();
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// All the shorter constructors chain to the two-argument one, so the default setup below
        /// runs exactly once for every instance.
        /// </summary>
        public Mcast() : this(null, null)
		{
		}

        public Mcast(IContainer container) : this(container, null)
		{
		}

        public Mcast(String initstr) : this(null, initstr)
		{
		}

        /// <summary>
        /// The container argument is accepted for designer compatibility but is never used in this
        /// body.
        /// </summary>
        public Mcast(IContainer container, String initstr)
        {
			if (container != null) container.Add(this);
			String x = initstr;

            try
            {
                // The instance is passed in twice, presumably once as owner and once as the
                // callback target, so events raised by the engine come back through the interface
                // methods below.
                obj = new ipw61cu(this, this);

                // These calls set the initial values that the DefaultValue attributes advertise:
                // LocalPort 0, empty MulticastGroup and RemoteHost, RemotePort 0, TimeToLive 7. If
                // one is changed, the matching attribute must change with it.
                obj.dq(0);
                obj.o(ipw61s.e(""));
                obj.t(ipw61s.e(""));
                obj.dn(0);
                obj.ao(7);
            }
            catch (ipw61bn)
            {
            }

            // A null init string is passed on as an empty string, so the call always receives a
            // non-null value.
            if (x != null)
            {
                // The number 26 is tied to this component type and must stay paired with
                // typeof(Mcast).
                ipw61c8.checkLicense(26, typeof(Mcast), x);
            }
            else
            {
                ipw61c8.checkLicense(26, typeof(Mcast), "");
            }
        }


        private void MyDispose()
        {
            obj.Dispose();
        }

        /// <summary>
        /// The finally block makes the base dispose run even if releasing the inner object throws.
        /// If the constructor failed early, the inner object is null, and the call here throws
        /// before the finally runs.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                MyDispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// The getter always returns an empty string and the setter discards its value; the
        /// property exists only so that a designer can show it.
        /// </summary>
        public String About
        {
            get
			{
				String x = "";
                return x;
            }
            set
			{
            }
        }

        /// <summary>
        /// Fires when a datagram is received.
        /// </summary>
        ///<remarks>
        ///  When AcceptData is true, this event fires when a datagram is received.
        ///  The event arguments contain the datagram, the address of its source
        ///  and the port number it was sent from.
        /// </remarks>
        public event OnDataInHandler OnDataIn
        {
            // A synchronized accessor locks on the instance, so concurrent add and remove calls
            // cannot lose a handler during the delegate combine.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
			{
				dataInHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
			{
				dataInHandler -= value;
            }
        }

        /// <summary>
        /// Information about errors during data delivery.
        /// </summary>
        ///<remarks>
        ///  The component uses this event to provide notification of errors. The <i>ErrorCode</i> contains
        ///  an error code and <i>Description</i> contains a textual description of the error.
        /// </remarks>
        public event OnErrorHandler OnError
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
			{
				errorHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
			{
				errorHandler -= value;
            }
        }

        /// <summary>
        /// This event is fired when Mcast is ready to send data.
        /// </summary>
        ///<remarks>
        ///  The OnReadyToSend event is fired when Mcast is ready to send data.
        /// </remarks>
        public event OnReadyToSendHandler OnReadyToSend
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
			{
				readyToSendHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
			{
				readyToSendHandler -= value;
            }
        }

        /// <summary>
        /// Called by the engine when a datagram arrives; nothing is built when no handler is
        /// attached.
        /// </summary>
        void ipw61dw.a6(byte[] datagram, ipw61s sourceAddress, int sourcePort)
        {
		    if (dataInHandler != null)
			{
				McastDataInEventArgs e = new McastDataInEventArgs();
				e._DatagramB = datagram;
				// The engine's string type is converted to a .NET string before it reaches user
				// code.
				e._SourceAddress = ipw61s.c(sourceAddress);
				e._SourcePort = sourcePort;
                // An exception from the handler is wrapped and rethrown only when obj.hh() returns
                // false; otherwise it is dropped so that a faulty handler does not interrupt the
                // engine.
                try
                {
                    dataInHandler(this, e);
                }
                catch (Exception ex)
                {
                    ipw61bn exx = new ipw61bn(ex);
                    if (!obj.hh())
                        throw exx;
                }
		    }
        }

        /// <summary>
        /// This is the error overload of the same callback name; the parameter types decide which
        /// overload the engine calls.
        /// </summary>
        void ipw61dw.a6(int errorCode, ipw61s description)
        {
		    // With no handler attached, the error is not reported here at all.
		    if (errorHandler != null)
			{
				McastErrorEventArgs e = new McastErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = ipw61s.c(description);
                try
                {
                    errorHandler(this, e);
                }
                catch (Exception ex)
                {
                    ipw61bn exx = new ipw61bn(ex);
                    if (!obj.hh())
                        throw exx;
                }
		    }
        }

        /// <summary>
        /// Has the same wrap-or-swallow rule as the other raise methods.
        /// </summary>
        private void FireReadyToSend()
        {
		    if (readyToSendHandler != null)
			{
				McastReadyToSendEventArgs e = new McastReadyToSendEventArgs();
                try
                {
                    readyToSendHandler(this, e);
                }
                catch (Exception ex)
                {
                    ipw61bn exx = new ipw61bn(ex);
                    if (!obj.hh())
                        throw exx;
                }
		    }
        }

        /// <summary>
        /// Whether to receive incoming datagrams.
        /// </summary>
        ///<remarks>
        ///  When set to true, this property indicates that incoming datagrams should be accepted by the component.
        ///  This means that the component will receive datagrams as they become available and fire
        ///  the corresponding OnDataIn events.
        /// </remarks>
        [DefaultValue(true)]
        public Boolean AcceptData
        {
            get
			{
				// Getters read straight from the engine without a try block, so an engine
				// exception escapes here unwrapped.
				Boolean x = obj.fl();
                return x;
            }
            set
			{
                try
                {
					// Setter failures are rethrown as BribeNexMcastException, which keeps the
					// engine's exception type out of the public API.
					obj.ck(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// Whether the component has been activated.
        /// </summary>
        ///<remarks>
        ///  This property holds whether the component has been activated.
        /// </remarks>
        [DefaultValue(false)]
        public Boolean Active
        {
            get
			{
				Boolean x = obj.c2();
                return x;
            }
            set
			{
                try
                {
					// Setting this property to true is what starts sending and receiving; the
					// address and port properties are generally set before this.
					obj.cg(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// The datagram being sent.
        /// </summary>
        ///<remarks>
        ///  This property contains the datagram being sent.
        ///  The data may be set from either DataToSendB (for byte format) or DataToSend (for string data).
        /// </remarks>
        public byte[] DataToSendB
        {
            // This property is write-only, because the engine offers no matching getter here.
            set
			{
                try
                {
					obj.dy(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        ///  This method provides string access to the DataToSendB property.
        /// </summary>
        public String DataToSend
        {
            set
			{
                try
                {
					// The text is turned into bytes with the library's own conversion and stored
					// in the same slot as DataToSendB, so the last one set wins.
					obj.dy(ipw61p.a(value));
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// Sets the datagram using a byte array and offset.
        /// </summary>
        ///<remarks>
        ///  This method provides an alternative way to set the datagram to send. It lets the user
        ///  set DataToSend using a buffer of data, an offset and a length. This eliminates the
        ///  need to copy the data to a separate byte array in some cases.
        /// </remarks>
        public void SetDataToSend(byte[] value, int offset, int length)
        {
            try
            {
				// The offset and length are passed through without checks, so any range error is
				// raised by the engine.
				obj.bw(value, offset, length);
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMcastException(e);
            }
        }

        /// <summary>
        /// The local address through which data is sent/received.
        /// </summary>
        ///<remarks>
        ///  Mcast listens for incoming data through an active port. This port can be bound to a certain
        ///  physical interface by setting this property to the IP address of that interface.
        /// </remarks>
        [DefaultValue("")]
        public String LocalHost
        {
            get
			{
				String x = obj.e7();
                return x;
            }
            set
			{
                try
                {
					obj.b2(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// The local port to which data is sent/received.
        /// </summary>
        ///<remarks>
        ///  This property contains the datagram port number on which the component is to receive
        ///  datagrams. If LocalPort is 0, the operating system will assign a port number to the component.
        ///  If LocalPort is a nonzero value, the component will listen on that port to receive incoming datagrams.
        /// </remarks>
        [DefaultValue(0)]
        public int LocalPort
        {
            get
			{
				int x = obj.fc();
                return x;
            }
            set
			{
                try
                {
					// This is the same call the constructor uses to set the default of 0.
					obj.dq(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// Whether data destined to other sockets on the same machine will also be received.
        /// </summary>
        ///<remarks>
        ///  This property holds whether incoming datagrams are accepted that are destined to other sockets
        ///  on the same machine. This option only applies to multicast datagrams and only when the datagram
        ///  is sent from a socket on the same machine.
        /// </remarks>
        [DefaultValue(true)]
        public Boolean Loopback
        {
            get
			{
				Boolean x = obj.d9();
                return x;
            }
            set
			{
                try
                {
					obj.ce(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// The Multicast group that the socket will listen to, and can send datagrams to.
        /// </summary>
        ///<remarks>
        ///  Multicast groups are identified by Internet Protocol class D addresses (in the range 224.0.0.0 -
        ///  239.255.255.255). Valid addresses for multicast groups are assigned to closed community
        ///  groups or by the Internet Assigned Numbers Authority (IANA). There are two types
        ///  of multicast groups - permanent and temporary. Permanent multicast group addresses are
        ///  assigned by the IANA and have a well known meaning. Temporary multicast groups are
        ///  dynamically assigned. Multicast group addresses should be unique per application.
        ///  <para>
        ///  Note: If setting this property at design-time, please use the dotted quad string
        ///  format for the address (for example, 224.0.0.1).
        ///  </para>
        /// </remarks>
        [DefaultValue("")]
        public String MulticastGroup
        {
            get
			{
				String x = obj.d8();
                return x;
            }
            set
			{
                try
                {
					// The value is converted to the engine's string type, in the same way as the
					// constructor's empty-string default.
					obj.o(ipw61s.e(value));
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// The local address through which data is received.
        /// </summary>
        ///<remarks>
        ///  Mcast listens for incoming data through an active port. This port can be bound to a certain
        ///  physical interface by setting this property to the IP address of that interface. Unlike LocalHost,
        ///  ReceiveInterface is only concerned with receiving data - if data should be sent through
        ///  a different interface, SendInterface may also be set.
        /// </remarks>
        [DefaultValue("")]
        public String ReceiveInterface
        {
            get
			{
				String x = obj.eb();
                return x;
            }
            set
			{
                try
                {
					obj.b0(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// The remote host to which data is sent.
        /// </summary>
        ///<remarks>
        ///  This property contains the address of the remote host to which datagrams are sent.
        /// </remarks>
        [DefaultValue("")]
        public String RemoteHost
        {
            get
			{
				String x = obj.fi();
                return x;
            }
            set
			{
                try
                {
					obj.t(ipw61s.e(value));
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// The remote port to which data is sent.
        /// </summary>
        ///<remarks>
        ///  This property contains the port to which the component is to send datagrams. It has no meaning
        ///  if the component is not sending datagrams.
        /// </remarks>
        [DefaultValue(0)]
        public int RemotePort
        {
            get
			{
				int x = obj.e9();
                return x;
            }
            set
			{
                try
                {
					obj.dn(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// The local address through which data is sent.
        /// </summary>
        ///<remarks>
        ///  Mcast transmits datagrams through an active port. This port can be bound to a certain
        ///  physical interface by setting this property to the IP address of that interface.
        /// </remarks>
        [DefaultValue("")]
        public String SendInterface
        {
            get
			{
				String x = obj.ea();
                return x;
            }
            set
			{
                try
                {
					obj.b1(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        /// How many times a datagram can be forwarded by a router before being dropped.
        /// </summary>
        ///<remarks>
        ///  This property specifies the time-to-live (TTL) value for datagrams. It is generally
        ///  used to control the distance that datagrams can be transmitted.
        /// </remarks>
        [DefaultValue(7)]
        public int TimeToLive
        {
            get
			{
				int x = obj.an();
                return x;
            }
            set
			{
                try
                {
					obj.ao(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMcastException(e);
                }
            }
        }

        /// <summary>
        ///  Sets or retrieves a configuration setting for Mcast.
        /// </summary>
        ///<remarks>
        ///  Mcast is configured by specifying the name of the setting(s), and the value(s) to set. This method groups
        ///  all the configurations settings, both get and set.
        /// </remarks>
        public String Config(String configurationString)
        {
            try
            {
				// The configuration string and the result are converted in both directions, so
				// callers only ever see .NET strings.
				return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMcastException(e);
            }
        }

        /// <summary>
        ///  This method processes events already received by the component.
        /// </summary>
        public void DoEvents()
        {
            try
            {
				// This runs events that have already been queued, on the calling thread.
				obj.ha();
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMcastException(e);
            }
        }

        /// <summary>
        ///  Sends data to all participants of the multicast group.
        /// </summary>
        ///<remarks>
        ///  This method sends the data given by <i>text</i> to the multicast group.
        /// </remarks>
        public void Send(byte[] text)
        {
            try
            {
				// The data is passed directly and does not pass through DataToSendB.
				obj.d5(text);
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMcastException(e);
            }
        }
    }
}

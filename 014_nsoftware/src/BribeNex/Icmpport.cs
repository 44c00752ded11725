using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
namespace nsoftware.BribeNex {
    /// <summary>
    /// The exception that is thrown when an error occurs with Icmpport.
    /// </summary>
    public class BribeNexIcmpportException : BribeNexException {

        public BribeNexIcmpportException() {
        }

        public BribeNexIcmpportException(string msg) : base(msg) {
        }

        public BribeNexIcmpportException(string msg, Exception e) : base(msg, e) {
        }

        internal BribeNexIcmpportException(nsoftware.core.ipw61bn e) : base(e) {
        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnDataIn</c> event.</para> 
    /// </summary>
    public class IcmpportDataInEventArgs : EventArgs {

        internal int _MessageType;
        internal int _MessageSubType;
        internal byte[] _MessageDataB;
        internal int _Checksum;
        internal string _SourceAddress;

        /// <summary>
        /// The message type.
        /// </summary>
        public int MessageType{
            get {
                int value__ = this._MessageType;
                return value__;
            }
        }

        /// <summary>
        /// The message subtype.
        /// </summary>
        public int MessageSubType{
            get {
                int value__ = this._MessageSubType;
                return value__;
            }
        }

        /// <summary>
        /// The message contents.
        /// </summary>
        public byte[] MessageDataB{
            get {
                byte[] value__ = this._MessageDataB;
                return value__;
            }
        }

        /// <summary>
        /// The message contents.
        /// </summary>
        public string MessageData{
            get {
                // This converts on every read, so each access builds a new string from the current
                // MessageDataB array.
                string value__ = nsoftware.core.j2cs.ipw61p.b(MessageDataB);
                return value__;
            }
        }

        /// <summary>
        /// The checksum from the ICMP header of the received packet.
        /// </summary>
        public int Checksum{
            get {
                int value__ = this._Checksum;
                return value__;
            }
        }

        /// <summary>
        /// The source IP address from which the message was sent.
        /// </summary>
        public string SourceAddress{
            get {
                string value__ = this._SourceAddress;
                return value__;
            }
        }


        public IcmpportDataInEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnError</c> event.</para> 
    /// </summary>
    public class IcmpportErrorEventArgs : EventArgs {

        internal int _ErrorCode;
        internal string _Description;

        /// <summary>
        /// The error code as received from the connection.
        /// </summary>
        public int ErrorCode{
            get {
                int value__ = this._ErrorCode;
                return value__;
            }
        }

        /// <summary>
        /// The textual description of the error.
        /// </summary>
        public string Description{
            get {
                string value__ = this._Description;
                return value__;
            }
        }


        public IcmpportErrorEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnReadyToSend</c> event.</para> 
    /// </summary>
    public class IcmpportReadyToSendEventArgs : EventArgs {

        public IcmpportReadyToSendEventArgs() {

        }
    }


    /// <summary>
    ///The Icmpport Component provides a full-featured ICMP implementation.
    /// </summary>
    public class Icmpport : System.ComponentModel.Component, nsoftware.core.ipw61q {


        //the .net version of the object

        internal nsoftware.core.ipw61e0 obj;
        /// <summary>
        /// This always returns null. GetHttpContext only adds a catch around it.
        /// </summary>
        private static object GetHttpContextBase() {
            object ret = null;
            return ret;
        }

        /// <summary>
        /// Any exception from the base lookup is turned into null, so callers see only null.
        /// </summary>
        private static object GetHttpContext() {
            try {
                return GetHttpContextBase();
            } catch {
                return null;
            }
        }
        /// <summary>
        /// This always returns false. FromLocalHost only adds a catch around it.
        /// </summary>
        private static bool FromLocalHostBase() {
            bool ret = false;
            return ret;
        }

        /// <summary>
        /// Any exception from the base check is turned into false, so callers see only false.
        /// </summary>
        private static bool FromLocalHost() {
            try {
                return FromLocalHostBase();
            } catch {
                return false;
            }
        }



        /// <summary>
        /// Creates a new instance of Icmpport.
        /// </summary>
        // Conventional Dispose Constructor
        public Icmpport() : this(null, null) { }
        public Icmpport(IContainer container) : this(container, null) {}
        public Icmpport(string initstr) : this(null, initstr) {}
        /// <summary>
        /// Every public constructor funnels into this one, so the initial state set here applies
        /// however the component is created, including through a designer container.
        /// </summary>
        public Icmpport(IContainer container, string initstr) {
	if (container != null) container.Add(this);

            // A null initstr is never passed on; the branch below substitutes an empty string, so
            // the registration call always receives a non-null value.
            string gOemKey = initstr;
            try {
                // The component passes itself twice: once as owner and once as the ipw61q callback
                // target, whose a8 overloads raise OnDataIn and OnError.
                obj = new nsoftware.core.ipw61e0(this, this);
                // This goes through the same call the MessageSubType setter uses, so the subtype
                // starts at 0 and matches the declared DefaultValue(0).
                obj.c0(0);
                // This goes through the same call the MessageType setter uses, so the type starts
                // at 0 and matches the declared DefaultValue(0).
                obj.c1(0);
                // This goes through the same call the RemoteHost setter uses, with an empty
                // string, which matches the declared DefaultValue("").
                obj.t(nsoftware.core.j2cs.ipw61s.e(""));
            } catch (nsoftware.core.ipw61bn ex) {}
            // The registration runs after the try block and outside it, so it is attempted even if
            // the initial settings failed, and exceptions it raises reach the caller.
            if (gOemKey != null) {
                nsoftware.core.ipw61c8.checkLicense(16, typeof(Icmpport), gOemKey);
            } else {
                nsoftware.core.ipw61c8.checkLicense(16, typeof(Icmpport), "");
            }
        
        }

        /// <summary>
        /// If construction left obj null, this throws NullReferenceException. Dispose still reaches
        /// base.Dispose through its finally block.
        /// </summary>
        private void MyDispose() {
            obj.Dispose();
        }

        /// <summary>
        /// The finally block makes sure Component cleanup, such as removal from its container, runs
        /// even when disposing the inner object throws.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try { MyDispose();}
            finally {base.Dispose(disposing);}
        }


        //************************************************************************
        // Properties
        //************************************************************************
        /// <summary>
        /// This property reveals the name and version of the component.
        /// </summary>
        public string About {
            // The getter always yields an empty string, and the null check cannot change that. The
            // setter ignores what it is given, so assigning to About never has an effect.
            get {string retval;
                retval =  "";
            return (retval == null) ? "" : retval; }
            set {}
        }


         /// <summary>
        ///Fires when an ICMP message is received by the protocol stack.
         /// 
        ///<para>The <c>OnDataIn</c> event fires each time the stack receives an ICMP message.</para>
        ///<para>The information about the message is contained in the event parameters. </para> 
         /// </summary>
        public delegate void OnDataInHandler(object sender, IcmpportDataInEventArgs e);
        public event OnDataInHandler OnDataIn;


         /// <summary>
        ///Fires when information is available about errors during data delivery.
         /// 
        ///<para>The <c>OnError</c> event is fired in case of exceptional conditions during message receiving.</para>
        ///<para>The ICMP protocol stack has no direct (one-to-one) correspondence between the received and sent messages. </para> 
         /// </summary>
        public delegate void OnErrorHandler(object sender, IcmpportErrorEventArgs e);
        public event OnErrorHandler OnError;


         /// <summary>
        ///Fires when the component is ready for sending another message.
         /// </summary>
        public delegate void OnReadyToSendHandler(object sender, IcmpportReadyToSendEventArgs e);
        public event OnReadyToSendHandler OnReadyToSend;

//************************************************************************
// Events dispatching methods
//************************************************************************
        void nsoftware.core.ipw61q.a8(int messageType, int messageSubType, byte[] messageData, int checksum, nsoftware.core.j2cs.ipw61s sourceAddress) {if (OnDataIn != null) {
            IcmpportDataInEventArgs e = new IcmpportDataInEventArgs();
            e._MessageType = messageType;
            e._MessageSubType = messageSubType;
            // The received array is handed over by reference, so a handler that changes
            // MessageDataB changes the same buffer the caller passed in.
            e._MessageDataB = messageData;
            e._Checksum = checksum;
            // The address is converted to a plain string once, here, so the event args never hold
            // the internal string type.
            e._SourceAddress = nsoftware.core.j2cs.ipw61s.c(sourceAddress);
            try {
                OnDataIn(this,e);
            } catch (Exception ex) {
                nsoftware.core.ipw61bn obe = new nsoftware.core.ipw61bn(ex);
                // When hh() returns true the handler's exception is swallowed and dispatch returns
                // normally; when it returns false the wrapped exception is rethrown into the inner
                // object's call.
                if (!obj.hh()) {
                       throw obe;
                }
            }
        }
        }


        /// <summary>
        /// This overload is told apart from the OnDataIn callback only by its parameters: an error
        /// code and a description.
        /// </summary>
        void nsoftware.core.ipw61q.a8(int errorCode, nsoftware.core.j2cs.ipw61s description) {if (OnError != null) {
            IcmpportErrorEventArgs e = new IcmpportErrorEventArgs();
            e._ErrorCode = errorCode;
            e._Description = nsoftware.core.j2cs.ipw61s.c(description);
            // Handler exceptions follow the same hh() rule as OnDataIn: they are rethrown only
            // when hh() returns false.
            try {
                OnError(this,e);
            } catch (Exception ex) {
                nsoftware.core.ipw61bn obe = new nsoftware.core.ipw61bn(ex);
                if (!obj.hh()) {
                       throw obe;
                }
            }
        }
        }

        /// <summary>
        /// This is private and nothing in this class calls it, so OnReadyToSend is raised only if
        /// something reaches this method by another route.
        /// </summary>
        private void FireReadyToSend() {if (OnReadyToSend != null) {
            IcmpportReadyToSendEventArgs e = new IcmpportReadyToSendEventArgs();
            try {
                OnReadyToSend(this,e);
            } catch (Exception ex) {
                nsoftware.core.ipw61bn obe = new nsoftware.core.ipw61bn(ex);
                if (!obj.hh()) {
                       throw obe;
                }
            }
        }
        }

        //*************************************************************************
        // API Properties
        //*************************************************************************




        /// <summary>
        /// Indicates whether the component will accept data.
        /// </summary>     
         /// <remarks>
        /// 
        ///<para>Indicates whether the component will accept data messages from incoming ICMP packets. The <c>OnDataIn</c> event is fired when a new message arrives.</para>
        /// </remarks> 
         [DefaultValue(true)]
        public bool AcceptData{
            get { 
                // The getter reads from the inner object and never throws the component exception;
                // only the setter wraps ipw61bn.
                bool value__ = obj.fl();
                return value__;
            }
            set { 
                try {
                    obj.ck(value);
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// Indicates whether the component is active.
        /// </summary>     
         /// <remarks>
        /// 
        ///<para>It returns true if the component is currently operational and managing a connection, or false otherwise.</para> 
         /// </remarks> 
         [DefaultValue(false)]
        public bool Active{
            get { 
                bool value__ = obj.c2();
                return value__;
            }
            set { 
                try {
                    // Exceptions from changing the active state are rethrown as
                    // BribeNexIcmpportException, and the inner exception is kept as the constructor
                    // argument.
                    obj.cg(value);
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// Holds additional data to be sent with an Icmpport message.
        /// </summary>     
         /// <remarks>
        /// 
        ///<para>This is a buffer for binary data that will be sent to the remote host when a message is sent using Send. The buffered data remains unchanged until an instance of Send is issued.</para> 
         /// </remarks> 
        public byte[] DataToSendB{
            // This property is write-only; nothing in this class exposes a getter for the buffered
            // payload.
            set { 
                try {
                    obj.dy(value);
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// Holds additional data to be sent with an Icmpport message.
        /// </summary>     
         /// <remarks>
        /// 
        ///<para>This is a buffer for binary data that will be sent to the remote host when a message is sent using Send. The buffered data remains unchanged until an instance of Send is issued.</para> 
         /// </remarks> 
        public string DataToSend{
            set { 
                try {
                    // The string is converted to bytes with ipw61p.a and then stored through the
                    // same call as DataToSendB, so both properties write to one buffer.
                    obj.dy(nsoftware.core.j2cs.ipw61p.a(value));
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// Holds additional data to be sent with an Icmpport message.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>This is a buffer for binary data that will be sent to the remote host when a message is sent using Send. The buffered data remains unchanged until an instance of Send is issued.</para>
        ///<para><b>Note:</b> This method has the additional parameters <i>offset</i> and <i>length</i>.</para>
        /// </remarks> 
        public void SetDataToSend( byte[] value, int offset, int length ) {
            try {
                // The offset and length are passed through as given, and any ipw61bn the inner
                // call raises surfaces as BribeNexIcmpportException.
                obj.bw( value, offset, length );
            } catch (nsoftware.core.ipw61bn ex) {
                throw new BribeNexIcmpportException(ex);
            }
        }





        /// <summary>
        /// Indicates whether to prevent routing of outbound messages.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>Set this property to <c>true</c> in order to prevent the native facility from routing the outbound datagrams. The native facility is the local IP stack of the host computer.</para> 
         /// </remarks> 
         [DefaultValue(false)]
        public bool DontRoute{
            get { 
                bool value__ = obj.fe();
                return value__;
            }
            set { 
                try {
                    obj.ci(value);
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// The local interface to use.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>This property contains the name or IP address of the network interface a <c>Send</c> operation should use. An empty string indicates that the operating system should determine the default interface.</para> 
         /// </remarks> 
         [DefaultValue("")]
        public string LocalHost{
            get { 
                string value__ = obj.e7();
                return value__;
            }
            set { 
                try {
                    obj.b2(value);
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// Indicates the subtype of ICMP message to transmit.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>This property is the subtype according to which the component should generate the ICMP messages. By default, this property is zero.</para> 
         /// </remarks> 
         [DefaultValue(0)]
        public int MessageSubType{
            get { 
                int value__ = obj.ei();
                return value__;
            }
            set { 
                try {
                    obj.c0(value);
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// Indicates the type of ICMP message to transmit.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>This property specifies the type of the ICMP messages the component should generate. By default, this property is zero.</para> 
         /// </remarks> 
         [DefaultValue(0)]
        public int MessageType{
            get { 
                int value__ = obj.eh();
                return value__;
            }
            set { 
                try {
                    obj.c1(value);
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// The IP address of the remote host.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>This is the address of the remote host where payload is to be delivered.</para> 
         /// </remarks> 
         [DefaultValue("")]
        public string RemoteHost{
            get { 
                string value__ = obj.fi();
                return value__;
            }
            set { 
                try {
                    // The value is converted to the internal string type before it is stored, the
                    // same way the constructor sets the initial empty host.
                    obj.t(nsoftware.core.j2cs.ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }




        /// <summary>
        /// The number of hops a datagram may traverse before being discarded.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>This property specifies the lifetime of an outgoing ICMP datagram, in number of hops. Routers decrement the value of the Time To Live field by one as they are traversing a datagram. Under normal conditions, once the router finds the value to be less than one, it discards the datagram it holds and sends an error to the originating host.</para> 
         /// </remarks> 
         [DefaultValue(0)]
        public int TimeToLive{
            get { 
                int value__ = obj.an();
                return value__;
            }
            set { 
                try {
                    obj.ao(value);
                } catch (nsoftware.core.ipw61bn ex) {
                     throw new BribeNexIcmpportException(ex);
                }
            }
        }







        //*************************************************************************
        // API Methods
        //*************************************************************************





        /// <summary>
        /// Sets or queries configuration settings supplied by the component.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>Used to set or retrieve configuration settings for the current connection socket.</para> 
         /// </remarks> 
        public string Config(string configurationString) {
            try {
                // The argument is converted in, the result is converted back out, and a single
                // call both sets and queries.
                string value__ = nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e(configurationString)));
                return value__;
            } catch (nsoftware.core.ipw61bn ex) {
                throw new BribeNexIcmpportException(ex);
            }
        }





        /// <summary>
        /// Processes messages and triggers other related events.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>When called, DoEvents will process pending network events (like new messages).</para> 
         /// </remarks> 
        public void DoEvents() {
            try {
                // Handlers for incoming messages can run during this call, so an exception a
                // handler rethrows (see the hh() rule) can come out of DoEvents.
                obj.ha();
            } catch (nsoftware.core.ipw61bn ex) {
                throw new BribeNexIcmpportException(ex);
            }
        }





        /// <summary>
        /// Sends an ICMP message to a remote host.
        /// </summary>
         /// <remarks>
        /// 
        ///<para>This method generates an ICMP message to send to the host specified as RemoteHost. The message will have MessageType and MessageSubType set according to the values of the corresponding properties. Another useful property in setting up the message is the DataToSend, which carries additional payload. The Text parameter is the actual message carried into the datagram.</para> 
         /// </remarks> 
        public void Send( byte[] text ) {
            try {
                // The text array is passed straight to the inner send. MessageType, MessageSubType
                // and DataToSend take effect only through the state already stored in the inner
                // object.
                obj.d5(text);
            } catch (nsoftware.core.ipw61bn ex) {
                throw new BribeNexIcmpportException(ex);
            }
        }





        /// <summary>
        /// This lock object is never used in this class.
        /// </summary>
        private static readonly object licenseManagerLock = new object();

    }
 
}

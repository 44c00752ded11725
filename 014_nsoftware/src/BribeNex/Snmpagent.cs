/*
 * Presents an ipw61dz instance as a designer-visible component for an SNMP agent, with settings
 * such as port, engine ID and version, a per-index object table, trap sending and ten events.
 * Properties, indexers and methods forward to obj, and ipw61bn failures from setters, indexers and
 * methods are rethrown as BribeNexSnmpagentException. The component implements ipw61aq and hands
 * itself to ipw61dz when it is built. Its ipw61aq callbacks copy their arguments into event args,
 * raise the matching event, and write any handler changes back through one-element arrays. Handler
 * exceptions are wrapped in ipw61bn and rethrown unless obj.hh() returns true. The constructor
 * must run before anything else, because it creates obj and the four indexers and applies the
 * starting port, version and engine ID.
 */
namespace nsoftware.BribeNex
{
    using System;
    using nsoftware.core;
    using System.Security.Permissions;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using nsoftware.core.j2cs;
    
    /// <summary>
    /// Component supplies container siting and Dispose(bool). The ipw61aq members below are
    /// explicit implementations, so they can only be called through an ipw61aq reference and never
    /// through Snmpagent directly.
    /// </summary>
    public class Snmpagent : System.ComponentModel.Component, ipw61aq {
        /// <summary>
        /// The wrapped instance that every property, indexer and method forwards to. It is assigned
        /// in the constructor and disposed in MyDispose.
        /// </summary>
        internal ipw61dz obj;
        /// <summary>
        /// One multicast delegate per event, where null means there is no subscriber. Each callback
        /// checks for null first, so an event nobody subscribes to builds no args and leaves the
        /// caller's in/out arrays untouched.
        /// </summary>
        private OnBadPacketHandler badPacketHandler = null;
        private OnDiscoveryRequestHandler discoveryRequestHandler = null;
        private OnErrorHandler errorHandler = null;
        private OnGetBulkRequestHandler getBulkRequestHandler = null;
        private OnGetNextRequestHandler getNextRequestHandler = null;
        private OnGetRequestHandler getRequestHandler = null;
        private OnGetUserPasswordHandler getUserPasswordHandler = null;
        private OnPacketTraceHandler packetTraceHandler = null;
        private OnReportHandler reportHandler = null;
        private OnSetRequestHandler setRequestHandler = null;
        /// <summary>
        /// Backing fields for the indexer properties. The constructor fills them with indexers that
        /// each hold the same obj.
        /// </summary>
        private ObjIdIndexer _ObjId;
        private ObjTypeIndexer _ObjType;
        private ObjValueBIndexer _ObjValueB;
        private ObjValueIndexer _ObjValue;
        
        static private object GetHttpContextBase()
        {
        object httpContext = null;
            return httpContext;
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
            }
        }

        static private bool FromLocalHostBase()
        {
            
        bool isLocalhost = false;
            return isLocalhost;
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
            }
        }

        
        
        static private readonly object licenseManagerLock = new object();

        /// <summary>
        /// The three shorter constructors chain to the two-argument one and pass null for whatever
        /// is left out.
        /// </summary>
        public Snmpagent() : this((System.ComponentModel.IContainer)null, (string)null)
        {}

        public Snmpagent(System.ComponentModel.IContainer container) : this(container, (string)null)
        {}

        public Snmpagent(string initstr) : this((System.ComponentModel.IContainer)null, initstr)
        {}

        public Snmpagent(System.ComponentModel.IContainer container, string initstr)
        {
            // Adding the component to a container sites it there, so the container can manage its
            // lifetime.
            if (container != null) container.Add(this);
            // initstr is kept as oemkey and handed to the license check once setup is done. A null
            // initstr is passed on as an empty string.
            string oemkey = initstr;

            // The order matters here: obj must exist before the indexers that capture it. The
            // calls after the braces apply an empty engine ID array, port 161 and version 2, the
            // same values the LocalEngineIdB, LocalPort and SNMPVersion setters would write
            // through d4, dq and dk. An ipw61bn thrown in this block is caught, so the license
            // check still runs.
            try
            {
                // The component passes itself twice, because Snmpagent is both the Component and
                // the ipw61aq implementation.
                obj = new ipw61dz(this, this);
                {
                    // Each indexer stores its own reference to this obj, so a later reassignment
                    // of obj would not reach them.
                    ObjId = new ObjIdIndexer(obj);
                    ObjType = new ObjTypeIndexer(obj);
                    ObjValue = new ObjValueIndexer(obj);
                    ObjValueB = new ObjValueBIndexer(obj);
                }
                ((ipw61dz)obj).d4(new byte[0]);
                ((ipw61dz)obj).dq(161);
                ((ipw61dz)obj).dk(2 /* midvSNMPv2c */);
            }
            catch (ipw61bn)
            {}

            // set oemkey as the initstr overrides
            if (oemkey != null)
                ipw61c8.checkLicense(65, typeof(Snmpagent), oemkey);
            else
                ipw61c8.checkLicense(65, typeof(Snmpagent), "");

		}

        
        /// <summary>
        /// Disposes only obj; the event handler fields are left as they are.
        /// </summary>
        private void MyDispose()
        {
            obj.Dispose();
            
        }

        /// <summary>
        /// base.Dispose sits in finally, so the Component cleanup still runs if obj.Dispose throws.
        /// MyDispose runs whether disposing is true or false.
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

        
        
        public String About
        {
            get
            {
                String retVal = "";
                
                return retVal;
            }
            set
            {
            }
        }
        
        
        /// <summary>
        /// The add and remove accessors are marked Synchronized, which locks on this instance, so
        /// two concurrent subscribers cannot lose each other's Combine or Remove. All ten events
        /// repeat this shape.
        /// </summary>
        public event OnBadPacketHandler OnBadPacket
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { badPacketHandler = (OnBadPacketHandler)Delegate.Combine(badPacketHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { badPacketHandler = (OnBadPacketHandler)Delegate.Remove(badPacketHandler, value); }
        }
        
        public event OnDiscoveryRequestHandler OnDiscoveryRequest
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { discoveryRequestHandler = (OnDiscoveryRequestHandler)Delegate.Combine(discoveryRequestHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { discoveryRequestHandler = (OnDiscoveryRequestHandler)Delegate.Remove(discoveryRequestHandler, value); }
        }
        
        public event OnErrorHandler OnError
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { errorHandler = (OnErrorHandler)Delegate.Combine(errorHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { errorHandler = (OnErrorHandler)Delegate.Remove(errorHandler, value); }
        }

        public event OnGetBulkRequestHandler OnGetBulkRequest
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { getBulkRequestHandler = (OnGetBulkRequestHandler)Delegate.Combine(getBulkRequestHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { getBulkRequestHandler = (OnGetBulkRequestHandler)Delegate.Remove(getBulkRequestHandler, value); }
        }
        
        public event OnGetNextRequestHandler OnGetNextRequest
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { getNextRequestHandler = (OnGetNextRequestHandler)Delegate.Combine(getNextRequestHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { getNextRequestHandler = (OnGetNextRequestHandler)Delegate.Remove(getNextRequestHandler, value); }
        }
        
        public event OnGetRequestHandler OnGetRequest
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { getRequestHandler = (OnGetRequestHandler)Delegate.Combine(getRequestHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { getRequestHandler = (OnGetRequestHandler)Delegate.Remove(getRequestHandler, value); }
        }
        
        public event OnGetUserPasswordHandler OnGetUserPassword
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { getUserPasswordHandler = (OnGetUserPasswordHandler)Delegate.Combine(getUserPasswordHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { getUserPasswordHandler = (OnGetUserPasswordHandler)Delegate.Remove(getUserPasswordHandler, value); }
        }
        
        public event OnPacketTraceHandler OnPacketTrace
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { packetTraceHandler = (OnPacketTraceHandler)Delegate.Combine(packetTraceHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { packetTraceHandler = (OnPacketTraceHandler)Delegate.Remove(packetTraceHandler, value); }
        }
        
        public event OnReportHandler OnReport
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { reportHandler = (OnReportHandler)Delegate.Combine(reportHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { reportHandler = (OnReportHandler)Delegate.Remove(reportHandler, value); }
        }
        
        public event OnSetRequestHandler OnSetRequest
        {
            [MethodImpl(MethodImplOptions.Synchronized)] add { setRequestHandler = (OnSetRequestHandler)Delegate.Combine(setRequestHandler, value); }
            [MethodImpl(MethodImplOptions.Synchronized)] remove { setRequestHandler = (OnSetRequestHandler)Delegate.Remove(setRequestHandler, value); }
        }
        

        /// <summary>
        /// Raises OnBadPacket. Like the other nine callbacks, it does nothing without a subscriber,
        /// copies its arguments into a new args object, invokes the handler and filters handler
        /// exceptions through obj.hh(). Here report is a one-element array used as an in/out flag.
        /// </summary>
        void ipw61aq.bo(byte[] packet, ipw61s sourceAddress, int sourcePort, int errorCode, ipw61s errorDescription, bool[] report)
        {
            if (badPacketHandler != null)
            {
                SnmpagentBadPacketEventArgs e = new SnmpagentBadPacketEventArgs();
                    e._PacketB = packet;
                e._SourceAddress = ipw61s.c(sourceAddress);
                e._SourcePort = sourcePort;
                e._ErrorCode = errorCode;
                e._ErrorDescription = ipw61s.c(errorDescription);
                // The handler starts from the flag value the caller passed in and may change it.
                e._Report = report[0];
	            try
	            {
	                badPacketHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    // The handler's exception is wrapped in an ipw61bn, which is thrown only when
                    // obj.hh() returns false. When hh() returns true, the exception is dropped and
                    // the write-back below still runs.
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
                    // This line is reached only when no exception escaped, so a rethrow leaves
                    // report[0] at its incoming value.
                    report[0] = e._Report;
	        }
        }
        /// <summary>
        /// Raises OnDiscoveryRequest with the engine ID bytes, boots and time, the user, the
        /// security level and the source endpoint. respond is the only value copied back after the
        /// handler returns.
        /// </summary>
        void ipw61aq.bo(byte[] engineId, int engineBoots, int engineTime, ipw61s user, int securityLevel, ipw61s sourceAddress, int sourcePort, bool[] respond)
        {
            if (discoveryRequestHandler != null)
            {
                SnmpagentDiscoveryRequestEventArgs e = new SnmpagentDiscoveryRequestEventArgs();
                    e._EngineIdB = engineId;
                e._EngineBoots = engineBoots;
                e._EngineTime = engineTime;
                e._User = ipw61s.c(user);
                e._SecurityLevel = securityLevel;
                e._SourceAddress = ipw61s.c(sourceAddress);
                e._SourcePort = sourcePort;
                // If the handler leaves e._Respond unchanged, the caller gets back the same value
                // it sent.
                e._Respond = respond[0];
	            try
	            {
	                discoveryRequestHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
                    respond[0] = e._Respond;
	        }
        }
        /// <summary>
        /// Raises OnError. It has no out-values, so the handler can only observe errorCode and the
        /// description.
        /// </summary>
        void ipw61aq.bo(int errorCode, ipw61s description)
        {
            if (errorHandler != null)
            {
                SnmpagentErrorEventArgs e = new SnmpagentErrorEventArgs();
                e._ErrorCode = errorCode;
                e._Description = ipw61s.c(description);
	            try
	            {
	                errorHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
	        }
        }
        /// <summary>
        /// Raises OnGetBulkRequest. nonRepeaters and maxRepetitions are input only. errorIndex and
        /// errorStatus are one-element arrays that are read before the handler and written after
        /// it, while errorDescription is not copied back.
        /// </summary>
        void ipw61aq.bo(int requestId, int SNMPVersion, ipw61s community, ipw61s user, int securityLevel, ipw61s sourceAddress, int sourcePort, int nonRepeaters, int maxRepetitions, int[] errorIndex, int[] errorStatus, ipw61s errorDescription)
        {
            if (getBulkRequestHandler != null)
            {
                SnmpagentGetBulkRequestEventArgs e = new SnmpagentGetBulkRequestEventArgs();
                e._RequestId = requestId;
                e._SNMPVersion = SNMPVersion;
                e._Community = ipw61s.c(community);
                e._User = ipw61s.c(user);
                e._SecurityLevel = securityLevel;
                e._SourceAddress = ipw61s.c(sourceAddress);
                e._SourcePort = sourcePort;
                e._NonRepeaters = nonRepeaters;
                e._MaxRepetitions = maxRepetitions;
                // Example: the call enters with errorStatus[0] = 0 and errorIndex[0] = 0, and the
                // handler sets ErrorStatus to 5 and ErrorIndex to 2. On return, errorStatus[0] = 5
                // and errorIndex[0] = 2. If the handler then throws and obj.hh() returns true,
                // those values are still written back.
                e._ErrorIndex = errorIndex[0];
                e._ErrorStatus = errorStatus[0];
                e._ErrorDescription = ipw61s.c(errorDescription);
	            try
	            {
	                getBulkRequestHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
                    errorIndex[0] = e._ErrorIndex;
                    errorStatus[0] = e._ErrorStatus;
	        }
        }
        /// <summary>
        /// Raises OnGetNextRequest, with the same fields and write-back as the get-bulk callback
        /// minus nonRepeaters and maxRepetitions.
        /// </summary>
        void ipw61aq.bo(int requestId, int SNMPVersion, ipw61s community, ipw61s user, int securityLevel, ipw61s sourceAddress, int sourcePort, int[] errorIndex, int[] errorStatus, ipw61s errorDescription)
        {
            if (getNextRequestHandler != null)
            {
                SnmpagentGetNextRequestEventArgs e = new SnmpagentGetNextRequestEventArgs();
                e._RequestId = requestId;
                e._SNMPVersion = SNMPVersion;
                e._Community = ipw61s.c(community);
                e._User = ipw61s.c(user);
                e._SecurityLevel = securityLevel;
                e._SourceAddress = ipw61s.c(sourceAddress);
                e._SourcePort = sourcePort;
                e._ErrorIndex = errorIndex[0];
                e._ErrorStatus = errorStatus[0];
                e._ErrorDescription = ipw61s.c(errorDescription);
	            try
	            {
	                getNextRequestHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
                    errorIndex[0] = e._ErrorIndex;
                    errorStatus[0] = e._ErrorStatus;
	        }
        }
        /// <summary>
        /// Its parameter list matches the get-next callback exactly, so it needs a different name
        /// (bp) from that bo overload. Only the event it raises differs.
        /// </summary>
        void ipw61aq.bp(int requestId, int SNMPVersion, ipw61s community, ipw61s user, int securityLevel, ipw61s sourceAddress, int sourcePort, int[] errorIndex, int[] errorStatus, ipw61s errorDescription)
        {
            if (getRequestHandler != null)
            {
                SnmpagentGetRequestEventArgs e = new SnmpagentGetRequestEventArgs();
                e._RequestId = requestId;
                e._SNMPVersion = SNMPVersion;
                e._Community = ipw61s.c(community);
                e._User = ipw61s.c(user);
                e._SecurityLevel = securityLevel;
                e._SourceAddress = ipw61s.c(sourceAddress);
                e._SourcePort = sourcePort;
                e._ErrorIndex = errorIndex[0];
                e._ErrorStatus = errorStatus[0];
                e._ErrorDescription = ipw61s.c(errorDescription);
	            try
	            {
	                getRequestHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
                    errorIndex[0] = e._ErrorIndex;
                    errorStatus[0] = e._ErrorStatus;
	        }
        }
        /// <summary>
        /// Raises OnGetUserPassword. The password travels in a one-element array: the handler sees
        /// the current value, and whatever it leaves in e._Password is converted with ipw61s.e into
        /// password[0].
        /// </summary>
        void ipw61aq.bo(int passwordType, ipw61s user, ipw61s[] password)
        {
            if (getUserPasswordHandler != null)
            {
                SnmpagentGetUserPasswordEventArgs e = new SnmpagentGetUserPasswordEventArgs();
                e._PasswordType = passwordType;
                e._User = ipw61s.c(user);
                e._Password = ipw61s.c(password[0]);
	            try
	            {
	                getUserPasswordHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
                // This runs only when no exception escaped; otherwise password[0] keeps its
                // incoming value.
                password[0] = ipw61s.e(e._Password);
	        }
        }
        /// <summary>
        /// Raises OnPacketTrace for observation only; nothing flows back to the caller.
        /// </summary>
        void ipw61aq.bo(byte[] packet, int direction, ipw61s packetAddress, int packetPort)
        {
            if (packetTraceHandler != null)
            {
                SnmpagentPacketTraceEventArgs e = new SnmpagentPacketTraceEventArgs();
                    e._PacketB = packet;
                e._Direction = direction;
                e._PacketAddress = ipw61s.c(packetAddress);
                e._PacketPort = packetPort;
	            try
	            {
	                packetTraceHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
            }
        }
        /// <summary>
        /// Unlike the other callbacks this takes plain ints, so the report handler cannot return
        /// error values.
        /// </summary>
        void ipw61aq.bo(int requestId, int SNMPVersion, ipw61s community, ipw61s user, int securityLevel, ipw61s sourceAddress, int sourcePort, int errorIndex, int errorStatus, ipw61s errorDescription)
        {
            if (reportHandler != null)
            {
                SnmpagentReportEventArgs e = new SnmpagentReportEventArgs();
                e._RequestId = requestId;
                e._SNMPVersion = SNMPVersion;
                e._Community = ipw61s.c(community);
                e._User = ipw61s.c(user);
                e._SecurityLevel = securityLevel;
                e._SourceAddress = ipw61s.c(sourceAddress);
                e._SourcePort = sourcePort;
                e._ErrorIndex = errorIndex;
                e._ErrorStatus = errorStatus;
                e._ErrorDescription = ipw61s.c(errorDescription);
	            try
	            {
	                reportHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
	        }
        }
        /// <summary>
        /// Shares the parameter list of the get and get-next callbacks, hence the separate name bq.
        /// It raises OnSetRequest and copies errorIndex and errorStatus back the same way.
        /// </summary>
        void ipw61aq.bq(int requestId, int SNMPVersion, ipw61s community, ipw61s user, int securityLevel, ipw61s sourceAddress, int sourcePort, int[] errorIndex, int[] errorStatus, ipw61s errorDescription)
        {
            if (setRequestHandler != null)
            {
                SnmpagentSetRequestEventArgs e = new SnmpagentSetRequestEventArgs();
                e._RequestId = requestId;
                e._SNMPVersion = SNMPVersion;
                e._Community = ipw61s.c(community);
                e._User = ipw61s.c(user);
                e._SecurityLevel = securityLevel;
                e._SourceAddress = ipw61s.c(sourceAddress);
                e._SourcePort = sourcePort;
                e._ErrorIndex = errorIndex[0];
                e._ErrorStatus = errorStatus[0];
                e._ErrorDescription = ipw61s.c(errorDescription);
	            try
	            {
	                setRequestHandler(this, e);
	            }
	            catch (Exception ex)
	            {
                    ipw61bn ie = new ipw61bn(ex);
		            if (!((ipw61dz)obj).hh())
		                throw ie;
	            }
                    errorIndex[0] = e._ErrorIndex;
                    errorStatus[0] = e._ErrorStatus;
	        }
        }
        
        /// <summary>
        /// DefaultValueAttribute only tells designers and serializers which value counts as the
        /// default. It assigns nothing, so the starting value comes from obj or the constructor.
        /// </summary>
        [DefaultValueAttribute(true)]
        public bool AcceptData
        {
            get
            {
                // Reads pass straight through; only setters wrap ipw61bn into
                // BribeNexSnmpagentException.
                bool retVal = ((ipw61dz)obj).fl();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).ck(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }

        [DefaultValueAttribute(false)]
        public bool Active
        {
            get
            {
                bool retVal = ((ipw61dz)obj).c2();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).cg(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }

        /// <summary>
        /// LocalEngineIdB and LocalEngineId read and write the same stored value through eg and d4,
        /// one as raw bytes and one converted through ipw61p, so setting either one changes both.
        /// </summary>
        public byte[] LocalEngineIdB
        {
            get
            {
                byte[] retVal = (byte[])((ipw61dz)obj).eg();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).d4(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }
        public string LocalEngineId
        {
            get
            {
                string retVal = ipw61p.b(((ipw61dz)obj).eg());
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).d4(ipw61p.a(value));
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }
        /// <summary>
        /// Byte-range setter for the engine ID that goes through bv rather than d4. ipw61bn
        /// failures become BribeNexSnmpagentException, as they do in the setters.
        /// </summary>
        public void SetLocalEngineId(byte[] value, int offset, int length)
        {
            try {
                ((ipw61dz)obj).bv(value, offset, length);
            }
            catch (ipw61bn e)
            {
                throw new BribeNexSnmpagentException(e);
            }
        }

        [DefaultValueAttribute("")]
        public string LocalHost
        {
            get
            {
                string retVal = ((ipw61dz)obj).e7();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).b2(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }

        /// <summary>
        /// The 161 here matches the dq(161) call in the constructor; 161 is the standard SNMP agent
        /// port.
        /// </summary>
        [DefaultValueAttribute(161)]
        public int LocalPort
        {
            get
            {
                int retVal = ((ipw61dz)obj).fc();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).dq(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }

        [DefaultValueAttribute(0)]
        public int ObjCount
        {
            get
            {
                int retVal = ((ipw61dz)obj).e3();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).dj(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }

        /// <summary>
        /// Indexer over object IDs by position. Unlike the scalar property getters, both its get
        /// and its set wrap ipw61bn in BribeNexSnmpagentException.
        /// </summary>
        public class ObjIdIndexer {
            private ipw61dz obj;
            /// <summary>
            /// The constructor takes object and casts it to ipw61dz, so any other argument throws
            /// InvalidCastException here rather than on first use.
            /// </summary>
            internal ObjIdIndexer(object obj) {
                this.obj = (ipw61dz)obj;
            }
            public String this[int index] {
                get {
                    try {
                        String retVal = ipw61s.c(obj.dh(index));
                        return retVal;
                    }
                    catch (ipw61bn e) {
                        throw new BribeNexSnmpagentException(e);
                    }
                }
                set {
                    try {
                        obj.h8(index, ipw61s.e(value));
                    }
                    catch (ipw61bn e) {
                        throw new BribeNexSnmpagentException(e);
                    }
                }
            }
        }

        /// <summary>
        /// The setter replaces the indexer the constructor created, and the replacement is used as
        /// given.
        /// </summary>
        public ObjIdIndexer ObjId
        {
            get { return _ObjId; }
            set { _ObjId = value; }
        }
                  
        public class ObjTypeIndexer {
            private ipw61dz obj;
            internal ObjTypeIndexer(object obj) {
                this.obj = (ipw61dz)obj;
            }
            public SnmpagentObjTypes this[int index] {
                get {
                    try {
                        // The int from di is cast to SnmpagentObjTypes without a range check, so a
                        // number with no matching enum member still comes back as that number.
                        SnmpagentObjTypes retVal = (SnmpagentObjTypes)obj.di(index);
                        return retVal;
                    }
                    catch (ipw61bn e) {
                        throw new BribeNexSnmpagentException(e);
                    }
                }
                set {
                    try {
                        obj.hm(index, (int)value);
                    }
                    catch (ipw61bn e) {
                        throw new BribeNexSnmpagentException(e);
                    }
                }
            }
        }

        public ObjTypeIndexer ObjType
        {
            get { return _ObjType; }
            set { _ObjType = value; }
        }
                  
        /// <summary>
        /// ObjValueB and ObjValue both use dd and h5, so they are two views of one value per index:
        /// raw bytes here and a string converted through ipw61p in ObjValueIndexer.
        /// </summary>
        public class ObjValueBIndexer {
            private ipw61dz obj;
            internal ObjValueBIndexer(object obj) {
                this.obj = (ipw61dz)obj;
            }
            public byte[] this[int index] {
                get {
                    try {
                        byte[] retVal = (byte[])obj.dd(index);
                        return retVal;
                    }
                    catch (ipw61bn e) {
                        throw new BribeNexSnmpagentException(e);
                    }
                }
                set {
                    try {
                        obj.h5(index, value);
                    }
                    catch (ipw61bn e) {
                        throw new BribeNexSnmpagentException(e);
                    }
                }
            }
        }

        public ObjValueBIndexer ObjValueB
        {
            get { return _ObjValueB; }
            set { _ObjValueB = value; }
        }
                  
        public class ObjValueIndexer {
            private ipw61dz obj;
            internal ObjValueIndexer(object obj) {
                this.obj = (ipw61dz)obj;
            }
            public String this[int index] {
                get {
                    try {
                        // The bytes from dd are converted with ipw61p.b on every read; nothing is
                        // cached.
                        String retVal = ipw61p.b(obj.dd(index));
                        return retVal;
                    }
                    catch (ipw61bn e) {
                        throw new BribeNexSnmpagentException(e);
                    }
                }
                set {
                    try {
                        obj.h5(index, ipw61p.a(value));
                    }
                    catch (ipw61bn e) {
                        throw new BribeNexSnmpagentException(e);
                    }
                }
            }
        }

        public ObjValueIndexer ObjValue
        {
            get { return _ObjValue; }
            set { _ObjValue = value; }
        }
                  
        [DefaultValueAttribute(1)]
        public int RequestId
        {
            get
            {
                int retVal = ((ipw61dz)obj).ew();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).c5(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }

        /// <summary>
        /// The default midvSNMPv2c matches the dk(2) call in the constructor, whose inline comment
        /// names the same member.
        /// </summary>
        [DefaultValueAttribute(SnmpagentSNMPVersions.midvSNMPv2c)]
        public SnmpagentSNMPVersions SNMPVersion
        {
            get
            {
                // As with ObjType, the int is cast to the enum without validation, and the setter
                // passes (int)value on unchecked.
                SnmpagentSNMPVersions retVal = (SnmpagentSNMPVersions)((ipw61dz)obj).es();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).dk((int)value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }

        [DefaultValueAttribute(0)]
        public int SysUpTime
        {
            get
            {
                int retVal = ((ipw61dz)obj).ee();
                return retVal;
            }
            set
            {
                try {
                    ((ipw61dz)obj).c1(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexSnmpagentException(e);
                }
            }
        }

        
        /// <summary>
        /// Passes a configuration string to the inner object and returns its reply; errors surface
        /// as BribeNexSnmpagentException.
        /// </summary>
        public String Config(String configurationString)
        {
            try
            {
                return ipw61s.c(((ipw61dz)obj).bt(ipw61s.e(configurationString)));
            }
            catch (ipw61bn e)
            {
                throw new BribeNexSnmpagentException(e);
            }
		}

        
        /// <summary>
        /// Converts only ipw61bn into BribeNexSnmpagentException; any other exception passes
        /// through unchanged, as in the other methods.
        /// </summary>
        public void DoEvents()
        {
            try
            {
                ((ipw61dz)obj).ha();
            }
            catch (ipw61bn e)
            {
                throw new BribeNexSnmpagentException(e);
            }
		}

        
        public void Reset()
        {
            try
            {
                ((ipw61dz)obj).eq();
            }
            catch (ipw61bn e)
            {
                throw new BribeNexSnmpagentException(e);
            }
		}

        
        /// <summary>
        /// Each of the four strings goes through ipw61s.e before the jv call.
        /// </summary>
        public void SendSecureTrap(String remoteHost, String trapOID, String user, String password)
        {
            try
            {
                ((ipw61dz)obj).jv(ipw61s.e(remoteHost), ipw61s.e(trapOID), ipw61s.e(user), ipw61s.e(password));
            }
            catch (ipw61bn e)
            {
                throw new BribeNexSnmpagentException(e);
            }
		}

        
        /// <summary>
        /// Both strings go through ipw61s.e before the hn call, and errors are wrapped as in
        /// SendSecureTrap.
        /// </summary>
        public void SendTrap(String remoteHost, String trapOID)
        {
            try
            {
                ((ipw61dz)obj).hn(ipw61s.e(remoteHost), ipw61s.e(trapOID));
            }
            catch (ipw61bn e)
            {
                throw new BribeNexSnmpagentException(e);
            }
		}

        
        /// <summary>
        /// The OID goes in through ipw61s.e and the reply comes back through ipw61s.c.
        /// </summary>
        public String Value(String OID)
        {
            try
            {
                return ipw61s.c(((ipw61dz)obj).s(ipw61s.e(OID)));
            }
            catch (ipw61bn e)
            {
                throw new BribeNexSnmpagentException(e);
            }
		}

        
        /// <summary>
        /// Handler signatures for the ten events. The callbacks above always pass this component as
        /// the sender.
        /// </summary>
        public delegate void OnBadPacketHandler(object sender, SnmpagentBadPacketEventArgs e);
        public delegate void OnDiscoveryRequestHandler(object sender, SnmpagentDiscoveryRequestEventArgs e);
        public delegate void OnErrorHandler(object sender, SnmpagentErrorEventArgs e);
        public delegate void OnGetBulkRequestHandler(object sender, SnmpagentGetBulkRequestEventArgs e);
        public delegate void OnGetNextRequestHandler(object sender, SnmpagentGetNextRequestEventArgs e);
        public delegate void OnGetRequestHandler(object sender, SnmpagentGetRequestEventArgs e);
        public delegate void OnGetUserPasswordHandler(object sender, SnmpagentGetUserPasswordEventArgs e);
        public delegate void OnPacketTraceHandler(object sender, SnmpagentPacketTraceEventArgs e);
        public delegate void OnReportHandler(object sender, SnmpagentReportEventArgs e);
        public delegate void OnSetRequestHandler(object sender, SnmpagentSetRequestEventArgs e);
        
    }
}

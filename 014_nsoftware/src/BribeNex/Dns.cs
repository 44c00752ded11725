/*
 * Provides a DNS query component, Dns, together with its exception types and its event-argument
 * types. Dns keeps almost no state of its own: each property, method and indexer forwards to a
 * matching method of the single obj instance. Strings are converted with ipw61s.e on the way in
 * and with ipw61s.c on the way out. The obj-backed setters, the methods and the indexers catch
 * ipw61bn and rethrow it as BribeNexDnsException, while the property getters let any exception
 * pass unchanged. Dns passes itself to obj's constructor and implements ipw61do. Its two cp
 * overloads copy their arguments into event-args objects and raise OnError or OnResponse.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using ipw61n = nsoftware.core.ipw61n;

namespace nsoftware.BribeNex{
    /// <summary>
    /// Base exception for the component classes. Code stays -1 unless the exception was built from
    /// an ipw61bn, in which case Code comes from that object's ol field.
    /// </summary>
    public class BribeNexException: System.Exception {
        private int code = -1;
        public BribeNexException() {}
        public BribeNexException(string msg) : base(msg) {}
        /// <summary>
        /// When e is an ipw61bn, the wrapper itself is dropped: its InnerException becomes this
        /// exception's inner exception and its ol becomes Code. Any other exception is kept as the
        /// inner exception and Code stays -1.
        /// </summary>
        public BribeNexException(string msg, System.Exception e) : base(msg, (e is ipw61bn ? e.InnerException : e)) {
            if (e is ipw61bn) {
                code = ((ipw61bn)e).ol;
            }
        }

        /// <summary>
        /// Used by the component classes: the message is e.da() converted through ipw61s.c, the
        /// inner exception is e.a(), and Code is copied from e.ol.
        /// </summary>
        internal BribeNexException(ipw61bn e) : base(ipw61s.c(e.da()), e.a()) {
            code = e.ol;
        }
        
        public int Code {
            get {
                int result = code;
                return result;
            }
        }
        
    }
    
    
    /// <summary>
    /// Thrown by the Dns setters, methods and indexer getters whenever obj raises ipw61bn; it adds
    /// nothing beyond BribeNexException.
    /// </summary>
    public class BribeNexDnsException: BribeNexException {
        public BribeNexDnsException() {}
        public BribeNexDnsException(string msg) : base(msg) {}
        public BribeNexDnsException(string msg, System.Exception e) : base(msg, e) {}

        internal BribeNexDnsException(ipw61bn e) : base(e) {}
    }
    
    /// <summary>
    /// Carries the OnError arguments. The backing fields are internal and filled by Dns before the
    /// handler runs, so handlers see read-only values.
    /// </summary>
    public class DnsErrorEventArgs: System.EventArgs {
        internal int _ErrorCode;
        internal string _Description;
        
        public int ErrorCode {
            get {
                int result = _ErrorCode;
                return result;
            }
        }
        public string Description {
            get {
                string result = _Description;
                return result;
            }
        }
    }
    
    
    /// <summary>
    /// Carries the OnResponse arguments. Domain and Description arrive as ipw61s and are already
    /// converted to string when the handler reads them.
    /// </summary>
    public class DnsResponseEventArgs: System.EventArgs {
        internal int _RequestId;
        internal string _Domain;
        internal int _StatusCode;
        internal string _Description;
        internal bool _Authoritative;
        
        public int RequestId {
            get {
                int result = _RequestId;
                return result;
            }
        }
        public string Domain {
            get {
                string result = _Domain;
                return result;
            }
        }
        public int StatusCode {
            get {
                int result = _StatusCode;
                return result;
            }
        }
        public string Description {
            get {
                string result = _Description;
                return result;
            }
        }
        public bool Authoritative {
            get {
                bool result = _Authoritative;
                return result;
            }
        }
    }
    
    /// <summary>
    /// Disposing the component disposes obj. The indexer objects hold the same obj reference, so
    /// they point at the disposed instance afterwards.
    /// </summary>
    public class Dns: System.ComponentModel.Component, ipw61do {
        /// <summary>
        /// The only store for query settings and results. Dns itself keeps just the event delegates
        /// and the indexer references.
        /// </summary>
        internal ipw61n obj;
        public delegate void OnErrorHandler(object sender, DnsErrorEventArgs e);
        public delegate void OnResponseHandler(object sender, DnsResponseEventArgs e);
        
        
        /// <summary>
        /// These are multicast delegate chains that are null while nobody subscribes, and each cp
        /// overload tests that before building event args.
        /// </summary>
        private OnErrorHandler onError;
        private OnResponseHandler onResponse;
        
        /// <summary>
        /// Each indexer is created once in the constructor around obj. The public setters below can
        /// replace it with another instance or with null.
        /// </summary>
        private RecordDataBIndexer _RecordDataB;
        private RecordDataIndexer _RecordData;
        private RecordDomainIndexer _RecordDomain;
        private RecordFieldCountIndexer _RecordFieldCount;
        private RecordFieldNameIndexer _RecordFieldName;
        private RecordFieldValueBIndexer _RecordFieldValueB;
        private RecordFieldValueIndexer _RecordFieldValue;
        private RecordTTLIndexer _RecordTTL;
        private RecordTypeIndexer _RecordType;
        private RecordTypeNameIndexer _RecordTypeName;

        /// <summary>
        /// Returns null; GetHttpContext below also maps any exception to null, so its result is
        /// null either way.
        /// </summary>
        private static object GetHttpContextBase(){
                    object databag = ((object)null);
                    return databag;
                }
                private static object GetHttpContext(){
                    try{
                        return GetHttpContextBase();
                    }catch{
                    return null;
                    }
                }
        /// <summary>
        /// Returns false, and FromLocalHost maps any exception to false as well.
        /// </summary>
        private static bool FromLocalHostBase(){
                    bool databag = (bool)(false);
                    return databag;
                }
        private static bool FromLocalHost(){
                    bool databag;
                    try{
                        databag = FromLocalHostBase();
                    }catch{
                        databag = (bool)(false);
                    }
                    return databag;
                }
        public Dns() : this(null, null) {}
        public Dns(IContainer container) : this(container, null) {}

        public Dns(string initstr) : this(null, initstr) {}

        /// <summary>
        /// All other constructors chain here with null for the missing argument. The container
        /// registration happens before the try block, so it takes effect even if building obj
        /// fails.
        /// </summary>
        public Dns(IContainer container, string initstr) {
            if (container != null) container.Add(this);
            string path = initstr;
            try {
                this.obj = new ipw61n(this, this);

                // The indexers must be built after obj exists, because each one copies the obj
                // reference in its constructor; they are stored through the public property
                // setters.
                this.RecordData = new RecordDataIndexer(this.obj);

                this.RecordDataB = new RecordDataBIndexer(this.obj);

                this.RecordDomain = new RecordDomainIndexer(this.obj);

                this.RecordFieldCount = new RecordFieldCountIndexer(this.obj);

                this.RecordFieldName = new RecordFieldNameIndexer(this.obj);

                this.RecordFieldValue = new RecordFieldValueIndexer(this.obj);

                this.RecordFieldValueB = new RecordFieldValueBIndexer(this.obj);

                this.RecordTTL = new RecordTTLIndexer(this.obj);

                this.RecordType = new RecordTypeIndexer(this.obj);

                this.RecordTypeName = new RecordTypeNameIndexer(this.obj);

                // This makes the same call that the QueryDomain setter makes, so a new component
                // starts with an empty query domain.
                this.obj.p(ipw61s.e(""));

                // This makes the same call that the Timeout setter makes, so the starting value
                // matches the [DefaultValue(60)] on Timeout.
                this.obj.a2(60);
            }catch(ipw61bn){}
            
            // Any ipw61bn thrown while building obj or the indexers was discarded above, so this
            // license check always runs. A null initstr is passed on as an empty string.
            if(path!=null){
                ipw61c8.checkLicense(58, typeof(Dns), path);
            } else {
                ipw61c8.checkLicense(58, typeof(Dns), "");
            }
        }
        private static readonly object licenseManagerLock = new object();
        private void MyDispose() {
            obj.Dispose();
        }
        /// <summary>
        /// The finally block makes base.Dispose run, which removes the component from its
        /// container, even when obj.Dispose throws.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try {
                MyDispose();
            } finally {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// The getter always returns an empty string and the setter discards the value it is given.
        /// </summary>
        public string About {
            get {
                string result = "";
                return result;
            }
            set {
                
            }
        }

        public event OnErrorHandler OnError {
            // On an instance method, Synchronized locks the component itself, so concurrent
            // subscribe and unsubscribe calls cannot lose a delegate while Combine or Remove
            // builds the new chain.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                onError = (OnErrorHandler) System.Delegate.Combine(onError, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                onError = (OnErrorHandler) System.Delegate.Remove(onError, value);
            }
        }

        public event OnResponseHandler OnResponse {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                onResponse = (OnResponseHandler) System.Delegate.Combine(onResponse, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                onResponse = (OnResponseHandler) System.Delegate.Remove(onResponse, value);
            }
        }

        /// <summary>
        /// Raises OnError. If a handler throws, the exception is wrapped in ipw61bn and thrown back
        /// to the caller of cp, unless obj.hh() returns true; in that case it is swallowed.
        /// </summary>
        void ipw61do.cp(int errorCode, ipw61s description) {
            if(onError!=null) {
                DnsErrorEventArgs args = new DnsErrorEventArgs();

                args._ErrorCode = errorCode;
                args._Description = ipw61s.c(description);

                try{
                    onError(this, args);
                }catch(System.Exception ex) { 
                    ipw61bn err = new ipw61bn(ex);
                    if (!obj.hh()) { throw err; }
                }
            }
        }

        /// <summary>
        /// Raises OnResponse with the same handling of handler exceptions as the error overload;
        /// the two overloads differ only in their parameter lists.
        /// </summary>
        void ipw61do.cp(int requestId, ipw61s domain, int statusCode, ipw61s description, bool authoritative) {
            if(onResponse!=null) {
                DnsResponseEventArgs args = new DnsResponseEventArgs();

                args._RequestId = requestId;
                args._Domain = ipw61s.c(domain);
                args._StatusCode = statusCode;
                args._Description = ipw61s.c(description);
                args._Authoritative = authoritative;

                try{
                    onResponse(this, args);
                }catch(System.Exception ex) { 
                    ipw61bn err = new ipw61bn(ex);
                    if (!obj.hh()) { throw err; }
                }
            }
        }

        /// <summary>
        /// DefaultValue is designer metadata only; the value actually in effect is whatever obj
        /// holds, and this attribute does not set it.
        /// </summary>
        [DefaultValue(53)]
        public int DNSPort {
            get {
                // Getters call obj directly and do not translate ipw61bn, unlike the setters.
                int result = obj.em();
                return result;
            }
            set {
                try{ obj.c6(value); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        [DefaultValue("")]
        public string DNSServer {
            get {
                string result = ipw61s.c(obj.ej());
                return result;
            }
            set {
                try{ obj.o(ipw61s.e(value)); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        /// <summary>
        /// These indexer-object properties only store references. Because the indexer constructors
        /// are internal, outside code can reassign only instances taken from a Dns or null.
        /// </summary>
        public Dns.RecordDataBIndexer RecordDataB {
            get { 
                Dns.RecordDataBIndexer o = this._RecordDataB; 
                return o; 
            } 
            set {
                _RecordDataB = value;
            }
        }

        public Dns.RecordDataIndexer RecordData {
            get { 
                Dns.RecordDataIndexer o = this._RecordData; 
                return o; 
            } 
            set {
                _RecordData = value;
            }
        }

        public Dns.RecordDomainIndexer RecordDomain {
            get { 
                Dns.RecordDomainIndexer o = this._RecordDomain; 
                return o; 
            } 
            set {
                _RecordDomain = value;
            }
        }

        public Dns.RecordFieldCountIndexer RecordFieldCount {
            get { 
                Dns.RecordFieldCountIndexer o = this._RecordFieldCount; 
                return o; 
            } 
            set {
                _RecordFieldCount = value;
            }
        }

        public Dns.RecordFieldNameIndexer RecordFieldName {
            get { 
                Dns.RecordFieldNameIndexer o = this._RecordFieldName; 
                return o; 
            } 
            set {
                _RecordFieldName = value;
            }
        }

        public Dns.RecordFieldValueBIndexer RecordFieldValueB {
            get { 
                Dns.RecordFieldValueBIndexer o = this._RecordFieldValueB; 
                return o; 
            } 
            set {
                _RecordFieldValueB = value;
            }
        }

        public Dns.RecordFieldValueIndexer RecordFieldValue {
            get { 
                Dns.RecordFieldValueIndexer o = this._RecordFieldValue; 
                return o; 
            } 
            set {
                _RecordFieldValue = value;
            }
        }

        /// <summary>
        /// The casts in both directions do not check the range: an int from obj outside
        /// DnsRecordSources still comes back as a value of that enum type.
        /// </summary>
        [DefaultValue(0)]
        public DnsRecordSources RecordSource {
            get {
                DnsRecordSources result = (DnsRecordSources) (obj.ed());
                return result;
            }
            set {
                try{ obj.cv((int)(value)); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        public Dns.RecordTTLIndexer RecordTTL {
            get { 
                Dns.RecordTTLIndexer o = this._RecordTTL; 
                return o; 
            } 
            set {
                _RecordTTL = value;
            }
        }

        public Dns.RecordTypeIndexer RecordType {
            get { 
                Dns.RecordTypeIndexer o = this._RecordType; 
                return o; 
            } 
            set {
                _RecordType = value;
            }
        }

        public Dns.RecordTypeNameIndexer RecordTypeName {
            get { 
                Dns.RecordTypeNameIndexer o = this._RecordTypeName; 
                return o; 
            } 
            set {
                _RecordTypeName = value;
            }
        }

        [DefaultValue(true)]
        public bool Recursive {
            get {
                bool result = obj.ec();
                return result;
            }
            set {
                try{ obj.ce(value); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        [DefaultValue(1)]
        public int RequestId {
            get {
                int result = obj.en();
                return result;
            }
            set {
                try{ obj.c7(value); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        /// <summary>
        /// This property is read-only; it converts obj's ipw61s status to a string on each read.
        /// </summary>
        [DefaultValue("")]
        public string Status {
            get {
                string result = ipw61s.c(obj.d8());
                return result;
            }
        }

        [DefaultValue(60)]
        public int Timeout {
            get {
                int result = obj.ab();
                return result;
            }
            set {
                try{ obj.a2(value); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        /// <summary>
        /// Both the configuration string and the reply go through the ipw61s conversions; a failure
        /// surfaces as BribeNexDnsException.
        /// </summary>
        public string Config(string configurationString) {
            try{
                return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
            } catch (ipw61bn e) {throw new BribeNexDnsException(e);}
        }

        public void DoEvents() {
            try{ obj.ha(); }
            catch (ipw61bn e) {throw new BribeNexDnsException(e);}
        }

        public void Interrupt() {
            try{ obj.d9(); }
            catch (ipw61bn e) {throw new BribeNexDnsException(e);}
        }

        /// <summary>
        /// The domain is converted with ipw61s.e and handed to obj.q. The component reads no result
        /// here; results are read later through the properties and indexers.
        /// </summary>
        public void Query(string domain) {
            try{ obj.q(ipw61s.e(domain)); }
            catch (ipw61bn e) {throw new BribeNexDnsException(e);}
        }

        /// <summary>
        /// Returns the raw bytes from obj.cz for the given index; RecordData reads the same source
        /// as text.
        /// </summary>
        public class RecordDataBIndexer{
            private ipw61n obj;            
            internal RecordDataBIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public byte[] this[int index] {
                get {
                    try{ return obj.cz(index); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        /// <summary>
        /// Reads the same obj.cz bytes as RecordDataB and decodes them through ipw61p.b, so the
        /// byte view and the text view of one record come from one source.
        /// </summary>
        public class RecordDataIndexer{
            private ipw61n obj;            
            internal RecordDataIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public string this[int index] {
                get {
                    try{ return ipw61p.b(obj.cz(index)); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        /// <summary>
        /// Each read calls obj.c1 again, so nothing is cached in the indexer.
        /// </summary>
        public class RecordDomainIndexer{
            private ipw61n obj;            
            internal RecordDomainIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public string this[int index] {
                get {
                    try{ return ipw61s.c(obj.c1(index)); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        /// <summary>
        /// Returns obj.cx(index) unchanged; an index that obj rejects surfaces as
        /// BribeNexDnsException.
        /// </summary>
        public class RecordFieldCountIndexer{
            private ipw61n obj;            
            internal RecordFieldCountIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public int this[int index] {
                get {
                    try{ return obj.cx(index); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        public class RecordFieldNameIndexer{
            private ipw61n obj;            
            internal RecordFieldNameIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public string this[int index] {
                get {
                    try{ return ipw61s.c(obj.c3(index)); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        /// <summary>
        /// Raw bytes from obj.cu; RecordFieldValue decodes the same bytes to a string.
        /// </summary>
        public class RecordFieldValueBIndexer{
            private ipw61n obj;            
            internal RecordFieldValueBIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public byte[] this[int index] {
                get {
                    try{ return obj.cu(index); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        /// <summary>
        /// Decodes obj.cu(index) through ipw61p.b, which gives the text form of RecordFieldValueB
        /// at the same index.
        /// </summary>
        public class RecordFieldValueIndexer{
            private ipw61n obj;            
            internal RecordFieldValueIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public string this[int index] {
                get {
                    try{ return ipw61p.b(obj.cu(index)); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        public class RecordTTLIndexer{
            private ipw61n obj;            
            internal RecordTTLIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public int this[int index] {
                get {
                    try{ return obj.cw(index); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        public class RecordTypeIndexer{
            private ipw61n obj;            
            internal RecordTypeIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            /// <summary>
            /// The int from obj.c2 is cast to DnsRecordTypes without validation.
            /// </summary>
            public DnsRecordTypes this[int index] {
                get {
                    try{ return (DnsRecordTypes) (obj.c2(index)); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        public class RecordTypeNameIndexer{
            private ipw61n obj;            
            internal RecordTypeNameIndexer(object obj){
                this.obj = (ipw61n) obj;
            }

            public string this[int index] {
                get {
                    try{ return ipw61s.c(obj.c0(index)); }catch (ipw61bn e) {throw new BribeNexDnsException(e);}
                }
            }
        }

        /// <summary>
        /// As with the other DefaultValue attributes, 1 only describes the expected starting value;
        /// obj.ef() supplies the real one.
        /// </summary>
        [DefaultValue(1)]
        public int FieldIndex {
            get {
                int result = obj.ef();
                return result;
            }
            set {
                try{ obj.c4(value); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        /// <summary>
        /// Read-only. Its value comes from obj.eo() on each access.
        /// </summary>
        [DefaultValue(true)]
        public bool Idle {
            get {
                bool result = obj.eo();
                return result;
            }
        }

        /// <summary>
        /// The setter calls the same obj.p that the constructor uses to start the domain out empty.
        /// </summary>
        [DefaultValue("")]
        public string QueryDomain {
            get {
                string result = ipw61s.c(obj.eh());
                return result;
            }
            set {
                try{ obj.p(ipw61s.e(value)); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        /// <summary>
        /// Stored in obj as an int through the (int) cast. The getter casts obj.ee() back to
        /// DnsQueryTypes without checking the range.
        /// </summary>
        [DefaultValue(1)]
        public DnsQueryTypes QueryType {
            get {
                DnsQueryTypes result = (DnsQueryTypes) (obj.ee());
                return result;
            }
            set {
                try{ obj.cy((int)(value)); }
                catch (ipw61bn e) {throw new BribeNexDnsException(e);}
            }
        }

        /// <summary>
        /// Read-only. The count comes from obj.eg() on each read and is not stored in the
        /// component.
        /// </summary>
        [DefaultValue(0)]
        public int RecordCount {
            get {
                int result = obj.eg();
                return result;
            }
        }

        [DefaultValue(0)]
        public int StatusCode {
            get {
                int result = obj.ei();
                return result;
            }
        }
    }
}

using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using nsoftware.core;
using nsoftware.core.j2cs;
using ipw61i = nsoftware.core.ipw61i;

namespace nsoftware.BribeNex
{
    /// <summary>
    ///  The Mime component is designed to encode and decode MIME messages.
    /// </summary>
    ///<remarks>
    ///  The Mime component is able to parse multipart messages. Multipart message support includes
    ///  access to the headers, content types, dispositions and decoded data of each part.
    /// </remarks>
    public class Mime : System.ComponentModel.Component, ipw61ay
    {
        /// <summary>
        /// Every indexer below holds this same reference, so they all see one shared set of part
        /// data.
        /// </summary>
        internal ipw61i obj;

        /// <summary>
        /// This lock is never used in this class.
        /// </summary>
        private static readonly object licenseManagerLock = new object();

        public delegate void OnProgressHandler(object sender, MimeProgressEventArgs e);
        private OnProgressHandler progressHandler;
        /// <summary>
        /// Each indexer is a thin view: nothing is cached, so every get and set goes to the engine
        /// for the given part index. An index out of range surfaces as BribeNexMimeException.
        /// </summary>
        public class PartContentDispositionIndexer {
            private ipw61i obj;
            /// <summary>
            /// The constructor takes Object and casts it, so passing anything other than the engine
            /// instance throws InvalidCastException.
            /// </summary>
            internal PartContentDispositionIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.da(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.h8(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        public class PartContentDispositionAttrIndexer {
            private ipw61i obj;
            internal PartContentDispositionAttrIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.c9(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.id(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        public class PartContentIdIndexer {
            private ipw61i obj;
            internal PartContentIdIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.dh(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.ib(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        public class PartContentTypeIndexer {
            private ipw61i obj;
            internal PartContentTypeIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.c8(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.ic(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        public class PartContentTypeAttrIndexer {
            private ipw61i obj;
            internal PartContentTypeAttrIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.db(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.ie(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }
        /// <summary>
        /// These backing fields are filled in the constructor; if the engine fails to start, they
        /// stay null.
        /// </summary>
        private PartContentDispositionIndexer _PartContentDisposition;
        
        private PartContentDispositionAttrIndexer _PartContentDispositionAttr;
        
        private PartContentIdIndexer _PartContentId;
        
        private PartContentTypeIndexer _PartContentType;
        
        private PartContentTypeAttrIndexer _PartContentTypeAttr;
        
        public class PartDecodedFileIndexer {
            private ipw61i obj;
            internal PartDecodedFileIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.df(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.ia(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        /// <summary>
        /// The byte and string views of decoded data read and write the same engine slot.
        /// </summary>
        public class PartDecodedStringBIndexer {
            private ipw61i obj;
            internal PartDecodedStringBIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public byte[] this[int index] {
                get {
                    try {
                        return obj.dk(index);
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.h5(index, value);
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        public class PartDecodedStringIndexer {
            private ipw61i obj;
            internal PartDecodedStringIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        // The string form converts the same bytes that PartDecodedStringB returns,
                        // so setting either one replaces both.
                        return ipw61p.b(obj.dk(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.h5(index, ipw61p.a(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }
        private PartDecodedFileIndexer _PartDecodedFile;
        
        private PartDecodedStringBIndexer _PartDecodedStringB;
        
        private PartDecodedStringIndexer _PartDecodedString;
        
        public class PartEncodingIndexer {
            private ipw61i obj;
            internal PartEncodingIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            /// <summary>
            /// The engine's integer is cast straight to the enum, so a value with no named member
            /// still comes through unchanged.
            /// </summary>
            public MimePartEncodings this[int index] {
                get {
                    try {
                        return (MimePartEncodings)(obj.dg(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.hl(index, (int)value);
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        public class PartFilenameIndexer {
            private ipw61i obj;
            internal PartFilenameIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.c4(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.ig(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        public class PartHeadersIndexer {
            private ipw61i obj;
            internal PartHeadersIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.c5(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        obj.h9(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }

        public class PartNameIndexer {
            private ipw61i obj;
            internal PartNameIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public String this[int index] {
                get {
                    try {
                        return ipw61s.c(obj.di(index));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
                set {
                    try {
                        // The @ prefix is needed because the engine method is named with the
                        // keyword "if".
                        obj.@if(index, ipw61s.e(value));
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }
        private PartEncodingIndexer _PartEncoding;
        
        private PartFilenameIndexer _PartFilename;
        
        private PartHeadersIndexer _PartHeaders;
        
        private PartNameIndexer _PartName;
        
        /// <summary>
        /// This indexer has a getter only, because size is reported from decoding and cannot be
        /// assigned.
        /// </summary>
        public class PartSizeIndexer {
            private ipw61i obj;
            internal PartSizeIndexer(Object obj) {
                this.obj = (ipw61i)obj;
            }
            public int this[int index] {
                get {
                    try {
                        return obj.c6(index);
                    } catch (ipw61bn exx) {
                        throw new BribeNexMimeException(exx);
                    }
                }
            }
        }
        private PartSizeIndexer _PartSize;
        

        /// <summary>
        /// Always returns null on this platform; the wrapper contains any failure.
        /// </summary>
        private static object GetHttpContextBase()
        {
            object x = null;
            return x;
        }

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

        private static bool FromLocalHostBase()
        {
            bool x = false;
            return x;
        }

        /// <summary>
        /// Any exception turns into false.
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

        public Mime() : this(null, null)
		{
		}

        public Mime(IContainer container) : this(container, null)
		{
		}

        public Mime(String initstr) : this(null, initstr)
		{
		}

        /// <summary>
        /// Adds itself to the container when one is given.
        /// </summary>
        public Mime(IContainer container, String initstr)
        {
			if (container != null) container.Add(this);
			String x = initstr;

            try
            {
                obj = new ipw61i(this, this);
                // The indexers must be created after obj exists, because each one captures the
                // reference at construction time.
                PartContentDisposition = new PartContentDispositionIndexer(obj);
                PartContentDispositionAttr = new PartContentDispositionAttrIndexer(obj);
                PartContentId = new PartContentIdIndexer(obj);
                PartContentType = new PartContentTypeIndexer(obj);
                PartContentTypeAttr = new PartContentTypeAttrIndexer(obj);
                PartDecodedFile = new PartDecodedFileIndexer(obj);
                PartDecodedString = new PartDecodedStringIndexer(obj);
                PartDecodedStringB = new PartDecodedStringBIndexer(obj);
                PartEncoding = new PartEncodingIndexer(obj);
                PartFilename = new PartFilenameIndexer(obj);
                PartHeaders = new PartHeadersIndexer(obj);
                PartName = new PartNameIndexer(obj);
                PartSize = new PartSizeIndexer(obj);
                // These calls set empty defaults for Boundary, ContentType, ContentTypeAttr, the
                // message bytes and MessageHeaders, which matches their DefaultValue attributes.
                obj.u(ipw61s.e(""));
                obj.t(ipw61s.e(""));
                obj.r(ipw61s.e(""));
                // The message starts as a zero-length array, not null, so MessageB returns an
                // empty array before any data is set.
                obj.dy(new byte[0]);
                obj.s(ipw61s.e(""));
            }
            catch (ipw61bn)
            {
            }

            // A null init string is passed on as an empty string.
            if (x != null)
            {
                // The number 28 is tied to this component type and must stay paired with
                // typeof(Mime).
                ipw61c8.checkLicense(28, typeof(Mime), x);
            }
            else
            {
                ipw61c8.checkLicense(28, typeof(Mime), "");
            }
        }


        private void MyDispose()
        {
            obj.Dispose();
        }

        /// <summary>
        /// The base dispose still runs if the inner release throws.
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
        /// The getter always returns an empty string and the setter discards its value.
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
        /// Reports MIME messages decoding progress.
        /// </summary>
        ///<remarks>
        ///  OnProgress event is fired during the decoding and encoding of each part that has
        ///  been or is being processed indicating the MIME decoding progress.
        /// </remarks>
        public event OnProgressHandler OnProgress
        {
            // The synchronized accessors keep concurrent subscription changes from losing a
            // handler.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
			{
				progressHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
			{
				progressHandler -= value;
            }
        }

        /// <summary>
        /// Called by the engine for each progress step; the value is copied into a new args object
        /// on each call.
        /// </summary>
        void ipw61ay.bm(int percentDone)
        {
		    if (progressHandler != null)
			{
				MimeProgressEventArgs e = new MimeProgressEventArgs();
				e._PercentDone = percentDone;
                // A handler exception is rethrown wrapped only when obj.hh() returns false;
                // otherwise it is discarded.
                try
                {
                    progressHandler(this, e);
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
        /// boundary for MIME message.
        /// </summary>
        ///<remarks>
        /// This property allows one to explicitly set a custom boundary when Mime constructs MIME message.
        /// </remarks>
        [DefaultValue("")]
        public String Boundary
        {
            get
			{
				// Getters in this class convert the engine's string type; an engine exception is
				// not wrapped here.
				String x = ipw61s.c(obj.ef());
                return x;
            }
            set
			{
                try
                {
					obj.u(ipw61s.e(value));
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMimeException(e);
                }
            }
        }

        /// <summary>
        /// Content type for the MIME message.
        /// </summary>
        ///<remarks>
        ///  Certain multipart messages may require a specific content type.
        ///  One may use this property to specify a new content type. For example, multipart/Mime reports use
        ///  a multipart/report content type.
        /// </remarks>
        [DefaultValue("")]
        public String ContentType
        {
            get
			{
				String x = ipw61s.c(obj.eh());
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
                    throw new BribeNexMimeException(e);
                }
            }
        }

        /// <summary>
        /// Additional content type attributes.
        /// </summary>
        ///<remarks>
        ///  This property may be used to specify additional information about the ContentType.
        ///  Examples include "report-type=delivery-status" when ContentType = "multipart/report", or
        ///  file-parameters like format = "mail-file" when ContentType = "application/octet-stream".
        /// </remarks>
        [DefaultValue("")]
        public String ContentTypeAttr
        {
            get
			{
				String x = ipw61s.c(obj.eo());
                return x;
            }
            set
			{
                try
                {
					obj.r(ipw61s.e(value));
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMimeException(e);
                }
            }
        }

        /// <summary>
        /// The message data as a byte array.
        /// </summary>
        ///<remarks>
        ///  When Mime operates on data not stored in files, this data will be obtained from or
        ///  assigned to this property.
        /// </remarks>
        public byte[] MessageB
        {
            get
			{
                byte[] x = obj.ee();
                return x;
            }
            set
			{
                try
                {
					// MessageB, Message and SetMessage all write the same engine buffer, so
					// whichever is set last wins.
					obj.dy(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMimeException(e);
                }
            }
        }

        /// <summary>
        ///  This method provides string access to the MessageB property.
        /// </summary>
        public String Message
        {
            get
			{
                // This converts the stored bytes to a string each time it is read, so repeated
                // reads allocate new strings.
                String x = ipw61p.b(obj.ee());
                return x;
            }
            set
			{
                try
                {
					obj.dy(ipw61p.a(value));
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMimeException(e);
                }
            }
        }

        /// <summary>
        /// Sets the message data using a byte array, offset and length.
        /// </summary>
        ///<remarks>
        ///  This method provides an alternative way to set the Message using a buffer of data,
        ///  an offset and a length. This eliminates the need to copy the data to a separate byte array in some cases.
        /// </remarks>
        public void SetMessage(byte[] value, int offset, int length)
        {
            try
            {
				// The offset and length go to the engine unchecked.
				obj.bu(value, offset, length);
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMimeException(e);
            }
        }

        /// <summary>
        /// Additional user-specified headers to include in the message.
        /// </summary>
        ///<remarks>
        ///  Before building a MIME message, any additional headers that need to be included in the message
        ///  should be set using the MessageHeaders property. Headers should be passed in as a
        ///  collection of header lines, each ending in a CRLF. For example:
        ///  <pre>
        ///    mime.MessageHeaders = "Header1: Value1\r\nHeader2: Value2\r\n";
        ///  </pre>
        ///  <para/>
        ///  MessageHeaders must be set before EncodeToFile/EncodeToString is called, or it will be ignored.
        /// </remarks>
        [DefaultValue("")]
        public String MessageHeaders
        {
            get
			{
				String x = ipw61s.c(obj.ei());
                return x;
            }
            set
			{
                try
                {
					obj.s(ipw61s.e(value));
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMimeException(e);
                }
            }
        }
        

        /// <summary>
        /// The content disposition of the current part.
        /// </summary>
        ///<remarks>
        ///  A Mime part can be formatted for immediate display by specifying the disposition as "inline",
        ///  or marked as an attachment by specifying the disposition as "attachment". Additional disposition
        ///  attributes may be set in PartContentDispositionAttr.
        /// </remarks>
        public PartContentDispositionIndexer PartContentDisposition
        {
            // The indexer properties have public setters; assigning null or a different indexer
            // replaces this view for every caller of this instance.
            get { return _PartContentDisposition; }
            set { _PartContentDisposition = value; }
        }

        /// <summary>
        /// Additional content parameters for the current part.
        /// </summary>
        ///<remarks>
        ///  This property may be used to specify additional information about the PartContentDisposition.
        ///  An example could be "filename=&quot;bar.txt&quot;" where PartContentDisposition = "attachment".
        /// </remarks>
        public PartContentDispositionAttrIndexer PartContentDispositionAttr
        {
            get { return _PartContentDispositionAttr; }
            set { _PartContentDispositionAttr = value; }
        }

        /// <summary>
        /// Content id for the current part.
        /// </summary>
        ///<remarks>
        ///  Some MIME messages may reference parts of the message from other parts (for example, HTML email messages).
        ///  One may use PartContentId to specify the content id of a message part.
        /// </remarks>
        public PartContentIdIndexer PartContentId
        {
            get { return _PartContentId; }
            set { _PartContentId = value; }
        }

        /// <summary>
        /// The content type for the current part.
        /// </summary>
        ///<remarks>
        ///  After using DecodeFromFile/DecodeFromString to parse a MIME message, Mime places the content type of each
        ///  part in the PartContentType property.
        /// </remarks>
        public PartContentTypeIndexer PartContentType
        {
            get { return _PartContentType; }
            set { _PartContentType = value; }
        }

        /// <summary>
        /// Additional content type attributes for the current part.
        /// </summary>
        ///<remarks>
        ///  After using DecodeFromFile/DecodeFromString to parse a MIME message, Mime places the content type attributes of each
        ///  part in the PartContentTypeAttr property.
        ///  For example, a single part could have a PartContentType of text/html and PartContentTypeAttr of charset=iso-8859-1.
        /// </remarks>
        public PartContentTypeAttrIndexer PartContentTypeAttr
        {
            get { return _PartContentTypeAttr; }
            set { _PartContentTypeAttr = value; }
        }

        /// <summary>
        /// The number of Mime parts in memory.
        /// </summary>
        ///<remarks>
        /// This property contains the number of Mime parts currently in memory.
        /// <i>PartIndex</i> may take any value from 0 to PartCount-1.
        /// </remarks>
        [DefaultValue(0)]
        public int PartCount
        {
            get
			{
				int x = obj.eg();
                return x;
            }
            set
			{
                try
                {
                    // Writing this property changes how many parts the engine holds; valid part
                    // indexes are then 0 to PartCount-1.
                    obj.de(value);
                }
                catch (ipw61bn e)
                {
                    throw new BribeNexMimeException(e);
                }
            }
        }
        

        /// <summary>
        /// The decoded output filename of the current part.
        /// </summary>
        ///<remarks>
        ///  After using a Decode method, this property provides a method of determining where the decoded output went.
        ///  If the part was just decoded to a buffer in memory, the value in this property is empty.
        /// </remarks>
        public PartDecodedFileIndexer PartDecodedFile
        {
            get { return _PartDecodedFile; }
            set { _PartDecodedFile = value; }
        }

        /// <summary>
        /// Decoded output as binary data.
        /// </summary>
        ///<remarks>
        ///  After using a Decode method, this property provides a way to access the decoded output in memory.
        /// </remarks>
        public PartDecodedStringBIndexer PartDecodedStringB
        {
            get { return _PartDecodedStringB; }
            set { _PartDecodedStringB = value; }
        }

        /// <summary>
        /// Decoded output as a string.
        /// </summary>
        ///<remarks>
        ///  This property returns the value of PartDecodedStringB converted to a string for the specified Mime part.
        /// </remarks>
        public PartDecodedStringIndexer PartDecodedString
        {
            get { return _PartDecodedString; }
            set { _PartDecodedString = value; }
        }

        /// <summary>
        /// The type of encoding a part used.
        /// </summary>
        /// <remarks>
        ///  After using DecodeFromFile/DecodeFromString to parse a MIME message, Mime places the encoding type of each
        ///  part in this property.
        /// </remarks>
        public PartEncodingIndexer PartEncoding
        {
            get { return _PartEncoding; }
            set { _PartEncoding = value; }
        }

        /// <summary>
        /// The filename of the current part.
        /// </summary>
        ///<remarks>
        /// This property can be used to set the actual filename portion for a given PartContentDisposition.
        /// If PartContentDisposition is "attachment", PartFilename is the suggested filename for
        /// that attachment.
        /// </remarks>
        public PartFilenameIndexer PartFilename
        {
            get { return _PartFilename; }
            set { _PartFilename = value; }
        }

        /// <summary>
        /// The headers of the current part.
        /// </summary>
        ///<remarks>
        ///  Before creating a MIME message, the user may set additional headers for each part. Setting
        ///  this property will cause the component to include the additional headers in the part.
        /// </remarks>
        public PartHeadersIndexer PartHeaders
        {
            get { return _PartHeaders; }
            set { _PartHeaders = value; }
        }

        /// <summary>
        /// The name of the current part.
        /// </summary>
        ///<remarks>
        /// PartFilename is listed as a parameter of the "content-disposition" entity header, while the name is a parameter
        /// of the "content-type" entity header.
        /// </remarks>
        public PartNameIndexer PartName
        {
            get { return _PartName; }
            set { _PartName = value; }
        }

        /// <summary>
        /// The size of the current part.
        /// </summary>
        ///<remarks>
        ///  After using DecodeFromFile/DecodeFromString to parse a MIME message, Mime places the size of each
        ///  part in the PartSize property.
        /// </remarks>
        public PartSizeIndexer PartSize
        {
            get { return _PartSize; }
            set { _PartSize = value; }
        }

        /// <summary>
        ///  Sets or retrieves a configuration setting for Mime.
        /// </summary>
        ///<remarks>
        ///  Mime is configured by specifying the name of the setting(s), and the value(s) to set. This method groups
        ///  all the configurations settings, both get and set.
        /// </remarks>
        public String Config(String configurationString)
        {
            try
            {
				return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMimeException(e);
            }
        }

        /// <summary>
		///  Decodes a MIME message from a file.
		/// </summary>
        ///<remarks>
        ///  It is appropriate to use this when decoding an already formatted MIME message from a file.
        ///  The decoded parts are then available through the Part properties.
        /// </remarks>
        public void DecodeFromFile()
        {
            try
            {
                // Decoding fills the per-part indexers; the input comes from engine state that was
                // set beforehand.
                obj.el();
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMimeException(e);
            }
        }

        /// <summary>
		///  Decodes a MIME message from a string.
		/// </summary>
        ///<remarks>
        ///  It is appropriate to use this when decoding an already formatted MIME message from memory.
        ///  The decoded parts are then available through the Part properties.
        /// </remarks>
        public void DecodeFromString()
        {
            try
            {
                // Decodes from the data held in MessageB.
                obj.ek();
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMimeException(e);
            }
        }

        /// <summary>
		///  Encodes a MIME message into a file.
		/// </summary>
        ///<remarks>
        ///  This method encodes a MIME message and writes it to a file. This method differs from EncodeToString
        ///  in that the entire output is not saved in memory, but instead written to a file.
        /// </remarks>
        public void EncodeToFile()
        {
            try
            {
                obj.ep();
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMimeException(e);
            }
        }

        /// <summary>
		///  Encodes a MIME message into memory.
		/// </summary>
        ///<remarks>
        ///  This method encodes a MIME message and makes it available in the Message property.
        /// </remarks>
        public void EncodeToString()
        {
            try
            {
                // The output is placed into the same buffer that Message and MessageB read.
                obj.ec();
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMimeException(e);
            }
        }

        /// <summary>
		///  Resets all the component properties.
		/// </summary>
        ///<remarks>
        /// This method returns most properties to their default values. This method resets properties that Mime
        /// uses internally, and as such, should be used between disparate uses to ensure proper operation.
        /// </remarks>
        public void ResetData()
        {
            try
            {
                // This clears the state shared by all indexers, so part data read earlier through
                // them is no longer current.
                obj.ej();
            }
            catch (ipw61bn e)
            {
                throw new BribeNexMimeException(e);
            }
        }
    }
}

using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.CompilerServices;
using Microsoft.Win32;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.BribeNex {
    /// <summary>
    /// This is the public exception type. The internal constructor wraps ipw61bn errors from the
    /// inner object.
    /// </summary>
    public class BribeNexNetcodeException : BribeNexException {
        public BribeNexNetcodeException() : base() {
        }
        public BribeNexNetcodeException(String msg) : base(msg) {
        }
        public BribeNexNetcodeException(String msg, System.Exception e) : base(msg, e) {
        }
        internal BribeNexNetcodeException(ipw61bn e) : base(e) {
        }
    }

    /// <summary>
    /// The NetcodeProgressEventArgs type is what's passed back by the Progress event.
    /// </summary>
    ///
    public class NetcodeProgressEventArgs : System.EventArgs {	
    // These properties define the state of this message.
    
        internal int _PercentDone;
    
	    public int PercentDone {
	        get {
                int retVal = _PercentDone;
	            return retVal;
	        }
	    }
	
	    public NetcodeProgressEventArgs() : base() {
	    }
	
    }


    /// <summary>
    /// The Netcode component is used to encode and decode data or files according to a number of standard formats.
    ///
    /// <h3>Introduction</h3>
    ///
    /// The Netcode component supports encoding and decoding data according to a number of standard formats, such as BinHex, UUEncoding, XXEncoding, Base64, and Yenc.
    /// The component works equally well with in-memory data or data on disk.
    ///
    /// <h3>Methods</h3>
    /// The component includes the following methods:
    /// <ul>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#DecodeToFile">DecodeToFile</A></b> - Decodes encoded data to a local file.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#DecodeToString">DecodeToString</A></b> - Decodes encoded data to a string or bytearray.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#EncodeToFile">EncodeToFile</A></b> - Encodes data to a local file.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#EncodeToString">EncodeToString</A></b> - Encodes data to a string or bytearray.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#Config">Config</A></b> - Sets or retrieves a configuration setting.
    /// </li>
    /// <li>
    /// <b><A HREF="./docs/Methods.html#DoEvents">DoEvents</A></b> - Processes events in the event queue.
    /// </li>
    /// </ul>
    /// 
    /// <h3>Events</h3>
    /// The component fires the following events:
    /// <ul>
    /// <li>
    /// <b><A HREF="./docs/Events.html#OnProgress">OnProgress</A></b> - Provides information about the progress of the current action.
    /// </li>
    /// </ul>
    /// </summary>
    public class Netcode : System.ComponentModel.Component, ipw61cf {
        /// <summary>
        /// Every public member forwards to this inner object. It stays null if construction fails.
        /// </summary>
        internal ipw61c3 obj;

        /// <summary>
        /// This always returns null in this build.
        /// </summary>
        private static object GetHttpContextBase() {
            object o = null;
            return o;
        }

        private static object GetHttpContext() {
            try {
                return GetHttpContextBase();
            }
            catch (Exception) {
                return null;
            }
        }

        /// <summary>
        /// This always returns false in this build.
        /// </summary>
        private static bool FromLocalHostBase() {
            bool local = false;
            return local;
        }

        private static bool FromLocalHost() {
            try {
                return FromLocalHostBase();
            }
            catch {
                return false;
            }
        }

        public Netcode() : this(null, null) { }

        public Netcode(IContainer container) : this(container, null) { }
        public Netcode(string initstr) : this(null, initstr) { }

        /// <summary>
        /// All other constructors chain here. Each setup call below must match the DefaultValue on
        /// the property it sets, or the designer will serialize the wrong defaults.
        /// </summary>
        public Netcode(IContainer container, string initstr) {
            if (container != null) container.Add(this);
            String tempstr;
            tempstr = initstr;
            try {
                obj = new ipw61c3(this, this);

                // Both buffers start as empty arrays rather than null, so the byte getters return
                // a zero-length array before any data is set.
                obj.dy(new byte[0]);
                obj.dz(new byte[0]);
                // The file name starts as an empty string.
                obj.r(ipw61s.e(""));
                // The format starts at 0, which matches the DefaultValue(0) on Format.
                obj.cy(0);
                // IntelliCode starts as true.
                obj.cg(true);
                // The mode starts as "0755", which matches the DefaultValue on Mode.
                obj.p(ipw61s.e("0755"));
                // Overwrite starts as false, so existing files are not replaced by default.
                obj.cf(false);
                // ProgressStep starts at 1, which matches its DefaultValue.
                obj.cv(1);
            }
            catch (ipw61bn e) {
            }
            // A null init string is passed on as an empty string.
            if (tempstr != null) {
                ipw61c8.checkLicense(14, typeof(Netcode), tempstr);
            }
            else {
                ipw61c8.checkLicense(14, typeof(Netcode), "");
            }
        }

        /// <summary>
        /// obj is not null-checked here, so this throws if construction failed.
        /// </summary>
        private void MyDispose() {
            obj.Dispose();
        }

        protected override void Dispose(bool disposing) {
            try {
                MyDispose();
            }
            finally {
                base.Dispose(disposing);
            }
        }

        private static readonly object licenseManagerLock = new object();

        public string About {
            get {
                String tempstr;
                tempstr = "";
                return tempstr;
            }
            set {
            }
        }

        public delegate void OnProgressHandler(object sender, NetcodeProgressEventArgs e);

	    private OnProgressHandler netcodeinst_OnProgress = null;

        /// <summary>
        /// Add and remove are synchronized on the instance so concurrent subscriptions cannot lose
        /// a handler.
        /// </summary>
        public event OnProgressHandler OnProgress {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                netcodeinst_OnProgress += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                netcodeinst_OnProgress -= value;
            }
        }

        /// <summary>
        /// This is the progress callback from the inner object. It is a no-op without a subscriber,
        /// and handler exceptions are rethrown only when obj.hh() is false.
        /// </summary>
        void ipw61cf.au(
            int percentDone) {
            if (netcodeinst_OnProgress != null) {
                NetcodeProgressEventArgs e = new NetcodeProgressEventArgs();
                e._PercentDone = percentDone;
                try {
                    netcodeinst_OnProgress(this, e); 
                }
                catch (Exception err) {
                    ipw61bn eUserEx = new ipw61bn(err);
                    if (!obj.hh()) {
                        throw eUserEx;
                    }
                }
            } 
        }

        /// <summary>
        /// This property shares storage with DecodedData, so setting either one replaces the other.
        /// </summary>
        public byte[] DecodedDataB {
            get {
                byte[] retVal = obj.e0();
                return retVal;
            }
            set {
                try {
                    obj.dy(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

        /// <summary>
        /// This is the string view of the same buffer as DecodedDataB. The text is converted to and
        /// from bytes through ipw61p.
        /// </summary>
        public string DecodedData {
            get {
                string retVal = ipw61p.b(obj.e0());
                return retVal;
            }
            set {
                try {
                    obj.dy(ipw61p.a(value));
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

		/// <summary>
		/// Sets the input buffer for encoding or decoding to a specific piece of data.
		/// 
		/// SetDecodedData and SetEncodedData are useful in
		/// the following scenario: you need to read data out of multiple Netcode components,
		/// combine it and write it to another component (or another Netcode.) Using these
		/// methods, it is not necessary to pass the data through the .NET layer, avoiding
		/// the marshalling overhead.
		/// </summary>
        public void SetDecodedData(byte[] value, int offset, int length) {
            try {
                obj.bu(value, offset, length);
            }
            catch (ipw61bn e) {
                throw new BribeNexNetcodeException(e);
            }
        }

        /// <summary>
        /// This property shares storage with EncodedData, so setting either one replaces the other.
        /// </summary>
        public byte[] EncodedDataB {
            get {
                byte[] retVal = obj.ed();
                return retVal;
            }
            set {
                try {
                    obj.dz(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

        /// <summary>
        /// This is the string view of the same buffer as EncodedDataB, converted through ipw61p.
        /// </summary>
        public string EncodedData {
            get {
                string retVal = ipw61p.b(obj.ed());
                return retVal;
            }
            set {
                try {
                    obj.dz(ipw61p.a(value));
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

		/// <summary>
		/// Sets the input buffer for encoding or decoding to a specific piece of data.
		/// 
		/// SetDecodedData and SetEncodedData are useful in
		/// the following scenario: you need to read data out of multiple Netcode components,
		/// combine it and write it to another component (or another Netcode.) Using these
		/// methods, it is not necessary to pass the data through the .NET layer, avoiding
		/// the marshalling overhead.
		/// </summary>
        public void SetEncodedData(byte[] value, int offset, int length) {
            try {
                obj.bv(value, offset, length);
            }
            catch (ipw61bn e) {
                throw new BribeNexNetcodeException(e);
            }
        }

		/// <summary>
		/// The count of file names extracted so far.
		/// 
		/// This read-only value returns the number of file
		/// names extracted so far from encoded data that has been decoded by the control. File
		/// names are normally extracted from the input by the component during decoding
		/// but not while encoding.
		/// </summary>
		[DefaultValue(0)]
        public int FileCnt {
            get {
                int retVal = obj.ei();
                return retVal;
            }
        }

		/// <summary>
		/// The name of the file being encoded or decoded.
		/// 
		/// This property contains the name of the file to be decoded after the
		/// decoding operation has completed and the name of the output file name supplied
		/// during the encoding process after the operation has been completed.
		/// </summary>
		[DefaultValue("")]
        public string FileName {
            get {
                string retVal = ipw61s.c(obj.em());
                return retVal;
            }
            set {
                try {
                    obj.r(ipw61s.e(value));
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

		/// <summary>
		/// Indicates the format of the data that you want encoded or decoded.
		/// 
		/// The Format property allows you to indicate the format of the data that the
		/// control should process. Normally, if you are encoding data, you need to indicate
		/// the format so that the component chooses the proper encoding algorithm. If you
		/// are decoding data, the control can often choose the proper decoding algorithm
		/// automatically.
		/// 
		/// NOTE: What is a Strict format?
		/// 
		/// For certain formats, you will have the option of using a specific version of
		/// that format, or our interpretation of that format in a more strict sense. The
		/// strict versions of these formats (Base64, XXEncoded) would be called just Base64
		/// and XXEncoded by some other vendors. Due to frequent problems caused when the
		/// formats are used without line breaks, we treat those formats as new formats,
		/// preserving the line breaks.
		/// </summary>
		[DefaultValue(0)]
        public NetcodeFormats Format {
            // The raw int from the inner object is cast straight to the enum without a range
            // check. An unknown value would show up as an undefined NetcodeFormats member.
            get {
                NetcodeFormats retVal = (NetcodeFormats)obj.et();
                return retVal;
            }
            set {
                try {
                    // The enum is passed on as its underlying int, so its numeric values must
                    // match what the inner object expects.
                    obj.cy((int)value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

		/// <summary>
		/// Allows intelligent decoding to take place.
		/// 
		/// When
		/// <B>IntelliCode</B>
		/// is on (True), the component is able to intelligently decode data
		/// even when it is not exactly in the correct format.
		/// </summary>
		[DefaultValue(true)]
        public bool IntelliCode {
            get {
                bool retVal = obj.ee();
                return retVal;
            }
            set {
                try {
                    obj.cg(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

		/// <summary>
		/// The mode (Unix only).
		/// 
		/// Use this property if you require a file to be decoded with a specific permission. This
		/// property allows for choosing the file permissions for the decoded file. This property
		/// is supported on Unix platforms only.
		/// </summary>
		[DefaultValue("0755")]
        public string Mode {
            get {
                string retVal = ipw61s.c(obj.ev());
                return retVal;
            }
            set {
                try {
                    obj.p(ipw61s.e(value));
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

		/// <summary>
		/// Indicates whether an existing file should be overwritten.
		/// 
		/// This property indicates whether an existing file should be overwritten if a file
		/// by the same name is discovered during the decoding or encoding process.
		/// </summary>
		[DefaultValue(false)]
        public bool Overwrite {
            get {
                bool retVal = obj.es();
                return retVal;
            }
            set {
                try {
                    obj.cf(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

		/// <summary>
		/// Controls the frequency with which the Progress event fires.
		/// 
		/// This property controls the frequency with which the
		/// <A href="EventDescriptors:Netcode_Progress">Progress</A>
		/// event is
		/// fired. The default value for this property is 1. This means that the
		/// <A href="#progress"><b>Progress</b></A>
		/// event will be fired once every 1%
		/// completed during an operation (percentages such as ten percent, twenty percent,
		/// etc.)
		/// </summary>
		[DefaultValue(1)]
        public int ProgressStep {
            get {
                int retVal = obj.eh();
                return retVal;
            }
            set {
                try {
                    obj.cv(value);
                }
                catch (ipw61bn e) {
                    throw new BribeNexNetcodeException(e);
                }
            }
        }

		/// <summary>
		/// Sets or retrieves a configuration setting.
		/// 
		/// Config can be used to set a configuration setting.
		/// </summary>
        public string Config(string configurationString) {
            try {
                return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
            }
            catch (ipw61bn e) {
                throw new BribeNexNetcodeException(e);
            }
        }

		/// <summary>
		/// Decodes encoded data to a local file.
		/// 
		/// Use DecodeToFile to decode data. DecodeToFile allows you to decode data stored in the
		/// <A href="#encodeddatab">EncodedDataB</A>
		/// field to a file on disk.
		/// 
		/// Before this method is called, you must provide the data (via direct assignment of
		/// <A href="#encodeddatab">EncodedDataB</A>
		/// or by using one of the SetEncodedData methods). Other useful values to set before calling this method are
		/// <b>FileName</b> (to determine the output file), <b>Overwrite</b> (to allow overwriting the existing output file), and <b>Mode</b> (to determine the permissions of the output file).
		/// </summary>
        public void DecodeToFile() {
            try {
                obj.eo();
            }
            catch (ipw61bn e) {
                throw new BribeNexNetcodeException(e);
            }
        }

		/// <summary>
		/// Decodes encoded data to a string or bytearray.
		/// 
		/// Use DecodeToString to decode data. DecodeToString allows you to decode data stored in the
		/// <A href="#encodeddatab">EncodedDataB</A>
		/// field and retrieve it from <A href="#decodeddatab">DecodedDataB</A>.
		/// 
		/// Before this method is called, you must provide the data (via direct assignment of
		/// <A href="#encodeddatab">EncodedDataB</A>
		/// or by using one of the SetEncodedData methods).
		/// </summary>
        public void DecodeToString() {
            try {
                obj.eg();
            }
            catch (ipw61bn e) {
                throw new BribeNexNetcodeException(e);
            }
        }

		/// <summary>
		/// Encodes data to a local file.
		/// 
		/// Use EncodeToFile to encode data. EncodeToFile allows you to encode data stored in the
		/// <A href="#decodeddatab">DecodedDataB</A>
		/// field to a file on disk.
		/// 
		/// Before this method is called, you must provide the data (via direct assignment of 
		/// <A href="#decodeddatab">DecodedDataB</A>
		/// or by using one of the SetDecodedData methods). Other useful values to set before calling this method are
		/// <b>FileName</b> (to determine the output file), <b>Format</b> (to determine the type of encoding) and <b>Overwrite</b> (to allow overwriting the existing output file).
		/// </summary>
        public void EncodeToFile() {
            try {
                obj.er();
            }
            catch (ipw61bn e) {
                throw new BribeNexNetcodeException(e);
            }
        }

		/// <summary>
		/// Encodes data to a string or bytearray.
		/// 
		/// Use EncodeToString to encode data. EncodeToString allows you to encode data stored in the
		/// <A href="#decodeddatab">DecodedDataB</A>
		/// field and retrieve it from <A href="#encodeddatab">EncodedDataB</A>.
		/// 
		/// Before this method is called, you must provide the data (via direct assignment of 
		/// <A href="#decodeddatab">DecodedDataB</A>
		/// or by using one of the SetDecodedData methods). Other useful values to set before calling this method are
		/// <b>Format</b> (to determine the type of encoding).
		/// </summary>
        public void EncodeToString() {
            try {
                obj.en();
            }
            catch (ipw61bn e) {
                throw new BribeNexNetcodeException(e);
            }
        }

    }

} // namespace nsoftware.BribeNex

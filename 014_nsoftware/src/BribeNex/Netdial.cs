using System;
using System.ComponentModel;
using Microsoft.Win32;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.BribeNex {
    /// <summary>
    /// This is the public exception type. The internal constructor wraps ipw61bn errors from the
    /// inner object.
    /// </summary>
    public class BribeNexNetdialException : BribeNexException {
        public BribeNexNetdialException() : base() {
        }
        public BribeNexNetdialException(String msg) : base(msg) {
        }
        public BribeNexNetdialException(String msg, System.Exception e) : base(msg, e) {
        }
        internal BribeNexNetdialException(ipw61bn e) : base(e) {
        }
    }

    /// <summary>
    /// The NetdialConnectedEntryEventArgs type is what's passed back by the ConnectedEntry event.
    /// </summary>
    ///
    public class NetdialConnectedEntryEventArgs : System.EventArgs {	
    // These properties define the state of this message.
    
        internal object _Handle;
        internal string _Entry;
        internal string _DeviceName;
        internal string _DeviceType;
        internal string _StatusDescription;
    
	    /// <summary>
	    /// The handle is typed as object, so callers have to cast it to the platform type before
	    /// they can use it.
	    /// </summary>
	    public object Handle {
	        get {
                object retVal = _Handle;
	            return retVal;
	        }
	    }
	
	    public string Entry {
	        get {
                string retVal = _Entry;
	            return retVal;
	        }
	    }
	
	    public string DeviceName {
	        get {
                string retVal = _DeviceName;
	            return retVal;
	        }
	    }
	
	    public string DeviceType {
	        get {
                string retVal = _DeviceType;
	            return retVal;
	        }
	    }
	
	    public string StatusDescription {
	        get {
                string retVal = _StatusDescription;
	            return retVal;
	        }
	    }
	
	    public NetdialConnectedEntryEventArgs() : base() {
	    }
	
    }

    /// <summary>
    /// The NetdialDeviceEventArgs type is what's passed back by the Device event.
    /// </summary>
    ///
    public class NetdialDeviceEventArgs : System.EventArgs {	
    // These properties define the state of this message.
    
        internal string _DeviceName;
        internal string _DeviceType;
    
	    public string DeviceName {
	        get {
                string retVal = _DeviceName;
	            return retVal;
	        }
	    }
	
	    public string DeviceType {
	        get {
                string retVal = _DeviceType;
	            return retVal;
	        }
	    }
	
	    public NetdialDeviceEventArgs() : base() {
	    }
	
    }

    /// <summary>
    /// The NetdialErrorEventArgs type is what's passed back by the Error event.
    /// </summary>
    ///
    public class NetdialErrorEventArgs : System.EventArgs {	
    // These properties define the state of this message.
    
        internal int _ErrorCode;
        internal string _Description;
    
	    public int ErrorCode {
	        get {
                int retVal = _ErrorCode;
	            return retVal;
	        }
	    }
	
	    public string Description {
	        get {
                string retVal = _Description;
	            return retVal;
	        }
	    }
	
	    public NetdialErrorEventArgs() : base() {
	    }
	
    }

    /// <summary>
    /// The NetdialPhonebookEntryEventArgs type is what's passed back by the PhonebookEntry event.
    /// </summary>
    ///
    public class NetdialPhonebookEntryEventArgs : System.EventArgs {	
    // These properties define the state of this message.
    
        internal string _Entry;
    
	    public string Entry {
	        get {
                string retVal = _Entry;
	            return retVal;
	        }
	    }
	
	    public NetdialPhonebookEntryEventArgs() : base() {
	    }
	
    }

    /// <summary>
    /// The NetdialStatusEventArgs type is what's passed back by the Status event.
    /// </summary>
    ///
    public class NetdialStatusEventArgs : System.EventArgs {	
    // These properties define the state of this message.
    
        internal int _Operation;
        internal int _StatusCode;
        internal string _OperationDescription;
        internal string _StatusDescription;
    
	    /// <summary>
	    /// Operation and StatusCode are raw codes. Their readable text is carried in
	    /// OperationDescription and StatusDescription.
	    /// </summary>
	    public int Operation {
	        get {
                int retVal = _Operation;
	            return retVal;
	        }
	    }
	
	    public int StatusCode {
	        get {
                int retVal = _StatusCode;
	            return retVal;
	        }
	    }
	
	    public string OperationDescription {
	        get {
                string retVal = _OperationDescription;
	            return retVal;
	        }
	    }
	
	    public string StatusDescription {
	        get {
                string retVal = _StatusDescription;
	            return retVal;
	        }
	    }
	
	    public NetdialStatusEventArgs() : base() {
	    }
	
    }

}

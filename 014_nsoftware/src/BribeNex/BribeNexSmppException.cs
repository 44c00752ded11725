namespace nsoftware.BribeNex {
	using System;

    /// <summary>
    ///  The exception that is thrown when a Smpp error occurs.
    /// </summary>
    /// <remarks>BribeNexSMPPCF extends the exception object with two additional values. <i>Code</i> (inherited from <see cref="BribeNexException"/>) is 
    ///    simply a number identifying the error. <i>Message</i> (also inherited from <see cref="BribeNexException"/>) is the text of the exception, and 
    ///    can be displayed to the end user.
    /// </remarks>
    public class BribeNexSmppException : BribeNexException {

	    /// <summary>
	    /// Parameterless form for callers and serializers that build the exception by hand; Code
	    /// and Message then come only from the base class.
	    /// </summary>
	    public BribeNexSmppException() {
	    }

		public BribeNexSmppException(string msg) : base(msg){
		}
		public BribeNexSmppException(string msg, Exception e) : base(msg, e){
		}

		//the following constructor is for internal use
        internal BribeNexSmppException(nsoftware.core.ipw61bn e) : base(e){
		}
		
		
	}
}

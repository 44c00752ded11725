namespace nsoftware.BribeNex {
	using System;

    /// <summary>
    ///  The exception that is thrown when a Smtp error occurs.
    /// </summary>
    /// <remarks>BribeNexSMTPCF extends the exception object with two additional values. <i>Code</i> (inherited from <see cref="BribeNexException"/>) is 
    ///    simply a number identifying the error. <i>Message</i> (also inherited from <see cref="BribeNexException"/>) is the text of the exception, and 
    ///    can be displayed to the end user.
    /// </remarks>
    public class BribeNexSmtpException : BribeNexException {

	    /// <summary>
	    /// Parameterless form for callers that build the exception by hand.
	    /// </summary>
	    public BribeNexSmtpException() {
	    }

		public BribeNexSmtpException(string msg) : base(msg){
		}
		public BribeNexSmtpException(string msg, Exception e) : base(msg, e){
		}

		//the following constructor is for internal use
        internal BribeNexSmtpException(nsoftware.core.ipw61bn e) : base(e){
		}
		
		
	}
}

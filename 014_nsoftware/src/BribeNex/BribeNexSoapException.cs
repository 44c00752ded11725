namespace nsoftware.BribeNex
{
	/// <summary>
	/// The exception that is thrown by the Soap class.
	/// </summary>
	public class BribeNexSoapException : BribeNexException
	{
        /// <summary>
        /// Constructs a new <see cref="BribeNexSoapException"/> with a default message.
        /// </summary>
		public BribeNexSoapException() : base() {}
        /// <summary>
        /// Constructs a new <see cref="BribeNexSoapException"/> with the specified message.
        /// </summary>
		public BribeNexSoapException(string msg) : base(msg) {}
        /// <summary>
        /// Constructs a new <see cref="BribeNexSoapException"/> with the specified message and inner exception.
        /// </summary>
        public BribeNexSoapException(string msg, System.Exception e) : base(msg, e) {}

        /// <summary>
        /// Internal so that only library code can wrap a core exception; public callers use the
        /// message-based constructors.
        /// </summary>
        internal BribeNexSoapException(nsoftware.core.ipw61bn e) : base(e) {}
	}
}

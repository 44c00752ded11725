using System;
using System.Runtime.CompilerServices;
using nsoftware.core;

namespace nsoftware.BribeNex
{
    /// <summary>
    /// The exception that is thrown when a BribeNexMimeException occurs.
    /// </summary>
    public class BribeNexMimeException : BribeNexException
    {
        /// <summary>
        /// Instantiates a new BribeNexException with a null error message.
        /// </summary>
        ///<remarks>
        /// This method instantiates a new BribeNexException with a null error message.
        ///
        /// <para/>
        /// @nodoc
        /// </remarks>
        public BribeNexMimeException() : base() {}

        /// <summary>
        /// Instantiates a new BribeNexException with the specified error message.
        /// </summary>
        /// <param name="msg">A message that describes the error.</param>
        ///<remarks>
        /// This method instantiates a new BribeNexException with the specified
        /// error message.
        ///
        /// </remarks>
        public BribeNexMimeException(String msg) : base(msg) {}

        /// <summary>
        /// Instantiates a new BribeNexException with the specified error message and nested exception.
        /// </summary>
        /// <param name="msg">A message that describes the error.</param>
        /// <param name="e">The nested exception.</param>
        ///<remarks>
        /// This method instantiates a new BribeNexException with the specified
        /// error message and nested exception.
        ///
        /// </remarks>
        public BribeNexMimeException(String msg, Exception e) : base(msg, e) {}

        /// <summary>
        /// Intantiates a new BribeNexException with the specified ipw61bn.
        /// </summary>
        /// <param name="e">The ipw61bn to initialize the exception with.</param>
        ///<remarks>
        /// This method instantiates a new BribeNexException with the specified ipw61bn.
        ///
        /// <para/>
        /// @nodoc
        /// </remarks>
        internal BribeNexMimeException(ipw61bn e) : base(e) {}
    }
}

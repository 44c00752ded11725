/*
 * Exception for POP failures that carries its own ErrorCode: the two constructors taking hResult
 * store it, and the other three store -1. ErrorCode is separate from Exception.HResult, which
 * these constructors do not change.
 */
using System;

namespace Evvelio.Net.Mail.POP
{
    public class POPException : Exception
    {
        public int ErrorCode { get; private set; }

        public POPException()
            : base("POP exception")
        {
            ErrorCode = -1;
        }

        public POPException(string message) : base(message)
        {
            ErrorCode = -1;
        }

        public POPException(string message, int hResult) : base(message)
        {
            ErrorCode = hResult;
        }

        public POPException(string message, Exception innerException) : base(message, innerException)
        {
            ErrorCode = -1;
        }

        public POPException(string message, Exception innerException, int hResult) : base(message, innerException)
        {
            ErrorCode = hResult;
        }
    }
}

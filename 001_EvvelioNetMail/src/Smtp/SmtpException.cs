/*
 * Carries a failure category and the server's reply code alongside the message; SmtpClient uses
 * code 0 when the failure was found locally or the reply could not be parsed.
 */
using System;

namespace Evvelio.Net.Mail.Smtp
{
    /// <summary>Why sending failed, and the server's reply code when it gave one (else 0).</summary>
    public class SmtpException : Exception
    {
        /// <summary>
        /// InvalidCredentials and TooManyRecipients keep the server's reply code; SmtpError also
        /// covers unparseable replies, which have code 0.
        /// </summary>
        public enum Errors
        {
            NullFromAddress,
            NullOrEmptyBodyContent,
            ContentNotLoaded,
            HostUnreachable,
            InvalidCredentials,
            ConnectionError,
            TooManyRecipients,
            SmtpError,
            OtherError
        }

        public SmtpException(Errors error, int responseCode, string message)
            : this(error, responseCode, message, null) { }

        public SmtpException(Errors error, int responseCode, string message, Exception innerException)
            : base(message, innerException)
        {
            Error = error;
            ResponseCode = responseCode;
        }

        public Errors Error { get; private set; }

        public int ResponseCode { get; private set; }
    }
}

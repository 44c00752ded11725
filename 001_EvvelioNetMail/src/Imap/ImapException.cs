using System;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>Any failure of the IMAP client: connection, refused command, bad state.</summary>
    public class ImapException : Exception
    {
        public ImapException(string message) : base(message) { }

        public ImapException(string message, Exception innerException) : base(message, innerException) { }
    }

    /// <summary>A server response the client cannot read.</summary>
    public class ImapParserException : ImapException
    {
        public ImapParserException(string message) : base(message) { }

        public ImapParserException(string message, Exception innerException) : base(message, innerException) { }
    }
}

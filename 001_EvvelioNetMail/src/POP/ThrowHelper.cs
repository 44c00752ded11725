using System;

namespace Evvelio.Net.Mail.POP
{
    /// <summary>Raises the POP client's exceptions (POPException and its parser error).</summary>
    internal static class ThrowHelper
    {
        /// <summary>ErrorCode of a command the server refused (-ERR), e.g. no such message.</summary>
        internal const int COMMAND_REFUSED = 1;

        internal static void ArgumentNull(string argumentName)
        {
            throw new ArgumentNullException(argumentName, "Null argument.");
        }

        internal static void BadState()
        {
            throw new POPException("This command is not valid for the current connection state.");
        }

        internal static void Connection(string message)
        {
            throw new POPException("Connection error: " + message);
        }

        internal static void Connection(string message, Exception innerException)
        {
            throw new POPException("Connection error: " + message, innerException);
        }

        internal static void Command(string message, Exception innerException)
        {
            throw new POPException("Failed to execute command: " + message, innerException, COMMAND_REFUSED);
        }

        internal static void Unexpected(string message, Exception innerException)
        {
            throw new POPException("Unexpected: " + message, innerException);
        }

        internal static void Parser(string message)
        {
            throw new POPParserException("Parser error: " + message);
        }
    }

    /// <summary>A server response the POP client cannot read.</summary>
    public class POPParserException : POPException
    {
        public POPParserException(string message) : base(message) { }
    }

    /// <summary>State of the connection to the POP3 server.</summary>
    public enum ConnectionState
    {
        Idle,
        /// <summary>Connected (the session starts in the AUTHORIZATION state of RFC 1939 and
        /// stays so named after login).</summary>
        Authorization
    }
}

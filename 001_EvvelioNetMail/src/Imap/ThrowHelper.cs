using System;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>
    /// Internal class used to centralize exception handling
    /// </summary>
    internal class ThrowHelper
    {
        /// <summary>
        /// Throws an exception when a argument is null.
        /// </summary>
        /// <param name="argumentName">
        /// Name of the parameter that was attempted to set to null.
        /// </param>
        internal static void ArgumentNull( string argumentName )
        {
            throw new ArgumentNullException(argumentName, "Null argument.");
        }

        /// <summary>
        /// Throws an exception when a argument is null or an invalid string.
        /// </summary>
        /// <param name="argumentName">
        /// Name of the string that is invalid.
        /// </param>
        internal static void ArgumentNullOrEmpty( string argumentName )
        {
            throw new ArgumentException( "Null or empty string argument.", argumentName );
        }

        /// <summary>
        /// Throws an exception argument is invalid.
        /// </summary>
        /// <param name="argumentName">
        /// The name of the argument that has an invalid value assigned.
        /// </param>
        internal static void Argument( string argumentName )
        {
            throw new ArgumentException( "Invalid argument", argumentName );
        }

        /// <summary>
        /// Throws an exception when an invalid state for
        /// the context.
        /// </summary>
        internal static void BadState()
        {
            throw new ImapException("This command is not valid for the current connection state.");
        }

        /// <summary>
        /// Throws an exception when trying to invoke a method, property, 
        /// etc. without it being implemented.
        /// </summary>
        internal static void NotImplemented()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Throws an exception when we are trying to use a state of an
        /// object that is, or should be, unusable.  
        /// </summary>
        /// <param name="message">
        /// A string describing the state that was hit unexpectedly and 
        /// may have lead to this exception.
        /// </param>
        internal static void Unexpected( string message )
        {
            throw new ImapException( "Unexpected: " + message );
        }

        /// <summary>
        /// Throws an exception when something happens with the current
        /// connection that is not expected.
        /// </summary>
        /// <param name="message">Error context.</param>
        internal static void Connection( string message )
        {
            throw new ImapException( "Connection error:  " + message );
        }

        internal static void Connection( string message, Exception innerException)
        {
            throw new ImapException( "Connection error:  " + message , innerException);
        }
        /// <summary>
        /// Throws an exception when the state of the connection is not compatilble with 
        /// a new operation.
        /// </summary>
        /// <param name="commandDescription"></param>
        internal static void BusyExecutingCommand( string commandDescription )
        {
            throw new ImapException( "Busy executing command: " + commandDescription );
        }

        /// <summary>
        /// Throws an exception if something wrong happened while executing a command.
        /// </summary>
        /// <param name="message">The command description.</param>
        internal static void Command( string message )
        {
            throw new ImapException( "Failed to execute command: " + message );
        }

        internal static void Generic( string message, Exception innerException )
        {
            throw new ImapException( "Error: " + message, innerException );
        }

        internal static void Parser( string message )
        {
            throw new ImapException( "Parser Error: " + message );
        }

        internal static void ArgumentOutOfRange( string p )
        {
            throw new ArgumentOutOfRangeException( p );
        }
    }
}

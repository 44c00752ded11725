using System.Net.Sockets;
using Evvelio.Util;
using System.Security.Authentication;

namespace Evvelio.Net.Mail.POP.States
{
    #region Class: AuthorizationState

    /// <summary>
    /// The client must successfully log in 
    /// to the server before any message 
    /// access commands can be issued.
    /// In the AUTHORIZATION state.
    /// </summary>
    internal class AuthorizationState : ServerState
    {
        /// <summary>
        /// Creates the User command for the given username.
        /// </summary>
        public override string User(string username)
        {
            // Empty as well as null is rejected.
            if (string.IsNullOrEmpty(username))
                ThrowHelper.ArgumentNull("username");

            // Produces the POP3 USER command text, without a line terminator.
            return string.Format("user {0}", username);
        }

         /// <summary>
         /// Creates the Pass command for the given password.
         /// </summary>
        public override string Password(string password)
        {
            if (string.IsNullOrEmpty(password))
                ThrowHelper.ArgumentNull("password");

            // The password is placed in the command as plain text.
            return string.Format("pass {0}", password);
        }
    }


    #endregion
}

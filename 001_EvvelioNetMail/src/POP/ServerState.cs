namespace Evvelio.Net.Mail.POP
{
    /// <summary>
    /// Builds the text of the POP3 commands (RFC 1939) allowed in one state of the session; a
    /// command the state does not allow throws. States.AuthorizationState: before login;
    /// States.TransactionState: after it.
    /// </summary>
    internal abstract class ServerState
    {
        public virtual string User(string username) { return Bad(); }

        public virtual string Password(string password) { return Bad(); }

        public virtual string Stat() { return Bad(); }

        public virtual string List(int message) { return Bad(); }

        public virtual string Top(int message, int lines) { return Bad(); }

        public virtual string Retr(int message) { return Bad(); }

        public virtual string Dele(int message) { return Bad(); }

        public virtual string Noop() { return Bad(); }

        /// <summary>QUIT is valid in every state.</summary>
        public virtual string Quit() { return "QUIT"; }

        private static string Bad()
        {
            ThrowHelper.BadState();
            return null;
        }
    }
}

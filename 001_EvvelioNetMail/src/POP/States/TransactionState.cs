/*
 * Gives the POP3 maildrop commands their text after login; USER and PASS still throw here through
 * the base class.
 */
namespace Evvelio.Net.Mail.POP.States
{
    /// <summary>After login: the commands on the maildrop.</summary>
    internal class TransactionState : ServerState
    {
        public override string Stat() { return "STAT"; }

        public override string List(int message) { return "LIST " + message; }

        public override string Top(int message, int lines) { return "TOP " + message + " " + lines; }

        public override string Retr(int message) { return "RETR " + message; }

        public override string Dele(int message) { return "DELE " + message; }

        public override string Noop() { return "NOOP"; }
    }
}

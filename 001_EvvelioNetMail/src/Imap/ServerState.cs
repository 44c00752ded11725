/*
 * Turns each client call into the text of one IMAP command, chosen by the object for the session's
 * current state. The base class answers only the commands valid in any state. AuthenticatedState
 * adds the mailbox commands, and SelectedState, built on it, adds the message commands, so a
 * selected session keeps the mailbox ones. The returned text carries no tag and no line ending.
 * Mailbox names and LIST arguments go through Quote, while sequence sets, fetch items, flags and
 * charsets are inserted as given.
 */
namespace Evvelio.Net.Mail.Imap
{
    /// <summary>
    /// Builds the text of the IMAP commands (RFC 3501 6) allowed in one state of the session; a
    /// command the state does not allow throws. Strings are sent quoted.
    /// ConnectedState: not authenticated; AuthenticatedState; SelectedState: a mailbox is selected.
    /// </summary>
    internal abstract class ServerState
    {
        // any state
        public virtual string Capability() { return "CAPABILITY"; }

        public virtual string Noop() { return "NOOP"; }

        public virtual string Logout() { return "LOGOUT"; }

        // not authenticated state
        public virtual string StartTLS() { return Bad(); }

        public virtual string Authenticate() { return Bad(); }

        public virtual string Login(string username, string password) { return Bad(); }

        // authenticated state
        public virtual string Select(string mailbox) { return Bad(); }

        public virtual string Examine(string mailbox) { return Bad(); }

        public virtual string Create(string mailbox) { return Bad(); }

        public virtual string Delete(string mailbox) { return Bad(); }

        public virtual string Rename(string from, string to) { return Bad(); }

        public virtual string Subscribe(string mailbox) { return Bad(); }

        public virtual string Unsubscribe(string mailbox) { return Bad(); }

        public virtual string List(string reference, string mailbox) { return Bad(); }

        public virtual string Lsub(string reference, string mailbox) { return Bad(); }

        /// <summary>APPEND announcing a literal of size bytes, which follows after the "+" continuation.</summary>
        public virtual string Append(string mailbox, long size) { return Bad(); }

        // selected state
        public virtual string Fetch(string sequence, string items, bool uid) { return Bad(); }

        /// <summary>Adds (add true) or removes the flags.</summary>
        public virtual string Store(string sequence, string[] flags, bool add, bool uid) { return Bad(); }

        public virtual string Copy(string sequence, string mailbox, bool uid) { return Bad(); }

        public virtual string Search(string charset, string criteria, bool uid) { return Bad(); }

        public virtual string Expunge() { return Bad(); }

        public virtual string Close() { return Bad(); }

        private static string Bad()
        {
            ThrowHelper.BadState();
            return null;
        }

        /// <summary>An IMAP quoted string: "..." with \ and " escaped.</summary>
        protected static string Quote(string text)
        {
            return "\"" + text.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
        }

        /// <summary>
        /// The prefix carries its own trailing space, so Fetch("1:3", "FLAGS", true) gives "UID
        /// FETCH 1:3 FLAGS" and false gives "FETCH 1:3 FLAGS".
        /// </summary>
        protected static string Uid(bool uid)
        {
            return uid ? "UID " : "";
        }
    }

    /// <summary>
    /// Only mailbox-level commands are added here; the message commands of the base class still
    /// refuse until SelectedState is in use.
    /// </summary>
    internal class AuthenticatedState : ServerState
    {
        public override string Select(string mailbox) { return "SELECT " + Quote(mailbox); }

        public override string Examine(string mailbox) { return "EXAMINE " + Quote(mailbox); }

        public override string Create(string mailbox) { return "CREATE " + Quote(mailbox); }

        public override string Delete(string mailbox) { return "DELETE " + Quote(mailbox); }

        public override string Rename(string from, string to) { return "RENAME " + Quote(from) + " " + Quote(to); }

        public override string Subscribe(string mailbox) { return "SUBSCRIBE " + Quote(mailbox); }

        public override string Unsubscribe(string mailbox) { return "UNSUBSCRIBE " + Quote(mailbox); }

        public override string List(string reference, string mailbox) { return "LIST " + Quote(reference) + " " + Quote(mailbox); }

        public override string Lsub(string reference, string mailbox) { return "LSUB " + Quote(reference) + " " + Quote(mailbox); }

        public override string Append(string mailbox, long size)
        {
            // The doubled braces print literal ones, so mailbox INBOX and size 120 give APPEND
            // "INBOX" {120}.
            return string.Format("APPEND {0} {{{1}}}", Quote(mailbox), size);
        }
    }

    internal class SelectedState : AuthenticatedState
    {
        public override string Fetch(string sequence, string items, bool uid)
        {
            return Uid(uid) + "FETCH " + sequence + " " + items;
        }

        public override string Store(string sequence, string[] flags, bool add, bool uid)
        {
            // Flags are joined with spaces and not quoted: Store("5", {"\Seen"}, true, false)
            // gives "STORE 5 +FLAGS (\Seen)". Passing add false gives -FLAGS, and null flags give
            // the empty list "()".
            return string.Format("{0}STORE {1} {2}FLAGS ({3})", Uid(uid), sequence, add ? "+" : "-",
                flags == null ? "" : string.Join(" ", flags));
        }

        public override string Copy(string sequence, string mailbox, bool uid)
        {
            return Uid(uid) + "COPY " + sequence + " " + Quote(mailbox);
        }

        public override string Search(string charset, string criteria, bool uid)
        {
            // Criteria are trimmed because SearchCriteria texts end with a space. Charset UTF-8,
            // criteria "ALL " and uid true give "UID SEARCH CHARSET UTF-8 ALL", and a null or
            // empty charset drops the CHARSET part.
            return Uid(uid) + "SEARCH " + (string.IsNullOrEmpty(charset) ? "" : "CHARSET " + charset + " ") + criteria.Trim();
        }

        public override string Expunge() { return "EXPUNGE"; }

        public override string Close() { return "CLOSE"; }
    }
}

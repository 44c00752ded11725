/*
 * Parsers for the untagged responses of LOGOUT, EXPUNGE, SELECT/EXAMINE, LIST/LSUB and body FETCH.
 * CommandProcessor hands every response line of a command to its parser's ParseResponse until the
 * tagged completion. Each override handles the untagged lines it knows, stores what it reads in
 * its own properties and returns true. Other lines go to the base ResponseParser. SelectCommand
 * differs: an untagged line it does not know returns false. MessageRetriever is the one parser
 * that takes literal data as bytes written to a stream.
 */
using System.Collections.Generic;
using System.IO;
using Evvelio.Util;

namespace Evvelio.Net.Mail.Imap
{
    // The parsers of the commands whose untagged responses the client reads.

    /// <summary>LOGOUT: the server says BYE before its completion.</summary>
    internal class Logout : ResponseParser
    {
        public bool ByeReceived { get; private set; }

        /// <summary>
        /// BYE arrives untagged before the tagged OK. It is only recorded in ByeReceived, and every
        /// other line goes to the base parser.
        /// </summary>
        internal override bool ParseResponse(Response response)
        {
            if (response.Type == Response.ResponseType.UNTAGGED && response.Status == Response.ResponseStatus.Bye)
            {
                ByeReceived = true;
                return true;
            }
            return base.ParseResponse(response);
        }
    }

    /// <summary>EXPUNGE: one "* n EXPUNGE" per removed message.</summary>
    internal class Expunge : ResponseParser
    {
        public Expunge()
        {
            // Numbers are kept in the order the server sends them. Each EXPUNGE shifts the
            // sequence numbers of later messages down by one, so removing messages 3 and 4 gives
            // 3, 3.
            Expunged = new List<int>();
        }

        public List<int> Expunged { get; private set; }

        internal override bool ParseResponse(Response response)
        {
            if (response.Type == Response.ResponseType.UNTAGGED && Tools.Compare(response.Id, "expunge"))
            {
                Expunged.Add(response.Number);
                return true;
            }
            return base.ParseResponse(response);
        }
    }

    /// <summary>SELECT and EXAMINE: counts, flags and the UID data of the mailbox (RFC 3501 6.3.1).</summary>
    internal class SelectCommand : ResponseParser
    {
        public SelectCommand()
        {
            SelectionInfo = new MailboxSelectionInfo();
        }

        public MailboxSelectionInfo SelectionInfo { get; private set; }

        internal override bool ParseResponse(Response response)
        {
            // Tagged completions and continuations are left to the base parser.
            if (response.Type != Response.ResponseType.UNTAGGED)
                return base.ParseResponse(response);

            // For "* 12 EXISTS" the number 12 is in response.Number and the keyword is in
            // response.Id.
            if (Tools.Compare(response.Id, "exists"))
                SelectionInfo.MessageCount = response.Number;
            else if (Tools.Compare(response.Id, "recent"))
                SelectionInfo.Recent = response.Number;
            else if (Tools.Compare(response.Id, "flags"))
                SelectionInfo.Flags = ToFlags(response.ReadFlagList());
            else if (response.Status == Response.ResponseStatus.Ok && !response.EOS && response.PeekChar() == '[')
            {
                // This skips the '[' of a response code such as "[UIDNEXT 4392]" and reads its
                // name. The value is read next, and its trailing ']' is trimmed before parsing, so
                // it yields 4392. A Has* flag is set only when the number parses.
                response.ReadChar();
                string code = response.ReadItem();
                int n;
                if (Tools.Compare(code, "unseen") && Tools.ToInt(response.ReadListValue().TrimEnd(']'), out n))
                {
                    SelectionInfo.Unseen = n;
                    SelectionInfo.HasUnseen = true;
                }
                else if (Tools.Compare(code, "uidnext") && Tools.ToInt(response.ReadListValue().TrimEnd(']'), out n))
                {
                    SelectionInfo.NextUID = n;
                    SelectionInfo.HasNextUID = true;
                }
                else if (Tools.Compare(code, "uidvalidity") && Tools.ToInt(response.ReadListValue().TrimEnd(']'), out n))
                {
                    SelectionInfo.UIDValidity = n;
                    SelectionInfo.HasUIDValidity = true;
                }
                else if (Tools.Compare(code, "permanentflags"))
                    SelectionInfo.PermanentFlags = ToFlags(response.ReadFlagList());
            }
            else
                return false;
            return true;
        }

        internal static Flags ToFlags(IEnumerable<string> names)
        {
            // Names that match none of these, such as keywords, add no flag. Matching ignores
            // case.
            Flags f = Flags.None;
            foreach (string name in names)
            {
                if (Tools.Compare(name, "seen")) f |= Flags.Seen;
                else if (Tools.Compare(name, "answered")) f |= Flags.Answered;
                else if (Tools.Compare(name, "flagged")) f |= Flags.Flagged;
                else if (Tools.Compare(name, "deleted")) f |= Flags.Deleted;
                else if (Tools.Compare(name, "draft")) f |= Flags.Draft;
                else if (Tools.Compare(name, "recent")) f |= Flags.Recent;
                else if (Tools.Compare(name, "forwarded")) f |= Flags.Forwarded;
            }
            return f;
        }
    }

    /// <summary>
    /// LIST and LSUB: builds the mailbox tree from the full names and their delimiter. Given a
    /// parent, the names found below it become its children (which are listed anew).
    /// </summary>
    internal class MailboxLister : ResponseParser
    {
        /// <summary>
        /// With no parent, the tree is built under roots. With a parent, the results go into the
        /// parent's Children.
        /// </summary>
        private readonly Mailbox parent;
        private readonly bool subscribed;
        private readonly MailboxCollection roots = new MailboxCollection();

        public MailboxLister(bool subscribed) : this(null, subscribed) { }

        public MailboxLister(Mailbox parent, bool subscribed)
        {
            this.parent = parent;
            this.subscribed = subscribed;
            // The old children are dropped so that a new listing replaces them rather than adding
            // to them.
            if (parent != null)
                parent.Children.Clear();
        }

        public IEnumerable<Mailbox> Items
        {
            get { return parent == null ? roots.Values : parent.Children.Values; }
        }

        internal override bool ParseResponse(Response response)
        {
            // Only LSUB lines count when listing subscribed mailboxes, and only LIST lines
            // otherwise.
            if (response.Type != Response.ResponseType.UNTAGGED || !Tools.Compare(response.Id, subscribed ? "lsub" : "list"))
                return base.ParseResponse(response);

            Mailbox.MailboxFlags flags = Mailbox.MailboxFlags.None;
            foreach (string f in response.ReadFlagList())
            {
                if (Tools.Compare(f, "noinferiors")) flags |= Mailbox.MailboxFlags.NoInferiors;
                else if (Tools.Compare(f, "noselect")) flags |= Mailbox.MailboxFlags.NoSelect;
                else if (Tools.Compare(f, "marked")) flags |= Mailbox.MailboxFlags.Marked;
                else if (Tools.Compare(f, "unmarked")) flags |= Mailbox.MailboxFlags.Unmarked;
            }
            string delimiter = response.ReadNString();
            string name = response.ReadValue();
            // A NIL delimiter becomes '\0', and the name is then treated as one flat level.
            char d = string.IsNullOrEmpty(delimiter) ? '\x0000' : delimiter[0];

            if (parent != null)
            {
                string prefix = parent.FullName + d;
                // With parent "INBOX" and delimiter '/', the name "INBOX/Work/Old" gives the
                // prefix "INBOX/" and the path ["Work", "Old"]. Names outside the parent, or equal
                // to it, are consumed without being added.
                if (d != '\x0000' && name.StartsWith(prefix) && name.Length > prefix.Length)
                    parent.AddChild(name.Substring(prefix.Length).Split(d), 0, flags);
                return true;
            }

            string[] names = d == '\x0000' ? new string[] { name } : name.Split(d);
            Mailbox root;
            roots.TryGetValue(names[0], out root);
            if (root == null)
            {
                // A root seen only through a deeper name, such as "INBOX/Work" before "INBOX", is
                // created as NoSelect. When "INBOX" itself arrives later, ResetFlags gives it its
                // listed flags.
                root = new Mailbox(names[0], d, names.Length == 1 ? flags : Mailbox.MailboxFlags.NoSelect);
                roots.Add(names[0], root);
            }
            else if (names.Length == 1)
                root.ResetFlags(flags);
            // The parts after the root name are handed to AddChild, starting at index 1.
            root.AddChild(names, 1, flags);
            return true;
        }
    }

    /// <summary>FETCH of a body section: the literal data go to the stream.</summary>
    internal class MessageRetriever : ResponseParser
    {
        private readonly Stream stream;

        public MessageRetriever(Stream stream)
        {
            this.stream = stream;
            // With literals not included, CommandProcessor streams each literal's bytes to
            // GetStream's stream instead of folding them into the line text.
            IncludeLiterals = false;
        }

        public override bool WriteToFile { get { return true; } }

        internal override Stream GetStream()
        {
            return stream;
        }

        internal override bool ParseResponse(Response response)
        {
            // The FETCH line itself carries nothing more to read, because its literal was already
            // written to the stream.
            if (response.Type == Response.ResponseType.UNTAGGED && Tools.Compare(response.Id, "fetch"))
                return true;
            return base.ParseResponse(response);
        }
    }
}

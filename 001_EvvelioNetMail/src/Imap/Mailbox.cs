/*
 * Models a mailbox hierarchy as a tree. Each Mailbox holds its raw name, a name decoded from
 * modified UTF-7, the delimiter, its flags, a parent link and a MailboxCollection of children
 * keyed by raw name. AddChild walks a path that has already been split into segments, creating
 * missing intermediate nodes as NoSelect and giving the passed flags only to the last segment.
 * FullName and ToString rebuild the path by recursing up through the parents. Rename raises an
 * internal event that the owning MailboxCollection uses to move the entry to its new key.
 */
using System;
using System.Linq;
using Evvelio.Util;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>
    /// Carries the name a mailbox had before Rename, so the owning collection can remove its old
    /// key.
    /// </summary>
    class MailboxRenameEventArgs : EventArgs
    {
        public string OldName { get; set; }
    }

    public class Mailbox
    {
        #region Types

        /// <summary>
        /// The values are single bits, so several attributes combine in one value; None is zero.
        /// </summary>
        [FlagsAttribute]
        public enum MailboxFlags
        {
            None = 0,
            NoInferiors = 1,
            NoSelect = 2,
            Marked = 4,
            Unmarked = 8
        }

        #endregion




        #region Event

        /// <summary>
        /// MailboxCollection.Add subscribes here; Rename raises it after Name has already changed.
        /// </summary>
        internal event OnMailboxRenamed MailboxRenamed;


        #endregion

        public MailboxFlags Flags { get; private set; }

        /// <summary>
        /// This is the raw name and the key in the parent's Children; assigning it directly skips
        /// MailboxRenamed, so the collection keeps the old key, whereas Rename updates it.
        /// </summary>
        public string Name { get; internal set; }

        /// <summary>
        /// Decoded once in the constructor; Rename changes only Name, not this value.
        /// </summary>
        public string FriendlyName { get; private set; }

        /// <summary>
        /// Example: a root named INBOX with a child Work and delimiter '/' gives INBOX/Work; the
        /// parent chain is walked again on every read.
        /// </summary>
        public string FullName
        {
            get
            {
                if (Parent == null)
                    return Name;
                else
                    return String.Concat(Parent.FullName, (char)Delimiter, Name);
            }
        }

        public Mailbox Parent { get; private set; }

        public char Delimiter { get; private set; }

        public MailboxCollection Children { get; private set; }

        /// <summary>
        /// Parent starts null; AddChild sets it when it links the new node under another one.
        /// </summary>
        internal Mailbox(string name, char separator, MailboxFlags flags)
        {
            this.Name = name;
            this.FriendlyName = Tools.FromModifiedUTF7(name, "UTF-8");
            this.Children = new MailboxCollection();
            Parent = null;
            this.Delimiter = separator;
            this.Flags = flags;
        }

        /// <summary>
        /// Places one path segment per call, with index naming the segment that belongs under this
        /// node. Example: root.AddChild([A,B,C], 0, f) finds or creates A, then B under A, both as
        /// NoSelect, and then C with f. An existing node at the last segment gets f, while existing
        /// intermediate nodes keep their flags. An index at or past the end does nothing.
        /// </summary>
        internal void AddChild(string[] mailboxNames, int index, MailboxFlags flags)
        {
            if (index >= mailboxNames.Length)
                return;

            Mailbox mb;
            this.Children.TryGetValue(mailboxNames[index], out mb);

            if (mb == null)
            {
                if (index == mailboxNames.Length - 1)
                    mb = new Mailbox(mailboxNames[index], Delimiter, flags);
                else
                    mb = new Mailbox(mailboxNames[index], Delimiter, MailboxFlags.NoSelect);

                mb.Parent = this;
                Children.Add(mailboxNames[index], mb);
            }
            else if (index == mailboxNames.Length - 1)
            {
                mb.Flags = flags;
            }

            index += 1;

            if (index < mailboxNames.Length)
                mb.AddChild(mailboxNames, index, flags);
        }

        internal void ResetFlags(MailboxFlags flags)
        {
            this.Flags = flags;
        }

        internal void Rename(string newName)
        {
            MailboxRenameEventArgs args = new MailboxRenameEventArgs();
            args.OldName = Name;
            Name = newName;
            if (MailboxRenamed != null)
                MailboxRenamed(this, args);
        }

        /// <summary>
        /// Uses FriendlyName at every level, so unlike FullName it shows decoded names.
        /// </summary>
        public override string ToString()
        {
            if (this.Parent == null)
                return this.FriendlyName;
            else
                return this.Parent.ToString() + (char)this.Delimiter + this.FriendlyName;
        }


    }
}

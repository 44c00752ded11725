/*
 * A Dictionary of mailboxes keyed by name. It subscribes to each added mailbox's rename event and,
 * when that event fires, removes the old key and re-adds the mailbox under its new Name. Clear
 * unsubscribes all values before emptying the collection. Add and Clear hide the Dictionary
 * members, so calls made through a Dictionary-typed reference skip this logic.
 */
using System.Collections.Generic;
using Evvelio.Util;

namespace Evvelio.Net.Mail.Imap
{
    public class MailboxCollection : Dictionary<string, Mailbox>
    {
        public virtual void Add(string name, Mailbox mb)
        {
            mb.MailboxRenamed += new OnMailboxRenamed(mb_MailboxRenamed);
            base.Add(name, mb);
        }

        private void mb_MailboxRenamed(object sender, MailboxRenameEventArgs args)
        {

            // By the time base.Add runs, the old key is already gone; Dictionary.Add throws if the
            // new name is already a key.
            base.Remove(args.OldName);
            base.Add((sender as Mailbox).Name, sender as Mailbox);

        }

        public virtual void Clear()
        {
            foreach (Mailbox mb in this.Values)
            {
                mb.MailboxRenamed -= new OnMailboxRenamed(mb_MailboxRenamed);
            }
            base.Clear();
        }
    }
}

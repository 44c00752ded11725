using System.Collections.Generic;
using System.Linq;
using System.Text;
using Evvelio.Util;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>
    /// A list of message numbers (UIDs in UID mode, else sequence numbers). ToString gives the
    /// IMAP sequence set, runs joined as ranges: 1,2,3,7 gives "1:3,7".
    /// </summary>
    public class MessageSequence : List<int>
    {
        public MessageSequence() { }

        /// <summary>Numbers separated by spaces or commas, as in a SEARCH response.</summary>
        public MessageSequence(string list)
        {
            if (list == null)
                return;
            foreach (string item in list.Split(new char[] { ' ', ',', '\r', '\n' }, System.StringSplitOptions.RemoveEmptyEntries))
            {
                int n;
                if (Tools.ToInt(item, out n))
                    Add(n);
            }
        }

        public MessageSequence(MessageInfo message)
        {
            Add(message.SequenceNumber);
        }

        public MessageSequence(MessageInfo[] messages)
        {
            foreach (MessageInfo m in messages)
                Add(m.SequenceNumber);
        }

        /// <summary>The numbers of this sequence that are not in other.</summary>
        public MessageSequence Difference(MessageSequence other)
        {
            MessageSequence res = new MessageSequence();
            HashSet<int> skip = new HashSet<int>(other ?? new MessageSequence());
            res.AddRange(this.Where(n => !skip.Contains(n)));
            return res;
        }

        public override string ToString()
        {
            List<int> sorted = this.Distinct().OrderBy(n => n).ToList();
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < sorted.Count; i++)
            {
                int start = sorted[i];
                while (i + 1 < sorted.Count && sorted[i + 1] == sorted[i] + 1)
                    i++;
                if (sb.Length > 0)
                    sb.Append(',');
                sb.Append(start);
                if (sorted[i] != start)
                    sb.Append(':').Append(sorted[i]);
            }
            return sb.ToString();
        }
    }
}

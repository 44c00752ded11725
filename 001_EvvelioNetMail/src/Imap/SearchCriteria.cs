using System.Collections.Generic;
using System.Text;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>A SEARCH key. The plain criteria matches all messages.</summary>
    public class SearchCriteria
    {
        public override string ToString()
        {
            return "ALL ";
        }
    }

    /// <summary>A key with an argument, e.g. HEADER with "Message-ID \"&lt;id&gt;\"", SUBJECT with "\"text\"".</summary>
    public class StringSearchCriteria : SearchCriteria
    {
        private readonly string key;
        private readonly string value;

        public StringSearchCriteria(string key, string value)
        {
            this.key = key;
            this.value = value;
        }

        public override string ToString()
        {
            return key + " " + value + " ";
        }
    }

    /// <summary>Several keys; a message must match all of them.</summary>
    public class SearchCriteriaCollection : List<SearchCriteria>
    {
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            foreach (SearchCriteria c in this)
                sb.Append(c.ToString());
            return sb.Length == 0 ? new SearchCriteria().ToString() : sb.ToString();
        }
    }
}

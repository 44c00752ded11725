/*
 * A List of Attachment values whose text form is every item's own ToString, one per line.
 */
using System.Collections.Generic;
using System.Text;

namespace Evvelio.Net.Mail
{
    public class AttachmentCollection : List<Attachment >
    {
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            foreach ( Attachment item in this )
                sb.Append( item.ToString() ).AppendLine();
            return sb.ToString();
        }
    }
}

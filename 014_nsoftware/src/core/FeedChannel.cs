/*
 * Builds the fixed field table for the channel section and renders it. The constructor fills
 * Fields with eighteen FeedField entries, each with a supported-version mask and a
 * required-version mask. ToXml walks that table from index 1, so entry 0 is neither written nor
 * checked. It writes each field that has content and is allowed for the requested version, throws
 * FeedException 234 for a missing required field, and then writes the extension fields if asked.
 * It adds no enclosing tag of its own.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    internal class FeedChannel : FeedElement
    {
        internal FeedChannel()
        {
            FeedChannel channel = this;
            // FeedField tests the masks bitwise. For version 2, masks 7 (7&2=2) and 6 (6&2=2) pass
            // but mask 4 (4&2=0) fails, so ttl, generator and category appear only when the
            // version has bit 4. Required mask 7 makes title, link and description mandatory for
            // versions 1, 2 and 4, and language's mask 1 makes it mandatory only for version 1.
            // With version 0, every field passes and none is required.
            FeedField[] fields = new FeedField[18];
            fields[0] = new FeedField(ipw61s.e("channel"), 0, 0);
            fields[1] = new FeedField(ipw61s.e("title"), 7, 7);
            fields[2] = new FeedField(ipw61s.e("link"), 7, 7);
            fields[3] = new FeedField(ipw61s.e("description"), 7, 7);
            fields[4] = new FeedField(ipw61s.e("language"), 7, 1);
            fields[5] = new FeedField(ipw61s.e("copyright"), 7, 0);
            fields[6] = new FeedField(ipw61s.e("managingEditor"), 7, 0);
            fields[7] = new FeedField(ipw61s.e("webMaster"), 7, 0);
            fields[8] = new FeedField(ipw61s.e("pubDate"), 7, 0);
            fields[9] = new FeedField(ipw61s.e("lastBuildDate"), 7, 0);
            fields[10] = new FeedField(ipw61s.e("docs"), 7, 0);
            fields[11] = new FeedField(ipw61s.e("ttl"), 4, 0);
            fields[12] = new FeedField(ipw61s.e("generator"), 4, 0);
            fields[13] = new FeedField(ipw61s.e("rating"), 7, 0);
            fields[14] = new FeedField(ipw61s.e("skipHours"), 7, 0);
            fields[15] = new FeedField(ipw61s.e("skipDays"), 7, 0);
            fields[16] = new FeedField(ipw61s.e("category"), 4, 0);
            fields[17] = new FeedField(ipw61s.e("cloud"), 6, 0);
            channel.Fields = fields;
        }

        public override ipw61s ToXml(int version, bool includeExtensions, int valueFormat)
        {
            j2cs.ipw61r builder = new j2cs.ipw61r();
            int index;
            ipw61s message;
            for (index = 1; index < this.Fields.Length; index++)
            {
                if (this.Fields[index].HasContent() && this.Fields[index].IsSupported(version))
                {
                    builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("    "), this.Fields[index].ToXml(valueFormat)), ipw61s.e("\r\n"))));
                }
                else if (this.Fields[index].IsRequired(version))
                {
                    // The message puts channel/ before the field name, for example channel/title
                    // when title is empty under version 1.
                    message = ipw61s.l(ipw61s.l(ipw61s.e("A field required by the current feed version is missing (channel/"), this.Fields[index].Name), ipw61s.e(")."));
                    throw new FeedException(234, message);
                }
            }

            int extensionIndex;
            if (includeExtensions)
            {
                // Extension fields skip the version checks and are written even with no value,
                // since FeedField.ToXml then gives a self-closing tag. Each one gets the same
                // four-space and CRLF wrapping as the fixed fields.
                for (extensionIndex = 0; extensionIndex < this.ExtensionFields.g(); extensionIndex++)
                {
                    builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("    "), ((FeedField)this.ExtensionFields.b(extensionIndex)).ToXml(valueFormat)), ipw61s.e("\r\n"))));
                }
            }

            ipw61s result = builder.g();
            return result;
        }
    }
}

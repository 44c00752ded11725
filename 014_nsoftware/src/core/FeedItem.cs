/*
 * Builds the item section's eleven fields and renders one item. This happens either from its
 * fields through ToXml, or through the second constructor, which stores a prebuilt RawXml that
 * wraps supplied content in an item element with namespace declarations. ToXml first requires
 * title or description for versions above 1. It then writes the opening tag with entry 0's
 * attributes, each supported field, any extension fields, and the closing tag.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    internal class FeedItem : FeedElement
    {
        /// <summary>
        /// RawXml is set only by the content constructor; ToXml here never reads it.
        /// </summary>
        internal ipw61s RawXml;
        
        internal FeedItem()
        {
            FeedItem item = this;
            FeedField[] fields = new FeedField[11];
            fields[0] = new FeedField(ipw61s.e("item"), 0, 0);
            fields[1] = new FeedField(ipw61s.e("title"), 7, 1);
            fields[2] = new FeedField(ipw61s.e("description"), 7, 1);
            fields[3] = new FeedField(ipw61s.e("link"), 7, 0);
            fields[4] = new FeedField(ipw61s.e("author"), 4, 0);
            fields[5] = new FeedField(ipw61s.e("comments"), 4, 0);
            fields[6] = new FeedField(ipw61s.e("pubDate"), 4, 0);
            fields[7] = new FeedField(ipw61s.e("source"), 6, 0);
            fields[8] = new FeedField(ipw61s.e("category"), 6, 0);
            fields[9] = new FeedField(ipw61s.e("guid"), 4, 0);
            fields[10] = new FeedField(ipw61s.e("enclosure"), 6, 0);
            item.Fields = fields;
        }

        internal FeedItem(ipw61s content, ipw61o attributeNames, ipw61o attributeValues)
            : this()
        {
            // Each pair becomes xmlns:name="value", or a default xmlns="value" when the name fails
            // the s() > 0 test; a name such as dc yields xmlns:dc="value". attributeValues is read
            // at the same index, so it needs at least as many entries as attributeNames. Fields
            // stay as the parameterless constructor left them.
            j2cs.ipw61r builder = new j2cs.ipw61r("<item");
            for (int index = 0; index < attributeNames.g(); index++)
            {
                ipw61s name = (ipw61s)attributeNames.d(index);
                ipw61s value = (ipw61s)attributeValues.d(index);
                if (name.s() > 0)
                {
                    builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e(" xmlns:"), name), ipw61s.e("=\"")), value), ipw61s.e("\""))));
                }
                else
                {
                    builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(" xmlns=\""), value), ipw61s.e("\""))));
                }
            }

            builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(">"), content), ipw61s.e("</item>"))));
            this.RawXml = builder.g();
        }

        public override ipw61s ToXml(int version, bool includeExtensions, int valueFormat)
        {
            ipw61s missingTitle;
            // For versions above 1, title and description are each optional (required mask 1), but
            // at least one of them must have content. Version 1 instead requires both through
            // IsRequired in the loop below. Version 0 skips both checks.
            if (version > 1 && !this.Fields[1].HasContent() && !this.Fields[2].HasContent())
            {
                missingTitle = ipw61s.e("A field required by the current feed version is missing (item/title or item/description must be defined).");
                throw new FeedException(234, missingTitle);
            }

            j2cs.ipw61r builder = new j2cs.ipw61r(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("    <item"), this.Fields[0].GetAttributesXml()), ipw61s.e(">\r\n"))));
            int index;
            ipw61s message;
            // Fields limited to mask 4, such as author and guid, are dropped without error for
            // versions 1 and 2 even when set. For them IsSupported fails and IsRequired is false,
            // so neither branch runs.
            for (index = 1; index < this.Fields.Length; index++)
            {
                if (this.Fields[index].HasContent() && this.Fields[index].IsSupported(version))
                {
                    builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("      "), this.Fields[index].ToXml(valueFormat)), ipw61s.e("\r\n"))));
                }
                else if (this.Fields[index].IsRequired(version))
                {
                    message = ipw61s.l(ipw61s.l(ipw61s.e("A field required by the current feed version is missing (item/"), this.Fields[index].Name), ipw61s.e(")."));
                    throw new FeedException(234, message);
                }
            }

            int extensionIndex;
            if (includeExtensions)
            {
                for (extensionIndex = 0; extensionIndex < this.ExtensionFields.g(); extensionIndex++)
                {
                    builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("      "), ((FeedField)this.ExtensionFields.b(extensionIndex)).ToXml(valueFormat)), ipw61s.e("\r\n"))));
                }
            }

            // The item is closed at the same four-space indent it opened with.
            builder.i("    </item>\r\n");
            ipw61s result = builder.g();
            return result;
        }
    }
}

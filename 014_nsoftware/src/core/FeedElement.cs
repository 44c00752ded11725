/*
 * Serves as the base for the feed sections: a fixed array of known fields plus a list of extension
 * fields, which can be reset, tested for content, searched by name and rendered. Subclasses
 * replace Fields in their constructors and override ToXml. The base ToXml is the fallback: it
 * indents fields by six spaces, walks from entry 0, and writes extension fields with no indent or
 * line break between them.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    internal class FeedElement
    {
        public FeedField[] Fields = new FeedField[0]; // all supported fields for a given tag (channel/item/image/textInput)
        public ipw61o ExtensionFields = new ipw61o(); // extended fields (extension elements) for the given tag

        public void Clear()
        {
            // Field state is reset in place rather than Fields being rebuilt. The names and
            // version masks set by a subclass constructor therefore survive a Clear.
            this.ExtensionFields.c(0);
            for (int index = 0; index < Fields.Length; index++)
            {
                this.Fields[index].AttributeNames.c(0);
                this.Fields[index].AttributeValues.c(0);
                this.Fields[index].Value = ipw61s.e("");
            }
        }

        public bool HasContent()
        {
            int index;
            // Fixed fields are checked first, and the method returns at the first one with a value
            // or attributes. Only when none qualifies does it consult the extension list.
            for (index = 0; index < Fields.Length; index++)
            {
                if (this.Fields[index].HasContent())
                {
                    return true;
                }
            }

            return this.ExtensionFields.g() > 0;
        }

        public FeedField FindField(ipw61s name)
        {
            int index;
            FeedField extension;
            int extensionIndex;
            // Fixed fields are searched before extensions, and the first entry whose name test
            // passes is returned. An extension that shares a fixed field's name is therefore never
            // reached. Null means neither list matched.
            for (index = 0; index < Fields.Length; index++)
            {
                if (this.Fields[index].Name.i(ipw61s.c(name)))
                {
                    return this.Fields[index];
                }
            }

            for (extensionIndex = 0; extensionIndex < this.ExtensionFields.g(); extensionIndex++)
            {
                extension = (FeedField)this.ExtensionFields.b(extensionIndex);
                if (extension.Name.i(ipw61s.c(name)))
                {
                    return extension;
                }
            }

            return null;
        }

        public virtual ipw61s ToXml(int version, bool includeExtensions, int valueFormat)
        {
            j2cs.ipw61r builder = new j2cs.ipw61r();
            int index;
            ipw61s message;
            // Unlike the subclass overrides, this loop includes entry 0, so that entry's own value
            // and attributes are written as a field too.
            for (index = 0; index < Fields.Length; index++)
            {
                if (this.Fields[index].HasContent() && this.Fields[index].IsSupported(version))
                {
                    builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("      "), this.Fields[index].ToXml(valueFormat)), ipw61s.e("\r\n"))));
                }
                else if (this.Fields[index].IsRequired(version))
                {
                    message = ipw61s.l(ipw61s.l(ipw61s.e("A field required by the current feed version is missing ("), this.Fields[index].Name), ipw61s.e(")."));
                    throw new FeedException(234, message);
                }
            }

            int extensionIndex;
            if (includeExtensions)
            {
                for (extensionIndex = 0; extensionIndex < this.ExtensionFields.g(); extensionIndex++)
                {
                    // Extension output is added bare here, with no indent and no CRLF, unlike the
                    // fixed fields above.
                    builder.i(ipw61s.c(((FeedField)this.ExtensionFields.b(extensionIndex)).ToXml(valueFormat)));
                }
            }

            ipw61s result = builder.g();
            return result;
        }
    }
}

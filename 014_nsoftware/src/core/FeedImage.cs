/*
 * Builds the image section's six fields and renders them inside an image wrapper. An empty image
 * gives ipw61s.e("") unless version is exactly 1 or 2, in which case FeedException 234 is thrown.
 * Otherwise ToXml writes the opening tag with entry 0's attributes, the supported fields from
 * index 1, any extension fields, and the closing tag. Each of these ends with CRLF.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    internal class FeedImage : FeedElement
    {
        internal FeedImage()
        {
            FeedImage image = this;
            FeedField[] fields = new FeedField[6];
            fields[0] = new FeedField(ipw61s.e("image"), 0, 0);
            fields[1] = new FeedField(ipw61s.e("url"), 7, 7);
            fields[2] = new FeedField(ipw61s.e("title"), 7, 7);
            fields[3] = new FeedField(ipw61s.e("link"), 7, 7);
            fields[4] = new FeedField(ipw61s.e("width"), 7, 0);
            fields[5] = new FeedField(ipw61s.e("height"), 7, 0);
            image.Fields = fields;
        }

        public override ipw61s ToXml(int version, bool includeExtensions, int valueFormat)
        {
            ipw61s missingImage;
            j2cs.ipw61r builder;
            int index;
            ipw61s message;
            int extensionIndex;
            ipw61s result;
            // HasContent counts extension fields, so an image holding only extensions is still
            // rendered. The version test is an exact comparison, so an empty image under version
            // 3, 4 or 0 returns without error.
            if (!this.HasContent())
            {
                if (1 == version || 2 == version)
                {
                    missingImage = ipw61s.e("A field required by the current feed version is missing (feed must contain an image).");
                    throw new FeedException(234, missingImage);
                }
                else
                {
                    result = ipw61s.e("");
                }
            }
            else
            {
                // Entry 0 provides only attributes for the opening tag; its Value is never
                // written.
                builder = new j2cs.ipw61r(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("    <image"), this.Fields[0].GetAttributesXml()), ipw61s.e(">\r\n"))));
                for (index = 1; index < this.Fields.Length; index++)
                {
                    if (this.Fields[index].HasContent() && this.Fields[index].IsSupported(version))
                    {
                        builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("      "), this.Fields[index].ToXml(valueFormat)), ipw61s.e("\r\n"))));
                    }
                    else if (this.Fields[index].IsRequired(version))
                    {
                        // The message puts image/ before the field name, for example image/url
                        // when url is empty under version 1.
                        message = ipw61s.l(ipw61s.l(ipw61s.e("A field required by the current feed version is missing (image/"), this.Fields[index].Name), ipw61s.e(")."));
                        throw new FeedException(234, message);
                    }
                }

                if (includeExtensions)
                {
                    for (extensionIndex = 0; extensionIndex < this.ExtensionFields.g(); extensionIndex++)
                    {
                        builder.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("      "), ((FeedField)this.ExtensionFields.b(extensionIndex)).ToXml(valueFormat)), ipw61s.e("\r\n"))));
                    }
                }

                // The closing tag matches the four-space indent of the opening tag, while child
                // fields use six spaces.
                builder.i("    </image>\r\n");
                result = builder.g();
            }

            return result;
        }
    }
}

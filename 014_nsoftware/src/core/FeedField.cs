/*
 * Holds one named feed field: a text value, two attribute lists kept aligned by position, and two
 * version bitmasks. It renders itself as an XML element. The section classes test each field with
 * HasContent, IsSupported and IsRequired for the requested version before calling ToXml. ToXml
 * builds the attributes through GetAttributesXml and, when valueFormat is 0, passes the value
 * through EscapeXml.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    internal class FeedField
    {
        public int SupportedVersions = 0; // versions the field may appear in
        public int RequiredVersions = 0; // versions that require the field
        public ipw61s Name = ipw61s.e(""); //field name
        public ipw61s Value = ipw61s.e(""); //value
        public ipw61o AttributeNames = new ipw61o();
        public ipw61o AttributeValues = new ipw61o();

        public FeedField(ipw61s name, int supportedVersions, int requiredVersions)
        {
            Name = name;
            SupportedVersions = supportedVersions;
            RequiredVersions = requiredVersions;
        }

        public void SetAttribute(ipw61s name, ipw61s value)
        {
            // When n gives a negative index, the name and the value both go through q. Otherwise
            // only AttributeValues changes at that index. Either way the two lists stay aligned by
            // position, which GetAttribute and GetAttributesXml depend on.
            int index = this.AttributeNames.n(name);
            if (index < 0)
            {
                this.AttributeNames.q(name);
                this.AttributeValues.q(value);
            }
            else
            {
                this.AttributeValues.j(value, index);
            }
        }

        public ipw61s GetAttribute(ipw61s name)
        {
            int index = this.AttributeNames.n(name);
            ipw61s result;
            // A negative index means the name is absent. The fallback is ipw61s.e(""), never null.
            if (index < 0)
            {
                result = ipw61s.e("");
            }
            else
            {
                result = (ipw61s)this.AttributeValues.b(index);
            }

            return result;
        }

        public bool IsSupported(int version)
        {
            bool result;
            // Every bit of version must appear in SupportedVersions. With mask 6, version 2 gives
            // 6&2=2 and passes, while version 1 gives 0 and fails. A two-bit version such as 3
            // needs both bits. Version 0 always passes.
            if (0 == version)
            {
                result = true;
            }
            else
            {
                result = ((this.SupportedVersions & version) == version);
            }

            return result;
        }

        public bool IsRequired(int version)
        {
            bool result;
            // This uses the same bitwise test as IsSupported, but a zero mask or version 0 means
            // not required. Version 0 therefore turns off every required-field check in the
            // section ToXml methods.
            if (0 == this.RequiredVersions || 0 == version)
            {
                result = false;
            }
            else
            {
                result = ((this.RequiredVersions & version) == version);
            }

            return result;
        }

        public bool HasContent()
        {
            // A field with attributes but no text still counts as having content. ToXml then
            // writes it in the self-closing form, because the same Value.s() > 0 test picks the
            // form there.
            bool result = this.Value.s() > 0 || this.AttributeNames.g() > 0;
            return result;
        }

        public ipw61s ToXml(int valueFormat)
        {
            // The output is "<", Name and the attributes, then either ">", the value, "</", Name
            // and ">", or else "/>". With valueFormat 0 the value is escaped; any other
            // valueFormat inserts it as is. Attribute values are never escaped here.
            j2cs.ipw61r builder = new j2cs.ipw61r(ipw61s.c(ipw61s.l(ipw61s.e("<"), this.Name)));
            builder.i(ipw61s.c(this.GetAttributesXml()));
            builder.i(ipw61s.c(this.Value.s() > 0 ? ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e(">"), (valueFormat == 0 ? EscapeXml(this.Value) : this.Value)), ipw61s.e("</")), this.Name), ipw61s.e(">")) : ipw61s.e("/>")));
            ipw61s result = builder.g();
            return result;
        }

        public ipw61s GetAttributesXml()
        {
            j2cs.ipw61r builder = new j2cs.ipw61r("");
            int index;
            // Each pair becomes a space, the name, =, and the value in double quotes; name a with
            // value b gives a="b". With no attributes, nothing is added after the initial content.
            for (index = 0; index < this.AttributeNames.g(); index++)
            {
                builder.i(" " + this.AttributeNames.b(index) + "=\"" + this.AttributeValues.b(index) + "\"");
            }

            ipw61s result = builder.g();
            return result;
        }

        private static ipw61s EscapeXml(ipw61s text)
        {
            j2cs.ipw61r builder = new j2cs.ipw61r(text.s());
            int index;
            char ch;
            for (index = 0; index < text.s(); index++)
            {
                ch = text.p(index);
                // Characters above 127 become decimal references; é, which is 233, gives &#233;.
                // Tab, LF and CR are copied as is. The five markup characters become entity names.
                // Every other character is copied unchanged, including the other control
                // characters below space, which fall through to the switch.
                if (ch > 127)
                {
                    builder.i("&#" + (int)ch + ";");
                }
                else
                {
                    if (ch < ' ')
                    {
                        if (ch == '\t' || ch == '\n' || ch == '\r')
                        {
                            builder.a(ch);
                            continue;
                        }
                    }

                    char current = ch;
                    switch (current)
                    {
                        case '<':
                            builder.i("&lt;");
                            break;
                        case '>':
                            builder.i("&gt;");
                            break;
                        case '\'':
                            builder.i("&apos;");
                            break;
                        case '"':
                            builder.i("&quot;");
                            break;
                        case '&':
                            builder.i("&amp;");
                            break;
                        default:
                            builder.a(ch);
                            break;
                    }
                }
            }

            ipw61s result = builder.g();
            return result;
        }

        public override int GetHashCode()
        {
            // Only the inherited object hash is returned, so two fields with equal contents still
            // hash by identity.
            int result = base.GetHashCode();
            return result;
        }
    }
}

using System.Collections.Generic;
using Evvelio.Util;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>
    /// The MIME structure of a message from FETCH BODY (RFC 3501 7.4.2). SectionId is the part
    /// number for BODY[section]: "1" for the body of a single-part message, "1", "2", "2.1" ... for
    /// the parts of a multipart one, whose own SectionId is empty.
    /// </summary>
    public class BodyStructure
    {
        public BodyStructure()
        {
            Parts = new List<BodyStructure>();
            SectionId = "";
        }

        internal BodyStructure(Response response) : this(response, null) { }

        private BodyStructure(Response response, string parentId) : this()
        {
            response.AssertStartOfList();
            response.SkipSpaces();
            if (response.PeekChar() == '(')
            {
                Type = "multipart";
                SectionId = parentId ?? "";
                int i = 1;
                while (!response.EOS && response.PeekChar() == '(')
                {
                    string id = string.IsNullOrEmpty(SectionId) ? i.ToString() : SectionId + "." + i;
                    Parts.Add(new BodyStructure(response, id));
                    response.SkipSpaces();
                    i++;
                }
                Subtype = response.ReadNString();
            }
            else
            {
                SectionId = parentId ?? "1";
                Type = response.ReadNString();
                Subtype = response.ReadNString();
                ReadParameters(response);
                Id = response.ReadNString();
                Description = response.ReadNString();
                Encoding = response.ReadNString();
                Size = ReadNumber(response);
                if (Tools.Compare(Type, "text"))
                    Lines = ReadNumber(response);
                else if (Tools.Compare(Type, "message") && Tools.Compare(Subtype, "rfc822"))
                {
                    response.SkipItem();    // envelope of the enclosed message
                    response.SkipItem();    // its body structure
                    Lines = ReadNumber(response);
                }
            }

            // extension data, if the server sends any
            response.SkipSpaces();
            while (!response.EOS && response.PeekChar() != ')')
            {
                response.SkipItem();
                response.SkipSpaces();
            }
            response.AssertEndOfList();
        }

        public string Type { get; set; }

        public string Subtype { get; set; }

        public string Charset { get; set; }

        /// <summary>The "name" parameter of the content type: the file name of an attachment.</summary>
        public string Name { get; set; }

        public string Id { get; set; }

        public string Description { get; set; }

        /// <summary>Content-Transfer-Encoding, e.g. "7bit", "base64", "quoted-printable".</summary>
        public string Encoding { get; set; }

        public int Size { get; set; }

        public int Lines { get; set; }

        public string SectionId { get; set; }

        public List<BodyStructure> Parts { get; set; }

        public string ContentType
        {
            get { return (Type + "/" + Subtype).ToLowerInvariant(); }
        }

        public bool IsMultipart
        {
            get { return Tools.Compare(Type, "multipart"); }
        }

        public bool IsPlainText
        {
            get { return Tools.Compare(Type, "text") && Tools.Compare(Subtype, "plain") && string.IsNullOrEmpty(Name); }
        }

        /// <summary>A part is an attachment when it is no multipart and has a file name or is not text.</summary>
        public bool IsAttachement(out MessageAttachment item)
        {
            item = null;
            if (IsMultipart || (string.IsNullOrEmpty(Name) && Tools.Compare(Type, "text")))
                return false;
            item = new MessageAttachment
            {
                Filename = Name ?? "",
                ContentType = ContentType,
                Size = Size,
                SectionId = SectionId,
                ContentTransferEncoding = Encoding
            };
            return true;
        }

        private void ReadParameters(Response response)
        {
            if (response.ReadNIL())
                return;
            response.AssertStartOfList();
            response.SkipSpaces();
            while (!response.EOS && response.PeekChar() != ')')
            {
                string name = response.ReadNString();
                string value = response.ReadNString();
                if (Tools.Compare(name, "charset"))
                    Charset = value;
                else if (Tools.Compare(name, "name"))
                    Name = Tools.DecodeText(value);
                response.SkipSpaces();
            }
            response.AssertEndOfList();
        }

        private static int ReadNumber(Response response)
        {
            int n;
            Tools.ToInt(response.ReadNString(), out n);
            return n;
        }

        public override string ToString()
        {
            return SectionId + " " + ContentType;
        }
    }

    /// <summary>An attachment of a message on the IMAP server: which part holds it and how it is encoded.</summary>
    public class MessageAttachment : Attachment
    {
        public string SectionId { get; set; }

        public string ContentTransferEncoding { get; set; }
    }
}

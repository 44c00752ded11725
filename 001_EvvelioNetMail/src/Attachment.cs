using System.Xml.Serialization;

namespace Evvelio.Net.Mail
{
    /// <summary>A file carried in a message. IMAP's MessageAttachment adds where it sits.</summary>
    [XmlInclude(typeof(Evvelio.Net.Mail.Imap.MessageAttachment))]
    public class Attachment
    {
        public string Filename { get; set; }

        /// <summary>MIME type, e.g. "application/pdf".</summary>
        public string ContentType { get; set; }

        /// <summary>Size in bytes as sent (still transfer-encoded).</summary>
        public int Size { get; set; }

        public override string ToString()
        {
            return string.Format("{0} ({1}, {2} bytes)", Filename, ContentType, Size);
        }
    }
}

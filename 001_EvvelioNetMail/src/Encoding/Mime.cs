using System;
using MimeKit.Encodings;

namespace Evvelio.Net.Mail.Encoding
{
    /// <summary>
    /// Decodes one MIME body part: undoes its Content-Transfer-Encoding (base64,
    /// quoted-printable, uuencode, by MimeKit's decoders; 7bit/8bit/binary are taken as they are)
    /// and turns the bytes into text with the part's charset. A missing or unknown charset reads
    /// UTF-8, or Latin-1 where the bytes are no UTF-8.
    /// </summary>
    public class Mime
    {
        public Mime(string encoding)
        {
            TransferEncoding = encoding;
        }

        public string TransferEncoding { get; private set; }

        public string Decode(byte[] data, int length, string charset)
        {
            if (data == null)
                throw new ArgumentNullException("data");

            IMimeDecoder decoder = null;
            switch ((TransferEncoding ?? "").Trim().ToLowerInvariant())
            {
                case "base64": decoder = new Base64Decoder(); break;
                case "quoted-printable": decoder = new QuotedPrintableDecoder(); break;
                case "x-uuencode":
                case "uuencode": decoder = new UUDecoder(); break;
            }

            byte[] bytes = data;
            if (decoder != null)
            {
                bytes = new byte[decoder.EstimateOutputLength(length)];
                length = decoder.Decode(data, 0, length, bytes);
            }

            if (!string.IsNullOrEmpty(charset))
            {
                try { return System.Text.Encoding.GetEncoding(charset.Trim()).GetString(bytes, 0, length); }
                catch (ArgumentException) { }
                catch (NotSupportedException) { }
            }
            try { return new System.Text.UTF8Encoding(false, true).GetString(bytes, 0, length); }
            catch (ArgumentException) { return System.Text.Encoding.GetEncoding(28591).GetString(bytes, 0, length); }
        }
    }
}

using System;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace Evvelio.Util
{
    /// <summary>
    /// Small helpers shared by the mail clients: name comparison, number parsing, IMAP mailbox
    /// name decoding (RFC 3501 modified UTF-7), address choice and RFC 2047 header text decoding.
    /// </summary>
    public static class Tools
    {
        /// <summary>True when both strings are equal, ignoring case.</summary>
        public static bool Compare(string a, string b)
        {
            return string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
        }

        public static bool ToInt(string text, out int value)
        {
            return int.TryParse(text == null ? null : text.Trim(), System.Globalization.NumberStyles.Integer,
                System.Globalization.CultureInfo.InvariantCulture, out value);
        }

        public static IPAddress GetFirstIPv4Address(IPAddress[] addresses)
        {
            if (addresses != null)
                foreach (IPAddress a in addresses)
                    if (a.AddressFamily == AddressFamily.InterNetwork)
                        return a;
            return null;
        }

        /// <summary>
        /// Decodes an IMAP mailbox name: "&amp;...-" runs are modified base64 of UTF-16BE ("&amp;-"
        /// is "&amp;"); other characters are taken as bytes and decoded with the given charset, so a
        /// server that sends raw 8-bit names is read too.
        /// </summary>
        public static string FromModifiedUTF7(string text, string charset)
        {
            if (string.IsNullOrEmpty(text))
                return text;

            System.Text.Encoding raw;
            try { raw = System.Text.Encoding.GetEncoding(string.IsNullOrEmpty(charset) ? "UTF-8" : charset); }
            catch (ArgumentException) { raw = System.Text.Encoding.UTF8; }

            StringBuilder res = new StringBuilder();
            System.Collections.Generic.List<byte> plain = new System.Collections.Generic.List<byte>();
            int i = 0;
            while (i < text.Length)
            {
                int end = text[i] == '&' ? text.IndexOf('-', i + 1) : -1;
                if (end < 0)
                {
                    plain.Add((byte)text[i]);
                    i++;
                    continue;
                }
                res.Append(raw.GetString(plain.ToArray()));
                plain.Clear();
                if (end == i + 1)
                    res.Append('&');
                else
                {
                    string b64 = text.Substring(i + 1, end - i - 1).Replace(',', '/');
                    b64 = b64.PadRight(b64.Length + (4 - b64.Length % 4) % 4, '=');
                    byte[] utf16 = Convert.FromBase64String(b64);
                    res.Append(System.Text.Encoding.BigEndianUnicode.GetString(utf16, 0, utf16.Length & ~1));
                }
                i = end + 1;
            }
            res.Append(raw.GetString(plain.ToArray()));
            return res.ToString();
        }

        /// <summary>
        /// Decodes RFC 2047 encoded words ("=?charset?B|Q?...?=") in a header value; the work is
        /// done by MimeKit. Text without encoded words comes back unchanged.
        /// </summary>
        public static string DecodeText(string text)
        {
            if (string.IsNullOrEmpty(text))
                return text;
            try
            {
                byte[] bytes = System.Text.Encoding.UTF8.GetBytes(text);
                return MimeKit.Utils.Rfc2047.DecodeText(bytes);
            }
            catch (Exception e)
            {
                throw new DecodeException("Cannot decode text: " + e.Message, e);
            }
        }
    }

    /// <summary>Thrown by Tools.DecodeText when a text cannot be decoded.</summary>
    public class DecodeException : Exception
    {
        public DecodeException(string message) : base(message) { }

        public DecodeException(string message, Exception innerException) : base(message, innerException) { }
    }
}

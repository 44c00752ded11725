/*
 * Sends one message file over one SMTP session per call. Send checks its arguments and reads the
 * whole file before it opens any connection. It then runs the session in order: greeting, EHLO, an
 * optional STARTTLS upgrade followed by a fresh EHLO, optional authentication, the envelope, DATA
 * and QUIT. Command writes a line and Read gathers the reply through ReadLine. ReadLine draws
 * bytes from a shared buffer whose position survives between calls, so bytes that arrive after one
 * reply line are kept for the next. Connect resets that buffer, and the finally block in Send
 * closes and drops the stream.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using Evvelio.Net.Security.Ssl;
using Evvelio.Util;

namespace Evvelio.Net.Mail.Smtp
{
    /// <summary>
    /// SMTP client (RFC 5321): sends a ready message file (.eml) to recipients. TLS from the start
    /// with SecurityMode.Ssl, otherwise STARTTLS when the server offers it; AUTH PLAIN or LOGIN
    /// when a user name is set. Errors come as SmtpException.
    /// </summary>
    public class SmtpClient
    {
        /// <summary>
        /// Set by Connect and cleared when Send finishes; Command, Read and ReadLine need it set.
        /// </summary>
        private SecureNetworkStream stream;
        private readonly List<byte> line = new List<byte>();
        private byte[] buffer = new byte[4096];
        /// <summary>
        /// The unread bytes are buffer[bufferPos..bufferLen); when the two are equal the buffer is
        /// empty and ReadLine refills it.
        /// </summary>
        private int bufferPos, bufferLen;

        public SmtpClient()
        {
            // 60000 ms is one minute per reply; Connect applies it as the socket's ReceiveTimeout,
            // so a change takes effect at the next Send.
            Timeout = 60000;
        }

        public ServerInfo Host { get; set; }

        public string Username { get; set; }

        public string Password { get; set; }

        /// <summary>Milliseconds to wait for each reply.</summary>
        public int Timeout { get; set; }

        public void Send(Address from, AddressCollection to, string emlFile)
        {
            // Failures found before any server contact carry reply code 0.
            if (from == null || string.IsNullOrEmpty(from.MailboxName))
                throw new SmtpException(SmtpException.Errors.NullFromAddress, 0, "No sender address.");
            if (to == null || to.Count == 0)
                throw new SmtpException(SmtpException.Errors.OtherError, 0, "No recipient.");

            byte[] content;
            // The whole file is loaded into memory first, so an unreadable file fails with no
            // network traffic.
            try { content = File.ReadAllBytes(emlFile); }
            catch (Exception e) { throw new SmtpException(SmtpException.Errors.ContentNotLoaded, 0, "Cannot read " + emlFile, e); }
            if (content.Length == 0)
                throw new SmtpException(SmtpException.Errors.NullOrEmptyBodyContent, 0, "Empty message.");

            // Connect runs before the try, so its HostUnreachable error reaches the caller
            // unwrapped and the finally never runs with stream unset.
            Connect();
            try
            {
                Expect(220, Read());
                List<string> ext = Hello();

                // A connection that is already TLS (Ssl mode) skips the upgrade; otherwise the
                // upgrade happens only when an extension line matches STARTTLS through
                // Tools.Compare.
                if (!stream.IsSecure && ext.Exists(e => Tools.Compare(e, "STARTTLS")))
                {
                    Expect(220, Command("STARTTLS"));
                    SecurityOptions options = new SecurityOptions(SecureProtocol.TLS1);
                    options.CommonName = Host.Host;
                    stream.ChangeSecurityProtocol(options);
                    // Extensions from before the upgrade are discarded and asked for again, so
                    // AUTH mechanisms offered only over TLS are seen.
                    ext = Hello();
                }

                if (!string.IsNullOrEmpty(Username))
                    Authenticate(ext);

                Expect(250, Command("MAIL FROM:<" + Mailbox(from) + ">"));
                foreach (Address a in to)
                {
                    // 250 and 251 accept the recipient and 452 means too many; any other code goes
                    // to Expect, which then throws SmtpError.
                    Reply r = Command("RCPT TO:<" + Mailbox(a) + ">");
                    if (r.Code == 452)
                        throw new SmtpException(SmtpException.Errors.TooManyRecipients, r.Code, r.Text);
                    if (r.Code != 250 && r.Code != 251)
                        Expect(250, r);
                }
                Expect(354, Command("DATA"));
                // The whole block, ending in ".", is written at once, and the server confirms with
                // 250 after the final line.
                byte[] data = ToDataBlock(content);
                stream.Write(data, 0, data.Length);
                Expect(250, Read());
                // A failed QUIT is ignored because the message has already been accepted.
                try { Command("QUIT"); }
                catch (SmtpException) { }
            }
            catch (SmtpException)
            {
                // SmtpExceptions pass through unchanged so their Error and ResponseCode are kept;
                // others, such as the IOException from ReadLine, become ConnectionError.
                throw;
            }
            catch (Exception e)
            {
                throw new SmtpException(SmtpException.Errors.ConnectionError, 0, "Connection error: " + e.Message, e);
            }
            finally
            {
                stream.Close();
                stream = null;
            }
        }

        private void Connect()
        {
            if (Host == null || string.IsNullOrEmpty(Host.Host))
                throw new SmtpException(SmtpException.Errors.HostUnreachable, 0, "No host.");
            SecureSocket socket = null;
            try
            {
                IPAddress address = Tools.GetFirstIPv4Address(Dns.GetHostEntry(Host.Host).AddressList);
                // Only Ssl starts TLS at connect time; None and STARTTLS begin as plain
                // connections.
                SecurityOptions options = new SecurityOptions(Host.Security == ServerInfo.SecurityMode.Ssl ? SecureProtocol.TLS1 : SecureProtocol.None);
                options.CommonName = Host.Host;
                socket = new SecureSocket(address.AddressFamily, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp, options);
                socket.Connect(new IPEndPoint(address, Host.Port));
                socket.ReceiveTimeout = Timeout;
                stream = new SecureNetworkStream(socket, true);
                // Resetting the buffer keeps leftover bytes from an earlier session out of this
                // one.
                bufferPos = bufferLen = 0;
            }
            catch (Exception e)
            {
                if (socket != null)
                    socket.Close();
                throw new SmtpException(SmtpException.Errors.HostUnreachable, 0, "Cannot connect to " + Host.Host + ": " + e.Message, e);
            }
        }

        /// <summary>EHLO (HELO when refused); returns the extension keywords offered.</summary>
        private List<string> Hello()
        {
            string name = Dns.GetHostName();
            Reply r = Command("EHLO " + name);
            List<string> ext = new List<string>();
            // When EHLO is refused, the HELO fallback returns no extensions, so STARTTLS is not
            // tried and Authenticate falls back to LOGIN.
            if (r.Code != 250)
            {
                Expect(250, Command("HELO " + name));
                return ext;
            }
            // Each reply line is kept after the code; "250-STARTTLS" yields "STARTTLS". The first
            // line's greeting text is kept as well.
            foreach (string l in r.Lines)
                ext.Add(l.Trim());
            return ext;
        }

        private void Authenticate(List<string> ext)
        {
            // Names are padded with spaces so Contains matches whole words: "AUTH PLAIN LOGIN"
            // becomes " PLAIN LOGIN ", which contains " PLAIN ".
            string mechanisms = "";
            foreach (string e in ext)
                if (e.StartsWith("AUTH", StringComparison.OrdinalIgnoreCase) && e.Length > 4)
                    mechanisms += " " + e.Substring(5).ToUpperInvariant() + " ";

            Reply r;
            // PLAIN sends NUL, user name, NUL and password, Base64-encoded, in one round trip.
            if (mechanisms.Contains(" PLAIN "))
                r = Command("AUTH PLAIN " + Base64("\0" + Username + "\0" + Password));
            else
            {
                // LOGIN answers each 334 prompt in turn; if any step returns another code, the
                // later steps are skipped and that code is checked below.
                r = Command("AUTH LOGIN");
                if (r.Code == 334)
                    r = Command(Base64(Username));
                if (r.Code == 334)
                    r = Command(Base64(Password));
            }
            // 530, 534 and 535 are reported as bad credentials; any other code except 235 becomes
            // SmtpError.
            if (r.Code == 535 || r.Code == 534 || r.Code == 530)
                throw new SmtpException(SmtpException.Errors.InvalidCredentials, r.Code, r.Text);
            Expect(235, r);
        }

        private static string Mailbox(Address a)
        {
            // An address with no host is sent as the bare mailbox name.
            return string.IsNullOrEmpty(a.Host) ? a.MailboxName : a.MailboxName + "@" + a.Host;
        }

        private static string Base64(string text)
        {
            return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(text));
        }

        /// <summary>The message as DATA sends it: CRLF line ends, lines starting with "." doubled, ".".</summary>
        private static byte[] ToDataBlock(byte[] content)
        {
            // The 64 extra bytes leave room for added CRs, doubled dots and the terminator.
            MemoryStream ms = new MemoryStream(content.Length + 64);
            bool lineStart = true;
            for (int i = 0; i < content.Length; i++)
            {
                byte b = content[i];
                // Dot-stuffing: ".x\n" becomes "..x\r\n".
                if (lineStart && b == '.')
                    ms.WriteByte((byte)'.');
                // A bare LF gets a CR in front of it ("a\nb" becomes "a\r\nb"); an existing CRLF
                // is left as it is.
                if (b == '\n' && (i == 0 || content[i - 1] != '\r'))
                    ms.WriteByte((byte)'\r');
                ms.WriteByte(b);
                lineStart = b == '\n';
            }
            // Content without a final newline gets one, so "abc" ends as "abc\r\n.\r\n".
            if (!lineStart)
                ms.Write(new byte[] { 13, 10 }, 0, 2);
            ms.Write(new byte[] { (byte)'.', 13, 10 }, 0, 3);
            return ms.ToArray();
        }

        private static void Expect(int code, Reply r)
        {
            // Only an exact match passes; a multi-line reply carries the code of its last line.
            if (r.Code != code)
                throw new SmtpException(SmtpException.Errors.SmtpError, r.Code, r.Text);
        }

        private Reply Command(string command)
        {
            // Each command is one round trip: the command plus CRLF goes out in UTF-8, then one
            // full reply is read.
            byte[] data = System.Text.Encoding.UTF8.GetBytes(command + "\r\n");
            stream.Write(data, 0, data.Length);
            return Read();
        }

        /// <summary>Reads a reply: lines "250-..." up to the last "250 ...".</summary>
        private Reply Read()
        {
            Reply r = new Reply();
            while (true)
            {
                string l = ReadLine();
                int code;
                // The code comes from the first three characters; a shorter line, or one whose
                // first three characters are not a number, throws with code 0.
                if (l.Length < 3 || !Tools.ToInt(l.Substring(0, 3), out code))
                    throw new SmtpException(SmtpException.Errors.SmtpError, 0, "Bad reply: " + l);
                r.Code = code;
                // Text starts after the code and its separator: "250-SIZE 1000" gives "SIZE 1000".
                string text = l.Length > 4 ? l.Substring(4) : "";
                r.Lines.Add(text);
                r.Text = (r.Text == null ? "" : r.Text + " ") + text;
                // A '-' in the fourth position continues the reply; a space, or a bare "250", ends
                // it.
                if (l.Length < 4 || l[3] != '-')
                    return r;
            }
        }

        private string ReadLine()
        {
            line.Clear();
            while (true)
            {
                if (bufferPos == bufferLen)
                {
                    // A read of zero bytes means the server closed the connection, and the
                    // resulting IOException is wrapped as ConnectionError by Send.
                    bufferLen = stream.Read(buffer, 0, buffer.Length);
                    bufferPos = 0;
                    if (bufferLen <= 0)
                        throw new IOException("Connection closed by the server.");
                }
                byte b = buffer[bufferPos++];
                // LF ends the line and TrimEnd drops the CR; bytes after the LF stay buffered for
                // the next call.
                if (b == '\n')
                    return System.Text.Encoding.UTF8.GetString(line.ToArray()).TrimEnd('\r');
                line.Add(b);
            }
        }

        /// <summary>
        /// Code comes from the last line, Text joins all lines with spaces, and Lines keeps them
        /// one by one.
        /// </summary>
        private class Reply
        {
            public int Code;
            public string Text;
            public List<string> Lines = new List<string>();
        }
    }
}

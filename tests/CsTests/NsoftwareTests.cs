// Tests of 014_nsoftware (nsoftware.BribeNex): Mime decode and encode, Netcode quoted-printable
// and base64, Htmlmailer HTML to text, Ipport line framing, Icmpport echo, Dns status, Xmlp
// parsing and the runtime-key check.
//
// Every component's constructor runs the runtime-key check, which refuses the placeholder key
// the mail client passes and shows its evaluation notice as a modal MessageBox. The fixture
// closes such boxes from Application.Idle (as a user would), so the tests do not block; with no
// X display it starts an Xvfb for this process.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using nsoftware.BribeNex;
using Xunit;

namespace CsTests
{
    public static class NsoftwareNotices
    {
        /// <summary>
        /// Counts every modal form the Idle handler has closed; a test reads it before and after
        /// creating a component to see that a notice was shown and dismissed.
        /// </summary>
        public static int Closed;
        /// <summary>
        /// Makes Hook run its body once per process, although every NsoftwareTests instance calls
        /// it from its constructor.
        /// </summary>
        private static bool hooked;

        public static void Hook()
        {
            // A second call returns here, so the Idle handler is added only once and a second Xvfb
            // is not started.
            if (hooked) return;
            hooked = true;
            if (string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")))
            {
                // The Xvfb ends when this test process does.
                int self = Process.GetCurrentProcess().Id;
                // The display number comes from the process id, so test processes running at the
                // same time tend to pick different displays; for pid 12345 it is 90 + 45, giving
                // ":135".
                string display = ":" + (90 + self % 100);
                // The shell starts Xvfb in the background, then checks once a second with kill -0
                // whether this test process still exists, and kills Xvfb once it is gone.
                string script = "Xvfb " + display + " -nolisten tcp & x=$!; while kill -0 " + self + " 2>/dev/null; do sleep 1; done; kill $x";
                Process.Start(new ProcessStartInfo("sh", "-c '" + script + "'") { UseShellExecute = false });
                // Gives Xvfb a moment to start listening before DISPLAY points Windows Forms at
                // it.
                System.Threading.Thread.Sleep(1500);
                Environment.SetEnvironmentVariable("DISPLAY", display);
            }
            // Idle fires when the message loop of a modal box has drained its queue, so each
            // evaluation notice is closed soon after it appears and the constructor that showed it
            // returns.
            Application.Idle += (s, e) =>
            {
                // ToList takes a snapshot, so closing a form does not change Application.OpenForms
                // while it is being enumerated; only modal forms are closed and counted.
                foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                    if (form.Modal) { Closed++; form.Close(); }
            };
        }
    }

    /// <summary>
    /// Tests in one xUnit collection run one after another, so only one component's notice is open
    /// at a time and Closed is not raised by another test mid-check.
    /// </summary>
    [Collection("Nsoftware")]
    public class NsoftwareTests
    {
        private const string Key = "YOUR_BRIBENEX_RUNTIME_LICENSE";

        // Made by Python's email package (EmailMessage: set_content, add_alternative,
        // add_attachment; as_string with policy SMTP).
        private const string PythonEml =
            "From: Anna <anna@example.org>\r\nTo: bob@example.org\r\nSubject: Test\r\nMIME-Version: 1.0\r\n" +
            "Content-Type: multipart/mixed; boundary=\"===============5430864611646727472==\"\r\n\r\n" +
            "--===============5430864611646727472==\r\n" +
            "Content-Type: multipart/alternative;\r\n boundary=\"===============6548174078110832671==\"\r\n\r\n" +
            "--===============6548174078110832671==\r\n" +
            "Content-Type: text/plain; charset=\"utf-8\"\r\nContent-Transfer-Encoding: base64\r\n\r\n" +
            "R3LDvMOfZSBhdXMgS8O2bG4gPSAxMDAlClp3ZWl0ZSBaZWlsZQo=\r\n\r\n" +
            "--===============6548174078110832671==\r\n" +
            "Content-Type: text/html; charset=\"utf-8\"\r\nContent-Transfer-Encoding: 7bit\r\nMIME-Version: 1.0\r\n\r\n" +
            "<html><body><p>Gr&uuml;&szlig;e <b>HTML</b></p></body></html>\r\n\r\n" +
            "--===============6548174078110832671==--\r\n\r\n" +
            "--===============5430864611646727472==\r\n" +
            "Content-Type: application/octet-stream\r\nContent-Transfer-Encoding: base64\r\n" +
            "Content-Disposition: attachment; filename=\"data.bin\"\r\nMIME-Version: 1.0\r\n\r\n" +
            "AAECAwQFBgcICQoLDA0ODxAREhMUFRYXGBkaGxwdHh8gISIjJCUmJygpKissLS4vMDEyMzQ1Njc4\r\n" +
            "OTo7PD0+P0BBQkNERUZHSElKS0xNTk9QUVJTVFVWV1hZWltcXV5fYGFiY2RlZmdoaWprbG1ub3Bx\r\n" +
            "cnN0dXZ3eHl6e3x9fn+AgYKDhIWGh4iJiouMjY6PkJGSk5SVlpeYmZqbnJ2en6ChoqOkpaanqKmq\r\n" +
            "q6ytrq+wsbKztLW2t7i5uru8vb6/wMHCw8TFxsfIycrLzM3Oz9DR0tPU1dbX2Nna29zd3t/g4eLj\r\n" +
            "5OXm5+jp6uvs7e7v8PHy8/T19vf4+fr7/P3+/wABAgMEBQYHCAkKCwwNDg8QERITFBUWFxgZGhsc\r\n" +
            "HR4fICEiIyQlJicoKSorLC0uLzAxMjM0NTY3ODk6Ozw9Pj9AQUJDREVGR0hJSktMTU5PUFFSU1RV\r\n" +
            "VldYWVpbXF1eX2BhYmNkZWZnaGlqa2xtbm9wcXJzdHV2d3h5ent8fX5/gIGCg4SFhoeIiYqLjI2O\r\n" +
            "j5CRkpOUlZaXmJmam5ydnp+goaKjpKWmp6ipqqusra6vsLGys7S1tre4ubq7vL2+v8DBwsPExcbH\r\n" +
            "yMnKy8zNzs/Q0dLT1NXW19jZ2tvc3d7f4OHi4+Tl5ufo6err7O3u7/Dx8vP09fb3+Pn6+/z9/v8=\r\n\r\n" +
            "--===============5430864611646727472==--\r\n";

        /// <summary>
        /// Casting to byte wraps, so the 512 bytes run 0 to 255 twice (i = 256 gives 0); the base64
        /// attachment in PythonEml is expected to decode to exactly these bytes.
        /// </summary>
        private static readonly byte[] AttachmentBytes = Enumerable.Range(0, 512).Select(i => (byte)i).ToArray();

        public NsoftwareTests()
        {
            NsoftwareNotices.Hook();
        }

        [Fact]
        public void RuntimeKeyCheckRefusesPlaceholderKeyAndGoesOn()
        {
            // Closed is read before the constructor, because the notice box is closed from Idle
            // while the constructor is still running.
            int before = NsoftwareNotices.Closed;
            Netcode netcode = new Netcode(Key);
            // The notice was shown and closed, and the component still works afterwards, as the
            // base64 of "ok" below shows.
            Assert.True(NsoftwareNotices.Closed > before);
            netcode.Format = NetcodeFormats.fmtBase64;
            netcode.DecodedData = "ok";
            netcode.EncodeToString();
            // Trim drops any line ending the encoder appends after the encoded text.
            Assert.Equal("b2s=", netcode.EncodedData.Trim());
        }

        [Fact]
        public void MimeDecodesMessageFromPythonEmail()
        {
            string file = Path.Combine(Path.GetTempPath(), "nsoftware-" + Guid.NewGuid().ToString("N") + ".eml");
            File.WriteAllText(file, PythonEml, Encoding.ASCII);
            try
            {
                Mime mime = new Mime(Key);
                mime.Message = file;
                mime.DecodeFromFile();
                Assert.Equal("multipart/mixed", mime.ContentType);
                // Only the two top-level parts are counted; the multipart/alternative part is not
                // split into its own parts here.
                Assert.Equal(2, mime.PartCount);
                Assert.Equal("multipart/alternative", mime.PartContentType[0]);
                Assert.Equal("application/octet-stream", mime.PartContentType[1]);
                Assert.Equal("attachment", mime.PartContentDisposition[1]);
                Assert.Equal("data.bin", mime.PartFilename[1]);
                // The attachment's base64 lines are joined and decoded into the original 512
                // bytes.
                Assert.Equal(AttachmentBytes, mime.PartDecodedStringB[1]);

                // The nested part is decoded the way the mail client does it: its body with a
                // Content-Type header rebuilt from the part's attributes.
                Mime inner = new Mime(Key);
                // Part 0's header attributes (for this message, the inner boundary) are appended
                // to the rebuilt header, which the inner Mime needs to find the two alternatives
                // in the body.
                inner.MessageHeaders = "Content-Type: multipart/alternative; " + mime.PartContentTypeAttr[0];
                inner.Message = mime.PartDecodedString[0];
                inner.DecodeFromString();
                Assert.Equal(2, inner.PartCount);
                Assert.Equal("text/plain", inner.PartContentType[0]);
                Assert.Contains("utf-8", inner.PartContentTypeAttr[0]);
                // The text part was base64 in the message; its bytes are decoded here as UTF-8,
                // and its "\n" line ends stay as they were.
                Assert.Equal("Grüße aus Köln = 100%\nZweite Zeile\n", Encoding.UTF8.GetString(inner.PartDecodedStringB[0]));
                Assert.Equal("text/html", inner.PartContentType[1]);
                // TrimEnd removes the line break that stands before the closing boundary in the
                // message.
                Assert.Equal("<html><body><p>Gr&uuml;&szlig;e <b>HTML</b></p></body></html>", inner.PartDecodedString[1].TrimEnd());
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void IcmpportReadsTheEchoReplyOfLocalhost()
        {
            var replies = new List<string>();
            using (Icmpport icmp = new Icmpport(Key))
            {
                // Message type 0 is the ICMP echo reply; each reply adds its type and data to the
                // list.
                icmp.OnDataIn += (s, e) => replies.Add(e.MessageType + " " + e.MessageData);
                icmp.RemoteHost = "127.0.0.1";
                icmp.Active = true;
                icmp.DataToSendB = Encoding.ASCII.GetBytes("ping");
                // Sends bytes 0 to 3 of "ping pong", that is "ping" again, so both replies carry
                // the same data.
                icmp.SetDataToSend(Encoding.ASCII.GetBytes("ping pong"), 0, 4);
            }
            // Both replies are expected once the using block has disposed the component.
            Assert.Equal(new[] { "0 ping", "0 ping" }, replies);
        }

        [Fact]
        public void DnsKeepsTheServersErrorAndRefusesAFourthRecordSource()
        {
            // A local server answers each query as "name error" (3) with no records.
            var server = new System.Net.Sockets.UdpClient(new System.Net.IPEndPoint(System.Net.IPAddress.Loopback, 0));
            // Answers exactly one query: setting bit 0x80 of byte 2 marks it as a response, and
            // 0x83 in byte 3 sets "recursion available" with response code 3, per the DNS header
            // layout.
            var answer = System.Threading.Tasks.Task.Run(() =>
            {
                var from = new System.Net.IPEndPoint(System.Net.IPAddress.Any, 0);
                byte[] query = server.Receive(ref from);
                query[2] |= 0x80;
                query[3] = 0x83;
                server.Send(query, query.Length, from);
            });
            using (Dns dns = new Dns(Key))
            {
                dns.DNSServer = "127.0.0.1";
                // Port 0 above let the system choose a free port; the component is pointed at that
                // port.
                dns.DNSPort = ((System.Net.IPEndPoint)server.Client.LocalEndPoint).Port;
                dns.Timeout = 10;
                dns.Query("nothing.example");
                // StatusCode carries the server's response code 3 rather than an error of the
                // component.
                Assert.Equal(3, dns.StatusCode);
                // The enum value 3 is refused with the component's own exception type.
                Assert.Throws<BribeNexDnsException>(() => dns.RecordSource = (DnsRecordSources)3);
            }
            // Waits for the answering task so the socket is not closed while it may still be
            // sending.
            answer.Wait();
            server.Close();
        }

        [Fact]
        public void XmlpIgnoresAnUnknownElementPrefixWhenToldTo()
        {
            var elements = new List<string>();
            Xmlp xml = new Xmlp(Key);
            // The prefix q is not declared in the input; with this setting the element is still
            // reported, under its local name.
            xml.Config("IgnoreBadElementPrefixes=true");
            xml.OnStartElement += (s, e) => elements.Add(e.Element);
            xml.Input("<list><q:item/></list>");
            Assert.Equal(new[] { "list", "item" }, elements);
        }

        [Fact]
        public void XmlpReportsAnElementsAttributes()
        {
            var attributes = new List<string>();
            Xmlp xml = new Xmlp(Key);
            // Attributes are read inside the start-element event, while AttrCount and the 1-based
            // AttrName and AttrValue describe the current element.
            xml.OnStartElement += (s, e) => { for (int i = 1; i <= xml.AttrCount; i++) attributes.Add(xml.AttrName[i] + "=" + xml.AttrValue[i]); };
            xml.Input("<list xmlns:q='urn:q'><item id='1' q:kind='a'/></list>");
            // The xmlns:q declaration on list is not listed, and q:kind is reported by its local
            // name.
            Assert.Equal(new[] { "id=1", "kind=a" }, attributes);
        }

        [Fact]
        public void MimeEncodesAndDecodesTheSameParts()
        {
            string attachment = Path.Combine(Path.GetTempPath(), "nsoftware-" + Guid.NewGuid().ToString("N") + ".bin");
            File.WriteAllBytes(attachment, AttachmentBytes);
            try
            {
                Mime mime = new Mime(Key);
                // Without headers in Message, DecodeFromString on the result would have no
                // top-level Content-Type to split the parts by.
                mime.Config("IncludeHeaders=True");
                mime.PartCount = 2;
                mime.Boundary = Guid.NewGuid().ToString();
                // The second line is longer than 76 characters, so quoted-printable encoding has
                // to break it with soft line breaks.
                mime.PartDecodedStringB[0] = Encoding.UTF8.GetBytes("Grüße = 100%\r\nmit einer sehr langen Zeile, die länger als sechsundsiebzig Zeichen ist, damit sie umbrochen wird.");
                mime.PartEncoding[0] = MimePartEncodings.peQuotedPrintable;
                mime.PartContentType[0] = "text/plain";
                mime.PartContentTypeAttr[0] = "charset=utf-8";
                // The attachment is read from the file at encode time rather than given as bytes.
                mime.PartDecodedFile[1] = attachment;
                mime.PartEncoding[1] = MimePartEncodings.peBase64;
                mime.PartContentType[1] = "application/octet-stream";
                mime.PartContentDisposition[1] = "attachment";
                mime.PartContentDispositionAttr[1] = "filename=\"data.bin\"";
                mime.EncodeToString();
                string eml = mime.Message;
                Assert.Contains("quoted-printable", eml);
                // "=" in the text becomes "=3D", showing that part 0 was encoded as
                // quoted-printable.
                Assert.Contains("=3D 100%", eml);

                Mime decoded = new Mime(Key);
                decoded.Message = eml;
                decoded.DecodeFromString();
                Assert.Equal(2, decoded.PartCount);
                Assert.Equal("text/plain", decoded.PartContentType[0]);
                Assert.Equal(MimePartEncodings.peQuotedPrintable, decoded.PartEncoding[0]);
                // Comparing as text shows that soft line breaks and the escaped "=" are undone by
                // decoding.
                Assert.Equal(Encoding.UTF8.GetString(mime.PartDecodedStringB[0]), Encoding.UTF8.GetString(decoded.PartDecodedStringB[0]));
                Assert.Equal("attachment", decoded.PartContentDisposition[1]);
                Assert.Equal("data.bin", decoded.PartFilename[1]);
                Assert.Equal(AttachmentBytes, decoded.PartDecodedStringB[1]);
            }
            finally
            {
                File.Delete(attachment);
            }
        }

        [Theory]
        [InlineData(NetcodeFormats.fmtQP, "Gr=C3=BC=C3=9Fe =3D 100%")]
        [InlineData(NetcodeFormats.fmtBase64, "R3LDvMOfZSA9IDEwMCU=")]
        public void NetcodeEncodesAndDecodes(NetcodeFormats format, string encoded)
        {
            byte[] text = Encoding.UTF8.GetBytes("Grüße = 100%");
            Netcode netcode = new Netcode(Key);
            netcode.Format = format;
            netcode.DecodedDataB = text;
            netcode.EncodeToString();
            // In UTF-8, ü is the bytes C3 BC and ß is C3 9F, which is why those codes appear in
            // the quoted-printable case; the trailing CR and LF the encoder may add are trimmed.
            Assert.Equal(encoded, netcode.EncodedData.TrimEnd('\r', '\n'));

            Netcode back = new Netcode(Key);
            back.Format = format;
            back.EncodedData = netcode.EncodedData;
            back.DecodeToString();
            // Decoding the unmodified EncodedData gives back the original bytes for either format.
            Assert.Equal(text, back.DecodedDataB);
        }

        [Fact]
        public void MimeTakesAnAttachedFilesTypeFromItsExtension()
        {
            string file = Path.Combine(Path.GetTempPath(), "nsoftware-" + Guid.NewGuid().ToString("N") + ".jpg");
            File.WriteAllBytes(file, AttachmentBytes);
            try
            {
                Mime mime = new Mime(Key);
                mime.PartCount = 1;
                mime.PartDecodedFile[0] = file;
                // Setting the file alone fills in the content type from the .jpg extension, as
                // "image/jpg" and not "image/jpeg".
                Assert.Equal("image/jpg", mime.PartContentType[0]);
            }
            finally
            {
                File.Delete(file);
            }
        }

        // Connects an Ipport to a local server that sends the given bytes, and returns the
        // chunks of its DataIn events.
        private static List<string> IpportReceives(byte[] sent, int expectedChunks, Action<Ipport> setUp)
        {
            // Port 0 lets the system pick a free loopback port, read back below for Connect.
            var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            var server = System.Threading.Tasks.Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                {
                    // All bytes are sent at once, so any splitting into chunks comes from the
                    // Ipport's line framing, not from the server.
                    client.GetStream().Write(sent, 0, sent.Length);
                    // Holds the connection open until the client closes it.
                    client.GetStream().ReadTimeout = 5000;
                    // Read returns when the client closes the connection; a timeout after 5
                    // seconds raises IOException, which is swallowed so the server task still
                    // ends.
                    try { client.GetStream().Read(new byte[1], 0, 1); } catch (IOException) { }
                }
            });
            var chunks = new List<string>();
            using (Ipport port = new Ipport(Key))
            {
                port.OnDataIn += (s, e) => chunks.Add(Encoding.ASCII.GetString(e.TextB));
                // setUp runs before Connect, so settings such as SingleLineMode are in effect for
                // the connection.
                setUp(port);
                port.Timeout = 10;
                port.Connect("127.0.0.1", ((System.Net.IPEndPoint)listener.LocalEndpoint).Port);
                Stopwatch watch = Stopwatch.StartNew();
                // DataIn events are raised only while DoEvents is called; the loop stops once the
                // expected number of chunks arrived, or after 5 seconds with what was collected.
                while (chunks.Count < expectedChunks && watch.ElapsedMilliseconds < 5000)
                    port.DoEvents();
            }
            // The port is already disposed here, closing the connection and so releasing the
            // server's blocking Read before the task is awaited.
            listener.Stop();
            server.Wait();
            return chunks;
        }

        [Fact]
        public void IpportSplitsLinesInSingleLineModeSetBeforeConnect()
        {
            // Each CRLF-ended line comes as its own event, with the line end removed.
            List<string> lines = IpportReceives(Encoding.ASCII.GetBytes("one\r\ntwo\r\n"), 2, port => port.SingleLineMode = true);
            Assert.Equal(new[] { "one", "two" }, lines);
        }

        [Fact]
        public void IpportDeliversALineAsLongAsMaxLineLength()
        {
            byte[] sent = Encoding.ASCII.GetBytes(new string('x', 3000) + "\n");
            List<string> chunks = IpportReceives(sent, 2, port => { port.EOL = "\n"; port.Config("MaxLineLength=2049"); });
            // A line longer than MaxLineLength is cut: 3000 x's give a first chunk of 2049 and
            // then 3000 - 2049 = 951, with the "\n" end removed.
            Assert.Equal(new[] { 2049, 951 }, chunks.Select(c => c.Length));
        }

        [Fact]
        public void HtmlmailerTurnsHtmlIntoReadableText()
        {
            Htmlmailer mailer = new Htmlmailer(Key);
            mailer.MessageHTML = "<html><head><title>T</title><style>p {color:red}</style></head><body>" +
                "<p>Read   the <a href=\"http://example.org/news\">news</a>:</p>" +
                "<ul><li>first</li><li>second item</li></ul></body></html>";
            // The title and style are dropped, runs of spaces become one, the link's address
            // follows its text in parentheses, and each list item is a "- " line, with CRLF
            // between lines.
            Assert.Equal("Read the news (http://example.org/news):\r\n- first\r\n- second item", mailer.MessageText);
        }
    }
}

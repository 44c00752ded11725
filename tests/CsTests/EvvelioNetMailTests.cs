// Tests of 001_EvvelioNetMail (IMAP, POP3 and SMTP clients) against the local servers that
// .ci/mail-servers.sh starts on 127.0.0.1: dovecot (IMAP 1143 with STARTTLS, IMAPS 1993, POP3
// 1110, POP3S 1995) and aiosmtpd (SMTP 1025 with STARTTLS, SMTPS 1465), which delivers into the
// Maildir of the user "mailtest".
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Xml.Serialization;
using Evvelio.Net.Mail;
using Evvelio.Net.Mail.Imap;
using Evvelio.Net.Mail.POP;
using Evvelio.Net.Mail.Smtp;
using Evvelio.Util;
using Xunit;

namespace CsTests
{
    /// <summary>
    /// Shared by every test in EvvelioNetMailTests through IClassFixture, so its constructor runs
    /// once for the class and Dispose runs after the last test. It makes a scratch folder, sets the
    /// certificate check and offers helpers that write messages, send them and open logged-in
    /// clients.
    /// </summary>
    public class EvvelioNetMailFixture : IDisposable
    {
        public const string Server = "127.0.0.1";
        public const int ImapPort = 1143, ImapsPort = 1993, PopPort = 1110, PopsPort = 1995, SmtpPort = 1025, SmtpsPort = 1465;
        public const string User = "mailtest";
        public const string Password = "mail pass \"1";   // a space and a quote: LOGIN must quote it
        /// <summary>
        /// A fresh GUID in the name gives each fixture its own folder, so runs side by side do not
        /// share or delete each other's files.
        /// </summary>
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "evvelio-mail-" + Guid.NewGuid().ToString("N"));

        public EvvelioNetMailFixture()
        {
            Directory.CreateDirectory(Folder);
            // the servers' self-signed certificate is the one trusted
            byte[] pinned = File.ReadAllBytes("/etc/mail-test/cert.pem");
            // If the certificate file is missing, ReadAllBytes throws here and every test in the
            // class fails at setup.
            X509Certificate2 cert = new X509Certificate2(pinned);
            // The callback is process-wide. A certificate passes when its chain has no errors, or
            // when its hash string (SHA-1 hex) equals that of the file's certificate, so the
            // servers' self-signed certificate is accepted.
            ServicePointManager.ServerCertificateValidationCallback =
                (s, c, chain, errors) => errors == System.Net.Security.SslPolicyErrors.None || (c != null && c.GetCertHashString() == cert.GetCertHashString());
        }

        public void Dispose()
        {
            // Only IOException is swallowed, so a busy file does not fail the run; other errors,
            // such as UnauthorizedAccessException, still propagate.
            try { Directory.Delete(Folder, true); } catch (IOException) { }
        }

        public string WriteEml(string messageId, string subject, string body)
        {
            // A random file name, so each call makes a new file and never overwrites an earlier
            // one.
            string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".eml");
            // Every line ends in CRLF and the body gets one more CRLF at the end. Tests that
            // compare a body therefore expect a trailing "\r\n". The Message-ID is written as
            // given, so callers pass the bracketed form from NewId.
            File.WriteAllText(file, "From: Tester <tester@example.org>\r\nTo: mailtest@localhost\r\nSubject: " + subject +
                "\r\nMessage-ID: " + messageId + "\r\nMIME-Version: 1.0\r\nContent-Type: text/plain; charset=utf-8\r\n\r\n" + body + "\r\n");
            return file;
        }

        public void Send(string file, ServerInfo.SecurityMode mode, int port, string password = Password)
        {
            SmtpClient smtp = new SmtpClient();
            smtp.Host = new ServerInfo { Host = Server, Port = port, Security = mode };
            smtp.Username = User;
            smtp.Password = password;
            smtp.Send(new Address { MailboxName = "tester", Host = "example.org" },
                new AddressCollection { new Address { MailboxName = User, Host = "localhost" } }, file);
        }

        /// <summary>
        /// The trace handler is attached before Connect so the greeting and any STARTTLS exchange
        /// are recorded. TrimEnd drops the line ending, so entries compare as exact strings such as
        /// "TX: STARTTLS". The client comes back logged in, with no mailbox selected.
        /// </summary>
        public ImapClient Imap(int port = ImapPort, ServerInfo.SecurityMode mode = ServerInfo.SecurityMode.None, List<string> trace = null)
        {
            ImapClient imap = new ImapClient(true);
            imap.Host = new ServerInfo { Host = Server, Port = port, Security = mode };
            if (trace != null)
                imap.DataTrace += (s, a) => trace.Add(a.Data.TrimEnd());
            imap.Connect();
            imap.Login(User, Password);
            return imap;
        }

        /// <summary>
        /// Same steps as Imap without a trace: connect on the given port and security mode, then
        /// log in as User.
        /// </summary>
        public POPClient Pop(int port = PopPort, ServerInfo.SecurityMode mode = ServerInfo.SecurityMode.None)
        {
            POPClient pop = new POPClient();
            pop.Host = new ServerInfo { Host = Server, Port = port, Security = mode };
            pop.Connect();
            pop.Login(User, Password);
            return pop;
        }

        /// <summary>
        /// "N" gives 32 hex digits in angle brackets. Each message gets its own id, so header
        /// searches find only this test's message in the INBOX it shares with other tests and
        /// earlier runs.
        /// </summary>
        public static string NewId()
        {
            return "<" + Guid.NewGuid().ToString("N") + "@evvelio.test>";
        }
    }

    /// <summary>
    /// All tests deliver to the one "mailtest" account. They tell their messages apart by
    /// Message-ID and use mailbox names with random suffixes, so no test depends on what the others
    /// leave behind.
    /// </summary>
    public class EvvelioNetMailTests : IClassFixture<EvvelioNetMailFixture>
    {
        private readonly EvvelioNetMailFixture fx;

        public EvvelioNetMailTests(EvvelioNetMailFixture fixture)
        {
            fx = fixture;
        }

        private static MessageInfo FindById(ImapClient imap, string messageId)
        {
            // Searches the selected mailbox for the quoted id. NotNull comes first because
            // ListMessages gives null when nothing matches (see the POP test). Assert.Single then
            // fails on zero or several matches.
            List<MessageInfo> found = imap.ListMessages(new StringSearchCriteria("HEADER", "Message-ID \"" + messageId + "\""));
            Assert.NotNull(found);
            return Assert.Single(found);
        }

        [Fact]
        public void ImapConnectsPlainSslAndStartTlsAndLogsIn()
        {
            // Three cases: plain on 1143, implicit TLS on 1993, and plain on 1143 upgraded with
            // STARTTLS.
            foreach (var mode in new[] { Tuple.Create(EvvelioNetMailFixture.ImapPort, ServerInfo.SecurityMode.None),
                                         Tuple.Create(EvvelioNetMailFixture.ImapsPort, ServerInfo.SecurityMode.Ssl),
                                         Tuple.Create(EvvelioNetMailFixture.ImapPort, ServerInfo.SecurityMode.STARTTLS) })
            {
                List<string> trace = new List<string>();
                ImapClient imap = fx.Imap(mode.Item1, mode.Item2, trace);
                // Checks both ways: only STARTTLS mode sends the command, and the plain and Ssl
                // modes never do.
                Assert.Equal(mode.Item2 == ServerInfo.SecurityMode.STARTTLS, trace.Contains("TX: STARTTLS"));
                Assert.Equal(Evvelio.Net.Mail.Imap.ConnectionState.NonAuthenticated, imap.State);
                // A successful SELECT must report UIDVALIDITY, which shows the session is usable.
                Assert.True(imap.Select("INBOX").HasUIDValidity);
                imap.Logout();
                imap.Disconnect();
                // After Logout and Disconnect the client must be back in Idle.
                Assert.Equal(Evvelio.Net.Mail.Imap.ConnectionState.Idle, imap.State);
            }
        }

        [Fact]
        public void WrongPasswordIsRefusedByEachClient()
        {
            // Built by hand because fx.Imap would log in with the right password.
            ImapClient imap = new ImapClient(true);
            imap.Host = new ServerInfo { Host = EvvelioNetMailFixture.Server, Port = EvvelioNetMailFixture.ImapPort };
            imap.Connect();
            Assert.Throws<ImapException>(() => imap.Login(EvvelioNetMailFixture.User, "wrong"));
            imap.Disconnect();

            POPClient pop = new POPClient();
            pop.Host = new ServerInfo { Host = EvvelioNetMailFixture.Server, Port = EvvelioNetMailFixture.PopPort };
            pop.Connect();
            Assert.Throws<POPException>(() => pop.Login(EvvelioNetMailFixture.User, "wrong"));
            pop.Disconnect();

            string file = fx.WriteEml(EvvelioNetMailFixture.NewId(), "refused", "x");
            // Uses SMTPS on 1465, so the refusal comes from AUTH and not from TLS setup.
            SmtpException e = Assert.Throws<SmtpException>(() => fx.Send(file, ServerInfo.SecurityMode.Ssl, EvvelioNetMailFixture.SmtpsPort, "wrong"));
            Assert.Equal(SmtpException.Errors.InvalidCredentials, e.Error);
            // 535 is the SMTP reply for invalid authentication credentials.
            Assert.Equal(535, e.ResponseCode);
        }

        [Fact]
        public void SentMessageIsListedDownloadedFlaggedMovedAndDeletedByImap()
        {
            string id = EvvelioNetMailFixture.NewId();
            // "Moved" plus 8 hex digits, so the mailbox cannot clash with another run's.
            string box = "Moved" + Guid.NewGuid().ToString("N").Substring(0, 8);
            // The body's second line starts with a dot, which SMTP must dot-stuff on the way and
            // the server must unstuff. The asserts at 604 and 609 check that the line arrives
            // unchanged. This message goes over STARTTLS on 1025.
            fx.Send(fx.WriteEml(id, "Hello IMAP", "Body line\r\n.starts with a dot"), ServerInfo.SecurityMode.STARTTLS, EvvelioNetMailFixture.SmtpPort);

            ImapClient imap = fx.Imap();
            MailboxSelectionInfo info = imap.Select("INBOX");
            // The count is checked with >= 1 because the INBOX may hold mail from other tests.
            Assert.True(info.MessageCount >= 1 && info.HasNextUID);

            MessageInfo msg = FindById(imap, id);
            Assert.Equal("Hello IMAP", msg.Envelope.Subject);
            Assert.Equal("tester@example.org", msg.Envelope.From[0].MailboxName + "@" + msg.Envelope.From[0].Host);
            Assert.True(msg.Size > 0);
            // The trailing CRLF is the one WriteEml adds after the body.
            Assert.Equal("Body line\r\n.starts with a dot\r\n", imap.GetMessageBody(msg));

            string eml = Path.Combine(fx.Folder, "down.eml");
            imap.DownloadMessage(msg, eml);
            // The file must be exactly as long as the server's size, so the message is saved byte
            // for byte.
            Assert.Equal(msg.Size, new FileInfo(eml).Length);
            Assert.Contains("\r\n.starts with a dot", File.ReadAllText(eml));

            imap.SetFlags(msg, new[] { Flags.Flagged, Flags.Seen });
            // Masked to the two flags set, so other flags the server adds, such as Recent, do not
            // matter.
            Assert.Equal(Flags.Flagged | Flags.Seen, FindById(imap, id).Flags & (Flags.Flagged | Flags.Seen));

            imap.CreateMailbox(box);
            imap.MoveMessages(new[] { msg }, box);
            // After the move the id is gone from INBOX. A null from ListMessages is treated as an
            // empty list.
            Assert.Empty(imap.ListMessages(new StringSearchCriteria("HEADER", "Message-ID \"" + id + "\"")) ?? new List<MessageInfo>());
            // The new mailbox holds only the moved message, so its count is exactly 1.
            Assert.Equal(1, imap.Examine(box).MessageCount);

            imap.Select(box);
            MessageInfo moved = FindById(imap, id);
            // The Flagged flag must survive the move.
            Assert.Equal(Flags.Flagged, moved.Flags & Flags.Flagged);
            imap.DeleteMessage(moved);
            imap.Select("INBOX");    // dovecot drops a session whose selected mailbox is deleted
            // The count drops to 0 only if the deletion is expunged, which the test expects of
            // DeleteMessage.
            Assert.Equal(0, imap.Examine(box).MessageCount);
            // Examine switches the selection away from box, which the previous line had opened,
            // before the mailbox is deleted.
            imap.Examine("INBOX");
            imap.DeleteMailbox(box);
            imap.Logout();
            imap.Disconnect();
        }

        [Fact]
        public void SentMessageIsCountedSizedReadDownloadedAndDeletedByPop()
        {
            string id = EvvelioNetMailFixture.NewId();
            // This message goes over SMTPS, and the POP session below uses POP3S.
            fx.Send(fx.WriteEml(id, "Hello POP", "Pop body"), ServerInfo.SecurityMode.Ssl, EvvelioNetMailFixture.SmtpsPort);

            POPClient pop = fx.Pop(EvvelioNetMailFixture.PopsPort, ServerInfo.SecurityMode.Ssl);
            Assert.Equal(Evvelio.Net.Mail.POP.ConnectionState.Authorization, pop.State);
            pop.GetMaildropData();
            Assert.True(pop.MessageCount >= 1 && pop.TotalSize > 0);
            // POP numbers messages from 1. Headers are fetched one by one until this id is found;
            // First throws if it is missing.
            int n = Enumerable.Range(1, pop.MessageCount).First(i => pop.GetMessageHeaders(i).MessageID == id);
            POPMessageInfo headers = pop.GetMessageHeaders(n);
            Assert.Equal("Hello POP", headers.Subject);
            Assert.Equal("Tester <tester@example.org>", headers.From[0]);

            string eml = Path.Combine(fx.Folder, "pop.eml");
            // Starting at true shows that DownloadMessage itself sets the flag to false for a
            // plain-text message.
            bool hasAttachments = true;
            pop.DownloadMessage(n, eml, ref hasAttachments);
            Assert.False(hasAttachments);
            // The file length must equal the size the server reports for message n.
            Assert.Equal(pop.GetMessageSize(n), new FileInfo(eml).Length);
            // The blank line, body and final CRLF must arrive unchanged.
            Assert.EndsWith("\r\n\r\nPop body\r\n", File.ReadAllText(eml));

            pop.DeleteMessage(n);
            // The deleted message number can no longer be used in this session, and the test
            // expects error code 1.
            POPException e = Assert.Throws<POPException>(() => pop.GetMessageSize(n));
            Assert.Equal(1, e.ErrorCode);
            pop.Logout();
            pop.Disconnect();

            ImapClient imap = fx.Imap();
            imap.Select("INBOX");
            // POP3 removes deleted messages at QUIT, so after Logout an IMAP search finds nothing.
            // Here "nothing" is a null list.
            Assert.Null(imap.ListMessages(new StringSearchCriteria("HEADER", "Message-ID \"" + id + "\"")));
            imap.Disconnect();
        }

        [Fact]
        public void PopHeadersKeepReplyToAndTheLastHeaderLine()
        {
            string id = EvvelioNetMailFixture.NewId();
            string file = Path.Combine(fx.Folder, "replyto.eml");
            // Reply-To must be parsed, and X-Last is the last header before the blank line. This
            // checks that the header parser keeps that final line.
            File.WriteAllText(file, "From: Tester <tester@example.org>\r\nReply-To: Answers <answers@example.org>\r\nSubject: Headers\r\n" +
                "Message-ID: " + id + "\r\nX-Last: kept\r\n\r\nbody\r\n");
            fx.Send(file, ServerInfo.SecurityMode.Ssl, EvvelioNetMailFixture.SmtpsPort);

            POPClient pop = fx.Pop();
            pop.GetMaildropData();
            int n = Enumerable.Range(1, pop.MessageCount).First(i => pop.GetMessageHeaders(i).MessageID == id);
            POPMessageInfo headers = pop.GetMessageHeaders(n);
            Assert.Equal(new[] { "Answers <answers@example.org>" }, headers.ReplyTo);
            // The raw header text ends with the last header line, with no trailing CRLF.
            Assert.EndsWith("\r\nX-Last: kept", headers.Message);
            pop.DeleteMessage(n);
            pop.Logout();
            pop.Disconnect();
        }

        [Fact]
        public void ImapConnectFailsAtOnceWhenTheServerClosesMidLine()
        {
            var listener = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var server = System.Threading.Tasks.Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                {
                    var stream = client.GetStream();
                    // The second line has no CRLF. The server then reads the client's command and
                    // closes, so the client hits end of stream in the middle of a line.
                    byte[] greeting = System.Text.Encoding.ASCII.GetBytes("* OK ready\r\n* CAPABILITY IMAP4rev1");
                    stream.Write(greeting, 0, greeting.Length);
                    stream.Read(new byte[256], 0, 256);   // the CAPABILITY command
                }
            });
            ImapClient imap = new ImapClient(true);
            imap.Host = new ServerInfo { Host = EvvelioNetMailFixture.Server, Port = ((IPEndPoint)listener.LocalEndpoint).Port };
            var connect = System.Threading.Tasks.Task.Run(() => imap.Connect());
            // WaitAny returns 0 if Connect ended within 10 seconds and -1 on timeout.
            Assert.True(System.Threading.Tasks.Task.WaitAny(new[] { connect }, TimeSpan.FromSeconds(10)) == 0, "Connect still waits after the server closed");
            // The task's Exception is an AggregateException; the one thrown by Connect is its
            // inner exception.
            Assert.IsType<ImapException>(connect.Exception.InnerException);
            // Wait rethrows any failure inside the fake server, so a broken server fails the test
            // too.
            server.Wait();
            listener.Stop();
        }

        [Fact]
        public void ImapStartTlsConnectFailsWhenTheServerDoesNotOfferIt()
        {
            var listener = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var server = System.Threading.Tasks.Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                {
                    var reader = new StreamReader(client.GetStream());
                    var writer = new StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\r\n" };
                    writer.WriteLine("* OK ready");
                    // The tag is the first token of the client's command and must be echoed in the
                    // completion line.
                    string tag = reader.ReadLine().Split(' ')[0];   // the CAPABILITY command
                    // AUTH=PLAIN is offered but STARTTLS is not, so a client in STARTTLS mode must
                    // give up.
                    writer.WriteLine("* CAPABILITY IMAP4rev1 AUTH=PLAIN");
                    writer.WriteLine(tag + " OK done");
                    // ReadLine returns null at end of stream, so null means the client closed
                    // without sending STARTTLS, LOGIN or anything else.
                    return reader.ReadLine();   // what comes next, if anything
                }
            });
            ImapClient imap = new ImapClient(true);
            imap.Host = new ServerInfo { Host = EvvelioNetMailFixture.Server, Port = ((IPEndPoint)listener.LocalEndpoint).Port, Security = ServerInfo.SecurityMode.STARTTLS };
            Assert.Throws<ImapException>(() => imap.Connect());
            // Wait with a timeout returns false if the server is still blocked reading.
            Assert.True(server.Wait(TimeSpan.FromSeconds(10)));
            Assert.Null(server.Result);   // the connection was closed without another command
            listener.Stop();
        }

        [Fact]
        public void MailboxesAreCreatedListedSubscribedRenamedAndDeleted()
        {
            // The 8-hex-digit tag makes the mailbox name unique to this run.
            string tag = Guid.NewGuid().ToString("N").Substring(0, 8);
            string name = "Entw&APw-rfe" + tag;    // IMAP's modified UTF-7 for "Entwürfe"
            ImapClient imap = fx.Imap();
            imap.CreateMailbox(null, name);
            imap.Subscribe(name);
            List<Mailbox> all = imap.ListMailboxes(null, false).ToList();
            Mailbox listed = all.Single(m => m.Name == name);
            // Name keeps the encoded form, while ToString shows the decoded text.
            Assert.Equal("Entwürfe" + tag, listed.ToString());
            imap.CreateMailbox(listed, "Child");
            Assert.Equal(new[] { "Child" }, imap.ListMailboxes(listed, true).Select(m => m.Name).ToArray());
            // FullName joins the parent name, the server's hierarchy delimiter and the child name.
            Assert.Equal(name + listed.Delimiter + "Child", listed.Children["Child"].FullName);
            Assert.Contains(imap.ListSubscribedMailboxes(null, false), m => m.Name == name);

            imap.RenameMailbox(listed.Children["Child"], "Kid");
            // The rename updates the parent's Children keys in place, with no new listing needed.
            Assert.Contains("Kid", listed.Children.Keys);
            Assert.Equal(new[] { "Kid" }, imap.ListMailboxes(listed, true).Select(m => m.Name).ToArray());
            imap.Unsubscribe(name);
            Assert.DoesNotContain(imap.ListSubscribedMailboxes(null, false), m => m.Name == name);

            // Deletes the parent; the listing that follows must no longer show it.
            imap.DeleteMailbox(listed);
            Assert.DoesNotContain(imap.ListMailboxes(null, false), m => m.Name == name);
            imap.Disconnect();
        }

        [Fact]
        public void AppendedMessageIsCopiedItsAttachmentSavedAndItsInfoSerialized()
        {
            string box = "Append" + Guid.NewGuid().ToString("N").Substring(0, 8);
            string id = EvvelioNetMailFixture.NewId();
            string file = Path.Combine(fx.Folder, "append.eml");
            // All 256 byte values, so the base64 round trip of all.bin checks every byte.
            byte[] bytes = Enumerable.Range(0, 256).Select(i => (byte)i).ToArray();
            // The subject is an RFC 2047 Q-encoded word, the text part is quoted-printable, and
            // the two attachments are base64: one text file and one binary.
            File.WriteAllText(file, "From: a@example.org\r\nSubject: =?utf-8?Q?Gr=C3=BC=C3=9Fe?=\r\nMessage-ID: " + id +
                "\r\nMIME-Version: 1.0\r\nContent-Type: multipart/mixed; boundary=\"b1\"\r\n\r\n--b1\r\n" +
                "Content-Type: text/plain; charset=utf-8\r\nContent-Transfer-Encoding: quoted-printable\r\n\r\nGr=C3=BC=C3=9Fe\r\n" +
                "--b1\r\nContent-Type: text/plain; name=\"notes.txt\"\r\nContent-Disposition: attachment; filename=\"notes.txt\"\r\n" +
                "Content-Transfer-Encoding: base64\r\n\r\n" + Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes("attached text")) +
                "\r\n--b1\r\nContent-Type: application/octet-stream; name=\"all.bin\"\r\nContent-Disposition: attachment; filename=\"all.bin\"\r\n" +
                "Content-Transfer-Encoding: base64\r\n\r\n" + Convert.ToBase64String(bytes) + "\r\n--b1--\r\n");

            ImapClient imap = fx.Imap();
            // APPEND to a mailbox that does not exist must fail before the mailbox is created.
            Assert.Throws<ImapException>(() => imap.UploadMessage(box, file));   // no such mailbox
            imap.CreateMailbox(box);
            imap.UploadMessage(box, file);
            imap.Select(box);
            // The mailbox is new, so the appended message is the only one in it.
            MessageInfo msg = Assert.Single(imap.ListMessages());
            // The envelope keeps the encoded subject, and Tools.DecodeText turns it into "Grüße".
            Assert.Equal("Grüße", Tools.DecodeText(msg.Envelope.Subject));
            // The body comes back decoded from quoted-printable, with no trailing CRLF.
            Assert.Equal("Grüße", imap.GetMessageBody(msg));

            // Only the two parts marked as attachments are counted; the text body is not.
            Assert.Equal(2, msg.Attachements.Count);
            MessageAttachment att = Assert.IsType<MessageAttachment>(msg.Attachements[0]);
            Assert.Equal("notes.txt", att.Filename);
            // The target is a folder with a trailing separator, and the file takes the
            // attachment's own name.
            imap.DownloadMessageAttachement(msg, 0, fx.Folder + Path.DirectorySeparatorChar);
            Assert.Equal("attached text", File.ReadAllText(Path.Combine(fx.Folder, "notes.txt")));
            imap.DownloadMessageAttachement(msg, 1, fx.Folder + Path.DirectorySeparatorChar);
            Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(fx.Folder, "all.bin")));

            // The copy goes to INBOX and is deleted from there at once. The original stays in box
            // until DeleteMailbox removes it.
            imap.CopyMessages(new[] { msg }, "INBOX");
            imap.Select("INBOX");
            imap.DeleteMessage(FindById(imap, id));

            // MailAgent sends message infos to the mail client as XML
            XmlSerializer xs = new XmlSerializer(typeof(MessageInfo));
            StringWriter w = new StringWriter();
            // The round trip must keep the Message-ID, the sequence number and the attachment
            // names.
            xs.Serialize(w, msg);
            MessageInfo back = (MessageInfo)xs.Deserialize(new StringReader(w.ToString()));
            Assert.Equal(id, back.Envelope.MessageID);
            Assert.Equal(msg.SequenceNumber, back.SequenceNumber);
            Assert.Equal("notes.txt", back.Attachements[0].Filename);

            imap.DeleteMailbox(box);
            imap.Disconnect();
        }

        [Fact]
        public void MessageSequenceGivesRangesDifferenceAndSurvivesXml()
        {
            // Space-separated numbers. ToString joins runs of consecutive numbers as "first:last",
            // separated by commas: 1 2 3 becomes 1:3, 7 stays alone, and 9 10 becomes 9:10.
            MessageSequence seq = new MessageSequence("1 2 3 7 9 10");
            Assert.Equal("1:3,7,9:10", seq.ToString());
            // Difference keeps the numbers that are not in the other sequence: {1,2,3,7,9,10}
            // without {2,7,9} gives 1, 3, 10.
            Assert.Equal(new[] { 1, 3, 10 }, seq.Difference(new MessageSequence("2 7 9")).ToArray());

            XmlSerializer xs = new XmlSerializer(typeof(MessageSequence));
            StringWriter w = new StringWriter();
            xs.Serialize(w, seq);
            // The XML round trip must give back the same numbers in the same order.
            Assert.Equal(seq.ToArray(), ((MessageSequence)xs.Deserialize(new StringReader(w.ToString()))).ToArray());
        }
    }
}

/*
 * Keeps an outgoing mail message as plain strings and lists, and builds a MIME message from them
 * only when it is sent or queued. Setters store values converted by S and getters return them
 * through J. Setting the HTML, directly or from a file, also rewrites the plain text while
 * ParseHTML is on, so a text set afterwards wins. Send and ProcessQueue reuse an open SMTP
 * connection or open one for themselves and close it in a finally block. Queue writes the built
 * message to a file that ProcessQueue later loads and sends, and failures from the mail libraries
 * surface wrapped in ipw61bn.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using nsoftware.core.j2cs;

namespace nsoftware.core {
    /// <summary>Events the Htmlmailer component receives from its engine.</summary>
    internal interface IHtmlmailerEvents {
        /// <summary>
        /// Connect raises this with "Connected" and Disconnect with "Disconnected", each with
        /// status 0 and "OK".
        /// </summary>
        void FireConnectionStatus(ipw61s connectionEvent, int statusCode, ipw61s description);
        void FireEndTransfer();
        void FireError(int errorCode, ipw61s description);
        void FirePITrail(int direction, ipw61s message);
        /// <summary>
        /// Send raises this just before handing the message to the server and FireEndTransfer after
        /// the server accepts it; ProcessQueue raises neither.
        /// </summary>
        void FireStartTransfer();
        void FireTransfer(long bytesTransferred);
    }

    /// <summary>
    /// Engine of the Htmlmailer component: holds the message (HTML and the plain text derived from
    /// it, attachments, embedded images, headers) and sends it to the mail server. The HTML is
    /// read by HtmlAgilityPack; the message is built and sent (or queued as a file) by MimeKit and
    /// MailKit.
    /// </summary>
    internal class HtmlmailerCore : IDisposable {
        private readonly IHtmlmailerEvents events;
        /// <summary>
        /// Paths of files to attach. Empty entries can exist after SetAttachmentCount pads the
        /// list, and BuildMessage skips them.
        /// </summary>
        private readonly List<string> attachments = new List<string>();
        /// <summary>
        /// Each entry holds exactly three strings: index 0 is the file path, 1 the content id, 2
        /// the content type. The image accessors and BuildMessage rely on that order.
        /// </summary>
        private readonly List<string[]> images = new List<string[]>(); // file, id, type
        /// <summary>
        /// Every string field starts as "" and setters pass through S, so none is null;
        /// BuildMessage and HtmlToText read their Length without null checks.
        /// </summary>
        private string bcc = "", cc = "", deliveryNotificationTo = "", firewallHost = "", firewallPassword = "", firewallUser = "";
        private string from = "", htmlFile = "", localHost = "", mailServer = "", messageDate = "", messageHtml = "", messageId = "";
        private string messageText = "", otherHeaders = "", password = "", readReceiptTo = "", replyTo = "", sendTo = "", subject = "", user = "";
        /// <summary>
        /// The server's reply text from the last Send; ProcessQueue does not change it.
        /// </summary>
        private string lastReply = "";
        /// <summary>
        /// timeout is in seconds: Connect multiplies it by 1000 for MailKit. An importance,
        /// priority or sensitivity of 0 means no header.
        /// </summary>
        private int authMechanism, firewallPort, firewallType, importance, priority, sensitivity, mailPort = 25, timeout = 60;
        /// <summary>
        /// On by default, so setting the HTML overwrites MessageText.
        /// </summary>
        private bool parseHtml = true, ignoreEventErrors = true;
        /// <summary>
        /// Null whenever no connection is held; Disconnect and Dispose reset it to null.
        /// </summary>
        private MailKit.Net.Smtp.SmtpClient connection;

        internal HtmlmailerCore(object owner, IHtmlmailerEvents events) {
            this.events = events;
        }

        /// <summary>
        /// Drops the client without going through Disconnect, so no ConnectionStatus event is
        /// raised.
        /// </summary>
        public void Dispose() {
            if (connection != null) connection.Dispose();
            connection = null;
        }

        /// <summary>
        /// A null result from getString becomes "", which keeps the fields non-null; J likewise
        /// turns null into "" before wrapping.
        /// </summary>
        private static string S(ipw61s value) { return ipw61s.getString(value) ?? ""; }
        private static ipw61s J(string value) { return ipw61s.make(value ?? ""); }

        /// <summary>
        /// Trims from the end or pads with values from empty. With a list of 4, count 2 removes
        /// items 3 and 2; with a list of 3, count 5 adds two new items. A negative count throws
        /// before the list changes.
        /// </summary>
        private static void Resize<T>(List<T> list, int count, Func<T> empty) {
            if (count < 0) throw new ipw61bn(ipw61s.e("Invalid count."));
            while (list.Count > count) list.RemoveAt(list.Count - 1);
            while (list.Count < count) list.Add(empty());
        }

        /// <summary>
        /// Valid indexes run from 0 to count - 1. For example, count 3 accepts 0, 1 and 2, and
        /// count 0 rejects every index.
        /// </summary>
        private static void CheckIndex(int index, int count) {
            if (index < 0 || index >= count) throw new ipw61bn(ipw61s.e("Index out of range."));
        }

        // ---- attachments and images ----
        internal int GetAttachmentCount() { return attachments.Count; }
        /// <summary>
        /// Shrinking discards the paths at the end of the list; growing adds empty paths.
        /// </summary>
        internal void SetAttachmentCount(int count) { Resize(attachments, count, () => ""); }
        internal ipw61s GetAttachment(int index) { CheckIndex(index, attachments.Count); return J(attachments[index]); }
        internal void SetAttachment(int index, ipw61s value) { CheckIndex(index, attachments.Count); attachments[index] = S(value); }
        /// <summary>
        /// Appends without checking, so duplicate or empty names are kept.
        /// </summary>
        internal void AddAttachment(ipw61s fileName) { attachments.Add(S(fileName)); }

        internal int GetImageCount() { return images.Count; }
        /// <summary>
        /// The lambda makes a fresh array for each new entry, so setting one image's id or type
        /// does not change another's.
        /// </summary>
        internal void SetImageCount(int count) { Resize(images, count, () => new string[] { "", "", "" }); }
        internal ipw61s GetImage(int index) { CheckIndex(index, images.Count); return J(images[index][0]); }
        internal void SetImage(int index, ipw61s value) { CheckIndex(index, images.Count); images[index][0] = S(value); }
        internal ipw61s GetImageId(int index) { CheckIndex(index, images.Count); return J(images[index][1]); }
        internal void SetImageId(int index, ipw61s value) { CheckIndex(index, images.Count); images[index][1] = S(value); }
        internal ipw61s GetImageType(int index) { CheckIndex(index, images.Count); return J(images[index][2]); }
        internal void SetImageType(int index, ipw61s value) { CheckIndex(index, images.Count); images[index][2] = S(value); }

        // ---- message ----
        internal ipw61s GetMessageHTML() { return J(messageHtml); }
        /// <summary>With ParseHTML on, MessageText follows the HTML as its plain-text form.</summary>
        internal void SetMessageHTML(ipw61s value) {
            messageHtml = S(value);
            // With ParseHTML off, the current text is left as it is.
            if (parseHtml) messageText = HtmlToText(messageHtml);
        }
        internal ipw61s GetHTMLFile() { return J(htmlFile); }
        internal void SetHTMLFile(ipw61s value) {
            htmlFile = S(value);
            // The whole file is read and passed through SetMessageHTML, so the text is derived as
            // well. htmlFile is already updated when a read error propagates. An empty name only
            // clears htmlFile and keeps the current HTML.
            if (htmlFile.Length > 0) SetMessageHTML(J(File.ReadAllText(htmlFile)));
        }
        internal ipw61s GetMessageText() { return J(messageText); }
        /// <summary>
        /// A text set after the HTML holds until the HTML is set again while ParseHTML is on.
        /// </summary>
        internal void SetMessageText(ipw61s value) { messageText = S(value); }
        internal bool GetParseHTML() { return parseHtml; }
        /// <summary>
        /// Changing the flag does not recompute the text for HTML already held.
        /// </summary>
        internal void SetParseHTML(bool value) { parseHtml = value; }
        internal ipw61s GetSubject() { return J(subject); }
        internal void SetSubject(ipw61s value) { subject = S(value); }
        internal ipw61s GetFrom() { return J(from); }
        internal void SetFrom(ipw61s value) { from = S(value); }
        internal ipw61s GetSendTo() { return J(sendTo); }
        internal void SetSendTo(ipw61s value) { sendTo = S(value); }
        internal ipw61s GetCc() { return J(cc); }
        internal void SetCc(ipw61s value) { cc = S(value); }
        internal ipw61s GetBCc() { return J(bcc); }
        internal void SetBCc(ipw61s value) { bcc = S(value); }
        internal ipw61s GetReplyTo() { return J(replyTo); }
        internal void SetReplyTo(ipw61s value) { replyTo = S(value); }
        internal ipw61s GetReadReceiptTo() { return J(readReceiptTo); }
        internal void SetReadReceiptTo(ipw61s value) { readReceiptTo = S(value); }
        internal ipw61s GetDeliveryNotificationTo() { return J(deliveryNotificationTo); }
        internal void SetDeliveryNotificationTo(ipw61s value) { deliveryNotificationTo = S(value); }
        internal ipw61s GetMessageDate() { return J(messageDate); }
        internal void SetMessageDate(ipw61s value) { messageDate = S(value); }
        internal ipw61s GetMessageId() { return J(messageId); }
        internal void SetMessageId(ipw61s value) { messageId = S(value); }
        internal ipw61s GetOtherHeaders() { return J(otherHeaders); }
        internal void SetOtherHeaders(ipw61s value) { otherHeaders = S(value); }
        /// <summary>
        /// Values 1 to 3 map to header words in BuildMessage; any other value adds no header.
        /// </summary>
        internal int GetImportance() { return importance; }
        internal void SetImportance(int value) { importance = value; }
        internal int GetPriority() { return priority; }
        internal void SetPriority(int value) { priority = value; }
        internal int GetSensitivity() { return sensitivity; }
        internal void SetSensitivity(int value) { sensitivity = value; }

        /// <summary>
        /// Clears addresses, subject, date, id, extra headers and the three levels. Bodies,
        /// attachments, images and server settings stay.
        /// </summary>
        internal void ResetHeaders() {
            from = sendTo = cc = bcc = replyTo = readReceiptTo = deliveryNotificationTo = "";
            subject = messageDate = messageId = otherHeaders = "";
            importance = priority = sensitivity = 0;
        }

        // ---- server ----
        internal ipw61s GetMailServer() { return J(mailServer); }
        internal void SetMailServer(ipw61s value) { mailServer = S(value); }
        internal int GetMailPort() { return mailPort; }
        internal void SetMailPort(int value) { mailPort = value; }
        internal ipw61s GetUser() { return J(user); }
        internal void SetUser(ipw61s value) { user = S(value); }
        internal ipw61s GetPassword() { return J(password); }
        internal void SetPassword(ipw61s value) { password = S(value); }
        internal int GetAuthMechanism() { return authMechanism; }
        internal void SetAuthMechanism(int value) { authMechanism = value; }
        /// <summary>
        /// An empty localHost reads back as the machine's host name, but Connect sets LocalDomain
        /// only when localHost is non-empty.
        /// </summary>
        internal ipw61s GetLocalHost() { return J(localHost.Length > 0 ? localHost : System.Net.Dns.GetHostName()); }
        internal void SetLocalHost(ipw61s value) { localHost = S(value); }
        internal int GetTimeout() { return timeout; }
        internal void SetTimeout(int value) { timeout = value; }
        internal ipw61s GetFirewallHost() { return J(firewallHost); }
        internal void SetFirewallHost(ipw61s value) { firewallHost = S(value); }
        internal ipw61s GetFirewallUser() { return J(firewallUser); }
        internal void SetFirewallUser(ipw61s value) { firewallUser = S(value); }
        internal ipw61s GetFirewallPassword() { return J(firewallPassword); }
        internal void SetFirewallPassword(ipw61s value) { firewallPassword = S(value); }
        internal int GetFirewallPort() { return firewallPort; }
        internal void SetFirewallPort(int value) { firewallPort = value; }
        internal int GetFirewallType() { return firewallType; }
        internal void SetFirewallType(int value) { firewallType = value; }
        internal ipw61s GetLastReply() { return J(lastReply); }
        internal bool GetIdle() { return true; }
        internal bool IgnoreEventErrors() { return ignoreEventErrors; }

        /// <summary>
        /// IgnoreEventErrors is the only setting handled. Depending on the entry, it either returns
        /// the current value as bool.ToString text ("True" or "False"), or stores a new value and
        /// returns an empty string. Any other setting throws.
        /// </summary>
        internal ipw61s Config(ipw61s setting) {
            ipw61en entry = new ipw61en(setting);
            if (entry.a(ipw61s.e("IgnoreEventErrors"))) {
                if (entry.b()) return ipw61s.e(ignoreEventErrors.ToString());
                ignoreEventErrors = entry.e();
                return ipw61s.e("");
            }
            throw new ipw61bn(202);
        }

        /// <summary>
        /// True only while a client object exists and MailKit reports it connected.
        /// </summary>
        internal bool GetConnected() { return connection != null && connection.IsConnected; }
        internal void SetConnected(bool value) {
            if (value) Connect(); else Disconnect();
        }

        /// <summary>
        /// Does nothing when already connected. The client is stored only after connecting and any
        /// authentication succeed, so a failure at either step leaves connection as it was and
        /// surfaces as ipw61bn wrapping the original exception.
        /// </summary>
        internal void Connect() {
            if (GetConnected()) return;
            if (mailServer.Length == 0) throw new ipw61bn(ipw61s.e("No MailServer specified."));
            try {
                MailKit.Net.Smtp.SmtpClient client = new MailKit.Net.Smtp.SmtpClient();
                // Seconds to milliseconds: the default 60 becomes 60000.
                client.Timeout = timeout * 1000;
                if (localHost.Length > 0) client.LocalDomain = localHost;
                // With Auto, MailKit chooses SSL or STARTTLS itself from the port and the server's
                // offer.
                client.Connect(mailServer, mailPort, MailKit.Security.SecureSocketOptions.Auto);
                // Authenticates only when a user is set; the password may be empty.
                if (user.Length > 0) client.Authenticate(user, password);
                connection = client;
                // The event is inside the try, so an exception from its handler is wrapped as
                // well, even though the connection is already stored.
                events.FireConnectionStatus(ipw61s.e("Connected"), 0, ipw61s.e("OK"));
            } catch (Exception ex) {
                throw new ipw61bn(ex);
            }
        }

        /// <summary>
        /// With no client there is nothing to do and no event. QUIT is sent only while the link is
        /// up. The finally block disposes and clears the client even when QUIT fails, but the
        /// Disconnected event follows only a disconnect that did not throw.
        /// </summary>
        internal void Disconnect() {
            if (connection == null) return;
            try {
                if (connection.IsConnected) connection.Disconnect(true);
            } catch (Exception ex) {
                throw new ipw61bn(ex);
            } finally {
                connection.Dispose();
                connection = null;
            }
            events.FireConnectionStatus(ipw61s.e("Disconnected"), 0, ipw61s.e("OK"));
        }

        internal void DoEvents() { System.Windows.Forms.Application.DoEvents(); }
        /// <summary>
        /// Interrupting just closes and clears the connection through Disconnect.
        /// </summary>
        internal void Interrupt() { Disconnect(); }
        internal void SetCommand(ipw61s command) {
            // Always throws, and names the rejected command in the message.
            throw new ipw61bn(ipw61s.e("Raw commands are not supported: " + S(command)));
        }

        /// <summary>Sends the message, over the open connection or a connection of its own.</summary>
        internal void Send() {
            // Built before any connection is opened, so bad addresses fail without network
            // traffic. This call is outside the try below, so only errors BuildMessage wraps
            // itself reach callers as ipw61bn.
            MimeKit.MimeMessage message = BuildMessage();
            // A connection opened here is closed in the finally block; an already open one stays
            // open for the caller.
            bool own = !GetConnected();
            if (own) Connect();
            try {
                events.FireStartTransfer();
                // MailKit returns the server's response to the message, which GetLastReply then
                // reports.
                lastReply = connection.Send(message);
                // Skipped when sending throws, so StartTransfer can occur without EndTransfer.
                events.FireEndTransfer();
            } catch (Exception ex) {
                throw new ipw61bn(ex);
            } finally {
                if (own) Disconnect();
            }
        }

        /// <summary>Writes the message into queueDir as a ".queued" file and returns its path.</summary>
        internal ipw61s Queue(ipw61s queueDir) {
            string dir = S(queueDir);
            // The name is a local timestamp to the millisecond, a dash and the first 8 hex digits
            // of a new GUID. Names therefore sort by queue time, and two messages queued in the
            // same millisecond still get distinct names.
            string path = Path.Combine(dir, DateTime.Now.ToString("yyyyMMddHHmmssfff") + "-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".queued");
            try {
                // The directory must already exist; any failure in building or writing is wrapped.
                BuildMessage().WriteTo(path);
            } catch (Exception ex) {
                throw new ipw61bn(ex);
            }
            return J(path);
        }

        /// <summary>Sends every ".queued" file of queueDir; a sent file is renamed to ".sent".</summary>
        internal void ProcessQueue(ipw61s queueDir) {
            // Sorting puts the oldest files first, given Queue's naming. An empty directory
            // returns before any connection is made.
            string[] files = Directory.GetFiles(S(queueDir), "*.queued");
            Array.Sort(files);
            if (files.Length == 0) return;
            bool own = !GetConnected();
            if (own) Connect();
            try {
                foreach (string file in files) {
                    // Files are handled one at a time, sent and then renamed. If one fails, the
                    // files before it are already ".sent", while it and the rest stay ".queued"
                    // for a later run.
                    connection.Send(MimeKit.MimeMessage.Load(file));
                    // ChangeExtension keeps the name and swaps ".queued" for ".sent".
                    File.Move(file, Path.ChangeExtension(file, ".sent"));
                }
            } catch (Exception ex) {
                throw new ipw61bn(ex);
            } finally {
                if (own) Disconnect();
            }
        }

        /// <summary>
        /// From is always parsed; the other address lists are parsed only when set. Parse failures
        /// are wrapped in ipw61bn.
        /// </summary>
        private MimeKit.MimeMessage BuildMessage() {
            MimeKit.MimeMessage message = new MimeKit.MimeMessage();
            try {
                message.From.AddRange(MimeKit.InternetAddressList.Parse(from));
                if (sendTo.Length > 0) message.To.AddRange(MimeKit.InternetAddressList.Parse(sendTo));
                if (cc.Length > 0) message.Cc.AddRange(MimeKit.InternetAddressList.Parse(cc));
                if (bcc.Length > 0) message.Bcc.AddRange(MimeKit.InternetAddressList.Parse(bcc));
                if (replyTo.Length > 0) message.ReplyTo.AddRange(MimeKit.InternetAddressList.Parse(replyTo));
            } catch (Exception ex) {
                throw new ipw61bn(ex);
            }
            message.Subject = subject;
            // Replace puts the given text in place of any existing Date header, as raw text
            // without checking its format.
            if (messageDate.Length > 0) message.Headers.Replace("Date", messageDate);
            // Trim removes every leading and trailing angle bracket, so "<a@b>" is stored as
            // "a@b".
            if (messageId.Length > 0) message.MessageId = messageId.Trim('<', '>');
            if (readReceiptTo.Length > 0) message.Headers.Add("Disposition-Notification-To", readReceiptTo);
            if (deliveryNotificationTo.Length > 0) message.Headers.Add("Return-Receipt-To", deliveryNotificationTo);
            // Each level indexes its array directly: importance 1 gives "high", priority 2 gives
            // "urgent", sensitivity 3 gives "Company-Confidential". Index 0 is never used because
            // the check requires a value above 0.
            string[] importances = { null, "high", "normal", "low" };
            if (importance > 0 && importance < 4) message.Headers.Add("Importance", importances[importance]);
            string[] priorities = { null, "normal", "urgent", "non-urgent" };
            if (priority > 0 && priority < 4) message.Headers.Add("Priority", priorities[priority]);
            string[] sensitivities = { null, "Personal", "Private", "Company-Confidential" };
            if (sensitivity > 0 && sensitivity < 4) message.Headers.Add("Sensitivity", sensitivities[sensitivity]);
            // One "Name: value" per line, separated by CRLF or LF, with empty lines dropped. The
            // split is at the first colon, so "X-Tag: a:b" yields name "X-Tag" and value "a:b".
            // Lines with no colon, or a colon first, are skipped.
            foreach (string line in otherHeaders.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries)) {
                int colon = line.IndexOf(':');
                if (colon > 0) message.Headers.Add(line.Substring(0, colon).Trim(), line.Substring(colon + 1).Trim());
            }
            MimeKit.BodyBuilder body = new MimeKit.BodyBuilder();
            // The text body is always set, even when empty; the HTML body is set only when there
            // is HTML.
            body.TextBody = messageText;
            if (messageHtml.Length > 0) body.HtmlBody = messageHtml;
            foreach (string[] image in images) {
                if (image[0].Length == 0) continue;
                // An image with no content type gets one chosen by MimeKit from the file name.
                // With no id given, a unique one is generated, so HTML referring to "cid:" plus
                // the id finds the image.
                MimeKit.MimeEntity resource = image[2].Length > 0
                    ? body.LinkedResources.Add(image[0], MimeKit.ContentType.Parse(image[2]))
                    : body.LinkedResources.Add(image[0]);
                resource.ContentId = image[1].Length > 0 ? image[1] : MimeKit.Utils.MimeUtils.GenerateMessageId();
            }
            // Empty paths are skipped; the other files are read here, so a missing file fails
            // during the build.
            foreach (string file in attachments) if (file.Length > 0) body.Attachments.Add(file);
            message.Body = body.ToMessageBody();
            return message;
        }

        // ---- HTML to plain text ----
        private static readonly HashSet<string> blockElements = new HashSet<string> {
            "p", "div", "br", "tr", "table", "ul", "ol", "li", "h1", "h2", "h3", "h4", "h5", "h6",
            "blockquote", "pre", "hr", "dl", "dt", "dd", "address", "form"
        };

        /// <summary>
        /// The readable text of an HTML document: the text of the body with blanks collapsed, a
        /// line of its own for each block element, "- " before each list item, a link's address after
        /// its text, a tab between table cells. Character entities are left as they are.
        /// </summary>
        internal static string HtmlToText(string html) {
            // The parser accepts malformed markup; null input is loaded as an empty document.
            HtmlAgilityPack.HtmlDocument document = new HtmlAgilityPack.HtmlDocument();
            document.LoadHtml(html ?? "");
            StringBuilder text = new StringBuilder();
            AppendText(document.DocumentNode, text, false);
            // CRs are removed and the text is split on LF. Each line is trimmed of spaces only, so
            // tabs remain. Empty lines are dropped, so block breaks never leave blank lines, and
            // the rest are joined with CRLF. For example, "<p>a</p><p>b</p>" gives "\na\n\nb\n"
            // and then "a\r\nb".
            string[] lines = text.ToString().Replace("\r", "").Split('\n');
            StringBuilder result = new StringBuilder();
            foreach (string raw in lines) {
                string line = raw.Trim(' ');
                if (line.Length == 0) continue;
                if (result.Length > 0) result.Append("\r\n");
                result.Append(line);
            }
            return result.ToString();
        }

        /// <summary>
        /// Walks the tree recursively, passing preformatted down so that everything inside a pre
        /// element keeps its whitespace.
        /// </summary>
        private static void AppendText(HtmlAgilityPack.HtmlNode node, StringBuilder text, bool preformatted) {
            foreach (HtmlAgilityPack.HtmlNode child in node.ChildNodes) {
                switch (child.NodeType) {
                    case HtmlAgilityPack.HtmlNodeType.Text:
                        string value = ((HtmlAgilityPack.HtmlTextNode)child).Text;
                        if (!preformatted) {
                            // Runs of whitespace become one space. A leading space is dropped when
                            // nothing precedes it or the text already ends in whitespace, such as
                            // a block's newline. After "x", the text " y  z" stays " y z", giving
                            // "x y z".
                            value = System.Text.RegularExpressions.Regex.Replace(value, @"\s+", " ");
                            if (value.StartsWith(" ") && (text.Length == 0 || char.IsWhiteSpace(text[text.Length - 1]))) value = value.TrimStart(' ');
                        }
                        text.Append(value);
                        break;
                    case HtmlAgilityPack.HtmlNodeType.Element:
                        string name = child.Name.ToLowerInvariant();
                        // script, style and head are skipped with all their contents. Comment
                        // nodes and other node types match no case and add nothing.
                        if (name == "script" || name == "style" || name == "head") break;
                        // A block element gets a newline before and after its content; the line
                        // pass in HtmlToText removes the blank lines this creates.
                        bool block = blockElements.Contains(name);
                        if (block) text.Append('\n');
                        // Items of an ordered list get their position, such as "3. ", and all
                        // other items get "- ".
                        if (name == "li") text.Append(child.ParentNode != null && child.ParentNode.Name == "ol" ? (ListPosition(child) + ". ") : "- ");
                        // A cell gets a tab when it has any previous sibling node, whitespace text
                        // nodes included.
                        if ((name == "td" || name == "th") && child.PreviousSibling != null) text.Append('\t');
                        AppendText(child, text, preformatted || name == "pre");
                        // The address is added in parentheses after the link text unless it is
                        // empty, starts with "#", or equals the trimmed text. For example, a link
                        // to "page.html" with text "next" gives "next (page.html)".
                        if (name == "a") {
                            string href = child.GetAttributeValue("href", "");
                            string label = child.InnerText.Trim();
                            if (href.Length > 0 && !href.StartsWith("#") && href != label) text.Append(" (" + href + ")");
                        }
                        // An image is represented only by its alt text, when it has one.
                        if (name == "img") {
                            string alt = child.GetAttributeValue("alt", "");
                            if (alt.Length > 0) text.Append(alt);
                        }
                        if (block) text.Append('\n');
                        break;
                }
            }
        }

        /// <summary>
        /// Counts the li elements before the item and ignores text nodes between them, so the third
        /// item gives 3. Numbering always starts at 1.
        /// </summary>
        private static int ListPosition(HtmlAgilityPack.HtmlNode item) {
            int position = 1;
            for (HtmlAgilityPack.HtmlNode n = item.PreviousSibling; n != null; n = n.PreviousSibling)
                if (n.NodeType == HtmlAgilityPack.HtmlNodeType.Element && n.Name == "li") position++;
            return position;
        }
    }
}

/*
 * Reads a message's ENVELOPE list from a Response in the fixed order of RFC 3501. That order is
 * date, subject, six address lists, in-reply-to and message-id. Each read advances the response,
 * so the statements must stay in that order. An address list sent as NIL leaves its property null,
 * not empty.
 */
using Evvelio.Util;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>The ENVELOPE of a message (RFC 3501 7.4.2): header fields as the server parsed them.</summary>
    public class Envelope
    {
        public Envelope() { }

        /// <summary>
        /// The response must be positioned at the '(' that opens the envelope.
        /// </summary>
        internal Envelope(Response response)
        {
            response.AssertStartOfList();
            Date = response.ReadNString();
            Subject = response.ReadNString();
            From = ReadAddresses(response);
            Sender = ReadAddresses(response);
            ReplyTo = ReadAddresses(response);
            To = ReadAddresses(response);
            CC = ReadAddresses(response);
            BCC = ReadAddresses(response);
            InReplyTo = response.ReadNString();
            MessageID = response.ReadNString();
            response.AssertEndOfList();
        }

        public string Date { get; set; }

        public string Subject { get; set; }

        public AddressCollection From { get; set; }

        public AddressCollection Sender { get; set; }

        public AddressCollection ReplyTo { get; set; }

        public AddressCollection To { get; set; }

        public AddressCollection CC { get; set; }

        public AddressCollection BCC { get; set; }

        public string InReplyTo { get; set; }

        public string MessageID { get; set; }

        /// <summary>NIL or a list of addresses "(name adl mailbox host)"; group markers are skipped.</summary>
        private static AddressCollection ReadAddresses(Response response)
        {
            // Callers get null here, not an empty collection.
            if (response.ReadNIL())
                return null;
            AddressCollection res = new AddressCollection();
            response.AssertStartOfList();
            response.SkipSpaces();
            while (!response.EOS && response.PeekChar() == '(')
            {
                response.AssertStartOfList();
                Address a = new Address();
                a.PersonalName = response.ReadNString();
                // Source receives the second field, the at-domain-list (adl).
                a.Source = response.ReadNString();
                a.MailboxName = response.ReadNString();
                a.Host = response.ReadNString();
                response.AssertEndOfList();
                response.SkipSpaces();
                // Group start and end markers carry a NIL host, so only entries with a host are
                // kept.
                if (a.Host != null)
                    res.Add(a);
            }
            response.AssertEndOfList();
            return res;
        }

        public override string ToString()
        {
            // Address lists are joined with ", ", and a null list prints as nothing.
            return string.Format("{0} | {1} | {2}", Date, From, Subject);
        }
    }
}

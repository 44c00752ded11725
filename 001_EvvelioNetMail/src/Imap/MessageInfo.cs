/*
 * Builds one message's details from an IMAP FETCH response. The internal constructor takes the
 * response's number, then walks the parenthesised list of item names and values, handing each
 * recognised item to its reader. BodyStructure and Envelope parse their own nested data,
 * INTERNALDATE and RFC822.SIZE are read as a value and a number, and FLAGS keywords are OR'd into
 * a Flags value. After the list closes, the body structure, if present, is searched recursively to
 * gather attachments. The public parameterless constructor and settable properties let
 * XmlSerializer handle the type in Serialize.
 */
using Evvelio.Util;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Mail;
using System.Net.Security;
using System.Text.RegularExpressions;
using System.Xml.Serialization;

namespace Evvelio.Net.Mail.Imap
{
    /// -------------------------------------------------------
    /// 
    /// Member Vars
    /// 
    /// ------------------------------------------------------- 

    #region Class: Message

    public class MessageInfo
    {
        #region Constants

        private const string ANSWERED = "answered";

        private const string DELETED = "deleted";

        private const string FLAGGED = "flagged";

        private const string SEEN = "seen";

        private const string RECENT = "recent";

        private const string DRAFT = "draft";

        private const string FORWARDED = "forwarded";

        private const string BODY = "body";

        private const string ENVELOPE = "envelope";

        private const string INTERNALDATE = "internaldate";

        private const string SIZE = "rfc822.size";

        private const string FLAGS = "flags";

        private const string UID = "UID";

        /// <summary>
        /// Named groups capture the day name, day number, month name, four-digit year and time,
        /// then an optional signed numeric offset, then an optional zone written either in capital
        /// letters or as a parenthesised comment.
        /// </summary>
        private const string REGEX_DATETIME = @"(?<day_name>[a-z]{3}), (?<day_no>\d+) (?<month>[a-z]{3}) (?<year>\d{4}) (?<hour>\d{1,2}):(?<minute>\d{1,2}):(?<second>\d{1,2})(?>" + @" (?<offset>(?>\+|-)\d+))?(?> " + @"(?<timezone>(?:[A-Z]+)|(?>\([^)]+\))))?";

        #endregion

        #region Method: Message Construc

        public MessageInfo() { }

        /// <summary>
        /// The Response cursor must be at the item list's '(' (spaces before it are allowed), and
        /// response.Number must already hold the message number.
        /// </summary>
        internal MessageInfo(Response response)
        {
            SequenceNumber = response.Number;

            response.SkipSpaces();
            response.AssertStartOfList();

            Regex r = new Regex(REGEX_DATETIME, RegexOptions.IgnoreCase);

            // Stops at ')' or at the end of the data; AssertEndOfList then consumes the ')'.
            while (response.EOS == false && response.PeekChar() != ')')
            {
                string item = response.ReadItem();
                response.SkipSpaces();

                // Each recognised item name chooses the reader for the value that follows it.
                if (Tools.Compare(item, BODY))
                {

                    Body = new BodyStructure(response);
                }
                else if (Tools.Compare(item, ENVELOPE))
                {
                    Envelope = new Envelope(response);
                }
                else if (Tools.Compare(item, INTERNALDATE))
                {
                    InternalDate = response.ReadValue();

                }
                else if (Tools.Compare(item, SIZE))
                {
                    Size = response.ReadNumber();

                }
                else if (Tools.Compare(item, FLAGS))
                {
                    // Each keyword is checked against every known flag name and OR'd into Flags;
                    // keywords that match none are ignored.
                    IEnumerable<string> f = response.ReadFlagList();

                    foreach (string tmpF in f)
                    {
                        if (Tools.Compare(tmpF, ANSWERED))
                            Flags |= Flags.Answered;

                        if (Tools.Compare(tmpF, DELETED))
                            Flags |= Flags.Deleted;

                        if (Tools.Compare(tmpF, FLAGGED))
                            Flags |= Flags.Flagged;

                        if (Tools.Compare(tmpF, SEEN))
                            Flags |= Flags.Seen;

                        if (Tools.Compare(tmpF, DRAFT))
                            Flags |= Flags.Draft;

                        if (Tools.Compare(tmpF, RECENT))
                            Flags |= Flags.Recent;

                        if (Tools.Compare(tmpF, FORWARDED))
                            Flags |= Flags.Forwarded;
                    }

                }
                else if (Tools.Compare(item, UID))
                {
                    // A fetched UID replaces the number taken from response.Number, so
                    // SequenceNumber then holds the UID.
                    SequenceNumber = response.ReadNumber();
                }
            }

            response.AssertEndOfList();
            // Body is only set when BODY was fetched.
            if (Body != null)
                FilterAttachements(Body);
        }

        #endregion

        #region Prop: Message

        /// <summary>
        /// Holds the message sequence number, or the UID when the fetch included one.
        /// </summary>
        public int SequenceNumber
        {
            get;
            set;
        }

        public int Size
        {
            get;
            set;
        }

        public string InternalDate
        {
            get;
            set;
        }

        #endregion

        public Envelope Envelope
        {
            get;
            set;
        }

        public BodyStructure Body
        {
            get;
            set;
        }

        public Flags Flags
        {
            get;
            set;
        }

        /// <summary>
        /// Stays null when BODY was not fetched or when no body part is an attachment.
        /// </summary>
        public AttachmentCollection Attachements
        {
            get;
            set;
        }

        /// <summary>
        /// Works depth-first in pre-order: a part is checked before its sub-parts, and this sets
        /// the order of Attachements.
        /// </summary>
        private void FilterAttachements(BodyStructure part)
        {
            MessageAttachment item;

            if (part.IsAttachement(out item))
            {
                if (Attachements == null)
                    Attachements = new AttachmentCollection();
                Attachements.Add(item);
            }

            if (part.Parts != null)
            {
                foreach (BodyStructure p in part.Parts)
                {
                    FilterAttachements(p);
                }
            }
        }

        public override string ToString()
        {
            // Without an envelope only the number can be shown, for example ID:12 NO_ENVELOPE.
            if (Envelope == null)
            {
                return string.Format("ID:{0} NO_ENVELOPE", SequenceNumber);
            }

            return Envelope.ToString();
        }
        /// <summary>
        /// Builds a new XmlSerializer on each call and writes the public read/write properties;
        /// XmlSerializer needs the public parameterless constructor above.
        /// </summary>
        public void Serialize(Stream stream)
        {
            XmlSerializer xs = new XmlSerializer(typeof(MessageInfo));
            xs.Serialize(stream, this);
        }
    }

    #endregion
}

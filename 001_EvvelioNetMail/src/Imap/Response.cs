using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using Evvelio.Util;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>
    /// One IMAP server response (a line, literals already folded into quoted strings by the
    /// connection) and the reader over its items. The constructor reads the tag and the response
    /// name: "* 3 EXISTS" gives Number 3 and Id "EXISTS"; "#$0001 NO ..." gives a tagged response
    /// with Id "NO" and Status No. The position is left after the name.
    /// </summary>
    internal class Response : StringStream
    {
        public enum ResponseType { UNTAGGED, TAGGED, COMMAND_CONTINUATION };

        public enum ResponseStatus { NotStatus, Ok, No, Bad, Bye, Preauth };

        private static readonly Regex NUMBER = new Regex(@"\G\d+", RegexOptions.Compiled);

        public Response(string line)
            : base(line.TrimEnd('\r', '\n'))
        {
            string tag = ReadItem();
            if (tag == "*")
                Type = ResponseType.UNTAGGED;
            else if (tag == "+")
                Type = ResponseType.COMMAND_CONTINUATION;
            else
                Type = ResponseType.TAGGED;

            Tag = tag;
            Number = -1;

            if (Type != ResponseType.COMMAND_CONTINUATION)
            {
                string id = ReadItem();
                int n;
                if (Type == ResponseType.UNTAGGED && Tools.ToInt(id, out n))
                {
                    Number = n;
                    id = ReadItem();
                }
                Id = id;

                if (Tools.Compare(id, Constants.RESULT_OK)) Status = ResponseStatus.Ok;
                else if (Tools.Compare(id, Constants.RESULT_NO)) Status = ResponseStatus.No;
                else if (Tools.Compare(id, Constants.RESULT_BAD)) Status = ResponseStatus.Bad;
                else if (Tools.Compare(id, Constants.RESPONSE_BYE)) Status = ResponseStatus.Bye;
                else if (Tools.Compare(id, Constants.RESPONSE_PREAUTH)) Status = ResponseStatus.Preauth;
            }

            SkipSpaces();
            Message = Data.Substring(Position);
        }

        public ResponseType Type { get; private set; }

        public ResponseStatus Status { get; private set; }

        public string Tag { get; private set; }

        public string Id { get; private set; }

        /// <summary>The number before the name of an untagged response, -1 when there is none.</summary>
        public int Number { get; private set; }

        /// <summary>The text after the name.</summary>
        public string Message { get; private set; }

        /// <summary>Reads one token up to the next white space.</summary>
        public string ReadItem()
        {
            SkipSpaces();
            StringBuilder b = new StringBuilder(10);
            while (!EOS && !Char.IsWhiteSpace(PeekChar()))
                b.Append(ReadChar());
            return b.ToString();
        }

        public int ReadNumber()
        {
            SkipSpaces();
            Match m = NUMBER.Match(Data, Position);
            int value;
            if (!m.Success || !Tools.ToInt(m.Value, out value))
                throw new ImapParserException("Bad number at: " + ToString());
            Position += m.Length;
            return value;
        }

        /// <summary>True, and the NIL is read, when the next item is NIL.</summary>
        public bool ReadNIL()
        {
            SkipSpaces();
            if (Position + 3 <= Data.Length && string.Compare(Data, Position, Constants.NIL, 0, 3, StringComparison.OrdinalIgnoreCase) == 0
                && (Position + 3 == Data.Length || Data[Position + 3] == ')' || Char.IsWhiteSpace(Data[Position + 3])))
            {
                Position += 3;
                return true;
            }
            return false;
        }

        /// <summary>A string, atom or NIL (null) inside a list.</summary>
        public string ReadNString()
        {
            return ReadNIL() ? null : ReadListValue();
        }

        public void AssertStartOfList()
        {
            SkipSpaces();
            if (EOS || ReadChar() != '(')
                throw new ImapParserException("Failed to match start of list at: " + ToString());
        }

        public void AssertEndOfList()
        {
            SkipSpaces();
            if (EOS || ReadChar() != ')')
                throw new ImapParserException("Failed to match end of list at: " + ToString());
        }

        /// <summary>Reads a list such as "(\Seen \Answered)" as "Seen", "Answered".</summary>
        public IEnumerable<string> ReadFlagList()
        {
            AssertStartOfList();
            List<string> f = new List<string>();
            StringBuilder b = new StringBuilder();
            while (!EOS && PeekChar() != ')')
            {
                char c = ReadChar();
                if (Char.IsWhiteSpace(c))
                {
                    if (b.Length > 0)
                        f.Add(b.ToString());
                    b.Length = 0;
                }
                else if (c != '\\' || b.Length > 0)
                    b.Append(c);
            }
            if (b.Length > 0)
                f.Add(b.ToString());
            AssertEndOfList();
            return f;
        }

        /// <summary>Skips one item of any kind: a list (with nested lists and strings) or a value.</summary>
        public void SkipItem()
        {
            SkipSpaces();
            if (EOS)
                return;
            if (PeekChar() != '(')
            {
                ReadListValue();
                return;
            }
            AssertStartOfList();
            while (!EOS && PeekChar() != ')')
            {
                SkipItem();
                SkipSpaces();
            }
            AssertEndOfList();
        }
    }
}

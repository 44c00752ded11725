/*
 * Wraps one POP server reply as a StringStream so it can be read with a moving cursor. The
 * constructor sets Status from the start of the reply, rewinds, and keeps the whole text in
 * Message. The readers work on Data at Position: ReadItem, ReadNumber and ReadFlagList skip
 * leading spaces, read a token, a number or a parenthesised flag list, and advance Position past
 * it. The Assert methods each consume one expected bracket character. ParseTag and IsNIL work on a
 * string passed in rather than on the stream.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Collections;
using System.Text.RegularExpressions;
using Evvelio.Util;

namespace Evvelio.Net.Mail.POP
{
    /// -------------------------------------------------------
    /// 
    /// The Response message contains simple functions for
    /// parsing responses from the server. The parsing
    /// is very rudimentary.
    /// 
    /// This class inherits from the StringStream class
    /// and is a working combination of .Net strings
    /// and the StringStream.
    /// 
    /// ------------------------------------------------------- 

    #region Class: Response

    public class Response : StringStream
    {
        #region Types

        public enum ResponseType { UNTAGGED, TAGGED, COMMAND_CONTINUATION, DATA };

        public enum ResponseStatus { NotStatus, Ok, Err, Bye };

        #endregion

        #region Constants

        public const string OK = "ok";

        public const string NO = "no";

        public const string BAD = "bad";

        public const string BYE = "bye";

        /// <summary>
        /// Matches only at the start: "*" or "#$" plus four digits, each followed by a space that
        /// the lookahead leaves out of the match, or a bare "+". Example: "#$0042 OK" gives the tag
        /// "#$0042" with length 6.
        /// </summary>
        private const string TAG_PATTERN = @"^(?<tag>(?>\*(?= ))|(?>#\$\d{4}(?= ))|(?:\+))";

        private const string FLAG_MATCH = @"\\(?<value>[^(?> |)]+)";

        private const string NIL = @"NIL";

        /// <summary>
        /// Matches NIL or a double-quoted string with no embedded quotes, and captures either one
        /// as value.
        /// </summary>
        private const string NSTRING_MATCH = @"(?<value>" + NIL + @")|(?>""(?<value>[^""]*)"")";

        private const string STRING_MATCH = @"""(?<value>[^""]*)""";

        private const string NUMBER_MATCH = @"(?<value>\d+)";

        private const string MIME_NSTRING_MATCH = @"";

        #endregion

        #region Method: Response constructor
        /// <summary>
        /// Only a reply starting with "+OK" is Ok; "-ERR", empty text or anything else becomes Err,
        /// so NotStatus and Bye are never set here.
        /// </summary>
        public Response(string response):base(response)
        {
            if (response.StartsWith("+OK"))
                this.Status = ResponseStatus.Ok;
            else
                this.Status = ResponseStatus.Err;
            // Rewinding first makes Message the whole reply with the status word included, which
            // is what the parsers' Split and StartsWith("-ERR") checks expect.
            this.Position = 0;
            this.Message = ReadToEnd();
        }
        
        #endregion

        public ResponseStatus Status { get; private set; }

        public string Message { get; private set; }

        public ResponseType Type { get; private set; }

        public string Id { get; private set; }

        public int Number { get; private set; }

        #region Method: ParseTag
        
        /// <summary>
        /// Uses its argument, not the stream. Examples: "* OK" gives UNTAGGED with tagLength 1,
        /// "#$0001 OK" gives TAGGED with 6, and text with no tag gives DATA with tagLength 0.
        /// </summary>
        public ResponseType ParseTag(string response, out int tagLength)
        {
            tagLength = 0;
            Match m = Regex.Match(response, TAG_PATTERN, RegexOptions.IgnoreCase | RegexOptions.Compiled);

            if (m.Success && m.Groups["tag"].Success)
            {
                tagLength = m.Length;

                string t = m.Groups["tag"].Value;

                if (t == "*")
                    return ResponseType.UNTAGGED;
                else if (t == "+")
                    return ResponseType.COMMAND_CONTINUATION;
                else if (t.ToLower().StartsWith("#$"))
                    return ResponseType.TAGGED;
            }

            return ResponseType.DATA;
        }

        #endregion

        #region Method: ReadItem

        /// <summary>
        /// Returns the run of non-whitespace characters after any spaces and leaves Position on the
        /// next whitespace; at the end of the data it returns an empty string.
        /// </summary>
        public string ReadItem()
        {
            SkipSpaces();

            StringBuilder b = new StringBuilder(10);

            while (!EOS)
            {
                if (Char.IsWhiteSpace(PeekChar()))
                    break;

                b.Append(ReadChar());
            }

            return b.ToString();
        }

        #endregion

        #region Method: ReadNumber

        /// <summary>
        /// The number regex searches from Position, and Position then grows by the matched length.
        /// Example: " 42 rest" skips the space, matches 42, and leaves Position on the space before
        /// rest.
        /// </summary>
        public int ReadNumber()
        {
            SkipSpaces();

            Regex rx = new Regex(NUMBER_MATCH, System.Text.RegularExpressions.RegexOptions.IgnoreCase | RegexOptions.Compiled);
            Match m = rx.Match(Data, Position);

            if (m.Success == false || m.Groups["value"].Success == false)
            {
                ThrowHelper.Parser("Bad number match");
                // Reached only if ThrowHelper.Parser returns instead of throwing.
                return 0;
            }

            int value = 0;

            if (!Tools.ToInt(m.Groups["value"].Value, out value))
            {
                ThrowHelper.Parser("Bad number match");
                return 0;
            }

            Position += m.Length;

            return value;
        }

        #endregion 

        #region Method: IsNIL

        /// <summary>
        /// Compares a whole token with NIL using Tools.Compare and does not touch the stream.
        /// </summary>
        public static bool IsNIL(string item)
        {
            return Tools.Compare(item, NIL);
        }

        #endregion

        #region Method: IsNILNext

        /// <summary>
        /// Looks only at the three characters at Position, without skipping spaces and ignoring
        /// case; consume moves past them on a match. Regex.Match with a length throws when fewer
        /// than three characters remain.
        /// </summary>
        public bool IsNILNext(bool consume)
        {
            Regex rx = new Regex(NIL, System.Text.RegularExpressions.RegexOptions.IgnoreCase | RegexOptions.Compiled);
            Match m = rx.Match(Data, Position, 3);

            if (m.Success)
            {
                if (consume)
                {
                    Position += m.Length;
                }
            }

            return m.Success;
        }



        #endregion

        #region Method: AssertStartOfList

        /// <summary>
        /// Each Assert method reads one character whether or not it matches, so Position moves on
        /// even when the check fails.
        /// </summary>
        public virtual void AssertStartOfList()
        {
            if (ReadChar() != '(')
            {
                ThrowHelper.Parser("Failed to match start of list");
            }
        }

        #endregion

        #region Method: AssertEndOfList

        public virtual void AssertEndOfList()
        {
            if (ReadChar() != ')')
            {
                ThrowHelper.Parser("Failed to match end of list");
            }
        }

        #endregion

        #region Method: AssertStartOfResponseCode

        public virtual void AssertStartOfResponseCode()
        {
            if (ReadChar() != '[')
            {
                ThrowHelper.Parser("Failed to match start of response code");
            }
        }

        #endregion

        #region Method: AssertEndOfResponseCode

        public virtual void AssertEndOfResponseCode()
        {
            if (ReadChar() != ']')
            {
                ThrowHelper.Parser("Failed to match end of response code");
            }
        }

        #endregion

        #region Method: ReadResponseCode

        /// <summary>
        /// Reads from '[' to ']' and returns the text between them. Example: "[IN-USE] busy"
        /// returns IN-USE and leaves Position on the space after ']'.
        /// </summary>
        public string ReadResponseCode()
        {
            StringBuilder sb = new StringBuilder();

            AssertStartOfResponseCode();

            while (PeekChar() != ']')
            {
                sb.Append(ReadChar());
            }

            AssertEndOfResponseCode();

            return sb.ToString();
        }

        #endregion

        /// -------------------------------------------------------
        /// 
        /// Non Standard Functions
        ///
        /// ------------------------------------------------------- 

        #region Non Standard Functions

        #region Method: ReadFlagList

        public IEnumerable<string> ReadFlagList()
        {
            // Backslashes are skipped, and names end at whitespace or ')'. Example: "(\Seen
            // \Answered)" gives Seen and Answered with Position after ')'; "()" gives an empty
            // list.
            SkipSpaces();

            AssertStartOfList();

            List<string> f = new List<string>();

            StringBuilder b = new StringBuilder();

            while (PeekChar() != ')')
            {
                if (PeekChar() == '\\')
                {
                    Position += 1;
                }
                else if (Char.IsWhiteSpace(PeekChar()))
                {
                    f.Add(b.ToString());

                    b.Length = 0;

                    Position += 1;

                    continue;
                }

                b.Append(ReadChar());

                if (PeekChar() == ')')
                {
                    f.Add(b.ToString());

                    break;
                }
            }
           
             AssertEndOfList();
             return f;
         }       
         #endregion

         #endregion
    }

    #endregion
}

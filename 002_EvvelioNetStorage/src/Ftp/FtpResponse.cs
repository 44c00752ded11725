using System;
using System.Collections.Generic;

namespace Evvelio.Net.Storage.Ftp
{
    /// <summary>
    /// Stores a response from the server including the response Line and id.
    /// The response line is the total response from the server but without the id
    /// at the beginning of the string, so for the response 200 hello world!, the
    /// response line is set to 'hello world!'
    /// </summary>
    internal class FtpResponse
    {
        public enum FtpResponseType
        {
            /// <summary>
            /// 100-199
            /// </summary>
            Info,
            /// <summary>
            /// 200-299
            /// </summary>
            CompletedOK,
            /// <summary>
            /// 300-399
            /// </summary>
            CompletedPartial,
            /// <summary>
            /// 400-499
            /// </summary>
            RejectTemp,
            /// <summary>
            /// 500-599
            /// </summary>
            Reject,
            /// <summary>
            /// Not a reply code range; chosen only when Id equals TIMEOUT_ID.
            /// </summary>
            Timeout,
            Unknown,
        }

        /// <summary>
        /// Must stay equal to FtpResult.ID_TIMEOUT so both classes report timeouts with the same
        /// code.
        /// </summary>
        public const int TIMEOUT_ID = -3; //the ID to set for timouts to keep it consistant

        #region Properties
        public int Id { get; private set; }

        public FtpResponseType Type 
        {
            get
            {
                if (Id == TIMEOUT_ID)
                    return FtpResponseType.Timeout;
                else if (Id >= 100 && Id < 200)
                    return FtpResponseType.Info;
                else if (Id >= 200 && Id < 300)
                    return FtpResponseType.CompletedOK;
                else if (Id >= 300 && Id < 400)
                    return FtpResponseType.CompletedPartial;
                else if (Id >= 400 && Id < 500)
                    return FtpResponseType.RejectTemp;
                else if (Id >= 500 && Id < 600)
                    return FtpResponseType.Reject;
                else 
                   return FtpResponseType.Unknown;
            }
        }

        public FtpResponse()
        {
            // -1 means no line has been parsed yet; ParseLine relies on it to detect the first
            // line.
            Id = -1;
            this.Lines = new List<string>();
        }

        public static bool IsCompletedOK(FtpResponse response)
        {
            return response == null ? false : response.Type == FtpResponseType.CompletedOK;
        }

        public static bool IsCompleted(FtpResponse response)
        {
            return response == null ? false : response.Type == FtpResponseType.CompletedOK ||
                                              response.Type == FtpResponseType.CompletedPartial;
        }
        /// <summary>
        /// Contains all received response lines including multiple response lines.
        /// </summary>
        public List<string> Lines { get; private set; }

        public bool MultiLine
        {
            get
            {
                return Lines.Count > 1;
            }
        }

        public List<string> GetEntryLines()
        {
            List<string> ret = new List<string>();
            try
            {
                // A single-line reply has no entry lines, so null is returned, not an empty list.
                if (Lines.Count < 2) return null;

                //first line contains the just the header 
                //(Sometimes Header + first line)

                if (Lines.Count == 3)
                {
                    ret.Add(Lines[1]);
                }
                else
                {
                    // Longer replies skip the first two and the last two lines; for 6 lines only
                    // indexes 2 and 3 are returned.
                    for (int i = 2; i < Lines.Count - 2; i++)
                        ret.Add(Lines[i]);
                }
                //Last line contains just the conclusion
                //so we go until we are 2 lines left.

                return ret;
            }
            catch (Exception)
            {
                return null;
            }
        }

        #endregion /Properties

        /// <summary>
        /// Parses the next response line from the server. It is checked if the line contains
        /// the response id as it would be the case for the first or the last line of a multi line response.
        /// </summary>
        /// <param name="line"></param>
        /// <returns>
        /// Returns true if the response id matches the expected response id or the response contains the end char
        /// of a multiline response. Returns false for an intermediate line.
        /// </returns>
        public bool ParseLine(string line)
        {
            bool lastLine;
            if (Id == -1)
            {
                /* First line */
                Id = ExtractID(line, out lastLine);
                // The 3-digit code is stripped; a line carrying several "\n" parts adds several
                // entries to Lines.
                Lines.AddRange( line.Substring(3).Split('\n') );
            }
            else
            {
                lastLine = false;
                /* Evaluate if we have found a last line */
                try
                {
                    // Lines that do not start with a number make ExtractID throw; the catch keeps
                    // them as intermediate lines.
                    int id = ExtractID(line, out lastLine);
                    // A closing line needs the same code as the first line followed by a space, as
                    // in "250 End" after "250-Start".
                    lastLine = lastLine && (id == this.Id);
                }
                catch (Exception) { }

                // Intermediate lines are stored whole, code prefix included when present.
                if (!lastLine)
                    Lines.AddRange(line.Split('\n'));
                else
                    Lines.AddRange(line.Substring(3).Split('\n'));
            }

            return lastLine;
        }

        /// <summary>
        /// Extracts the first three chars and parses them as int.
        /// Also checks if this line is the last line
        /// </summary>
        /// <param name="line">Line to extract the code from.</param>
        /// <returns>Extracted code.</returns>
        private int ExtractID(string line, out bool lastLine)
        {
            lastLine = false;
            // A line shorter than 4 chars throws.
            int id = Int32.Parse(line.Substring(0, 3));
            if (line[3] == ' ')
                lastLine = true;

            return id;
        }

        public string Contains(string str)
        {
            for (int i = 0; i < this.Lines.Count; i++)
            {
                // Matching is case-insensitive, but every line checked is upper-cased in place,
                // permanently changing Lines.
                this.Lines[i] = this.Lines[i].ToUpper();
                if (this.Lines[i].Contains(str.ToUpper()))
                {
                    return this.Lines[i];
                }
            }

            return null;
        }
        public void TimedOut()
        {
            Id = TIMEOUT_ID;
        }

        /// <summary>
        /// Returns the response id and the first response line
        /// </summary>
        public override string ToString()
        {
            return String.Format("ID: {0} Msg: {1}", Id, Lines.Count > 0 ? Lines[0] : "");
        }
    }
}

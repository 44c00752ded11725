/*
 * Turns the reply to a POP TOP command into a POPMessageInfo holding the header fields.
 * ParseResponse accepts an OK status and marks the reply as multi-line; otherwise it reports the
 * -ERR text or the unexpected data. ParseHeaders is then given the reply's lines one at a time and
 * collects them in responseData, holding back each bare CRLF line until the next line arrives.
 * When the "." line comes, the collected text is trimmed, kept whole in MessageInfo.Message, split
 * into lines and matched as "Name: value" headers. Address headers are split on commas, and
 * Subject is extended by any following lines that have no colon.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Evvelio.Util;
using System.Text.RegularExpressions;

namespace Evvelio.Net.Mail.POP
{
    /// -------------------------------------------------------
    /// 
    /// Member Vars
    /// 
    /// ------------------------------------------------------- 

    #region Class: TOPParser

    internal class TOPParser : ResponseParser
    {
        /// <summary>
        /// Set only when the status is Ok; isMultiLineResponse reports it.
        /// </summary>
        private bool isMLResponse;
        /// <summary>
        /// True from a Subject line until the next line that matches as a header, so lines in
        /// between without a colon are added to the subject.
        /// </summary>
        private bool incompleteSubject;
        private string heldBlankLine;
        /// <summary>
        /// 0 = reading lines, 1 = a bare CRLF line is held in heldBlankLine, 2 = terminating "." seen
        /// and headers parsed.
        /// </summary>
        private int endOfResponse;
        private char[] crlf = {'\r','\n'}; 
        /// <summary>
        /// Accumulates every received line with its CRLF, plus each held blank line once it is
        /// released.
        /// </summary>
        private StringBuilder responseData;
        
        /// <summary>
        /// Created in the constructor and filled in only when the "." line is parsed.
        /// </summary>
        public POPMessageInfo MessageInfo { get; private set; }



        /// -------------------------------------------------------
        /// 
        /// Root Functions
        ///
        /// ------------------------------------------------------- 

        #region Root Functions

        #region Method: TOPParser constructor

        public TOPParser()
        {
            this.endOfResponse = 0;
            responseData = new StringBuilder();
            MessageInfo = new POPMessageInfo();
            incompleteSubject = false;
        }

        #endregion

        #region Method ParseResponse

        /// <summary>
        /// The -ERR text is taken from Data with the first four characters dropped, so "-ERR no
        /// such message" gives "no such message".
        /// </summary>
        internal override bool ParseResponse(Response response)
        {

            if (response.Status == Response.ResponseStatus.Ok)
                isMLResponse = true;
            else if (response.Data.StartsWith("-ERR"))
                ThrowHelper.Command(new string(response.Data.Skip(4).ToArray()).Trim(), null);
            else
                ThrowHelper.Unexpected("Garbage Data. Probably the account is not standard compatible. Response is: " + response.Message, null);

            return base.ParseResponse(response);
        }

        #endregion

        /// <summary>
        /// Each call compares the decoded line exactly with "\r\n" and ".\r\n". It returns true
        /// when the terminator is handled and on every call after that.
        /// </summary>
        internal override bool ParseHeaders(List<byte> data)
        {
            if (endOfResponse > 1)
                return true;

            string dataString = ConvertToString(data);

            switch (endOfResponse)
            {
                case (0):
                    {
                        if(dataString == "\r\n")
                        {
                            heldBlankLine = dataString;
                            endOfResponse = 1;
                        }
                        else if (dataString == ".\r\n")
                        {
                            // The held CRLF is appended before parsing; TrimHeaderData strips
                            // the trailing CRLFs.
                            responseData.Append(heldBlankLine);
                            ParseHeaderData(responseData.ToString());
                            endOfResponse = 2;
                            return true;
                        }
                        else
                            responseData.Append(dataString);
                        break;
                    }
                case (1):
                    {
                        if(dataString == ".\r\n")
                        {
                            // Example: "Subject: Hi\r\n", then "\r\n", then ".\r\n" leaves
                            // "Subject: Hi\r\n\r\n" to be parsed.
                            responseData.Append(heldBlankLine);
                            ParseHeaderData(responseData.ToString());
                            endOfResponse = 2;
                            return true;
                        }
                        else if(dataString == "\r\n")
                        {
                            // Two blank lines in a row: the earlier one is released into
                            // responseData and the new one is held.
                            endOfResponse = 1;
                            responseData.Append(heldBlankLine);
                            heldBlankLine = dataString;
                        }
                        else
                        {
                            // A non-blank line after a held blank line releases the blank first,
                            // which keeps the original order.
                            endOfResponse = 0;
                            responseData.Append(heldBlankLine);
                            heldBlankLine = null;
                            responseData.Append(dataString);
                        }
                        break;
                    }
            }

            return false;
        }

        /// <summary>
        /// Any exception while trimming or reading headers is swallowed; fields set before the
        /// failure keep their values.
        /// </summary>
        private void ParseHeaderData(string data)
        {
            try
            {
                var trimmedData = TrimHeaderData(data);
                MessageInfo.Message = trimmedData;
                // Gives one entry per line, so a folded continuation line becomes its own entry
                // for GetData.
                var lineData = Regex.Split(trimmedData, "\r\n");
                GetData(lineData);
            }
            catch (Exception)
            {
            }
            
        }

        /// <summary>
        /// Strips the trailing CRLFs so that the last header line is kept whole.
        /// </summary>
        private string TrimHeaderData(string data)
        {
            // Example: "Subject: Hi\r\n\r\n" loses all trailing CR and LF characters, gets one
            // CRLF back, and the cut at the last CRLF leaves "Subject: Hi". Because a CRLF is
            // always appended, index is never negative.
            data = data.TrimEnd(crlf) + "\r\n";
            int index = data.LastIndexOf("\r\n");
            if (index >= 0)
                data=data.Substring(0, index);
            return data;
        }

        private void GetData(string[] data)
        {
            // Head is everything before the first colon and value is the rest, including its
            // leading space; any line with at least one character before a colon matches.
            Regex rex = new Regex("^(?<head>[^:]+):(?<value>.*)$", RegexOptions.IgnoreCase);
            for (int i = 0; i < data.Length; i++)
            {
                Match m = rex.Match(data[i]);
                if (m.Success)
                {
                    incompleteSubject = false;
                    string type=m.Groups["head"].Value;
                    // Header names match in any case; unknown headers are skipped but still end a
                    // subject continuation.
                    switch (type.ToLower())
                    {
                        case ("from"):
                            MessageInfo.From = ParseAddressesString(m.Groups["value"].Value);
                            break;
                        case ("to"):
                            MessageInfo.To = ParseAddressesString(m.Groups["value"].Value);
                            break;
                        case ("subject"):
                            // TrimStart drops the space after the colon; trailing spaces stay.
                            MessageInfo.Subject = m.Groups["value"].Value.TrimStart();
                            incompleteSubject = true;
                            break;
                        case ("date"):
                            // Date is kept as the header text and is not parsed.
                            MessageInfo.Date = m.Groups["value"].Value.TrimStart();
                            break;
                        case ("message-id"):
                            MessageInfo.MessageID = m.Groups["value"].Value.TrimStart();
                            break;
                        case ("bcc"):
                            MessageInfo.BCC = ParseAddressesString(m.Groups["value"].Value);
                            break;
                        case ("cc"):
                            MessageInfo.CC = ParseAddressesString(m.Groups["value"].Value);
                            break;
                        case ("in-reply-to"):
                            MessageInfo.InReplyTo = ParseAddressesString(m.Groups["value"].Value);
                            break;
                        case ("reply-to"):
                            MessageInfo.ReplyTo = ParseAddressesString(m.Groups["value"].Value);
                            break;
                        case ("sender"):
                            MessageInfo.Sender = ParseAddressesString(m.Groups["value"].Value);
                            break;
                        default:
                            break;
                    }
                }
                else
                {
                    // Continuation text is added as it stands, leading whitespace included, so
                    // "Subject: Long" followed by " title" gives "Long title". Continuation lines
                    // after any other header are dropped.
                    if (incompleteSubject)
                        MessageInfo.Subject += data[i];
                }    
            }
        }

        /// <summary>
        /// Splits on every comma and trims leading spaces from each part. Example: "A, B" gives [A,
        /// B]; an empty value gives one empty string, and null gives null.
        /// </summary>
        private string[] ParseAddressesString(string data)
        {
            if (data == null)
                return null;
            var addresses = Regex.Split(data, ",");
            for (int i = 0; i < addresses.Length; i++)
            {
                addresses[i] = addresses[i].TrimStart();
            }
            return addresses;
        }
        /// <summary>
        /// True only after ParseResponse has seen an Ok status.
        /// </summary>
        public override bool isMultiLineResponse
        {
            get
            {
                return isMLResponse;
            }
        }

        /// <summary>
        /// Decodes with Encoding.Default, reached through UTF8Encoding, and returns null if that
        /// throws; a null line matches neither marker and appends nothing.
        /// </summary>
        private string ConvertToString(List<byte> ba)
        {
            try
            {
                return UTF8Encoding.Default.GetString(ba.ToArray(), 0, ba.Count);
            }
            catch (Exception)
            {
                return null;
            }
        }
        #endregion
    }


    #endregion
}

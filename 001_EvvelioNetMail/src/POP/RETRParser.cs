/*
 * Copies the body of a POP RETR reply into a Stream supplied by the caller while watching for the
 * terminating "." line. ParseResponse reports a non-OK status line, passing the text after "-ERR"
 * as a command error, before deferring to the base parser. ParseBody is then given the received
 * bytes and compares them as whole lines against a bare CRLF and ".\r\n". It tracks endOfResponse:
 * 0 for ordinary lines, 1 while a bare CRLF line is held back, and 2 once "." arrives. Lines pass
 * through WriteToStream, which batches them in a 2048-byte buffer and empties that buffer when the
 * terminator is reached.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;
using Evvelio.Util;

namespace Evvelio.Net.Mail.POP
{
    /// -------------------------------------------------------
    /// 
    /// Member Vars
    /// 
    /// ------------------------------------------------------- 


    #region Class: RETRParser

    internal class RETRParser : ResponseParser
    {
        private const string CONTENT_DISPOSITION = @"Content-Disposition:(\s)*attachment";
        private const int MAX_ITEMS = 2048; // ~2kb of data.

        private Stream stream;

        private int endOfResponse;

        /// <summary>
        /// Count of bytes waiting in buffer; the branches in WriteToStream keep it below MAX_ITEMS.
        /// </summary>
        private int offset;

        /// <summary>
        /// The latest bare CRLF line, written only when the next line arrives; null when nothing is
        /// held.
        /// </summary>
        private byte[] heldBlankLine;

        private byte[] buffer;

        private byte[] crlf = { 13, 10 };

        /// <summary>
        /// The stream is only written to and flushed here, never closed, so the caller owns it.
        /// </summary>
        public RETRParser(Stream stream)
        {
            this.stream = stream;

            endOfResponse = 0;

            HasAttachements = false;

            buffer = new byte[MAX_ITEMS];
            offset = 0;
        }

        internal override Stream GetStream()
        {
            return stream;
        }

        public bool HasAttachements { get; private set; }

        internal override bool ParseResponse(Response response)
        {
            string msg = response.Message;

            if (response.Status != Response.ResponseStatus.Ok)
	        {
                if (msg.StartsWith("-ERR"))
                    ThrowHelper.Command(new string(msg.Skip(4).ToArray()).Trim(), null);
                else
                    ThrowHelper.Unexpected("Garbage Data. Probably the account is not standard compatible. Response is: " + response.Message, null);
	        }

            return base.ParseResponse(response);
        }

        /// <summary>
        /// The index argument is not used.
        /// </summary>
        internal override bool ParseBody(List<byte> data, int index)
        {
            return ParseBody(data);
        }

        private bool ParseBody(List<byte> data)
        {
            // Once the terminator has been handled, further calls write nothing and report
            // completion.
            if (endOfResponse > 1)
                return true;
           
            byte[] chars = data.ToArray();

            // The attachment search stops once a match is found; until then every line is decoded
            // and searched.
            if (HasAttachements == false)
            {
                 var charsStr = ConvertToString(chars);
                Regex regex = new Regex(CONTENT_DISPOSITION, RegexOptions.IgnoreCase);
                Match match = regex.Match(charsStr);
                if (match.Success)
                    HasAttachements = true;
            }
            switch(endOfResponse)
            {
                case(0):{
                        // A bare CRLF is held rather than written; if "." follows, it is still
                        // written before the final flush.
                        if(chars.Length == 2 && chars[0] == 0x0d && chars[1] == 0x0a)
                        {
                            heldBlankLine = chars;
                            endOfResponse = 1;
                        }
                        else if(chars.Length == 3 && chars[0] == 0x2e && chars[1] == 0x0d && chars[2] == 0x0a)
                        {
                            endOfResponse = 2;
                            // In state 0 heldBlankLine is null, so this writes no data; with
                            // endOfResponse at 2, it only empties the buffer into the stream.
                            WriteToStream(heldBlankLine);
                            stream.Flush();
                            return true;
                        }
                        else 
                        {
                            WriteToStream(chars);
                            stream.Flush();
                        }

                    break;
            
                    }
                case(1):
                    {
                        if(chars.Length == 3 && chars[0] == 0x2e && chars[1] == 0x0d && chars[2] == 0x0a)
                        {
                            endOfResponse = 2;
                            WriteToStream(heldBlankLine);
                            stream.Flush();
                            return true;
                        }
                        else if(chars.Length == 2 && chars[0] == 0x0d && chars[1] == 0x0a)
                        {
                            // Two blank lines in a row: the earlier one is written and the new one
                            // is held.
                            endOfResponse = 1;
                            WriteToStream(heldBlankLine);
                            heldBlankLine = chars;
                        }
                        else
                        {
                            // An ordinary line after a held blank line: the blank is written
                            // first, then the line, so the original order is kept.
                            endOfResponse = 0;
                            WriteToStream(heldBlankLine);
                            heldBlankLine = null;
                            WriteToStream(chars);
                        }

                    break;
                    }
            }

            return false;
        }

        /// <summary>
        /// Batches lines in buffer. Example with offset 2000: a 100-byte line makes 2100 &gt;=
        /// 2048, so the 2000 buffered bytes are written, offset resets, and the line is copied in,
        /// leaving offset 100. A line of 2048 bytes or more is written straight through. Once
        /// endOfResponse is 2, the buffered bytes and the given data are written and offset returns
        /// to 0.
        /// </summary>
        private void WriteToStream(byte[] data)
        {
            try
            {
                int length=data == null ? 0 : data.Length;
                if (endOfResponse == 2)
                {
                    if (offset + length >= MAX_ITEMS)
                    {
                        if (offset > 0)
                            stream.Write(buffer, 0, offset);
                        stream.Write(data, 0, length);
                        offset = 0;
                    }

                    else
                    {
                        if (data != null)
                            data.CopyTo(buffer, offset);
                        stream.Write(buffer, 0, offset + length);
                        offset = 0;
                    }
                }
                else if (offset + length >= MAX_ITEMS)
                {
                    stream.Write(buffer, 0, offset);
                    offset = 0;
                    if (length >= MAX_ITEMS)
                        stream.Write(data, 0, length);
                    else
                    {
                        if (data != null)
                            data.CopyTo(buffer, offset);
                        offset += length;
                    }
                }
                else
                {
                    if (data != null)
                        data.CopyTo(buffer, offset);
                    offset += length;
                }
            }
            catch (Exception)
            {
                ThrowHelper.Command("could not write data to file", null);
                
            }
        }

        /// <summary>
        /// Decodes with Encoding.Default, reached through the UTF8Encoding type, and returns null
        /// if decoding throws.
        /// </summary>
        private string ConvertToString(byte[] ba)
        {
            try
            {
                return UTF8Encoding.Default.GetString(ba, 0, ba.Length);
            }
            catch (Exception)
            {
                return null;
            }
        }

        public override bool WriteToFile
        {
            get { return true; }
        }
    }


    #endregion
}

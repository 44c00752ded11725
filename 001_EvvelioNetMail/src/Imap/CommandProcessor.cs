using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>
    /// Sends one command at a time over the connection and feeds every response line to the
    /// command's parser until the tagged completion (or a "+" continuation). A refused command
    /// (NO/BAD) throws ImapException. A command that gets no complete answer within Timeout
    /// milliseconds closes the connection and throws.
    /// </summary>
    internal class CommandProcessor
    {
        private static readonly Regex LITERAL = new Regex(@"\{(?<count>\d+)\}\r\n$", RegexOptions.Compiled);

        private readonly Connection con;
        private readonly Timer watchdog;
        private volatile bool timedOut;

        public event OnDataTrace DataTrace;

        public CommandProcessor(Connection connection)
        {
            con = connection;
            Timeout = 60000;
            watchdog = new Timer(OnWatchdog, null, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
        }

        public int Timeout { get; set; }

        /// <summary>The parser of the last command.</summary>
        public ResponseParser Parser { get; private set; }

        public void Execute(string command)
        {
            Execute(new ResponseParser(), command);
        }

        public void Execute(ResponseParser parser, string command)
        {
            Parser = parser;
            Run(parser, delegate
            {
                Trace(command, true);
                if (!con.SendCommand(command))
                    ThrowHelper.Connection("could not send command.");
            });
        }

        /// <summary>Sends the file as the literal a command (APPEND) announced, then reads its completion.</summary>
        public void UploadFile(Stream file)
        {
            Run(Parser, delegate
            {
                byte[] buffer = new byte[8192];
                int n;
                while ((n = file.Read(buffer, 0, buffer.Length)) > 0)
                {
                    if (!con.SendBytes(buffer, n))
                        ThrowHelper.Connection("could not send data.");
                    Parser.BytesTransfered += n;
                    ResetTimeout();
                }
                con.SendBytes(new byte[] { 13, 10 }, 2);
                Trace(string.Format("<{0} bytes>", Parser.BytesTransfered), true);
            });
        }

        public void ResetTimeout()
        {
            watchdog.Change(Timeout, System.Threading.Timeout.Infinite);
        }

        private void Run(ResponseParser parser, Action send)
        {
            timedOut = false;
            ResetTimeout();
            try
            {
                send();
                ReadResponses(parser);
            }
            catch (ImapException)
            {
                throw;
            }
            catch (Exception e)
            {
                if (timedOut)
                {
                    parser.OnTimeout();
                    ThrowHelper.Connection("timed out.", e);
                }
                parser.OnConnectionError(e);
                ThrowHelper.Connection("lost.", e);
            }
            finally
            {
                watchdog.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
            }
        }

        private void OnWatchdog(object state)
        {
            timedOut = true;
            try { con.Close(); }
            catch (Exception) { }
        }

        private void ReadResponses(ResponseParser parser)
        {
            Exception parseError = null;
            while (true)
            {
                string line = ReadLine(parser);
                Trace(line.TrimEnd('\r', '\n'), false);
                ResetTimeout();

                Response response = new Response(line);
                try
                {
                    parser.ParseResponse(response);
                }
                catch (Exception e)
                {
                    // keep reading up to the completion so the next command starts in step
                    if (parseError == null)
                        parseError = e;
                }

                if (response.Type == Response.ResponseType.COMMAND_CONTINUATION)
                    return;

                if (response.Type == Response.ResponseType.TAGGED)
                {
                    if (parseError != null)
                        throw new ImapParserException("Cannot read the response: " + parseError.Message, parseError);
                    if (response.Status != Response.ResponseStatus.Ok)
                        ThrowHelper.Command(response.Id + " " + response.Message);
                    return;
                }
            }
        }

        /// <summary>
        /// Reads one response. Literals are folded into the text, or, for a parser that takes them
        /// as data, written to its stream (the text then holds an empty string in their place).
        /// </summary>
        private string ReadLine(ResponseParser parser)
        {
            if (parser.IncludeLiterals)
                return con.ReadResponse(true);

            StringBuilder res = new StringBuilder();
            string line = con.ReadResponse(false);
            Match m;
            while ((m = LITERAL.Match(line)).Success)
            {
                res.Append(line, 0, m.Index).Append("\"\"");
                int left = int.Parse(m.Groups["count"].Value);
                Stream target = parser.GetStream() ?? Stream.Null;
                while (left > 0)
                {
                    int n = con.WriteToStream(target, left);
                    if (n <= 0)
                        ThrowHelper.Connection("closed by the server.");
                    left -= n;
                    parser.BytesTransfered += n;
                    ResetTimeout();
                }
                line = con.ReadResponse(false);
            }
            res.Append(line);
            return res.ToString();
        }

        private void Trace(string data, bool tx)
        {
            if (DataTrace != null)
                DataTrace(this, new DataTraceEventArgs(data, tx));
        }
    }
}

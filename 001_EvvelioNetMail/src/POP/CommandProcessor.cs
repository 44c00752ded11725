/*
 * Runs one POP3 command at a time under a watchdog. Execute arms a one-shot timer, sends the
 * command and lets the parser read the status line. When more is wanted, Execute hands the reading
 * to the connection along with this processor, whose ResetTimeout re-arms the timer. If the timer
 * fires first, it closes the connection so the blocked read fails, and the shared timedOut flag
 * makes that failure count as a timeout.
 */
using System;
using System.Threading;

namespace Evvelio.Net.Mail.POP
{
    /// <summary>
    /// Sends one POP3 command and reads its status line, then, for TOP and RETR, the lines up to
    /// the terminating "." through the connection. A -ERR throws POPException (ErrorCode 1). A
    /// command that makes no progress within Timeout milliseconds closes the connection and
    /// throws; ResetTimeout marks progress.
    /// </summary>
    internal class CommandProcessor
    {
        private readonly Connection con;
        private readonly Timer watchdog;
        /// <summary>
        /// The flag is set on the timer thread and read on the caller's, hence volatile.
        /// </summary>
        private volatile bool timedOut;

        public CommandProcessor(Connection connection)
        {
            con = connection;
            Timeout = 60000;
            // The timer is created disarmed; ResetTimeout arms it with period Infinite, so it
            // fires at most once per arming.
            watchdog = new Timer(OnWatchdog, null, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
        }

        public int Timeout { get; set; }

        public void ResetTimeout()
        {
            watchdog.Change(Timeout, System.Threading.Timeout.Infinite);
        }

        public void Execute(ResponseParser parser, string command)
        {
            timedOut = false;
            ResetTimeout();
            try
            {
                if (!con.SendCommand(command))
                    ThrowHelper.Connection("could not send command.");

                Response response = new Response(con.ReadResponse(false));
                parser.ParseResponse(response);
                if (parser.Status != CompletionStatus.Ok)
                    ThrowHelper.Command(parser.Message.Trim(), null);

                if (parser.isMultiLineResponse || parser.WriteToFile)
                {
                    if (parser.WriteToFile)
                        con.ReadBody(parser, this);
                    else
                        con.ReadHeaders(parser, this);
                }
            }
            catch (POPException e)
            {
                // A refused command or connection error is rethrown unchanged unless the watchdog
                // fired, in which case the parser is told of the timeout first.
                if (timedOut)
                {
                    parser.OnTimeout();
                    ThrowHelper.Connection("timed out.", e);
                }
                throw;
            }
            catch (Exception e)
            {
                if (timedOut)
                    parser.OnTimeout();
                else
                    parser.OnConnectionError(new POPException(e.Message, e));
                ThrowHelper.Connection(timedOut ? "timed out." : "lost.", e);
            }
            finally
            {
                // Disarms the watchdog on every exit, so it cannot close the connection between
                // commands.
                watchdog.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
            }
        }

        private void OnWatchdog(object state)
        {
            timedOut = true;
            try { con.Close(); }
            catch (Exception) { }
        }
    }
}

/*
 * Drives a POP3 session over one connection. Connect opens the socket, checks the greeting and
 * starts in AuthorizationState, and Login swaps in TransactionState once USER and PASS both
 * succeed. Each public call checks State and gets its command text from the current state object,
 * which throws for a command that state refuses. The text then runs through the shared
 * CommandProcessor, with a parser that collects the result. Disconnect closes the connection and
 * drops all three objects, returning to Idle so Connect can run again.
 */
using System;
using System.IO;
using System.Net;
using Evvelio.Net.Mail.POP.States;
using Evvelio.Net.Security.Ssl;
using Evvelio.Util;

namespace Evvelio.Net.Mail.POP
{
    /// <summary>
    /// POP3 client (RFC 1939): connect (plain or SSL), USER/PASS login, STAT, TOP, LIST, RETR,
    /// DELE and QUIT. Message numbers are 1-based. Errors come as POPException.
    /// </summary>
    public class POPClient
    {
        private Connection con;
        private CommandProcessor processor;
        /// <summary>
        /// Holds the state object for the session; it is replaced on Login and Logout and set to
        /// null by Disconnect.
        /// </summary>
        private ServerState pop;

        public POPClient()
        {
            State = ConnectionState.Idle;
        }

        public ConnectionState State { get; private set; }

        public ServerInfo Host { get; set; }

        /// <summary>Number of messages in the maildrop, from GetMaildropData.</summary>
        public int MessageCount { get; private set; }

        /// <summary>Size of the maildrop in bytes, from GetMaildropData.</summary>
        public long TotalSize { get; private set; }

        public void Connect()
        {
            if (State != ConnectionState.Idle)
                ThrowHelper.Connection("already connected.");
            if (Host == null)
                ThrowHelper.ArgumentNull("Host");

            SecureSocket socket = null;
            try
            {
                IPAddress address = Tools.GetFirstIPv4Address(Dns.GetHostEntry(Host.Host).AddressList);
                // With Ssl, the TLS handshake runs inside the SecureNetworkStream constructor,
                // which checks the certificate against Host.Host.
                SecurityOptions options = new SecurityOptions(Host.Security == ServerInfo.SecurityMode.Ssl ? SecureProtocol.TLS1 : SecureProtocol.None);
                options.CommonName = Host.Host;
                socket = new SecureSocket(address.AddressFamily, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp, options);
                socket.Connect(new IPEndPoint(address, Host.Port));
                con = new Connection(new SecureNetworkStream(socket, true));
            }
            catch (Exception e)
            {
                // Only the socket needs closing here: con is assigned last, so it stays null when
                // any earlier step fails.
                if (socket != null)
                    socket.Close();
                ThrowHelper.Connection("could not connect.", e);
            }

            // On a refused greeting the connection is closed and State stays Idle, so no command
            // can run on it.
            if (con.GreetingState != Connection.Greeting.Ok)
            {
                con.Close();
                con = null;
                ThrowHelper.Connection("refused.");
            }
            processor = new CommandProcessor(con);
            pop = new AuthorizationState();
            State = ConnectionState.Authorization;
        }

        public void Login(string username, string password)
        {
            CheckConnectionState();
            // A failed USER throws before PASS is sent, and pop changes only when both succeed.
            processor.Execute(new ResponseParser(), pop.User(username));
            processor.Execute(new ResponseParser(), pop.Password(password));
            pop = new TransactionState();
        }

        /// <summary>STAT: sets MessageCount and TotalSize.</summary>
        public void GetMaildropData()
        {
            CheckConnectionState();
            ResponseParser parser = new ResponseParser();
            processor.Execute(parser, pop.Stat());
            // The items are split on spaces and the first is skipped, so a message reading "+OK 2
            // 320" gives MessageCount 2 and TotalSize 320. Fewer than three items, or items that
            // are not numbers, throw.
            string[] items = parser.Message.Trim().Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            int count;
            long size;
            if (items.Length < 3 || !Tools.ToInt(items[1], out count) || !long.TryParse(items[2], out size))
            {
                ThrowHelper.Unexpected("STAT response: " + parser.Message, null);
                return;
            }
            MessageCount = count;
            TotalSize = size;
        }

        /// <summary>TOP n 0: the header of a message.</summary>
        public POPMessageInfo GetMessageHeaders(int message)
        {
            CheckConnectionState();
            TOPParser parser = new TOPParser();
            processor.Execute(parser, pop.Top(message, 0));
            return parser.MessageInfo;
        }

        /// <summary>LIST n: the size of a message in bytes.</summary>
        public int GetMessageSize(int message)
        {
            CheckConnectionState();
            LISTParser parser = new LISTParser();
            processor.Execute(parser, pop.List(message));
            return parser.Size;
        }

        /// <summary>RETR n into file; tells whether the message has a part sent as attachment.</summary>
        public void DownloadMessage(int message, string file, ref bool hasAttachments)
        {
            CheckConnectionState();
            if (string.IsNullOrEmpty(file))
                ThrowHelper.ArgumentNull("file");
            // FileMode.Create truncates an existing file. The using block closes the file even
            // when the command throws, and hasAttachments changes only on success.
            using (FileStream fs = new FileStream(file, FileMode.Create, FileAccess.Write))
            {
                RETRParser parser = new RETRParser(fs);
                processor.Execute(parser, pop.Retr(message));
                hasAttachments = parser.HasAttachements;
            }
        }

        /// <summary>DELE n: the message goes when the session ends with Logout.</summary>
        public void DeleteMessage(int message)
        {
            CheckConnectionState();
            processor.Execute(new ResponseParser(), pop.Dele(message));
        }

        /// <summary>QUIT: ends the session; deletions take effect.</summary>
        public void Logout()
        {
            CheckConnectionState();
            processor.Execute(new ResponseParser(), pop.Quit());
            // State stays Authorization after QUIT; only Disconnect returns it to Idle.
            pop = new AuthorizationState();
        }

        public void Disconnect()
        {
            CheckConnectionState();
            try
            {
                con.Close();
            }
            catch (Exception e)
            {
                ThrowHelper.Connection("failed to disconnect.", e);
            }
            finally
            {
                // These fields are reset in finally, so a failed Close still leaves the client
                // Idle and ready to Connect.
                con = null;
                processor = null;
                pop = null;
                State = ConnectionState.Idle;
            }
        }

        /// <summary>
        /// Checks only for Idle; a command that is invalid in the current session state is refused
        /// by the ServerState object instead.
        /// </summary>
        private void CheckConnectionState()
        {
            if (State == ConnectionState.Idle)
                ThrowHelper.Connection("not connected.");
        }
    }
}

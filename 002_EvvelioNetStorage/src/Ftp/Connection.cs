using System;
using System.Linq;
using System.Text;
using System.Net;
using System.Threading;
using System.Net.Sockets;

namespace Evvelio.Net.Storage.Ftp
{
    internal class Connection : DataConnection
    {
        /// <summary>
        /// Only used for the greeting read in Open, so the server's welcome may take longer than
        /// normal replies.
        /// </summary>
        private const int CONNECTION_TIMEOUT = 50000000;
        private bool passiveMode;
        /// <summary>
        /// Creates a control connection that uses passive mode for data connections
        /// </summary>
        /// <param name="hostname">
        /// Connection hostname
        /// </param>
        /// <param name="port">
        /// Connection port
        /// </param>
        public Connection(string hostname, int port) : base(hostname, port)
        {
            // Passive is the only mode OpenDataConnection supports; any other mode throws.
            this.passiveMode = true;
        }

        public FtpResponse Open()
        {
            base.Open();
            FtpResponse response =  ReadResponse(CONNECTION_TIMEOUT);
            return response;
        }

        public FtpResponse SendCommand(string command)
        {
            WriteLine(command);
            return ReadResponse();
        }

        public FtpResponse SendCommand(string command, int timeout)
        {
            WriteLine(command);
            return ReadResponse(timeout);
        }

        public FtpResponse ReadResponse()
        {
            return ReadResponse(TIMEOUT);
        }
        /// <summary>
        /// Reads and decodes the newest server response
        /// </summary>
        /// <returns>
        /// A FtpResponse that holds information about the server response.
        /// </returns>
        public FtpResponse ReadResponse(int timeout)
        {
            FtpResponse response = new FtpResponse();
            bool continueReadServer;

            // Reads lines until ParseLine sees the closing line of a reply, possibly spread over
            // several lines.
            do
            {
                bool exceptionTimeout;
                string line = ReadLine(timeout, out exceptionTimeout);
                // On a timeout the partial reply is returned with the timeout id instead of
                // throwing.
                if (exceptionTimeout)
                {
                    response.TimedOut();
                    break;
                }

                continueReadServer = response.ParseLine(line);
            } while (!continueReadServer);

            return response;
        }

        /// <summary>
        /// Tries to open a data connection (only PASV - Passive mode is supported)
        /// </summary>
        /// <param name="dataConnection">
        /// [Out] The newly created data connection
        /// </param>
        /// <returns>
        /// OK if the data connection was successfully created.
        /// </returns>
        public FtpResult OpenDataConnection(out DataConnection dataConnection)
        {
            dataConnection = null;

            // Binary mode is set before every data connection so transfers are not changed by
            // line-ending conversion.
            FtpResponse response = SendCommand("TYPE I");
            if (FtpResponse.IsCompletedOK(response) != true)
            {
                return FtpResult.Error("Error setting type I", response);
            }

            try
            {
                System.Net.IPEndPoint dataEndPoint = null;
                if (passiveMode == true)
                {
                    string responseString = SwitchToPassiveMode();
                    dataEndPoint = DataConnection.GetEndPointFromPassiveResponse(responseString);
                }
                else
                {
                    throw new NotSupportedException("Active mode is not supported.");
                }

                dataConnection = new DataConnection(dataEndPoint);
                // The data link shares the control link's encoding so listings decode the same way
                // as commands.
                dataConnection.Encoding = this.Encoding;
                dataConnection.Open();
            }
            catch (Exception e)
            {
                dataConnection = null;
                /* check if we couldn't connect because of a Connection refused issue.
                 * This may happen if the server dosent support PASV command or the 
                 * port is being filtered on the server. */
                SocketException socketException = e as SocketException;
                // 10061 is the Winsock code for a refused connection; it is reported as FTP code
                // 425 (cannot open data connection).
                if (socketException != null && socketException.ErrorCode == 10061)
                {
                    return FtpResult.Error(e.Message, 425);
                }
                return FtpResult.Error("Could not open data connection: " + e.Message);
            }

            return FtpResult.OK;
        }

        /// <summary>
        /// Send a PASV command to the server and reads the response
        /// </summary>
        /// <returns>
        /// On success this method returns the response string from the FTP server, which needs to be
        /// parsed to retrieve the end point. On failure an exception will be thrown.
        /// </returns>
        private string SwitchToPassiveMode()
        {
            // Send the PASV command and read the response
            FtpResponse response = SendCommand("PASV");
            if (response == null)
            {
                throw new Exception("PASV| No response from server");
            }
            if (response.Type != FtpResponse.FtpResponseType.CompletedOK)
            {
                throw new Exception("PASV| Bad response: " + response.Lines[0]);
            }

            return response.Lines[0];
        }

        /// <summary>
        /// Method tests the socket connection.
        /// Note: Only do this if there is no data connection is being used!
        /// </summary>
        /// <returns>
        /// True: Connection still alive. False: Connection lost.
        /// </returns>
        public bool IsSocketConnected()
        {
            //Send a NOOP command and wait up to 2 seconds.
            //We then check if we receive a response (we should).
            String command = "NOOP\r\n";
            byte[] cmdBytes = Encoding.GetBytes(command);
            byte[] recvBytes = new byte[256];

            try
            {
                // NOOP is written directly to the socket, bypassing ReadResponse, so its reply
                // bytes are consumed here.
                Socket.Send(cmdBytes, cmdBytes.Length, 0);

                // Polls 40 times at 50 ms, about 2 seconds, for any reply.
                for (int i = 0; Socket.Available <= 0 && i < 40; i++)
                {
                    Thread.Sleep(50);   //wait 2 seconds total
                }

                if (Socket.Available > 0)  //We've received a response
                {
                    // Only up to 256 bytes are read; a longer reply would leave its remainder for
                    // the next ReadResponse.
                    Socket.Receive(recvBytes);
                }
                else //No response recieved in timeout period, connection is down
                {
                    return false;
                }
            }
            catch (Exception)
            {
                try
                {
                    Socket.Close();
                }
                catch (SocketException)
                {
                }

                return false;   //Socket error, close socket just in case.
            }

            return true;    //All OK
        }
    }
}

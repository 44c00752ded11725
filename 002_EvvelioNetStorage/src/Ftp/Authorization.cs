/*
 * Logs in to an FTP server and then probes it, storing what it learns in its own properties for
 * later commands to read. InternalExecute sends USER, then PASS when the server asks for one. It
 * then runs DetectSystemType (SYST) and DetectFeatures (FEAT, OPTS UTF8 ON, PWD) in that order,
 * stopping at the first error. DetectFeatures may switch the connection's encoding to UTF-8, which
 * changes how later commands on the same connection are encoded.
 */
namespace Evvelio.Net.Storage.Ftp
{
    using System;
    using System.Text;

    internal class Authorization : FtpCommand
    {
        public Authorization(string user, string password)
        {
            if (String.IsNullOrEmpty(user))
            {
                throw new ArgumentException("user argument is null or empty");
            }

            Username = user;
            Password = password;

            this.Authenticated = false;
            this.ServerType = FtpServerType.Unknown;
            this.UseMLSD = false;
        }

        public string Username { get; private set; }

        public string Password { get; private set; }

        public bool Authenticated { get; private set; }

        public FtpServerType ServerType { get; private set; }

        public bool UseMLSD { get; private set; }

        public string RemoteDirectory { get; private set; }

        protected override FtpResult InternalExecute(Connection connection)
        {
            // A completed reply to USER means no password is needed. That path returns at once, so
            // ServerType stays Unknown, UseMLSD stays false and RemoteDirectory stays null.
            var response = connection.SendCommand("USER " + Username);

            if (response.Type == FtpResponse.FtpResponseType.CompletedOK)
            {
                this.Authenticated = true;
                return FtpResult.OK;
            }
            else if (response.Type == FtpResponse.FtpResponseType.CompletedPartial)
            {
                response = connection.SendCommand("PASS " + Password);
                // Only codes 202 and 230 count as a successful login. Any other reply, or a USER
                // reply that is neither complete nor partial, leaves Authenticated false.
                Authenticated = (response.Id == 202)
                             || (response.Id == 230);
            }

            if (!Authenticated)
            {
                return FtpResult.Error("Authentication failed. Response: ", response);
            }

            var result = DetectSystemType(connection);

            if (result != Result.ResultType.OK)
            {
                return result;
            }

            return DetectFeatures(connection);
        }

        //Determine server type: Windows or Unix/Linux
        private FtpResult DetectSystemType(Connection connection)
        {
            var response = connection.SendCommand("SYST");

            // UNIX is checked first, so a reply containing both words is taken as Unix; a non-null
            // result from Contains counts as a match.
            if (response.Contains("UNIX") != null)
            {
                this.ServerType = FtpServerType.Unix;
            }
            else if (response.Contains("WINDOWS") != null)
            {
                this.ServerType = FtpServerType.Windows;
            }

            if (this.ServerType == FtpServerType.Unknown)
            {
                return FtpResult.Error("Could not detect the OS type of the server. Response: ", response);
            }

            return FtpResult.OK;
        }

        private FtpResult DetectFeatures(Connection connection)
        {
            var features = connection.SendCommand("FEAT");
            // The FEAT reply is kept aside and scanned only after the UTF-8 option has been tried.
            var response = connection.SendCommand("OPTS UTF8 ON");

            if (FtpResponse.IsCompletedOK(response))
            {
                connection.Encoding = Encoding.UTF8;
            }

            foreach (var featureLine in features.Lines)
            {
                // Any feature line containing MLST enables MLSD listings.
                if (featureLine.Contains("MLST"))
                {
                    this.UseMLSD = true;
                }
            }

            //Get the remote directory
            response = connection.SendCommand("PWD");
            if (!FtpResponse.IsCompletedOK(response))
            {
                return FtpResult.Error("Could not get working directory", response);
            }

            // Takes the text between the first two double quotes of the first PWD line: 257
            // "/home/user" is current directory gives /home/user. If both quotes are not present,
            // this is an error.
            var startIndex = response.Lines[0].IndexOf("\"");
            if (startIndex >= 0)
            {
                var endIndex = response.Lines[0].IndexOf("\"", startIndex + 1);
                if (endIndex > startIndex)
                {
                    this.RemoteDirectory = response.Lines[0].Substring(startIndex + 1, endIndex - startIndex - 1);
                    return FtpResult.OK;
                }
            }

            return FtpResult.Error("Could not get working directory", response);
        }
    }
}

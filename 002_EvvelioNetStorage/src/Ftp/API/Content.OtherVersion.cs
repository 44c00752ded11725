/*
 * Runs binary FTP transfers over a passive data connection, reports the running byte count, and
 * stops when the shared OperationControl is cancelled. Each Begin method hands its synchronous
 * transfer to FtpCommand.BeginExecute together with the completion callback. A transfer sends TYPE
 * I, opens the data connection, issues RETR or STOR on the control connection, and moves the bytes
 * in 16 KiB chunks. It then closes the data connection, and only after that reads the final
 * control reply, which decides between OK, cancelled and error.
 */
using Evvelio.Net.Storage.Ftp.API;
using System;
using System.Windows.Forms;
using System.IO;

namespace Evvelio.Net.Storage.Ftp.API
{
    internal class Content
    {
        /// <summary>
        /// The UI control passed to FtpCommand.BeginExecute. It is not the OperationControl
        /// parameter, which the download methods also name control.
        /// </summary>
        private Control control;

        public Content(Control control)
        {
            this.control = control;
        }

        /// <summary>
        /// Inside the lambda, control means the OperationControl parameter, while this.control is
        /// the UI control given to BeginExecute; the entry is passed to BeginExecute as well.
        /// </summary>
        public void BeginDownload(Connection connection, string localPath, Entry entry, Action<FtpResult, object> doneCallback,
                                    Action<long> progressCallback, OperationControl control)
        {
            FtpCommand.BeginExecute(this.control, entry, new Func<FtpResult>(() =>
            {
                return Download(connection, localPath, entry, progressCallback, control);
            }), doneCallback);
        }

        public FtpResult Download(Connection connection, string localPath, Entry entry,
            Action<long> progressCallback, OperationControl control)
        {
            long size = -1;
            FtpResponse response = connection.SendCommand("TYPE I");
            if (FtpResponse.IsCompletedOK(response) != true)
            {
                return FtpResult.Error("Error setting type I", response);
            }
            DataConnection dataConnection;
            FtpResult result = connection.OpenDataConnection(out dataConnection);
            if (result.Succeeded() == false)
            {
                return result;
            }

            // The server must answer with a 1xx preliminary reply before any data flows. Any other
            // reply means no transfer started, so the data connection that is already open is
            // closed here.
            response = connection.SendCommand("RETR " + entry.Path);
            if (response.Type != FtpResponse.FtpResponseType.Info)
            {
                dataConnection.Close();
                return FtpResult.Error("Could not retrieve file", response);
            }

            FileStream fs = null;
            try
            {
                byte[] buf = new byte[16 * 1024];
                // FileMode.Create replaces any existing file at localPath.
                fs = new FileStream(localPath, FileMode.Create);
                long total = 0;

                // Ends when the data connection closes, when the user cancels through the
                // OperationControl, or when Receive returns 0, which marks end of file in stream
                // mode. Example: a 40,000-byte file whose Receive calls fill the buffer reports
                // totals of 16384, 32768 and then 40000.
                while (dataConnection.IsClosed == false && control.Cancel == false)
                {
                    int bytes = dataConnection.Receive(buf);
                    if (bytes > 0)
                    {
                        total += bytes;
                        fs.Write(buf, 0, bytes);
                        progressCallback(total);
                    }
                    else
                    {
                        break;
                    }
                }

                // Only a transfer that was not cancelled records its size and flushes; a cancelled
                // one just closes the stream.
                if (control.Cancel == false)
                {
                    size = total;
                    fs.Flush();
                }

                fs.Close();
                dataConnection.Close();
            }
            catch (Exception e)
            {
                try
                {
                    // Errors during cleanup are swallowed, so the returned message is that of the
                    // exception that ended the transfer.
                    dataConnection.Close();
                }
                catch (Exception) { }
                try
                {
                    if (fs != null) fs.Close();
                }
                catch (Exception) { }
                return FtpResult.Error(e.Message);
            }

            // The server sends the final reply on the control connection after the data connection
            // has ended, so this read has to follow Close.
            response = connection.ReadResponse();
            if (FtpResponse.IsCompletedOK(response) == false)
            {
                // A non-2xx reply after a cancel is reported as cancelled. A 2xx reply yields OK
                // even when Cancel was set.
                if (control.Cancel == true)
                {
                    return FtpResult.CanceledByUser("Download canceled by user");
                }
                return FtpResult.Error("Error transferring file", response);
            }
            return FtpResult.OK;
        }

        public void BeginUpload(Connection connection, string localPath, Action<FtpResult, object> doneCallback,
                                    Action<long> progressCallback, OperationControl oc)
        {
            FtpCommand.BeginExecute(control, localPath, new Func<FtpResult>(() =>
            {
                return Upload(connection, localPath, progressCallback, oc);
            }), doneCallback);
        }

        public FtpResult Upload(Connection connection, string localPath, Action<long> progressCallback, OperationControl oc)
        {
            FtpResponse response = connection.SendCommand("TYPE I");
            if (FtpResponse.IsCompletedOK(response) != true)
            {
                return FtpResult.Error("Error setting type I", response);
            }
            // STOR is sent only the file name, so the remote file is written in the server's
            // current working directory.
            string fileName = Path.GetFileName(localPath);
            DataConnection dataConnection;

            FtpResult result = connection.OpenDataConnection(out dataConnection);
            if (result.Succeeded() == false)
            {
                return result;
            }

            response = connection.SendCommand("STOR " + fileName);
            if (response.Type != FtpResponse.FtpResponseType.Info)
            {
                dataConnection.Close();
                return FtpResult.Error("Could not write remote file", response);
            }

            // Send data
            try
            {
                // FileShare.ReadWrite allows opening a file that another process still holds open
                // for writing.
                FileStream fs = new FileStream(localPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                byte[] buf = new byte[16 * 1024];
                long total = 0;

                while (true)
                {
                    // If the file that shall be transmitted has been exhausted, we break out of the loop
                    int filecount = fs.Read(buf, 0, buf.Length);
                    if (filecount == 0)
                    {
                        break;
                    }
                    total += filecount;
                    dataConnection.Send(buf, filecount);
                    progressCallback(total);
                    // Cancel is checked after each chunk is sent, so at least one chunk goes out
                    // before a cancel takes effect.
                    if (oc.Cancel == true)
                    {
                        break;
                    }
                }

                fs.Close();
                // Closing the data connection tells the server the file is complete; the final
                // reply is read after that.
                dataConnection.Close();

            }
            catch (Exception e)
            {
                try
                {
                    dataConnection.Close();
                }
                catch (Exception)
                {
                }
                return FtpResult.Error(e.Message);
            }

            // Read the final response
            response = connection.ReadResponse();
            if (FtpResponse.IsCompletedOK(response) == false)
            {
                if (oc.Cancel == true)
                {
                    return FtpResult.CanceledByUser("Uploaded canceled by user");
                }
                return FtpResult.Error("Error transferring file", response);
            }
            return FtpResult.OK;
        }
    }
}

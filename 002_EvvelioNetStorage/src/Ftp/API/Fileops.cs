/*
 * Carries out FTP folder and file-management commands on an open control connection and turns
 * listings into entries. A listing opens a passive data connection, sends MLSD or LIST, reads all
 * the text, closes the data connection, and then checks the final reply. After that, ParseFileList
 * picks a line parser from ParserType. Single-entry listings under MACHINE use MLST on the control
 * connection instead. Each Begin method wraps its synchronous counterpart in
 * FtpCommand.BeginExecute with the UI control, and the methods that list pass their entry list
 * along so the completion callback can read it. ParserType must be chosen before any listing
 * succeeds.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Evvelio.Net.Storage.Ftp.API
{
    internal class Fileops
    {
        /// <summary>
        /// Line format for listings: MACHINE for MLSD/MLST facts, UNIX and WINDOWS for the two LIST
        /// styles, and UNKNOWN until FtpClient chooses one after login.
        /// </summary>
        public enum ParsingType
        {
            MACHINE,
            UNIX,
            WINDOWS,
            UNKNOWN,
        }

        private Control control;

        /// <summary>
        /// Set by FtpClient after authentication. Besides choosing the parser, MACHINE switches the
        /// commands from LIST to MLSD and MLST.
        /// </summary>
        public ParsingType ParserType;

        public Fileops(Control control)
        {
            this.control = control;
            ParserType = ParsingType.UNKNOWN;
        }

        public void BeginCreateFolder(Connection connection, string folderName, Action<FtpResult,object> doneCallback)
        {
            FtpCommand.BeginExecute(control, null, new Func<FtpResult>(() =>
                                                                        {
                                                                            return CreateFolder(connection, folderName);
                                                                        }), doneCallback);
        }

        public FtpResult CreateFolder(Connection connection, string folderName)
        {
            FtpResponse response = connection.SendCommand("MKD " + folderName);
            // Only reply 257, the MKD created code, counts as success; any other reply, even
            // another 2xx, is an error.
            if (response.Id != 257) 
            {
                return FtpResult.Error("Could not create folder", response);
            }
            return FtpResult.OK;
        }

        public void BeginListFile(Connection connection, string parentPath, string fileName, Action<FtpResult, object> doneCallback)
        {
            // The list is created here and also passed to BeginExecute. FtpClient later casts the
            // callback's cookie to List<Entry>, so this same instance, filled by ListCurrentFile,
            // is what the handler receives.
            List<Entry> entries = new List<Entry>();
            FtpCommand.BeginExecute(control, entries, new Func<FtpResult>(() =>
                                        {
                                            return ListCurrentFile(connection, entries, parentPath, fileName);
                                        }), doneCallback);
        }

        public FtpResult ListCurrentFile(Connection connection, List<Entry> entries, string parentPath, string fileName)
        {
            FtpResponse response = null;
            if (ParserType == ParsingType.MACHINE)
            {
                // MLST answers on the control connection, so this branch opens no data connection.
                response = connection.SendCommand("MLST " + fileName);
                //Retry with the file name in quotes
                if (FtpResponse.IsCompletedOK(response) == false)
                {
                    // If the plain name does not get a 2xx reply, a second attempt wraps the name
                    // in double quotes.
                    response = connection.SendCommand("MLST " + '"' + fileName + '"');
                }
                
                if (FtpResponse.IsCompletedOK(response) == false)
                {
                    return FtpResult.Error("Error receiving list.", response);
                }
                if (!response.MultiLine)
                {
                    return FtpResult.Error("Error receiving list.", response);
                }

                // GetEntryLines drops the header and closing lines; for a three-line reply it
                // returns just the middle line.
                return ParseFileList(response.GetEntryLines(), entries, parentPath, false);
            }
            else
            {
                DataConnection dataConnection;
                FtpResult result = connection.OpenDataConnection(out dataConnection);
                if (result.Succeeded() == false)
                {
                    return result;
                }

                // The data connection is opened before LIST is sent, because the server sends the
                // listing to the port it announced in its PASV reply.
                response = connection.SendCommand("LIST " + fileName);
                if (response.Type != FtpResponse.FtpResponseType.Info)
                {
                    dataConnection.Close();
                    return FtpResult.Error("", response);
                }

                // All data is read and the data connection is closed before the final control
                // reply is read, since the server sends that reply after the transfer ends.
                string data = dataConnection.ReadAvailableData();
                dataConnection.Close();

                response = connection.ReadResponse();

                if (FtpResponse.IsCompletedOK(response) == false)
                {
                    return FtpResult.Error("Error transmitting list.", response);
                }

                // Regex.Split keeps empty pieces, such as the one after a trailing CRLF. These
                // reach the parser like any other line, and only non-null results are added.
                string[] lines = Regex.Split(data, "\r\n");
                if (lines == null || lines.Length == 0)
                {                    
                    return FtpResult.Error("Could not retrieve file.", response);
                }

                return ParseFileList(lines, entries, parentPath, false);
            }
        }

        public void BeginListCurrentFolder(Connection connection, string parentPath, Action<FtpResult, object> doneCallback)
        {
            List<Entry> entries = new List<Entry>();
            FtpCommand.BeginExecute(control, entries, new Func<FtpResult>(() =>
            {
                return ListCurrentFolder(connection, entries, parentPath);
            }), doneCallback);
        }

        public FtpResult ListCurrentFolder(Connection connection, List<Entry> entries, string parentPath)
        {
            DataConnection dataConnection;
            FtpResult result = connection.OpenDataConnection(out dataConnection);
            if (result.Succeeded() == false)
            {
                return result;
            }            

            // No argument is sent, so the server lists its current working directory. parentPath
            // only says where the entries belong, so the caller must have changed directory first.
            FtpResponse response = connection.SendCommand(ParserType == ParsingType.MACHINE ? "MLSD" : "LIST");

            if (response.Type != FtpResponse.FtpResponseType.Info)
            {
                dataConnection.Close();
                return FtpResult.Error("", response);
            }

            string data = dataConnection.ReadAvailableData();
            dataConnection.Close();

            // Read the final response
            response = connection.ReadResponse();

            // If the transmit was not successful, we return an error
            if (FtpResponse.IsCompletedOK(response) == false)
            {
                return FtpResult.Error("Error transmitting list.", response);
            }

            string[] lines = Regex.Split(data, "\r\n");
            if (lines == null || lines.Length == 0)
            {
                return FtpResult.Error("Could not retrieve directory list.", response);
            }

            // mlsd is true here and false for single-entry listings, telling the MLSx and Windows
            // parsers which command produced the lines.
            return ParseFileList(lines, entries, parentPath, true);
        }

        private FtpResult ParseFileList(IEnumerable<string> lines, List<Entry> entries, string parentPath, bool mlsd)
        {
            // FtpResult.OK builds a new object on each get, so changing its Type and ErrorMessage
            // below affects only this call.
            FtpResult res = FtpResult.OK;
            foreach (string current in lines)
            {
                FtpEntry entry = null;
                switch (ParserType)
                {
                    case ParsingType.MACHINE:
                        entry = FtpEntry.FromMLSXLine(current, parentPath, mlsd);
                        break;
                    case ParsingType.UNIX:
                        entry = FtpEntry.FromUnixLine(current, parentPath);
                        break;
                    case ParsingType.WINDOWS:
                        entry = FtpEntry.FromWindowsLine(current, parentPath, mlsd);
                        break;
                    // With no parser chosen, no line yields an entry and the result becomes a
                    // failure, whatever the lines contain.
                    case ParsingType.UNKNOWN:
                        res.Type = Result.ResultType.Failure;
                        res.ErrorMessage = "Unknown parsing type";
                        break;
                }
                if (entry != null)
                {
                    entries.Add(entry);
                }
            }
            return res;
        }

        /// <summary>
        /// Lists the server's current directory, not entry.Path, so the result is right only after
        /// a CWD to entry, as FtpClient.ChangeFolder does first. On success the entry's contents
        /// are set from the new list.
        /// </summary>
        public Result LoadFolder(Connection connection, Entry entry)
        {
            List<Entry> entries = new List<Entry>();
            FtpResult res = ListCurrentFolder(connection, entries, entry.Path);
            if (!res.Succeeded())
            {
                return res;
            }
            entry.SetContents(entries);
            return Result.OK;
        }

        public FtpResult DeleteEntry(Connection connection, Entry entry)
        {
            FtpResponse response;
            
            // RMD for folders and DELE for files. Only a 2xx reply succeeds, and the error carries
            // no response, so FTPErrorCode stays 0.
            if (entry.IsFolder == true)
            {
                response = connection.SendCommand("rmd " + entry.Path);
            }
            else
            {
                response = connection.SendCommand("dele " + entry.Path);
            }
            if (response.Type == FtpResponse.FtpResponseType.CompletedOK)
            {
                return FtpResult.OK;
            }

            return FtpResult.Error("Deleting failed!");
        }

        public FtpResult RenameEntry(Connection connection, Entry entry, string newName)
        {
            try
            {
                // Tell the target item to rename
                FtpResponse response = connection.SendCommand("RNFR " + entry.Path);

                // A server normally answers RNFR with 350, so IsCompleted accepts 3xx as well as
                // 2xx; the RNTO reply is checked the same way.
                if (FtpResponse.IsCompleted(response) == false)
                {
                    return FtpResult.Error("Error renaming item.", response);
                }

                // Tell the destination name of the target ite
                response = connection.SendCommand("RNTO " + newName);

                if (FtpResponse.IsCompleted(response) == false)
                {
                    return FtpResult.Error("Error renaming item.", response);
                }
            }
            catch (Exception e)
            {
                return FtpResult.Error(e.Message);
            }
            return FtpResult.OK;
        }

        public void BeginDeleteEntry(Connection connection, Entry entry, Action<FtpResult, object> doneCallback)
        {
            FtpCommand.BeginExecute(control, null, new Func<FtpResult>(() =>
            {
                return DeleteEntry(connection, entry);
            }), doneCallback);
        }

        public void BeginRenameEntry(Connection connection, Entry entry, string newName, Action<FtpResult, object> doneCallback)
        {
            FtpCommand.BeginExecute(control, null, new Func<FtpResult>(() =>
                                            {
                                                return RenameEntry(connection, entry, newName);
                                            }), doneCallback);
        }
        
        public void BeginJumpToParent(Connection connection, Action<FtpResult, object> doneCallback)
        {
            FtpCommand.BeginExecute(control, null, new Func<FtpResult>(() =>
                                                                        {
                                                                            // CDUP changes only the server's directory; the
                                                                            // caller updates its local current folder when the
                                                                            // callback succeeds.
                                                                            FtpResponse response = connection.SendCommand("CDUP");
                                                                            if (FtpResponse.IsCompletedOK(response) == false)
                                                                            {
                                                                                return FtpResult.Error("Error changing directory to parent.", response);
                                                                            }
                                                                            return FtpResult.OK;
                                                                        }), doneCallback);
        }

        public void BeginChangeFolder(Connection connection, Entry entry, Action<FtpResult,object> doneCallback)
        {
            // entry is passed to BeginExecute as well; FtpClient reads it back from the callback's
            // cookie to learn the new folder.
            FtpCommand.BeginExecute(control, entry, new Func<FtpResult>(() =>
            {
                return ChangeFolder(connection, entry);
            }), doneCallback);
        }

        public FtpResult ChangeFolder(Connection connection, Entry entry)
        {
            // CWD takes entry.Path as given, and any 2xx reply counts as success.
            FtpResponse response = connection.SendCommand("CWD " + entry.Path);
            if (FtpResponse.IsCompletedOK(response) == false)
            {
                return FtpResult.Error("Error changing directory to: " + entry.Path, response);
            }

            return FtpResult.OK;
        }

    }
}

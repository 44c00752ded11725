/*
 * Implements the storage provider over FTP by driving Connection, Fileops and Content, and keeps a
 * local tree of entries in step with the server. Public operations mark the provider
 * OperationPending and start an asynchronous FTP command. Their completion handlers set the state
 * back to Connected, then either fire an error or update CurrentFolder and fire completion.
 * Connect must succeed first: it opens the control connection, logs in, chooses the listing parser
 * from the server's answers, builds the root entry and lists it. Create, rename, upload and delete
 * patch the cached tree, either by listing the whole folder again or by removing and listing
 * single entries.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using Evvelio.Net.Storage.Ftp.API;
using System.Security;
using Evvelio.Net.Storage.Tools;

namespace Evvelio.Net.Storage.Ftp
{
    internal class FtpClient : StorageProvider
    {
        /// <summary>
        /// The single control connection shared by every command; created in Connect and closed in
        /// Disconnect.
        /// </summary>
        private Connection connection;
        /// <summary>
        /// Ftp api
        /// </summary>
        private Fileops fileops;
        /// <summary>
        /// Transfer helper, built with the same UI control as fileops.
        /// </summary>
        private Content content;

        public FtpClient() 
            :base()
        {
            // Both helpers are created once and outlive each connection, so fileops.ParserType
            // keeps its last value between connections.
            fileops = new Fileops(control);
            content = new Content(control);
        }

        public override void Connect(IStorageProviderCredentials credentials)
        {
            if (credentials == null)
            {
                throw new ArgumentNullException("credentials is null.");
            }
            FtpCredentials ftpCreds = credentials as FtpCredentials;
            if (ftpCreds == null)
            {
                throw new ArgumentException("Bad credentials type. Expected FtpCredentials");
            }
            // Only an Idle provider may connect. Disconnect and a failed CheckConnection both
            // return the provider to Idle.
            if (State != StorageProviderState.Idle)
            {
                throw new InvalidOperationException("Already connected.");
            }

            connection = new Connection(ftpCreds.ServerAddress, ftpCreds.Port);
            // The greeting is read synchronously on the calling thread. Anything but a 2xx reply
            // closes the socket and reports the error through the UI control.
            FtpResponse connectionResponse = connection.Open();
            if (FtpResponse.IsCompletedOK(connectionResponse) == false)
            {
                connection.Close();
                // FireError is posted with control.BeginInvoke, so it runs later on the control's
                // thread rather than inside this call.
                this.control.BeginInvoke(new Action(() => { this.FireError(Operation.Connect, connectionResponse.Type.ToString(), API.FtpError.GetError(connectionResponse.Id)); }));
                return;
            }

            Authorization auth = new Authorization(ftpCreds.Username, ftpCreds.Password);
            auth.BeginExecute(connection, control, new Action<FtpResult>((result) =>
            {
                // State becomes Connected before the result is checked; on failure the Disconnect
                // below sets it back to Idle.
                State = StorageProviderState.Connected;
                if (result.Succeeded() == false)
                {
                    this.FireError(Operation.Connect, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                    try
                    {
                        // Errors from tearing down the session are ignored, because the login
                        // error has already been reported.
                        Disconnect();
                    }
                    catch { }                    
                    return;
                }
                // MLSD support takes priority over the detected server type. A server type other
                // than Unix or Windows leaves ParserType unchanged, which on a fresh client is
                // UNKNOWN and makes listings fail.
                if (auth.UseMLSD == true)
                {
                    this.fileops.ParserType = Fileops.ParsingType.MACHINE;
                }
                else
                {
                    switch (auth.ServerType)
                    {
                        case FtpServerType.Unix:
                            this.fileops.ParserType = Fileops.ParsingType.UNIX;
                            break;
                        case FtpServerType.Windows:
                            this.fileops.ParserType = Fileops.ParsingType.WINDOWS;
                            break;
                    }
                }
                // The root comes from the directory the server reported at login, and the first
                // listing finishes the Connect operation.
                root = FtpEntry.MakeRoot(auth.RemoteDirectory);
                CurrentFolder = root;
                ListCurrentFolder(Operation.Connect);
            }));
        }

        public override void Disconnect()
        {
            // The base teardown runs first, then the socket is closed, then state and tree are
            // cleared, so a later Connect starts from Idle.
            base.Disconnect();
            connection.Close();
            State = StorageProviderState.Idle;
            CurrentFolder = null;
            root = null;
        }

        protected override void CheckConnection()
        {
            base.CheckConnection();
            // IsSocketConnected sends NOOP and waits about 2 seconds for any reply. If none comes,
            // the provider drops to Idle and forgets its tree before throwing, so the caller must
            // Connect again.
            if (!connection.IsSocketConnected())
            {
                State = StorageProviderState.Idle;
                CurrentFolder = null;
                root = null;
                throw new ConectionLostException("Connection lost! Connect again to use the application!");
            }
        }

        public override void Refresh()
        {
            base.Refresh();
            // SetContents adds to the existing children, so the cached ones are removed first;
            // otherwise a full new listing would duplicate them.
            CurrentFolder.RemoveAll();
            ListCurrentFolder(Operation.RefreshFolder);
        }

        public override void JumpToRoot()
        {
            CheckConnection();
            State = StorageProviderState.OperationPending;            
            // Sends CWD to the root entry. The root comes back as the cookie and becomes
            // CurrentFolder, keeping its cached contents without a new listing.
            fileops.BeginChangeFolder(connection, root, new Action<FtpResult, object>((result, cookie) =>
                                                                                    {
                                                                                        State = StorageProviderState.Connected;
                                                                                        if (result.Succeeded() == false)
                                                                                        {
                                                                                            FireError(Operation.ChangeFolder, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                                                            return;
                                                                                        }
                                                                                        CurrentFolder = cookie as Entry;
                                                                                        FireOperationComplete(Operation.ChangeFolder, CurrentFolder);
                                                                                    }));
        }

        public override void JumpToParent()
        {
            // Checked before the server is contacted, so no CDUP is sent at the root.
            if (CurrentFolder.IsRoot == true)
            {
                throw new InvalidOperationException("The current folder is the root.");
            }
            CheckConnection();
            State = StorageProviderState.OperationPending;
            fileops.BeginJumpToParent(connection, new Action<FtpResult, object>((result, cookie) => 
                                                                {
                                                                    State = StorageProviderState.Connected;
                                                                    if (result.Succeeded() == false)
                                                                    {
                                                                        FireError(Operation.ChangeFolder, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                                        return;
                                                                    }
                                                                    // The new folder comes from the local tree, not from
                                                                    // the server, so this relies on the tree matching
                                                                    // the server's directory.
                                                                    CurrentFolder = CurrentFolder.Parent;
                                                                    FireOperationComplete(Operation.ChangeFolder, CurrentFolder);
                                                                }));
        }

        public override void ChangeFolder(Entry entry)
        {
            base.ChangeFolder(entry);
            
            fileops.BeginChangeFolder(connection, entry, 
                                    new Action<FtpResult, object>((result, cookie) =>
                                        {
                                            State = StorageProviderState.Connected;
                                            if (result.Succeeded() == false)
                                            {
                                                FireError(Operation.ChangeFolder, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                return;
                                            }
                                            // The cookie is the entry that was passed to
                                            // BeginChangeFolder; a null here is reported as an
                                            // internal error.
                                            Entry newFolder = cookie as Entry;
                                            if (newFolder == null)
                                            {
                                                FireError(Operation.ChangeFolder, "Internal", Error.InternalError);
                                                return;
                                            }
                                            // A folder listed before keeps its cached children.
                                            // Otherwise it is listed now, synchronously inside the
                                            // handler; this is correct because after the CWD the
                                            // server's directory is already this folder.
                                            if (!newFolder.Loaded)
                                            {
                                                Result res;
                                                res = fileops.LoadFolder(connection, newFolder);
                                                if (!res.Succeeded())
                                                {
                                                    FireError(Operation.ChangeFolder, res.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                    return;
                                                }
                                            }
                                            CurrentFolder = newFolder;   

                                            FireOperationComplete(Operation.ChangeFolder, CurrentFolder);
                                        }));
        }

        /// <summary>
        /// Lists one name in CurrentFolder and merges the result into it. Used after create, rename
        /// and upload to add a single entry without listing everything again.
        /// </summary>
        private void ListEntry(Operation operation, string fileName)
        {
            CheckConnection();
            State = StorageProviderState.OperationPending;            
            fileops.BeginListFile(connection, CurrentFolder.Path, fileName, new Action<FtpResult, object>((result, cookie) =>
                                                {
                                                    State = StorageProviderState.Connected;
                                                    if (result.Succeeded() == false)
                                                    {
                                                        FireError(operation, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                        return;
                                                    }
                                                    // SetContents adds the listed entries to the current
                                                    // folder contents; the other children stay.
                                                    CurrentFolder.SetContents(cookie as List<Entry>);
                                                    FireOperationComplete(operation, CurrentFolder);
                                                    
                                                }));
        }

        /// <summary>
        /// Lists the server's whole directory into CurrentFolder. Because SetContents adds, Refresh
        /// clears the folder before calling this.
        /// </summary>
        private void ListCurrentFolder(Operation operation)
        {
            CheckConnection();
            State = StorageProviderState.OperationPending;            
            fileops.BeginListCurrentFolder(connection, CurrentFolder.Path, new Action<FtpResult, object>((result, cookie) =>
                                                {
                                                    State = StorageProviderState.Connected;
                                                    if (result.Succeeded() == false)
                                                    {
                                                        FireError(operation, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                        return;
                                                    }
                                                    CurrentFolder.SetContents(cookie as List<Entry>);
                                                    FireOperationComplete(operation, CurrentFolder);
                                                }));
        }

        public override void CreateFolder(string folderName)
        {
            base.CreateFolder(folderName);
            // Names with any character above 255 need a UTF-8 control connection; with another
            // encoding they are refused before anything is sent.
            if (StringTools.ContainsUnicodeCharacter(folderName) &&
                !connection.Encoding.Equals(Encoding.UTF8))
            {
                throw new InvalidOperationException("the folder name contains characters that are not suppoted by the target");
            }

            
            State = StorageProviderState.OperationPending;            
            fileops.BeginCreateFolder(connection, folderName, 
                                    new Action<FtpResult, object>(((result, cookie) => 
                                                                {
                                                                    State = StorageProviderState.Connected;
                                                                    if (result.Succeeded() == false)
                                                                    {
                                                                        FireError(Operation.CreateFolder, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                                        return;
                                                                    }
                                                                    // With LIST parsers the whole folder is listed
                                                                    // again, because LIST given a folder name shows that
                                                                    // folder's contents rather than its own line. With
                                                                    // MLST only the new name is listed.
                                                                    if ((fileops.ParserType == Fileops.ParsingType.WINDOWS) ||
                                                                        (fileops.ParserType == Fileops.ParsingType.UNIX))
                                                                    {
                                                                        Refresh();
                                                                    }
                                                                    else
                                                                    {
                                                                        ListEntry(Operation.CreateFolder, folderName);
                                                                    }
                                                                })));
        }

        public override void DeleteEntry(Entry entry)
        {
            base.DeleteEntry(entry);
            
            State = StorageProviderState.OperationPending;            
            fileops.BeginDeleteEntry(connection, entry, new Action<FtpResult, object>((result, cookie) =>
                                                {
                                                    State = StorageProviderState.Connected;
                                                    if (result.Succeeded() == false)
                                                    {
                                                        FireError(Operation.DeleteEntry, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                        return;
                                                    }

                                                    // Only the local tree is patched, and the completion
                                                    // event carries the parent rather than the deleted
                                                    // entry.
                                                    Entry parent = entry.Parent;
                                                    parent.RemoveChild(entry);
                                                    FireOperationComplete(Operation.DeleteEntry, parent);
                                                    }));
        }

        public override void CopyEntry(Entry source, Entry destination)
        {
            // Copy and move both throw before any state change or server command.
            throw new NotSupportedException("FTP does not support remote copy.");
        }

        public override void MoveEntry(Entry source, Entry destination)
        {
            throw new NotSupportedException("FTP does not support remote move.");
        }

        public override void RenameEntry(Entry entry, string newName)
        {
            base.RenameEntry(entry, newName);
            if (StringTools.ContainsUnicodeCharacter(newName) &&
                !connection.Encoding.Equals(Encoding.UTF8))
            {
                throw new InvalidOperationException("the name contains characters that are not suppoted by the target");
            }

            State = StorageProviderState.OperationPending;            

            fileops.BeginRenameEntry(connection, entry, newName, new Action<FtpResult, object>((result, cookie) =>
                                                            {
                                                                State = StorageProviderState.Connected;
                                                                if (result.Succeeded() == false)
                                                                {
                                                                    FireError(Operation.RenameEntry, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                                    return;
                                                                }
                                                                // With LIST parsers, a renamed folder is dropped
                                                                // locally and the whole folder is listed again, for
                                                                // the same reason as in CreateFolder. Renamed files,
                                                                // and any entry under MLST, get only the new name
                                                                // listed.
                                                                if ((fileops.ParserType == Fileops.ParsingType.WINDOWS) ||
                                                                    (fileops.ParserType == Fileops.ParsingType.UNIX))
                                                                {
                                                                    if (entry.IsFolder == true)
                                                                    {
                                                                        Entry parent = entry.Parent;
                                                                        parent.RemoveChild(entry);
                                                                        Refresh();
                                                                        return;
                                                                    }
                                                                    // ListEntry only starts an asynchronous listing, so
                                                                    // the old entry is removed before that listing
                                                                    // finishes. The listing targets CurrentFolder while
                                                                    // the removal uses entry.Parent, so the renamed
                                                                    // entry is taken to be in the current folder.
                                                                    ListEntry(Operation.RenameEntry, newName);
                                                                    Entry par = entry.Parent;
                                                                    par.RemoveChild(entry);
                                                                }
                                                                else
                                                                {
                                                                    ListEntry(Operation.RenameEntry, newName);
                                                                    Entry parent = entry.Parent;
                                                                    parent.RemoveChild(entry);
                                                                }
                                                            }));
        }

        public override void DownloadFile(Entry entry, string localPath)
        {
            base.DownloadFile(entry, localPath);
            // Shared with Content.Download, whose receive loop stops once Cancel turns true.
            OperationControl oc = new OperationControl();
            State = StorageProviderState.OperationPending;            
            content.BeginDownload(connection, localPath, entry, new Action<FtpResult, object>((result, cookie) =>
                                                        {
                                                            State = StorageProviderState.Connected;
                                                            // An error is fired only when the result is neither
                                                            // a success nor a cancellation; cancellations are
                                                            // reported separately below.
                                                            if(result.Succeeded() == false && result.Canceled() == false)
                                                            {
                                                                FireError(Operation.Download, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                                return;
                                                            }
                                                            if(result.Canceled())
                                                            {
                                                                FireOperationCanceled(Operation.Download, "Download canceled by user");
                                                                return;
                                                            }
                                                            FireOperationComplete(Operation.Download);
                                                        }), 
                                                        new Action<long>((bytesReceived) => 
                                                            {
                                                                // The progress event may set cancel by reference,
                                                                // and once oc.Cancel is true no further progress
                                                                // events are raised. Example: with entry.Size
                                                                // 1,000,000, the first full chunk reports 16384 of
                                                                // 1000000.
                                                                bool cancel = false;
                                                                if (oc.Cancel == false)
                                                                {
                                                                    base.FireOperationProgress(Operation.Download, bytesReceived, entry.Size, ref cancel);
                                                                    oc.Cancel = cancel;
                                                                }
                                                            }), oc);
        }

        public override void UploadFile(string localPath)
        {
            base.UploadFile(localPath);
            if (StringTools.ContainsUnicodeCharacter(Path.GetFileName(localPath)) &&
                !connection.Encoding.Equals(Encoding.UTF8) )
            {
                throw new InvalidOperationException("the file name contains characters that are not suppoted by the target");
            }

            FileInfo localFile = null;
            // Read for its Length, which is the total passed with every progress event.
            localFile = new FileInfo(localPath);

            // Captured by the progress handler and copied into oc.Cancel on every call, so once
            // set it stays set.
            bool cancel = false;

            // Exact, case-sensitive comparison of names against the cached children of
            // CurrentFolder; a match throws before anything is sent.
            foreach (Entry entry in CurrentFolder.Children)
            {
                if (Path.GetFileName(entry.Path) == Path.GetFileName(localPath))
                {
                    throw new InvalidOperationException("The file already exists. Please remove the file from the FTP!");
                }
            }
            
            OperationControl oc = new OperationControl();
            State = StorageProviderState.OperationPending;            
            content.BeginUpload(connection, localPath, new Action<FtpResult, object>((result, cookie) =>
                                                        {
                                                            State = StorageProviderState.Connected;
                                                            if (result.Succeeded() == false && result.Canceled() == false)
                                                            {
                                                                FireError(Operation.Upload, result.ErrorMessage, API.FtpError.GetError(result.FTPErrorCode));
                                                                return;
                                                            }

                                                            if (result.Canceled())
                                                            {
                                                                // After a cancel, the partial remote file is deleted
                                                                // without checking the DELE reply. The path joins
                                                                // CurrentFolder.Path with the file name, which
                                                                // matches where STOR wrote the file when the
                                                                // server's directory is CurrentFolder.
                                                                connection.SendCommand("dele " + FtpEntry.MakePath(CurrentFolder.Path, Path.GetFileName(localPath)));
                                                                FireOperationCanceled(Operation.Upload, "Upload canceled by user");
                                                                return;
                                                            }
                                                            // On success only the uploaded name is listed and
                                                            // merged, and that ListEntry fires the Upload
                                                            // completion.
                                                            ListEntry(Operation.Upload, Path.GetFileName(localPath));
                                                        }),
                                                        new Action<long>((bytesSent) =>
                                                            {
                                                                if (oc.Cancel == false)
                                                                {
                                                                    this.FireOperationProgress(Operation.Upload, bytesSent, localFile.Length, ref cancel);
                                                                }
                                                                oc.Cancel = cancel;
                                                            }),oc);
            
        }

        public override void ShareLink(Entry entry)
        {
            throw new NotSupportedException("Not supported.");
        }
    }
}

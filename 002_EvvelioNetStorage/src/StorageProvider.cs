/*
 * Base class for storage providers. It checks arguments and connection state before each operation
 * and raises the progress, complete, error and canceled events. The public operations are virtual
 * and here only validate, leaving the work to overrides, while CheckConnection gates them on
 * State. A hidden Control created on the constructing thread gives background completions a target
 * to post to, so BeginFireOperationComplete raises its event on that thread.
 */
using System;
using Evvelio.Net.Tools;
using System.IO;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace Evvelio.Net.Storage
{
    internal abstract class StorageProvider : IStorageProvider
    {
        /// <summary>
        /// Target for marshalling event raising back to the thread that built the provider.
        /// </summary>
        protected Control control;

        protected Entry root;

        public event OnOperation OperationProgress;

        public event OnOperation OperationComplete;
        public event OnOperation OperationError;
        public event OnOperation OperationCanceled;

        public Entry CurrentFolder
        {
            get;
            protected set;
        }

        public StorageProviderState State
        {
            get;
            protected set;
        }

        public StorageProvider()
        {
            control = new Control();
            // Creates the handle now, since BeginInvoke throws without one; the handle ties posted
            // calls to the constructor's thread.
            control.CreateControl();
            this.CurrentFolder = null;
            root = null;
            State = StorageProviderState.Idle;
        }

        /// <summary>
        /// Only validates: a null credentials object or any state other than Idle throws.
        /// </summary>
        public virtual void Connect(IStorageProviderCredentials credentials)
        {
            if (credentials == null)
            {
                throw new ArgumentNullException("credentials is null");
            }

            if (State != StorageProviderState.Idle)
            {
                throw new InvalidOperationException("Already connected.");
            }
        }

        public virtual void Disconnect()
        {
            CheckConnection();
        }

        public virtual void Refresh()
        {
            CheckConnection();
        }

        /// <summary>
        /// The folder check runs before the connection check, so a non-folder entry throws even
        /// when not connected.
        /// </summary>
        public virtual void ChangeFolder(Entry entry)
        {
            FileSystemUtils.AssertEntryIsFolder(entry);

            CheckConnection();
        }

        public abstract void JumpToRoot();

        public abstract void JumpToParent();

        public virtual void CreateFolder(string folderName)
        {
            if (String.IsNullOrEmpty(folderName))
            {
                throw new ArgumentException("folderName is null or empty.");
            }

            CheckConnection();
        }

        public virtual void DeleteEntry(Entry entry)
        {
            FileSystemUtils.AssertEntryIsNotRoot(entry);

            CheckConnection();
        }

        public virtual void RenameEntry(Entry entry, string newName)
        {
            FileSystemUtils.AssertEntryIsNotRoot(entry);
            if (String.IsNullOrEmpty(newName))
            {
                throw new ArgumentException("newName is null or empty");
            }

            CheckConnection();
        }

        public virtual void CopyEntry(Entry source, Entry destination)
        {
            FileSystemUtils.AssertEntryIsFolder(destination);
            FileSystemUtils.AssertEntryIsNotRoot(source);

            CheckConnection();
        }

        public virtual void MoveEntry(Entry source, Entry destination)
        {
            FileSystemUtils.AssertEntryIsFolder(destination);
            FileSystemUtils.AssertEntryIsNotRoot(source);

            CheckConnection();
        }

        /// <summary>
        /// localPath is treated as a folder and is created, along with any missing parents, when
        /// absent. The connection is checked before the path.
        /// </summary>
        public virtual void DownloadFile(Entry entry, string localPath)
        {
            FileSystemUtils.AssertEntryIsFile(entry);
            CheckConnection();

            if(String.IsNullOrEmpty(localPath))
            {
                throw new ArgumentException("localPath is null or empty");
            }

            if(!Directory.Exists(localPath))
            {
                Directory.CreateDirectory(localPath);
            }
        }

        /// <summary>
        /// The file must already exist on disk; the path is checked before the connection.
        /// </summary>
        public virtual void UploadFile(string localPath)
        {
            if(String.IsNullOrEmpty(localPath))
            {
                throw new ArgumentException("localPath is null or empty");
            }

            if (!System.IO.File.Exists(localPath))
            {
                throw new InvalidOperationException("file does not exist");
            }

            CheckConnection();
        }

        public virtual void ShareLink(Entry entry)
        {
            CheckConnection();
        }

        /// <summary>
        /// Idle throws "Not connected." and OperationPending throws the busy error; every other
        /// state lets the operation go on.
        /// </summary>
        protected virtual void CheckConnection()
        {
            if (State == StorageProviderState.Idle)
            {
                throw new InvalidOperationException("Not connected.");
            }
            else if (State == StorageProviderState.OperationPending)
            {
                throw new InvalidOperationException("Busy executing another command.");
            }
        }

        /// <summary>
        /// Returns at once; OperationComplete is raised later on the thread that owns control.
        /// </summary>
        protected void BeginFireOperationComplete(Operation operation, Entry entry)
        {
            control.BeginInvoke(new Action(() => FireOperationComplete(operation, entry)));
        }

        /// <summary>
        /// Raises OperationComplete with a URL and an expiry string in OperationUrlEventArgs;
        /// nothing is built when no handler is attached.
        /// </summary>
        protected void FireOperationComplete(Operation operation, string url, string expiryDate)
        {
            if (OperationComplete != null)
            {
				OperationUrlEventArgs ouea = new OperationUrlEventArgs();
                ouea.Operation = operation;
                ouea.Url = url;
                ouea.ExpiryDate = expiryDate;

                OperationComplete(this, ouea);
            }
        }

        protected void FireOperationComplete(Operation operation, Entry entry)
        {
            if (OperationComplete != null)
            {
				OperationEntryEventArgs oeea = new OperationEntryEventArgs();
                oeea.Operation = operation;
                oeea.Entry = entry;

                OperationComplete(this, oeea);
            }
        }

        protected void FireOperationComplete(Operation operation)
        {
            if (OperationComplete != null)
            {
                OperationEventArgs oea = new OperationEventArgs();
                oea.Operation = operation;

                OperationComplete(this, oea);
            }
        }

        /// <summary>
        /// Percent is bytes*100/totalBytes with integer division, so 512 of 2048 gives 25 and 2047
        /// of 2048 gives 99; a total of 0 reports 100. Handlers can set Cancel on the event args,
        /// and that value is copied into isCanceled. With no handler, isCanceled keeps the caller's
        /// value.
        /// </summary>
        protected void FireOperationProgress(Operation operation, long bytes, long totalBytes, ref bool isCanceled)
        {
            int percents;
            if (totalBytes == 0)
            {
                percents = 100;
            }
            else
            {
                // Multiplying in long keeps large sizes from overflowing before the division.
                percents = (int)((bytes * 100) / totalBytes);
            }

            OperationProgressEventArgs oeea = new OperationProgressEventArgs();
            oeea.Operation = operation;
            oeea.Bytes = bytes;
            oeea.TotalBytes = totalBytes;
            oeea.Percent = percents;
            oeea.Cancel = false;

            if (OperationProgress != null)
            {
                OperationProgress(this, oeea);
                isCanceled = oeea.Cancel;
            }
        }

        /// <summary>
        /// Nothing happens when no handler is attached; the message and Error value reach handlers
        /// unchanged.
        /// </summary>
        protected void FireError(Operation operation, string errorMessage, Error error)
        {
            if (OperationError != null)
            {
				OperationErrorEventArgs oeea = new OperationErrorEventArgs();
                oeea.Operation = operation;
                oeea.Message = errorMessage;
                oeea.Error = error;

                OperationError(this, oeea);
            }
        }

        /// <summary>
        /// Shorthand that reports Error.InternalError.
        /// </summary>
        protected void FireError(Operation operation, string errorMessage)
        {
            FireError(operation, errorMessage, Error.InternalError);
        }

        /// <summary>
        /// Reuses OperationErrorEventArgs with only Operation and Message set, leaving Error at its
        /// default.
        /// </summary>
        protected void FireOperationCanceled(Operation operation, string message)
        {
            if (OperationCanceled != null)
            {
				OperationErrorEventArgs oeea = new OperationErrorEventArgs();
                oeea.Operation = operation;
                oeea.Message = message;

                OperationCanceled(this, oeea);
            }
        }
    }
}

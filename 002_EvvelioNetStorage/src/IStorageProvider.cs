using System;
using System.Linq;

namespace Evvelio.Net.Storage
{
    /// <summary>
    /// The function that will be called when an operation event is raised by the storage provider
    /// </summary>
    public delegate void OnOperation(Object sender, OperationEventArgs args);

    /// <summary>
    /// The current state of the remote type provider service
    /// </summary>
    public enum StorageProviderState
    {
        /// <summary>
        /// Default state before Connect; callers should not assume a folder is available here.
        /// </summary>
        Idle,
        /// <summary>
        /// A request has been issued and its completion or error event has not yet been raised.
        /// </summary>
        OperationPending,
        Connected
    };
    
    /// <summary>
    /// Indicates the type of file transfer server that is being implemented
    /// </summary>
    public enum StorageProviderType : byte
    {
        /// <summary>
        /// Zero is the default of an unassigned field, so NONE means no provider has been chosen.
        /// </summary>
        NONE = 0,
        FTP,
        Dropbox,
        /// <summary>
        /// Sentinel that always sorts after the last real provider (value 3 today). New providers
        /// go before it, which shifts its value; because the underlying type is byte, at most 256
        /// values fit.
        /// </summary>
        LAST
    }

    /// <summary>
    ///  An Interface for interacting with a Cloud-based Storage Provider
    /// </summary>
    public interface IStorageProvider
    {
        #region Events
        /// <summary>
        /// An event handler for notifying LayoutController about some progression in an operation (download)
        /// </summary>
        event OnOperation OperationProgress;

        /// <summary>
        /// An event handler for notifying LayoutController about the completion of an operation
        /// </summary>
        event OnOperation OperationComplete;

        /// <summary>
        /// An event handler that signals IStorageProvider when an ERROR has occurred in the upper layer that requires it.
        /// </summary>
        event OnOperation OperationError;
        /// <summary>
        /// Raised instead of OperationComplete when a running operation is stopped; its arguments
        /// can carry Operation.CanceledByUser.
        /// </summary>
        event OnOperation OperationCanceled;
        #endregion
    
        #region Properties
        /// <summary>
        /// Informs LC about the folder that is viewed @ the time of request
        /// </summary>
        Entry CurrentFolder { get; }
        /// <summary>
        /// Reflects Idle, OperationPending or Connected; a caller can check it before issuing a new
        /// request.
        /// </summary>
        StorageProviderState State { get; }
        #endregion
    
        #region Function Signatures
        // connect attemps to make a connection to the remote storage provider
        /// <summary>
        /// Instructs the storage provider to connect to the server
        /// </summary>
        /// <param name="credentials">the credentials to use during the login process for establishing a connection</param>
        void Connect(IStorageProviderCredentials credentials);

        /// <summary>
        /// Instructs the storage provider to disconnect from the server
        /// </summary>
        void Disconnect();

        /// <summary>
        /// Refresh the current folder
        /// </summary>
        void Refresh();
        
        /// <summary>
        /// Jump to the root of the server's directory
        /// </summary>
        void JumpToRoot();
        
        /// <summary>
        /// Jump to the parent folder
        /// </summary>
        void JumpToParent();
        
        /// <summary>
        /// Instruct the storage server to jump to the given directory
        /// </summary>
        /// <param name="entry">the directory to change the folder to</param>
        void ChangeFolder(Entry entry);
        
        /// <summary>
        /// Instructs the storage provider to create a new folder in the current directory
        /// </summary>
        /// <param name="folderName">the name of the new folder</param>
        void CreateFolder(string folderName);
        
        /// <summary>
        /// Instructs the storage provider to delete the item
        /// </summary>
        /// <param name="entry">what should be deleted</param>
        void DeleteEntry(Entry entry);
        
        /// <summary>
        /// Instructs the storage provider to copy the entry to the destination itme
        /// </summary>
        /// <param name="source">the source entry to copy</param>
        /// <param name="destination">the target path for the copy</param>
        void CopyEntry(Entry source, Entry destination);
        
        /// <summary>
        /// Instructs the storage provider to rename the entry
        /// </summary>
        /// <param name="entry">the entry to rename</param>
        /// <param name="newName">the new name of the entry</param>
        void RenameEntry(Entry entry, string newName);
        
        /// <summary>
        /// Instructs the storage provider to move from the source entry to the new destination
        /// </summary>
        /// <param name="source">the original file</param>
        /// <param name="destination">the desired changes to making the file</param>
        void MoveEntry(Entry source, Entry destination);
        
        /// <summary>
        /// Instructs the storage provider to download the entry to the local file path
        /// </summary>
        /// <param name="entry">the entry to download</param>
        /// <param name="localPath">the local path to download to</param>
        void DownloadFile(Entry entry, string localPath);
        
        /// <summary>
        /// Instructs the storage provider to upload the local path file to the current directory
        /// </summary>
        /// <param name="localPath">the path to the file to upload</param>
        void UploadFile(string localPath);
        
        /// <summary>
        /// Instructs the storage provider to get a share link for the given entry
        /// </summary>
        /// <param name="entry">the entry to share</param>
        void ShareLink(Entry entry);
        #endregion
    }
}

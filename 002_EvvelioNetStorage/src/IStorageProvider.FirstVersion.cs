/*
 * Declares the operations a storage provider offers: connecting, moving between folders, creating,
 * deleting, copying, moving and renaming entries, transferring files and sharing links. Every
 * member returns void.
 */
namespace Evvelio.Net.Storage
{
    public interface IStorageProvider
    {
        void Connect(IStorageProviderCredentials credentials);

        void Disconnect();

        void CreateFolder(string folderName);

        void DeleteEntry(Entry entry);

        void CopyEntry(Entry source, Entry destination);

        void MoveEntry(Entry source, Entry destination);

        void RenameEntry(Entry entry, string newName);

        void DownloadFile(Entry entry, string localPath);

        void UploadFile(string localPath);

        void Refresh();

        void JumpToRoot();

        void JumpToParent();

        void ShareLink(Entry entry);

        void ChangeFolder(Entry entry);
    }
}

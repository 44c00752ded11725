namespace Evvelio.Net.Storage
{
    /// <summary>
    /// What a storage provider's Connect takes; made by StorageProviderCredentialsFactory
    /// (FtpCredentials, DropboxCredentials). Each provider checks for its own kind.
    /// </summary>
    public interface IStorageProviderCredentials
    {
    }
}

/*
 * Plain property bag of FTP connection settings, passed to a provider's Connect as
 * IStorageProviderCredentials.
 */
namespace Evvelio.Net.Storage.Ftp
{
    public class FtpCredentials : IStorageProviderCredentials
    {
        public string ServerAddress { get; set; }
        public int Port { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
    }
}

/*
 * Builds credential objects for the FTP and Dropbox providers from plain values, without
 * validating them.
 */
using Evvelio.Net.Storage.Dropbox;
using Evvelio.Net.Storage.Ftp;
using Evvelio.Net.OAuth;
using Evvelio.Net.Tools;
using System.Globalization;

namespace Evvelio.Net.Storage
{
    public static class StorageProviderCredentialsFactory
    {
        /// <summary>
        /// The address and port are stored as given; no default port is applied.
        /// </summary>
        public static IStorageProviderCredentials GetFTPCredentials(string serverAddress, int port, string username, string password)
        {
            return new FtpCredentials()
            {
                ServerAddress = serverAddress,
                Port = port,
                Username = username,
                Password = password
            };
        }

        /// <summary>
        /// The token gets an empty Secret, not the null the parameterless constructor leaves, and
        /// tokenKey as Token; culture is passed on as given.
        /// </summary>
        public static IStorageProviderCredentials GetDropboxCredentials(string appKey, string appSecret, string tokenKey, CultureInfo culture)
        {
            var token = new OAuthToken();
            token.Secret = "";
            token.Token = tokenKey;

            return new DropboxCredentials()
            {
                Token = token,
                AppKey = appKey,
                AppSecret = appSecret,
                Culture = culture,
            };
        }
    }
}

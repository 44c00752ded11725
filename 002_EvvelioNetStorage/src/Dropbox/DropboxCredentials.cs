using Evvelio.Net.OAuth;
using System.Globalization;

namespace Evvelio.Net.Storage.Dropbox
{
    internal class DropboxCredentials : IStorageProviderCredentials
    {
        /// <summary>
        /// OAuth token used to sign Dropbox requests.
        /// </summary>
        public OAuthToken Token { get; set; }

        public string AppKey { get; set; }

        public string AppSecret { get; set; }

        /// <summary>
        /// The language to which all response message should be translated (default en)
        /// PROBLEMS with TURKEY!!! because of the 'I'
        /// </summary>
        public CultureInfo Culture { get; set; }
    }
}

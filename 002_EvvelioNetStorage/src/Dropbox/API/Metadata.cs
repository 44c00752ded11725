using Evvelio.Net.OAuth;
using Evvelio.Net.Tools;
using System.Collections;
using System.Net;

namespace Evvelio.Net.Storage.Dropbox.API
{
    /// <summary>
    /// Builds the Dropbox requests that read metadata: a folder listing and a share link.
    /// </summary>
    class Metadata : BaseAPI
    {
        public Metadata(OAuthToken token, string appKey, string appSecret, string culture, bool sandbox)
            : base(token, appKey, appSecret, culture, sandbox)
        {
            BaseUri = string.Format("{0}/{1}", DROPBOX_API_V2, '2');
        }

        /// <summary>
        /// Lists a folder; the root is "" (the root entry's path is null).
        /// </summary>
        public HttpWebRequest GetAllDataRequestFrom(string path)
        {
            var request = this.BuildPostRequest(string.Format("{0}/files/list_folder", this.BaseUri), "application/json");

            var j = new Hashtable();
            j.Add("path", path ?? "");
            return SetDataToRequest(request, JSON.JsonEncode(j));
        }

        /// <summary>
        /// Asks for a public link to the entry; the answer carries url and, when set, expires.
        /// </summary>
        public HttpWebRequest GetShareRequest(string path)
        {
            var request = this.BuildPostRequest(string.Format("{0}/sharing/create_shared_link_with_settings", this.BaseUri), "application/json");

            var j = new Hashtable();
            j.Add("path", path);
            return SetDataToRequest(request, JSON.JsonEncode(j));
        }

        public override Error GetError(int code)
        {
            switch (code)
            {
                case 406:
                    return Error.ToManyFiles;
                case 409:
                    // API v2's answer for a folder that is not there.
                    return Error.PathNotFound;
                default:
                    return base.GetError(code);
            }
        }
    }
}

using Evvelio.Net.OAuth;
using Evvelio.Net.Tools;
using System.Collections;
using System.Net;

namespace Evvelio.Net.Storage.Dropbox.API
{
    /// <summary>
    /// Builds the Dropbox content requests (download, upload); the call's arguments go in the
    /// Dropbox-API-Arg header, the file's bytes in the body.
    /// </summary>
    class Content : BaseAPI
    {
        public Content(OAuthToken token, string appKey, string appSecret, string culture, bool sandbox)
            : base(token, appKey, appSecret, culture, sandbox)
        {
            BaseUri = string.Format("{0}/{1}/files", DROPBOX_CONTENT_V2, '2');
        }

        public HttpWebRequest GetDownloadRequest(string path)
        {
            var request = this.BuildPostRequest(string.Format("{0}/download", this.BaseUri), null);

            var j = new Hashtable();
            j.Add("path", path);
            request.Headers["Dropbox-API-Arg"] = JSON.JsonEncode(j);
            request.ContentLength = 0;
            return request;
        }

        /// <summary>
        /// DropboxRequest.UploadFile sets the length and writes the file. An existing name is an
        /// error (mode add, no autorename).
        /// </summary>
        public HttpWebRequest GetUploadRequest(string path)
        {
            var request = this.BuildPostRequest(string.Format("{0}/upload", this.BaseUri), "application/octet-stream");

            var j = new Hashtable();
            j.Add("path", path);
            j.Add("mode", "add");
            j.Add("autorename", false);
            j.Add("mute", false);
            request.Headers["Dropbox-API-Arg"] = JSON.JsonEncode(j);
            return request;
        }
    }
}

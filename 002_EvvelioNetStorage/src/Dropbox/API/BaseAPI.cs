using Evvelio.Net.OAuth;
using System;
using System.IO;
using System.Net;
using System.Text;

namespace Evvelio.Net.Storage.Dropbox.API
{
    /// <summary>
    /// Common part of the Dropbox API v2 request builders (Fileops, Metadata, Content): the
    /// server addresses, the bearer token, POST requests with a JSON body, and the HTTP status to
    /// Error mapping.
    /// </summary>
    abstract class BaseAPI
    {
        /// <summary>
        /// Address of the JSON calls (/2/files/*, /2/sharing/*). The environment setting
        /// DROPBOX_API_V2 points a run at another server, such as the stand-in on 127.0.0.1.
        /// </summary>
        protected static string DROPBOX_API_V2
        {
            get { return Setting("DROPBOX_API_V2", "https://api.dropboxapi.com"); }
        }

        /// <summary>
        /// Address of the content calls (/2/files/upload, /2/files/download); setting
        /// DROPBOX_CONTENT_V2, else DROPBOX_API_V2 when that is set, else Dropbox's.
        /// </summary>
        protected static string DROPBOX_CONTENT_V2
        {
            get { return Setting("DROPBOX_CONTENT_V2", Setting("DROPBOX_API_V2", "https://content.dropboxapi.com")); }
        }

        private readonly OAuthToken token;

        protected BaseAPI(OAuthToken token, string appKey, string appSecret, string culture, bool sandbox)
        {
            this.token = token;
        }

        protected string BaseUri { get; set; }

        private static string Setting(string name, string defaultValue)
        {
            string value = Environment.GetEnvironmentVariable(name);
            return String.IsNullOrEmpty(value) ? defaultValue : value.TrimEnd('/');
        }

        /// <summary>
        /// A POST carrying the token; unbuffered and not chunked, so the body length is set before
        /// the body is written. A null content type sends none.
        /// </summary>
        protected HttpWebRequest BuildPostRequest(string uri, string contentType)
        {
            var request = (HttpWebRequest)WebRequest.Create(uri);
            request.Method = "POST";
            request.Headers[HttpRequestHeader.Authorization] = "Bearer " + token.Token;
            if (contentType != null)
            {
                request.ContentType = contentType;
            }
            request.SendChunked = false;
            request.AllowWriteStreamBuffering = false;
            return request;
        }

        /// <summary>
        /// Writes the (JSON) text as the request body, UTF-8.
        /// </summary>
        protected HttpWebRequest SetDataToRequest(HttpWebRequest request, string postData)
        {
            byte[] data = Encoding.UTF8.GetBytes(postData);
            request.ContentLength = data.Length;
            using (Stream stream = request.GetRequestStream())
            {
                stream.Write(data, 0, data.Length);
            }
            return request;
        }

        /// <summary>
        /// Maps an HTTP status of a failed call; the API classes add the statuses of their calls.
        /// </summary>
        public virtual Error GetError(int code)
        {
            switch (code)
            {
                case 400:
                    return Error.BadRequest;
                case 401:
                    return Error.BadTokenType;
                case 403:
                    return Error.Forbidden;
                case 404:
                    return Error.PathNotFound;
                case 409:
                    // API v2's answer when the target path is taken (create, copy, move).
                    return Error.AlreadyExists;
                case 405:
                    return Error.MethodNotAllowed;
                case 507:
                    return Error.UserOverQuota;
                default:
                    return Error.InternalError;
            }
        }
    }
}

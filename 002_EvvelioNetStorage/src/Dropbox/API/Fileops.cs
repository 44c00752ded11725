/*
 * Builds authenticated POST requests for Dropbox file operations (copy, create folder, delete,
 * move), each with a JSON body encoded from a Hashtable by JSON.JsonEncode. Every method forms its
 * endpoint under BaseUri, gets a request from BuildPostRequest, and hands the encoded body to
 * SetDataToRequest. The returned request is not sent here, so a caller such as
 * DropboxRequest.PostAsync must start it. GetError gives two HTTP codes meanings specific to file
 * operations and defers all others to BaseAPI.
 */
using Evvelio.Net.OAuth;
using Evvelio.Net.Tools;
using System;
using System.Collections;
using System.Net;

namespace Evvelio.Net.Storage.Dropbox.API
{
    class Fileops : BaseAPI
    {
        /// <summary>
        /// Names the four operations whose requests this class builds.
        /// </summary>
        public enum Operation
        {
            Copy,
            CreateFolder,
            Delete,
            Move
        }

        public Fileops(OAuthToken token, string appKey, string appSecret, string culture, bool sandbox)
            : base(token, appKey, appSecret, culture, sandbox)
        {
            // Endpoints hang off this base: the API root constant, version segment 2, then
            // "files", so copy becomes ".../2/files/copy_v2".
            BaseUri = string.Format("{0}/{1}/files", DROPBOX_API_V2, '2');
        }

        public HttpWebRequest GetCopyRequest(string source, string destination)
        {
            var uri = string.Format("{0}/copy_v2", this.BaseUri);
            var request = this.BuildPostRequest(uri, "application/json");

            var j = new Hashtable();
            j.Add("from_path", source);
            j.Add("to_path", destination);
            // Each of the three flags is sent as false, the same set GetMoveRequest sends.
            j.Add("allow_shared_folder", false);
            j.Add("autorename", false);
            j.Add("allow_ownership_transfer", false);
            var postData = JSON.JsonEncode(j);
            return SetDataToRequest(request, postData);
        }

        public HttpWebRequest GetCreateFolderRequest(string path)
        {
            var uri = string.Format("{0}/create_folder_v2", this.BaseUri);
            var request = this.BuildPostRequest(uri, "application/json");

            var j = new Hashtable();
            j.Add("path", path);
            j.Add("autorename", false);
            var postData = JSON.JsonEncode(j);

            return SetDataToRequest(request, postData);
        }

        public HttpWebRequest GetDeleteRequest(string path)
        {
            var uri = string.Format("{0}/delete_v2", this.BaseUri);
            var request = this.BuildPostRequest(uri, "application/json");

            var j = new Hashtable();
            j.Add("path", path);
            var postData = JSON.JsonEncode(j);

            return SetDataToRequest(request, postData);
        }

        public HttpWebRequest GetMoveRequest(string source, string destination)
        {
            // Collapses doubled slashes in one left-to-right pass: "/a//b" becomes "/a/b", but
            // "/a///b" becomes "/a//b".
            source = source.Replace("//", "/");
            destination = destination.Replace("//", "/");

            var uri = string.Format("{0}/move_v2", this.BaseUri);
            var request = this.BuildPostRequest(uri, "application/json");

            var j = new Hashtable();
            j.Add("from_path", source);
            j.Add("to_path", destination);
            j.Add("allow_shared_folder", false);
            j.Add("autorename", false);
            j.Add("allow_ownership_transfer", false);
            var postData = JSON.JsonEncode(j);

            return SetDataToRequest(request, postData);
        }

        /// <summary>
        /// Only these two codes get a meaning specific to file operations; every other code falls
        /// through to the base mapping.
        /// </summary>
        public override Error GetError(int code)
        {
            switch (code)
            {
                case 403:
                    return Error.AlreadyExists;
               case 507:
                    return Error.UserOverQuota;

                default:
                    return base.GetError(code);
            }
        }
    }
}

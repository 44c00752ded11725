// Stand-in for the Dropbox API v2 service (api.dropboxapi.com and content.dropboxapi.com): answers
// the calls Evvelio.Net.Storage makes (/2/files/list_folder, create_folder_v2, delete_v2, move_v2,
// copy_v2, upload, download and /2/sharing/create_shared_link_with_settings) over plain HTTP on
// 127.0.0.1, keeping the account's files in a local folder, and serves the share links it makes.
// Point the program at it with the environment setting DROPBOX_API_V2=http://127.0.0.1:<port>.
// Like the device's Dropbox sign-in, it can write the account's key file for its token
// (\Pronto\User\ProntoDropbox_<name>.pkey), from which the program lists the account.
// Usage: DropboxService.exe <port> <folder> <access token> [--keyfile <file> [<account name>]]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace DropboxService
{
    public class DropboxServer : IDisposable
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly string rootFolder;
        private readonly string token;
        private readonly string baseAddress;
        // share link id -> Dropbox path
        private readonly Dictionary<string, string> links = new Dictionary<string, string>();

        public static int Main(string[] args)
        {
            if (!(args.Length == 3 || (args.Length >= 5 && args.Length <= 6 && args[3] == "--keyfile")))
            {
                Console.Error.WriteLine("usage: DropboxService.exe <port> <folder> <access token> [--keyfile <file> [<account name>]]");
                return 2;
            }
            using (var server = new DropboxServer(int.Parse(args[0]), args[1], args[2]))
            {
                if (args.Length > 3)
                    server.WriteKeyFile(args[4], args.Length > 5 ? args[5] : "Dropbox");
                Console.WriteLine("Dropbox stand-in on " + server.BaseAddress);
                Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }

        /// <summary>
        /// Starts listening on http://127.0.0.1:port/ and answers on a thread of its own.
        /// </summary>
        public DropboxServer(int port, string folder, string accessToken)
        {
            rootFolder = Path.GetFullPath(folder);
            Directory.CreateDirectory(rootFolder);
            token = accessToken;
            baseAddress = "http://127.0.0.1:" + port;
            listener.Prefixes.Add(baseAddress + "/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public string BaseAddress { get { return baseAddress; } }

        /// <summary>
        /// Writes the key file the sign-in step gives for this token, as Pronto's Tools/FTP.vb
        /// (clsDBK_data.CreateAccount) reads it: the account name, CR LF, then Base64 of a 16-byte IV
        /// and the AES-CBC text "VALID_KEYFILE", app key, app secret and token, one a line; the AES
        /// key is the MD5 of the file format's password that code names.
        /// </summary>
        public void WriteKeyFile(string path, string accountName)
        {
            byte[] plain = Encoding.UTF8.GetBytes(string.Join("\r\n", "VALID_KEYFILE", "dropbox-stand-in", "dropbox-stand-in", token));
            using (var md5 = System.Security.Cryptography.MD5.Create())
            using (var aes = new System.Security.Cryptography.RijndaelManaged())
            {
                aes.Key = md5.ComputeHash(Encoding.UTF8.GetBytes("YOUR_KEYFILE_PASSWORD"));
                aes.GenerateIV();
                byte[] cipher = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length);
                File.WriteAllText(path, accountName + "\r\n" + Convert.ToBase64String(aes.IV.Concat(cipher).ToArray()));
            }
        }

        public void Dispose()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                try
                {
                    Answer(context);
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine(e);
                    TrySend(context.Response, 500, "text/plain", Encoding.UTF8.GetBytes(e.Message));
                }
            }
        }

        private void Answer(HttpListenerContext context)
        {
            var request = context.Request;
            var response = context.Response;
            string call = request.Url.AbsolutePath;

            // Share links are answered with the raw file bytes whatever dl says, unlike Dropbox,
            // where a dl=0 link opens a preview page.
            if (request.HttpMethod == "GET" && call.StartsWith("/s/"))
            {
                string id = call.Substring(3).Split('/')[0];
                string linked;
                if (links.TryGetValue(id, out linked) && File.Exists(Local(linked)))
                    Send(response, 200, "application/octet-stream", File.ReadAllBytes(Local(linked)));
                else
                    Send(response, 404, "text/plain", Encoding.UTF8.GetBytes("Not found"));
                return;
            }
            if (request.HttpMethod != "POST" || !call.StartsWith("/2/"))
            {
                Send(response, 400, "text/plain", Encoding.UTF8.GetBytes("Unknown API function: " + call));
                return;
            }
            if (request.Headers["Authorization"] != "Bearer " + token)
            {
                Error(response, 401, "invalid_access_token/");
                return;
            }

            byte[] body;
            using (var buffer = new MemoryStream())
            {
                request.InputStream.CopyTo(buffer);
                body = buffer.ToArray();
            }
            // Content calls carry their arguments in a header, the others in a JSON body.
            string argText = request.Headers["Dropbox-API-Arg"] ?? Encoding.UTF8.GetString(body);
            JObject arg = argText.Length > 0 ? JObject.Parse(argText) : new JObject();

            switch (call)
            {
                case "/2/files/list_folder":
                    ListFolder(response, (string)arg["path"]);
                    break;
                case "/2/files/create_folder_v2":
                    CreateFolder(response, (string)arg["path"]);
                    break;
                case "/2/files/delete_v2":
                    Delete(response, (string)arg["path"]);
                    break;
                case "/2/files/move_v2":
                case "/2/files/copy_v2":
                    MoveOrCopy(response, (string)arg["from_path"], (string)arg["to_path"], call.EndsWith("copy_v2"));
                    break;
                case "/2/files/upload":
                    Upload(response, (string)arg["path"], body);
                    break;
                case "/2/files/download":
                    Download(response, (string)arg["path"]);
                    break;
                case "/2/sharing/create_shared_link_with_settings":
                    Share(response, (string)arg["path"]);
                    break;
                default:
                    Send(response, 400, "text/plain", Encoding.UTF8.GetBytes("Unknown API function: " + call));
                    break;
            }
        }

        private void ListFolder(HttpListenerResponse response, string path)
        {
            string local = Local(path);
            if (!Directory.Exists(local))
            {
                Error(response, 409, File.Exists(local) ? "path/not_folder/" : "path/not_found/");
                return;
            }
            var entries = new JArray();
            foreach (string dir in Directory.GetDirectories(local).OrderBy(d => d, StringComparer.Ordinal))
                entries.Add(Metadata(Child(path, dir), true));
            foreach (string file in Directory.GetFiles(local).OrderBy(f => f, StringComparer.Ordinal))
                entries.Add(Metadata(Child(path, file), true));
            // The listing is always one page with an empty cursor and has_more false, unlike
            // Dropbox, which returns a cursor for list_folder/continue.
            Json(response, new JObject { ["entries"] = entries, ["cursor"] = "", ["has_more"] = false });
        }

        private void CreateFolder(HttpListenerResponse response, string path)
        {
            string local = Local(path);
            if (Directory.Exists(local) || File.Exists(local))
            {
                Error(response, 409, "path/conflict/folder/");
                return;
            }
            Directory.CreateDirectory(local);
            // The folder metadata of create_folder_v2 carries no .tag.
            var metadata = Metadata(path, false);
            Json(response, new JObject { ["metadata"] = metadata });
        }

        private void Delete(HttpListenerResponse response, string path)
        {
            string local = Local(path);
            if (!Exists(local))
            {
                Error(response, 409, "path_lookup/not_found/");
                return;
            }
            var metadata = Metadata(path, true);
            if (Directory.Exists(local))
                Directory.Delete(local, true);
            else
                File.Delete(local);
            Json(response, new JObject { ["metadata"] = metadata });
        }

        private void MoveOrCopy(HttpListenerResponse response, string from, string to, bool copy)
        {
            string source = Local(from), target = Local(to);
            if (!Exists(source))
            {
                Error(response, 409, "from_lookup/not_found/");
                return;
            }
            if (Exists(target))
            {
                Error(response, 409, "to/conflict/");
                return;
            }
            if (Directory.Exists(source))
            {
                if (copy)
                    CopyFolder(source, target);
                else
                    Directory.Move(source, target);
            }
            else if (copy)
                File.Copy(source, target);
            else
                File.Move(source, target);
            Json(response, new JObject { ["metadata"] = Metadata(to, true) });
        }

        private void Upload(HttpListenerResponse response, string path, byte[] body)
        {
            string local = Local(path);
            // A missing parent folder gives path/not_found here, unlike Dropbox, whose upload
            // creates the missing parent folders.
            if (!Directory.Exists(Path.GetDirectoryName(local)))
            {
                Error(response, 409, "path/not_found/");
                return;
            }
            // The upload's mode argument is ignored, so an existing file always gives a conflict,
            // unlike Dropbox, which replaces it when mode is overwrite.
            if (Exists(local))
            {
                Error(response, 409, "path/conflict/file/");
                return;
            }
            File.WriteAllBytes(local, body);
            // upload answers the file's metadata without .tag.
            Json(response, Metadata(path, false));
        }

        private void Download(HttpListenerResponse response, string path)
        {
            string local = Local(path);
            if (!File.Exists(local))
            {
                Error(response, 409, "path/not_found/");
                return;
            }
            response.Headers["Dropbox-API-Result"] = Metadata(path, false).ToString(Formatting.None);
            Send(response, 200, "application/octet-stream", File.ReadAllBytes(local));
        }

        private void Share(HttpListenerResponse response, string path)
        {
            string local = Local(path);
            if (!Exists(local))
            {
                Error(response, 409, "path/not_found/");
                return;
            }
            string id;
            lock (links)
            {
                // A second request for the same path returns the existing link here, unlike
                // Dropbox, which answers 409 with shared_link_already_exists.
                id = links.FirstOrDefault(l => l.Value == path).Key;
                if (id == null)
                {
                    id = Guid.NewGuid().ToString("N").Substring(0, 15);
                    links[id] = path;
                }
            }
            var link = Metadata(path, true);
            link["url"] = baseAddress + "/s/" + id + "/" + Uri.EscapeDataString(Path.GetFileName(local)) + "?dl=0";
            link["link_permissions"] = new JObject { ["can_revoke"] = true };
            Json(response, link);
        }

        /// <summary>
        /// The metadata Dropbox gives for a file or folder; with tag, its .tag ("file"/"folder").
        /// </summary>
        private JObject Metadata(string path, bool tag)
        {
            string local = Local(path);
            bool folder = Directory.Exists(local);
            var metadata = new JObject();
            if (tag)
                metadata[".tag"] = folder ? "folder" : "file";
            metadata["name"] = Path.GetFileName(local);
            metadata["path_lower"] = path.ToLowerInvariant();
            metadata["path_display"] = path;
            metadata["id"] = "id:" + Convert.ToBase64String(Encoding.UTF8.GetBytes(path.ToLowerInvariant()));
            if (!folder)
            {
                // client_modified and server_modified are the same time here and no content_hash
                // is given, unlike Dropbox file metadata, which carries both times separately and
                // a content_hash.
                string time = File.GetLastWriteTimeUtc(local).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'");
                metadata["client_modified"] = time;
                metadata["server_modified"] = time;
                metadata["rev"] = File.GetLastWriteTimeUtc(local).Ticks.ToString("x");
                metadata["size"] = new FileInfo(local).Length;
            }
            return metadata;
        }

        /// <summary>
        /// A Dropbox path ("" is the root, else "/a/b") as a path in the local folder.
        /// </summary>
        private string Local(string path)
        {
            // Paths map straight onto the local file system, so whether case matters follows that
            // file system rather than Dropbox's case-insensitive lookup.
            string relative = (path ?? "").Trim('/').Replace('/', Path.DirectorySeparatorChar);
            string local = Path.GetFullPath(Path.Combine(rootFolder, relative));
            if (!local.StartsWith(rootFolder))
                throw new ArgumentException("path outside the account: " + path);
            return local;
        }

        private static string Child(string parentPath, string local)
        {
            return (parentPath ?? "").TrimEnd('/') + "/" + Path.GetFileName(local);
        }

        private static bool Exists(string local)
        {
            return File.Exists(local) || Directory.Exists(local);
        }

        private static void CopyFolder(string source, string target)
        {
            Directory.CreateDirectory(target);
            foreach (string file in Directory.GetFiles(source))
                File.Copy(file, Path.Combine(target, Path.GetFileName(file)));
            foreach (string dir in Directory.GetDirectories(source))
                CopyFolder(dir, Path.Combine(target, Path.GetFileName(dir)));
        }

        private static void Error(HttpListenerResponse response, int status, string summary)
        {
            var error = new JObject { ["error_summary"] = summary, ["error"] = new JObject { [".tag"] = summary.Split('/')[0] } };
            Send(response, status, "application/json", Encoding.UTF8.GetBytes(error.ToString(Formatting.None)));
        }

        private static void Json(HttpListenerResponse response, JObject json)
        {
            Send(response, 200, "application/json", Encoding.UTF8.GetBytes(json.ToString(Formatting.None)));
        }

        private static void Send(HttpListenerResponse response, int status, string contentType, byte[] data)
        {
            response.StatusCode = status;
            response.ContentType = contentType;
            response.ContentLength64 = data.Length;
            response.OutputStream.Write(data, 0, data.Length);
            response.OutputStream.Close();
        }

        private static void TrySend(HttpListenerResponse response, int status, string contentType, byte[] data)
        {
            try
            {
                Send(response, status, contentType, data);
            }
            catch (Exception)
            {
            }
        }
    }
}

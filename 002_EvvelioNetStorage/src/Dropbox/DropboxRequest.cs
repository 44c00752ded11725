/*
 * Sends Dropbox HTTP requests and reports each outcome through one doneCallback that takes an
 * operation, a DropboxRequestResult and decoded data. Get runs synchronously on the caller's
 * thread, while PostAsync, DownloadFile and UploadFile finish on the thread that runs the
 * HttpWebRequest async callback. Outcomes funnel through EndGetResponse, ProcessResponseData or
 * the Process* helpers, which check the supplied control's InvokeRequired and marshal the callback
 * onto that control's thread when needed. Downloads and uploads copy data in fixed-size chunks,
 * raise progress before each read, and stop once the shared OperationControl's Cancel flag is set.
 */
using Evvelio.Net.Tools;
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Windows.Forms;

namespace Evvelio.Net.Storage.Dropbox
{
    class DropboxRequest
    {
        /// <summary>
        /// Bytes moved per read and write. A 10,000-byte file is copied as 4096, 4096 and 1808
        /// bytes, then a read returning 0 ends the loop.
        /// </summary>
        public const int UPLOAD_DOWNLOAD_BUFFER_SIZE = 4096;
        /// <summary>
        /// Owner of the thread that receives callbacks. When InvokeRequired is true, callbacks are
        /// posted or sent to it instead of running on the I/O thread.
        /// </summary>
        private Control control;

        public DropboxRequest(Control control)
        {
            this.control = control;
        }

        /// <summary>
        /// Blocks the calling thread: the null async result makes EndGetResponse use the
        /// synchronous GetResponse.
        /// </summary>
        public void Get(Operation operation, Uri uri, Action<Operation, DropboxRequestResult, object> doneCallback)
        {
            var request = Create(uri, "GET");
            EndGetResponse(operation, request, null, doneCallback);
        }

        /// <summary>
        /// Returns at once. The response is completed on a thread-pool thread, so doneCallback may
        /// be marshalled onto the control's thread.
        /// </summary>
        public void PostAsync(Operation operation, HttpWebRequest request, Action<Operation, DropboxRequestResult, object> doneCallback)
        {
            request.BeginGetResponse(result =>
            {
                var r = result.AsyncState as HttpWebRequest;
                EndGetResponse(operation, r, result, doneCallback);
            }, request);
        }

        /// <summary>
        /// Streams the response body into localPath, overwriting any existing file, and reports the
        /// running byte count through progressCallback. A cancel leaves whatever was written so far
        /// in the file and reports Canceled. An HTTP error status goes through ProcessResponseData,
        /// a connection failure through ProcessWebException, and file-system errors report code -1.
        /// </summary>
        public void DownloadFile(HttpWebRequest request, string localPath, Action<Operation, DropboxRequestResult, object> doneCallback, Action<long> progressCallback, OperationControl oc)
        {
            request.BeginGetResponse(result =>
            {
                bool success = true;

                try
                {
                    var r = result.AsyncState as HttpWebRequest;

                    var response = r.EndGetResponse(result) as HttpWebResponse;

                    using (var localStream = new FileStream(localPath, FileMode.Create, FileAccess.Write, FileShare.None))
                    using (Stream sourceStream = response.GetResponseStream())
                    {
                        Action progress = null;
                        long written = 0;
                        byte[] buffer = new byte[UPLOAD_DOWNLOAD_BUFFER_SIZE];

                        int bytesRead = 0;
                        do
                        {
                            if (control.InvokeRequired)
                            {
                                if (progress == null)
                                {
                                    // Created once and reused for every posting. The lambda
                                    // captures the variable written, not its value, so each posted
                                    // call reports the count at the moment the UI thread runs it,
                                    // which can be ahead of when it was queued.
                                    progress = () => progressCallback(written);
                                }

                                // BeginInvoke does not wait, so the copy loop is not held up by
                                // the UI thread.
                                control.BeginInvoke(progress);
                            }
                            else
                            {
                                progressCallback(written);
                            }

                            // Checked after reporting and before reading, so the last progress
                            // value before a cancel equals the bytes already in the file.
                            if (oc.Cancel)
                            {
                                success = false;
                                break;
                            }

                            // Progress is raised before each read, so a 10,000-byte download
                            // reports 0, 4096, 8192 and 10000; the last value comes on the pass
                            // whose read returns 0.
                            bytesRead = sourceStream.Read(buffer, 0, buffer.Length);
                            if (bytesRead > 0)
                            {
                                localStream.Write(buffer, 0, bytesRead);
                                written += bytesRead;
                            }
                        } while (bytesRead > 0);

                        sourceStream.Close();
                        localStream.Flush();
                        localStream.Close();
                    }

                    // success is cleared only by a cancel; exceptions skip this block and report
                    // through the catch clauses.
                    if (success)
                    {
                        if (control.InvokeRequired)
                        {
                            control.BeginInvoke(new Action(() => doneCallback(Operation.Download, DropboxRequestResult.OK, null)));
                        }
                        else
                        {
                            doneCallback(Operation.Download, DropboxRequestResult.OK, null);
                        }
                    }
                    else
                    {
                        if (control.InvokeRequired)
                        {
                            control.Invoke(new Action(() => doneCallback(Operation.Download, DropboxRequestResult.Canceled("Download canceled by user"), null)));
                        }
                        else
                        {
                            doneCallback(Operation.Download, DropboxRequestResult.Canceled("Download canceled by user"), null);
                        }
                    }
                }
                catch (WebException ex)
                {
                    // Protocol errors carry the server's response, whose status and body are
                    // turned into an error result; failures without a response report their
                    // WebExceptionStatus instead.
                    HttpWebResponse response = ex.Response as HttpWebResponse;
                    if (response != null)
                    {
                        ProcessResponseData(Operation.Download, response, doneCallback);
                    }
                    else
                    {
                        ProcessWebException(Operation.Download, ex, doneCallback);
                    }
                }
                catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
                {
                    if (control.InvokeRequired)
                    {
                        control.Invoke(new Action(() => doneCallback(Operation.Download, DropboxRequestResult.Error(-1, false, ex.Message), null)));
                    }
                    else
                    {
                        doneCallback(Operation.Download, DropboxRequestResult.Error(-1, false, ex.Message), null);
                    }
                }
            }, request);
        }

        /// <summary>
        /// Sends localFile as the raw request body, with ContentLength set to its size up front.
        /// Unless canceled, it then waits synchronously for the response on the same background
        /// thread via EndGetResponse.
        /// </summary>
        public void UploadFile(HttpWebRequest request, FileInfo localFile, Action<Operation, DropboxRequestResult, object> doneCallback, Action<long> progressCallback, OperationControl oc)
        {
            request.ContentType = "application/octet-stream";
            request.ContentLength = localFile.Length;
            request.BeginGetRequestStream(result =>
            {
                try
                {
                    // FileShare.None holds the file exclusively while it is sent, so any other
                    // open of it fails until the upload ends.
                    using (FileStream fileStream = System.IO.File.Open(localFile.FullName, FileMode.Open, FileAccess.Read, FileShare.None))
                    using (Stream requestStream = (result.AsyncState as HttpWebRequest).EndGetRequestStream(result))
                    {
                        Action progress = null;
                        long uploaded = 0;
                        byte[] buffer = new byte[UPLOAD_DOWNLOAD_BUFFER_SIZE];

                        int bytesRead = 0;
                        do
                        {
                            if (control.InvokeRequired)
                            {
                                if (progress == null)
                                {
                                    progress = () => progressCallback(uploaded);
                                }

                                control.BeginInvoke(progress);
                            }
                            else
                            {
                                progressCallback(uploaded);
                            }

                            // On cancel the loop stops with fewer bytes written than ContentLength
                            // announced; the check after the using block then reports Canceled.
                            if (oc.Cancel)
                            {
                                break;
                            }

                            bytesRead = fileStream.Read(buffer, 0, buffer.Length);
                            if (bytesRead > 0)
                            {
                                requestStream.Write(buffer, 0, bytesRead);
                            }
                            // Adding the final 0 leaves the count unchanged, so uploaded ends
                            // equal to the file length when nothing is canceled.
                            uploaded += bytesRead;
                        } while (bytesRead > 0);

                        fileStream.Close();
                        requestStream.Flush();
                        requestStream.Close();
                    }

                    // Reads oc.Cancel again rather than a local flag, so a cancel set after the
                    // loop finished still reports Canceled instead of fetching the response.
                    if (!oc.Cancel)
                    {
                        EndGetResponse(Operation.Upload, result.AsyncState as HttpWebRequest, null, doneCallback);
                    }
                    else
                    {
                        ProcessUploadCanceled(doneCallback);
                    }
                }
                catch (WebException ex)
                {
                    // An exception seen once Cancel is set is reported as a cancellation rather
                    // than an error.
                    if (oc.Cancel)
                    {
                        ProcessUploadCanceled(doneCallback);
                    }
                    else
                    {
                        ProcessWebException(Operation.Upload, ex, doneCallback);
                    }
                }
                catch (IOException ex)
                {
                    if (oc.Cancel)
                    {
                        ProcessUploadCanceled(doneCallback);
                    }
                    else
                    {
                        ProcessIOException(Operation.Upload, ex, doneCallback);
                    }
                }
                catch (UnauthorizedAccessException ex)
                {
                    // Reported with error code 0 and IsResponse false.
                    if (control.InvokeRequired)
                    {
                        control.Invoke(new Action(() => doneCallback(Operation.Upload, DropboxRequestResult.Error(0, false, ex.Message), null)));
                    }
                    else
                    {
                        doneCallback(Operation.Upload, DropboxRequestResult.Error(0, false, ex.Message), null);
                    }
                }
            }, request);
        }

        /// <summary>
        /// Invoke is synchronous, so the background thread waits until the callback has run on the
        /// control's thread.
        /// </summary>
        private void ProcessUploadCanceled(Action<Operation, DropboxRequestResult, object> doneCallback)
        {
            if (control.InvokeRequired)
            {
                control.Invoke(new Action(() => doneCallback(Operation.Upload, DropboxRequestResult.Canceled("upload canceled by user"), null)));
            }
            else
            {
                doneCallback(Operation.Upload, DropboxRequestResult.Canceled("upload canceled by user"), null);
            }
        }

        /// <summary>
        /// async selects the mode: non-null ends a BeginGetResponse call, null performs a blocking
        /// GetResponse. An error status still yields a response through the WebException and is
        /// processed like a normal reply. Only failures with no response, such as a timeout or a
        /// name-resolution failure, go to ProcessWebException.
        /// </summary>
        private void EndGetResponse(Operation operation, HttpWebRequest request, IAsyncResult async, Action<Operation, DropboxRequestResult, object> doneCallback)
        {
            HttpWebResponse response;
            try
            {
                response = async != null ? request.EndGetResponse(async) as HttpWebResponse : request.GetResponse() as HttpWebResponse;
            }
            catch (WebException exc)
            {
                response = exc.Response as HttpWebResponse;
                if (response == null)
                {
                    ProcessWebException(operation, exc, doneCallback);
                    return;
                }
            }

            ProcessResponseData(operation, response, doneCallback);
        }

        private void ProcessWebException(Operation operation, WebException ex, Action<Operation, DropboxRequestResult, object> doneCallback)
        {
            if (control.InvokeRequired)
            {
                // The WebExceptionStatus value becomes ErrorCode and IsResponse is false, which
                // tells it apart from an HTTP status code.
                control.Invoke(new Action(() => doneCallback(operation, DropboxRequestResult.Error((int)ex.Status, false, ex.Message), null)));
            }
            else
            {
                doneCallback(operation, DropboxRequestResult.Error((int)ex.Status, false, ex.Message), null);
            }
        }

        /// <summary>
        /// Reports an I/O failure with error code 0 and IsResponse false.
        /// </summary>
        private void ProcessIOException(Operation operation, IOException ex, Action<Operation, DropboxRequestResult, object> doneCallback)
        {
            if (control.InvokeRequired)
            {
                control.Invoke(new Action(() => doneCallback(operation, DropboxRequestResult.Error(0, false, ex.Message), ex.Message)));
            }
            else
            {
                doneCallback(operation, DropboxRequestResult.Error(0, false, ex.Message), null);
            }
        }

        /// <summary>
        /// The body is read as UTF-8 and decoded as JSON on both paths; for errors the decoded JSON
        /// is handed on as the callback data.
        /// </summary>
        private void ProcessResponseData(Operation operation, HttpWebResponse response, Action<Operation, DropboxRequestResult, object> doneCallback)
        {
            string data = "";
            using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
            {
                data = reader.ReadToEnd();
                reader.Close();
            }

            // Only 200 counts as success. Any other status, for example 409, becomes Error(409,
            // true, "") with the decoded body as data.
            if (response.StatusCode == HttpStatusCode.OK)
            {
                if (control.InvokeRequired)
                {
                    try
                    {
                        control.Invoke(new Action(() => doneCallback(operation, DropboxRequestResult.OK, JSON.JsonDecode(data))));
                    }
                    catch (Exception)
                    {

                    }
                }
                else
                {
                    doneCallback(operation, DropboxRequestResult.OK, JSON.JsonDecode(data));
                }
            }
            else
            {
                if (control.InvokeRequired)
                {
                    control.Invoke(new Action(() => doneCallback(operation, DropboxRequestResult.Error((int)response.StatusCode, true, ""), JSON.JsonDecode(data))));
                }
                else
                {
                    doneCallback(operation, DropboxRequestResult.Error((int)response.StatusCode, true, ""), JSON.JsonDecode(data));
                }
            }
        }

        /// <summary>
        /// Builds the request used by Get and throws when uri is null. The request neither chunks
        /// nor buffers a body it writes.
        /// </summary>
        private static HttpWebRequest Create(Uri uri, string method)
        {
            if (uri == null)
            {
                throw new ArgumentNullException("uri is null");
            }

            var request = WebRequest.CreateDefault(uri) as HttpWebRequest;
            request.Method = method;
            request.SendChunked = false;
            request.AllowWriteStreamBuffering = false;

            return request;
        }
    }
}

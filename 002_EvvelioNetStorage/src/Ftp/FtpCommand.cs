/*
 * Base for FTP commands that run on a thread-pool thread and hand back an FtpResult. Derived
 * classes implement InternalExecute and may override the overload that takes a progress callback;
 * the BeginExecute overloads queue that work and return at once. When a Windows Forms control is
 * given and a call from another thread needs marshaling, results and progress are posted to the
 * control's thread with BeginInvoke; otherwise the callbacks run on the worker thread. The static
 * overloads do the same for any function, passing a caller's cookie through to the completion
 * callback.
 */
namespace Evvelio.Net.Storage.Ftp
{
    using System;
    using System.Threading;
    using System.Windows.Forms;

    internal abstract class FtpCommand
    {
        protected abstract FtpResult InternalExecute(Connection connection);

        public FtpCommand()
        {
        }

        /// <summary>
        /// By default this does no transfer and reports success without ever calling the progress
        /// callback; commands that report progress override it.
        /// </summary>
        protected virtual FtpResult InternalExecute(Connection connection, Action<long> progressCallback)
        {
            return FtpResult.OK;
        }

        //Behaves as an Async method
        public void BeginExecute(Connection connection, Control marshalControl, Action<FtpResult> doneCallback)
        {
            ThreadPool.QueueUserWorkItem((state) =>
                {
                    var result = InternalExecute(connection);
                    if (marshalControl != null && marshalControl.InvokeRequired)
                    {
                        // BeginInvoke posts without waiting, so the worker thread finishes right
                        // away and doneCallback runs later on the control's thread.
                        marshalControl.BeginInvoke(doneCallback, result);
                    }
                    else
                    {
                        doneCallback(result);
                    }
                });
        }

        //Behaves as an Async method
        public void BeginExecute(Connection connection, Control marshalControl, Action<FtpResult> doneCallback, Action<long> progressCallback)
        {
            // Progress calls are marshaled the same way as the completion, so a UI can update from
            // either callback.
            ThreadPool.QueueUserWorkItem((state) =>
                {
                    // This overload runs the two-argument InternalExecute, not the one-argument
                    // form.
                    var result = InternalExecute(connection, (bytesTransfered) =>
                    {
                        if (marshalControl != null && marshalControl.InvokeRequired)
                        {
                            marshalControl.BeginInvoke(progressCallback, bytesTransfered);
                        }
                        else
                        {
                            progressCallback(bytesTransfered);
                        }
                    });

                    if (marshalControl != null && marshalControl.InvokeRequired)
                    {
                        marshalControl.BeginInvoke(doneCallback, result);
                    }
                    else
                    {
                        doneCallback(result);
                    }
                });
        }

        /// <summary>
        /// The cookie is not used here; it is handed unchanged to doneCallback so the caller can
        /// tell which request finished.
        /// </summary>
        public static void BeginExecute(Control marshalControl, Object cookie, Func<FtpResult> asyncCallback, Action<FtpResult, Object> doneCallback)
        {
            ThreadPool.QueueUserWorkItem((state) =>
            {
                var result = asyncCallback();
                if (marshalControl != null && marshalControl.InvokeRequired)
                {
                    marshalControl.BeginInvoke(doneCallback, result, cookie);
                }
                else
                {
                    doneCallback(result, cookie);
                }
            });
        }

        public static void BeginExecute(Control marshalControl, Object cookie, Func<Action<long>, FtpResult> asyncCallback, Action<FtpResult, Object> doneCallback, Action<long> progressCallback)
        {
            ThreadPool.QueueUserWorkItem((state) =>
            {
                var result = asyncCallback((bytesTransfered) =>
                {
                    if (marshalControl != null && marshalControl.InvokeRequired)
                    {
                        marshalControl.BeginInvoke(progressCallback, bytesTransfered);
                    }
                    else
                    {
                        progressCallback(bytesTransfered);
                    }
                });

                if (marshalControl != null && marshalControl.InvokeRequired)
                {
                    marshalControl.BeginInvoke(doneCallback, result, cookie);
                }
                else
                {
                    doneCallback(result, cookie);
                }
            });
        }
    }
}

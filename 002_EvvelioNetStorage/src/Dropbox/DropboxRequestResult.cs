/*
 * Extends Result with the failure details that DropboxRequest reports. The factories set Type and
 * the message. ErrorCode holds either an HTTP status (IsResponse true) or a WebExceptionStatus, -1
 * or 0 (IsResponse false).
 */
namespace Evvelio.Net.Storage.Dropbox
{
    class DropboxRequestResult : Result
    {
        public int ErrorCode
        {
            get;
            set;
        }

        public bool IsResponse
        {
            get;
            set;
        }

        /// <summary>
        /// Hides the base OK and returns a fresh instance on each read, so callers never share one
        /// mutable result.
        /// </summary>
        public static new DropboxRequestResult OK
        {
            get
            {
                return new DropboxRequestResult()
                {
                    Type = ResultType.OK
                };
            }
        }

        public static DropboxRequestResult Error(int code, bool isResponse, string message)
        {
            return new DropboxRequestResult()
            {
                Type = ResultType.Failure,
                ErrorCode = code,
                IsResponse = isResponse,
                ErrorMessage = message
            };
        }

        public static DropboxRequestResult Canceled(string message)
        {
            return new DropboxRequestResult()
            {
                Type = ResultType.Canceled,
                ErrorMessage = message
            };
        }
    }
}

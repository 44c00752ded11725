namespace Evvelio.Net.Storage
{
    /// <summary>
    /// Outcome of a storage request: OK, a failure with its message, or a cancel by the user.
    /// FtpResult and DropboxRequestResult add their own error codes.
    /// </summary>
    public class Result
    {
        public enum ResultType
        {
            OK,
            Failure,
            Canceled
        }

        public Result()
        {
            Type = ResultType.OK;
        }

        public Result(ResultType type, string errorMessage)
        {
            Type = type;
            ErrorMessage = errorMessage;
        }

        public ResultType Type { get; set; }

        public string ErrorMessage { get; set; }

        public static Result OK
        {
            get { return new Result(ResultType.OK, null); }
        }

        public static Result Error(string message)
        {
            return new Result(ResultType.Failure, message);
        }

        /// <summary>
        /// The code is kept by the caller (FtpResult.FTPErrorCode); the message is the same.
        /// </summary>
        public static Result Error(string message, int code)
        {
            return new Result(ResultType.Failure, message);
        }

        public static Result CanceledByUser(string message)
        {
            return new Result(ResultType.Canceled, message);
        }

        public bool Succeeded()
        {
            return Type == ResultType.OK;
        }

        public bool Canceled()
        {
            return Type == ResultType.Canceled;
        }

        /// <summary>
        /// Lets a result be compared with a ResultType (result != Result.ResultType.OK).
        /// </summary>
        public static implicit operator ResultType(Result result)
        {
            return result.Type;
        }
    }
}
